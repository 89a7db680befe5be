' Lets the user pick a stored location from a tree of regions and locations. Each node carries the
' same XML coordinate string that frmCoOrdUpdate uses. Editing a node round-trips that string
' through frmCoOrdUpdate, and labels show it as degrees, minutes and seconds plus the GMT
' deviation. Selecting a node stores its string in Data and ends the dialog with OK.
Imports DataTree.DataTree
Imports System.Xml
Imports AF = AppFrame.AF_Utils

Public Class frmCoOrdinates

    Public Sub New()
        MyBase.New(False, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private WithEvents me_DAL As PC_DAL = New PC_DAL("Software\Conquest\PhotoCat")
    Private ms_Data As String = ""

    Public ReadOnly Property Data() As String
        Get
            Return ms_Data
        End Get
    End Property

    ''' <summary>
    ''' Keeps the edited string only when the dialog returns OK; otherwise it cancels the edit so
    ''' the node stays unchanged.
    ''' </summary>
    Private Sub dtCoOrdinates_EditData(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.EditEventArgs) Handles dtCoOrdinates.EditData
        Dim lfrm_Ed As New frmCoOrdUpdate
        lfrm_Ed.Data = e.Data
        If lfrm_Ed.ShowDialog = DialogResult.OK Then
            e.Data = lfrm_Ed.Data
        Else
            e.Cancel = True
        End If
        lfrm_Ed.Close()
        lfrm_Ed.Dispose()
        lfrm_Ed = Nothing
    End Sub

    ''' <summary>
    ''' A missing or non-numeric LAT, LON or GMT makes CDbl throw, and the label change is
    ''' cancelled. The sign test sends zero to '-', so GMT 0 ends the label in '-0', GMT -5 in '-5'
    ''' and GMT 2 in '+2'.
    ''' </summary>
    Private Sub dtCoOrdinates_FormatLabel(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.FormatLabelEventArgs) Handles dtCoOrdinates.FormatLabel
        Dim lco_co As New AstroTBox.AstroTBox.CoOrd_LatLon
        Dim lxml_Data As New XmlDocument
        Dim ls_Value As String
        Try
            lxml_Data.LoadXml(e.Data)
            lco_co.Latitude.DegreesDec = CDbl(AF.GetXMLText(lxml_Data.ChildNodes(0).ChildNodes(0), "LAT", True, "", ""))
            lco_co.Longitude.DegreesDec = CDbl(AF.GetXMLText(lxml_Data.ChildNodes(0).ChildNodes(0), "LON", True, "", ""))
            lco_co.UTDeviation = CDbl(AF.GetXMLText(lxml_Data.ChildNodes(0).ChildNodes(0), "GMT", True, "", ""))
            Dim ls_Format As String
            If lco_co.UTDeviation > 0 Then
                ls_Format = "+"
            Else
                ls_Format = "-"
            End If
            ls_Value = e.Label & " (" & CStr(lco_co.Latitude.Degrees) & ChrW(176) & " " _
                        & CStr(lco_co.Latitude.Minutes) & "' " & CStr(Math.Round(lco_co.Latitude.SecondsDec, 1)) & Chr(34) & ", " _
                        & CStr(lco_co.Longitude.Degrees) & ChrW(176) & " " _
                        & CStr(lco_co.Longitude.Minutes) & "' " & CStr(Math.Round(lco_co.Longitude.SecondsDec, 1)) & Chr(34) & ", " _
                        & ls_Format & CStr(Math.Abs(lco_co.UTDeviation)) & ")"
            e.Label = ls_Value
        Catch
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the caller can still read Data from this instance after
    ''' ShowDialog returns.
    ''' </summary>
    Private Sub dtCoOrdinates_Selected(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.SelectNodeEventArgs) Handles dtCoOrdinates.Selected
        ms_Data = e.Data
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The SubTreeName check loads the tree only on the first Load of this instance. The OK button
    ''' is hidden because choosing a node ends the dialog.
    ''' </summary>
    Private Sub frmCoOrdinates_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If dtCoOrdinates.SubTreeName <> "Region" Then
            dtCoOrdinates.LoadData("PC_", "Co-Ordinates", me_DAL.DBParams)
            dtCoOrdinates.SubTreeName = "Region"
            dtCoOrdinates.NodeName = "Location"
        End If
        btnOK.Visible = False
    End Sub
End Class
