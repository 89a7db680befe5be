' Shows bundled HTML help pages in a browser, chosen from a combo list, and keeps a "show at
' startup" preference in the local machine registry. On load, the preference (default "yes") is
' copied into the checkbox while a flag is set, so the change handler neither writes it back nor
' notifies anyone. The load handler then opens the welcome page and fills the combo with
' file-and-description rows. Picking a row opens that row's file from the Help folder beside the
' executable. Toggling the checkbox later writes "yes" or "no" to the registry and sends the
' controller an option-change notice.
Imports System.IO
Imports AxSHDocVw
Imports AppFrame
Imports AppFrame.AF_Utils
Imports Microsoft.Win32

Public Class frmHelpCards

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Checkbox"

    Private Sub chkShowAtStartup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowAtStartup.CheckedChanged

        ' return if show at startup check box should not be used
        If mb_DoingLoad Then
            Return
        End If

        ' Register the new setting
        Dim regCatalog As RegistryKey
        regCatalog = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")

        Dim lv_SHAS As String
        If sender.Checked() Then
            lv_SHAS = "yes"
        Else
            lv_SHAS = "no"
        End If
        regCatalog.SetValue("ShowHelpAtStartup", lv_SHAS)

        ' notify main form about option changes
        Dim NewNotify As AF_Notify = New AF_Notify(Me, Me)
        NewNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange
        ' The option is named SHAS, so unchecking sends an element with Value="no".
        NewNotify.Params = "<Data Option=""SHAS"" Value=""" & lv_SHAS & """ />"
        Controller.Notify(NewNotify)

        NewNotify = Nothing
        regCatalog.Close()
        regCatalog = Nothing

    End Sub

#End Region

#Region "new page selected"

    Private Sub dcHelpCards_SelectedIndexChanged(ByVal sender As DataCombo.DataCombo, ByVal e As System.EventArgs) Handles dcHelpCards.SelectedIndexChanged
        Dim ls_File As String
        ' Reads the URL attribute of the selected row, which holds a bare file name as added in
        ' the load handler.
        ls_File = dcHelpCards.ItemData("URL")
        Dim ls_Path As String
        ' The file name is joined to the Help folder next to the running executable.
        ls_Path = Path.GetDirectoryName(Application.ExecutablePath) & "\Help\"
        wbMain.Navigate(ls_Path & ls_File)
    End Sub


#End Region

    Private mb_DoingLoad As Boolean = False
    Private Sub frmHelpCards_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mb_DoingLoad = True
        Dim regCatalog As RegistryKey
        regCatalog = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")

        Dim ls_Val As String
        ' A missing value counts as "yes", so help shows at startup until it is turned off; any
        ' stored text other than exactly "yes" leaves the box unchecked.
        ls_Val = regCatalog.GetValue("ShowHelpAtStartup", "yes")
        regCatalog.Close()
        chkShowAtStartup.Checked = (ls_Val = "yes")

        regCatalog = Nothing
        mb_DoingLoad = False

        btnOK.Visible = False

        Dim ls_Path As String = Path.GetDirectoryName(Application.ExecutablePath) & "\Help\PC_HCWelcome.htm"
        ' The browser is made 18 pixels wider and taller than its panel.
        wbMain.Size = New Size(pnlBrowser.Width + 18, pnlBrowser.Height + 18)
        wbMain.Navigate(ls_Path)
        wbMain.FullScreen = True

        ' load HelpCard data
        Dim ls_XML As String
        ls_XML = "<row URL=""PC_HCWelcome.htm"" Dsc=""Start With An Image"" />"
        dcHelpCards.AddItem(ls_XML, -1, "Dsc", True)

        ls_XML = "<row URL=""PC_HCExport_01.htm"" Dsc=""Export Images"" />"
        dcHelpCards.AddItem(ls_XML, -1, "Dsc", True)

        ls_XML = "<row URL=""PC_HCSearch_01.htm"" Dsc=""Find Images Of A Place"" />"
        dcHelpCards.AddItem(ls_XML, -1, "Dsc", True)

        ls_XML = "<row URL=""PC_HCSubjects_01.htm"" Dsc=""Include Subjects For Your Images"" />"
        dcHelpCards.AddItem(ls_XML, -1, "Dsc", True)

        ls_XML = "<row URL=""PC_HCCustomData_01.htm"" Dsc=""Include Your Own Attributes"" />"
        dcHelpCards.AddItem(ls_XML, -1, "Dsc", True)

        ls_XML = "<row URL=""PC_HCDiskCatalogue_01.htm"" Dsc=""See the disk catalogue"" />"
        dcHelpCards.AddItem(ls_XML, -1, "Dsc", True)

        ' Puts the list on the welcome row, matching the page already opened above.
        dcHelpCards.ScrollTo("URL", "PC_HCWelcome.htm")

    End Sub
End Class
