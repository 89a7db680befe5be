' Handles notices sent to frmPTBox. The message parameters are parsed as XML, and a DoCommand
' message whose Command value is "PrintPreview" runs p_Print; other messages and commands are
' ignored.
Imports System.Xml
Imports System.Data.SqlClient

Imports LogiBox
Imports AstroTBox
Imports AppFrame.AF_Utils

Partial Public Class frmPTBox
    Inherits AppFrame.AF_TemplateForm

    Private Enum SceneObjects
        Sun = 1
        Moon
        EarthSurface
        Meridian
    End Enum

#Region " Notify Handler "

    Public Overrides Sub Notify(ByRef e_Msg As AppFrame.AF_Notify)

        Dim xDoc As New XmlDocument
        Try
            ' Parse errors are swallowed, so non-XML parameters do not stop the handler here.
            xDoc.LoadXml(e_Msg.Params)
        Catch
        End Try
        Dim ls_command As String

        Select Case e_Msg.Message
            Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_DoCommand
                ls_command = GetXMLText(xDoc.ChildNodes(0), "Command", True, "", "")

                Select Case ls_command
                    Case "PrintPreview"
                        p_Print()
                End Select
        End Select

        xDoc = Nothing

    End Sub

#End Region

End Class
