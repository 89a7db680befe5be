' Edits one location's latitude, longitude and GMT deviation, exchanged with callers as an XML
' string whose root's first child element holds LAT, LON and GMT values. Setting Data parses the
' string and fills the latitude, longitude and GMT controls. Reading Data writes the current
' control values back onto that element and returns the whole document, so it stays an empty
' string until Data is set.
Imports System.Xml
Imports AstroTBox.AstroTBox
Imports AF = AppFrame.AF_Utils

Public Class frmCoOrdUpdate

    Public Sub New()
        MyBase.New(True, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Holds the document last given to Data; it is Nothing until the setter first runs.
    ''' </summary>
    Private me_Data As XmlDocument

    Public Property Data() As String
        Get
            If me_Data Is Nothing Then
                Return ""
            Else
                AF.SetXMLAttribute(me_Data.ChildNodes(0).ChildNodes(0), "LAT", CStr(llbLat.DegreesDec))
                AF.SetXMLAttribute(me_Data.ChildNodes(0).ChildNodes(0), "LON", CStr(llbLon.DegreesDec))
                AF.SetXMLAttribute(me_Data.ChildNodes(0).ChildNodes(0), "GMT", txtGMTDeviation.Text)
                Return me_Data.OuterXml
            End If
        End Get
        Set(ByVal Value As String)
            If me_Data Is Nothing Then
                me_Data = New XmlDocument
                me_Data.LoadXml("<Data><CoOrd /></Data>")
            End If
            Try
                me_Data.LoadXml(Value)
                Dim ls_Value As String = AF.GetXMLText(me_Data.ChildNodes(0).ChildNodes(0), "LAT", True, "", "")
                If ls_Value.Length > 0 Then
                    llbLat.DegreesDec = CDbl(ls_Value)
                End If
                ls_Value = AF.GetXMLText(me_Data.ChildNodes(0).ChildNodes(0), "LON", True, "", "")
                If ls_Value.Length > 0 Then
                    llbLon.DegreesDec = CDbl(ls_Value)
                End If
                ls_Value = AF.GetXMLText(me_Data.ChildNodes(0).ChildNodes(0), "GMT", True, "0", "")
                txtGMTDeviation.Text = ls_Value
            Catch ex As Exception
                ' A parse or conversion failure falls back to an empty CoOrd element, but controls
                ' filled before the failure keep their values.
                me_Data.LoadXml("<Data><CoOrd /></Data>")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Swallows printable ASCII characters other than digits, '-' and '.', while control keys such
    ''' as Backspace still pass.
    ''' </summary>
    Private Sub txtGMTDeviation_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtGMTDeviation.KeyPress
        If CStr(e.KeyChar) <> "-" And CStr(e.KeyChar) <> "." And CStr(e.KeyChar) >= " " And CStr(e.KeyChar) <= "~" _
         And Not IsNumeric(e.KeyChar) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Keeps focus in the box until its text is numeric, because the allowed keys can still form
    ''' strings such as '--'.
    ''' </summary>
    Private Sub txtGMTDeviation_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtGMTDeviation.Validating
        If Not IsNumeric(sender.text) Then
            e.Cancel = True
        End If
    End Sub
End Class
