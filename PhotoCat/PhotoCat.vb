' Acts as the MDI main window: it validates the licence, restores the child form that was last
' active, and holds at most one instance each of four child forms in its me_ fields. Children and
' menu handlers talk through Notify, which reads an AF_Notify message with XML parameters and
' either answers it here (status text, window size, toolbar state, option menus) or forwards it to
' the child that owns the data. Menu toggles save options under the registry Options key and then
' broadcast an option change to the open children. Each child is created with its Closing event
' wired to p_FormCloser, which disposes it and clears its field so the next request builds a new
' one.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.IO
Imports PeldeRex

''' <summary>
''' LicenseManager.Validate in the constructor uses the provider named here to decide whether a
''' licence exists for this class.
''' </summary>
<System.ComponentModel.LicenseProviderAttribute(GetType(PeldeRex.ConquestLicenseProvider))> _
Public Class PhotoCat
    Inherits System.Windows.Forms.Form
    Implements PeldeRex.RegInfo

    ''' <summary>
    ''' Backing field for ApplicationNumber, set to 7 in the constructor before licence validation.
    ''' </summary>
    Private mi_AppNum As UInt32
    ''' <summary>
    ''' Backing field for CheckDate, set from RegNum.StartDate in the constructor.
    ''' </summary>
    Private mt_CheckDate As Date
    Public Property ApplicationNumber() As UInt32 Implements RegInfo.ApplicationNumber
        Get
            Return mi_AppNum
        End Get
        Set(ByVal Value As UInt32)
            mi_AppNum = Value
        End Set
    End Property

    Public Property CheckDate() As Date Implements RegInfo.CheckDate
        Get
            Return mt_CheckDate
        End Get
        Set(ByVal Value As Date)
            mt_CheckDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing when validation throws; the load code and the About and registration screens
    ''' receive it in that state.
    ''' </summary>
    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
    ''' <summary>
    ''' Each of these four references is Nothing while its child form is closed and holds the only
    ''' open instance otherwise; the toolbar, the load code and Notify create one on demand, and
    ''' p_FormCloser clears it.
    ''' </summary>
    Private me_CtgMain As frmCtgMain
    Private me_Search As frmSearch
    Private me_PTBox As frmPTBox
    Private me_PSLog As frmAdventureLog

    ''' <summary>
    ''' True only when the primary screen is exactly 1024 pixels wide; it maximizes this window and
    ''' every child opened afterwards.
    ''' </summary>
    Private mb_ScreenIsTight As Boolean = False

    'Flags to indicate that, after a Notify to 'Close Window',
    'Form itself has just received a form-closing trigger...
    Private mb_FormIsClosing As Boolean = False
    ''' <summary>
    ''' Name of the child being disposed by p_FormCloser, or empty; Notify compares it with a
    ''' FormActivated sender so that the closing child is not stored as LastForm.
    ''' </summary>
    Private ms_ClosingForm As String = ""

    '*******************
    Public Sub New()
        MyBase.New()

        '... Our application version number, used during Registration.
        ApplicationNumber = 7

        '... Our licence Start Date
        CheckDate = PeldeRex.RegNum.StartDate

        '... If we have a licence, we can now request it.
        Try
            ' The flag is set first and reset in the catch, so any exception from Validate, not
            ' only a licence one, marks the program unregistered and leaves me_Licence Nothing.
            ' Validate receives this instance after ApplicationNumber and CheckDate are already
            ' set.
            PC_Main.gb_IsRegistered = True
            me_Licence = CType(LicenseManager.Validate(GetType(PhotoCat), Me), PeldeRex.ConquestLicenseProvider.ConquestLicence)
        Catch myException As System.Exception
            PC_Main.gb_IsRegistered = False
        End Try

        '... This is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' Entry point: registers the thread-exception handler before Application.Run so it covers
    ''' every event raised while the main window runs.
    ''' </summary>
    Public Shared Sub Main()
        ' Windows answers an exception left by a window's event with its ThreadExceptionDialog and
        ' goes on; Mono ends the program instead. So that the windows that refuse without their
        ' licence files (the help cards, the last form) leave the main window open, Mono is given
        ' the same dialog.
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf p_ThreadException
        System.Windows.Forms.Application.Run(New PhotoCat)
    End Sub

    ''' <summary>
    ''' Only an Abort choice ends the program; leaving the dialog any other way returns to the
    ''' message loop with the window still open.
    ''' </summary>
    Private Shared Sub p_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        If New ThreadExceptionDialog(e.Exception).ShowDialog() = DialogResult.Abort Then Application.Exit()
    End Sub

    '********************
    Private Sub p_UpgradeDB()

        ' The key path passed here is the same one under which the load code keeps LastForm.
        Dim lo_DAL As New PC_DAL("Software\Conquest\PhotoCat")

        ' Sends the upgrade process id with two empty arguments, then detaches the data layer so
        ' the object holds nothing open after the call.
        lo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Upgrade, "", "")

        lo_DAL.Detach()
        lo_DAL = Nothing

    End Sub
    ''' <summary>
    ''' Routes one message: the main window either answers it itself or forwards it to a child.
    ''' Sender is swapped to this window for the duration, so forwarded messages appear to come from
    ''' here, and restored at the end because msgBlock is passed ByRef and the caller sees the same
    ''' block. Answers to requests such as GetWindowSize and LBE_Current travel back in
    ''' msgBlock.pObject.
    ''' </summary>
    Public Sub Notify(ByRef msgBlock As AppFrame.AF_Notify)
        Dim lo_OldSender As Object = msgBlock.Sender
        msgBlock.Sender = Me

        Dim lo_XMLDoc1 As New Xml.XmlDocument
        Try
            ' A Params string that is not XML is ignored here and leaves the document empty; the
            ' cases that read parameters then run against that empty document.
            lo_XMLDoc1.LoadXml(msgBlock.Params)
        Catch myException As Exception
        End Try

        Select Case msgBlock.Message
            Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
                ' Stopping the timer first keeps an earlier message's countdown from clearing this
                ' new text early.
                tmrMessage.Enabled = False
                With sbrMain
                    .Text = AppFrame.AF_Utils.GetXMLText(lo_XMLDoc1.ChildNodes(0), "Text")
                    .Refresh()
                    If AppFrame.AF_Utils.GetXMLText(lo_XMLDoc1.ChildNodes(0), "Beep", True, "N") = "Y" Then
                        Beep()
                    End If

                    ' Interval is in seconds: "5" gives a 5000 ms timer that clears the text after
                    ' five seconds, while "0" or a missing attribute leaves the timer off and the
                    ' text stays until the next message.
                    Dim li_TimerInterval As Integer = CInt(AppFrame.AF_Utils.GetXMLText(lo_XMLDoc1.ChildNodes(0), "Interval", True, "0"))
                    If li_TimerInterval > 0 Then
                        tmrMessage.Interval = li_TimerInterval * 1000
                    End If
                    tmrMessage.Enabled = (li_TimerInterval > 0)
                End With
                lo_XMLDoc1 = Nothing


            Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange
                Dim ls_Option As String = AppFrame.AF_Utils.GetXMLText(lo_XMLDoc1.ChildNodes(0), "Option")
                Dim ls_Value As String = AppFrame.AF_Utils.GetXMLText(lo_XMLDoc1.ChildNodes(0), "Value")

                ' Lets a child that changes the help-at-startup setting keep this menu's tick in
                ' step; any other option name is ignored here.
                Select Case ls_Option
                    Case "SHAS"
                        mnuOptions_SHAS.Checked = (ls_Value = "yes")

                End Select
                lo_XMLDoc1 = Nothing

            Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_GetWindowSize
                ' Space left for a child inside the client area after the toolbar, status bar and
                ' a 4 pixel margin: a 1024 by 700 client area with a 28 pixel toolbar and a 22
                ' pixel status bar gives 1020 by 646.
                msgBlock.pObject = New Drawing.Size(Me.ClientSize.Width - 4, Me.ClientSize.Height - tbrMain.Height - sbrMain.Height - 4)

            Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_FormActivated
                ' The original sender is the child just activated; the catalogue form turns off
                ' both print controls, Search and the toolbox read PPOn (default "no") and only
                ' Search enables page setup, while any other child leaves the controls as they
                ' were.
                If lo_OldSender Is me_CtgMain Then
                    mnuPageSetup.Enabled = False
                    btnPrintPreview.Enabled = False
                ElseIf (lo_OldSender Is me_Search) Or (lo_OldSender Is me_PTBox) Then
                    Dim ls_PPOn As String = AppFrame.AF_Utils.GetXMLText(lo_XMLDoc1.ChildNodes(0), "PPOn", True, "no")
                    btnPrintPreview.Enabled = (ls_PPOn = "yes")
                    mnuPageSetup.Enabled = (lo_OldSender Is me_Search)
                End If

                'Record last-position-in-use, to retrieve it on re-start
                If ms_ClosingForm <> lo_OldSender.name Then
                    Dim lo_AppKey As RegistryKey
                    lo_AppKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat")
                    lo_AppKey.SetValue("LastForm", lo_OldSender.Name)
                    lo_AppKey.Close()
                    lo_AppKey = Nothing
                End If


            Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_StatusChange
                'Set parent's command button Enable state(s)
                Dim ls_PPOn As String = AppFrame.AF_Utils.GetXMLText(lo_XMLDoc1.ChildNodes(0), "PPOn", True, "?")
                If ls_PPOn <> "?" Then btnPrintPreview.Enabled = (ls_PPOn = "yes")

            Case PC_Main.PC_NotifyMessages.PC_NM_SetImageNum '{AppFrame.AF_Utils.Message.OpenCtgMain}
                ' Opens the catalogue form if it is closed, brings it forward and then hands it
                ' the same message so it can act on the parameters.
                If me_CtgMain Is Nothing Then
                    me_CtgMain = New frmCtgMain
                    me_CtgMain.MdiParent = Me
                    AddHandler me_CtgMain.Closing, AddressOf p_FormCloser
                    me_CtgMain.Controller = Me
                    me_CtgMain.Show()
                End If
                me_CtgMain.BringToFront()
                me_CtgMain.Refresh()
                me_CtgMain.Notify(msgBlock)

            Case PC_Main.PC_NotifyMessages.PC_NM_PortFolio_ListChange '{AppFrame.AF_Utils.Message.Get_Image}
                If Not me_CtgMain Is Nothing Then
                    me_CtgMain.Notify(msgBlock)
                End If

            Case PC_Main.PC_NotifyMessages.PC_NM_CustomData_NewField '{AppFrame.AF_Utils.Message.LoadNewData}
                'Handled by search
                If Not me_Search Is Nothing Then
                    ' Messages that came from Search are not sent back to it, so it never receives
                    ' its own change again; the same guard applies to the next two cases, while
                    ' the three cases after them forward whatever their origin.
                    If Not (lo_OldSender Is me_Search) Then me_Search.Notify(msgBlock)
                End If

            Case PC_Main.PC_NotifyMessages.PC_NM_CustomData_NewValues '{AppFrame.AF_Utils.Message.StartProgressBar}
                If Not me_Search Is Nothing Then
                    If Not (lo_OldSender Is me_Search) Then me_Search.Notify(msgBlock)
                End If

            Case PC_Main.PC_NotifyMessages.PC_NM_CustomData_RemoveField '{AppFrame.AF_Utils.Message.StopProgressBar}
                If Not me_Search Is Nothing Then
                    If Not (lo_OldSender Is me_Search) Then me_Search.Notify(msgBlock)
                End If

            Case PC_Main.PC_NotifyMessages.PC_NM_ImageFile_Changed '{AppFrame.AF_Utils.Message.SetParamDateRange}
                If Not me_Search Is Nothing Then me_Search.Notify(msgBlock)
            Case PC_Main.PC_NotifyMessages.PC_NM_Portfolio_AddingImage
                If Not me_Search Is Nothing Then me_Search.Notify(msgBlock)

            Case PC_Main.PC_NotifyMessages.PC_NM_TreeData_Changed
                If Not me_Search Is Nothing Then me_Search.Notify(msgBlock)

            Case PC_Main.PC_NotifyMessages.PC_NM_LBE_Current
                ' Replies through pObject: Nothing while the log book form is closed, otherwise
                ' its current entry.
                If me_PSLog Is Nothing Then
                    msgBlock.pObject = Nothing
                Else
                    'Return the current log book entry
                    msgBlock.pObject = me_PSLog.CurrentLBE
                End If

            Case PC_Main.PC_NotifyMessages.PC_NM_LBE_AddingImage
                If Not me_PSLog Is Nothing Then me_PSLog.Notify(msgBlock)

        End Select

        msgBlock.Sender = lo_OldSender
        lo_OldSender = Nothing
        lo_XMLDoc1 = Nothing

    End Sub

    Private Sub mnuFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_Exit.Click
        Me.Close()
    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        '... Produce an information screen
        Dim lo_About As New frmSplash
        lo_About.LoadData(me_Licence)
        lo_About.Owner = Me
        ' Centres the box on this window: a 1024 wide window at Left 100 with a 400 wide box gives
        ' X = 100 + (1024 - 400) / 2 = 412.
        lo_About.Location = New System.Drawing.Point(CInt(Me.Left + (Me.Width - lo_About.Width) / 2), CInt(Me.Top + (Me.Height - lo_About.Height) / 2)) 'locate in centre
        lo_About.ShowDialog()
    End Sub

    Private Sub mnuHelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpContents.Click
        '... Show the help file...
        If PC_Main.g_RunMode = AppFrame.AF_DAL.DA_RunModes.DA_RunMode_Production Then
            ' In production the help file is looked up beside the executable; every other run mode
            ' looks one folder above it.
            Help.ShowHelp(Me, Path.GetDirectoryName(Application.ExecutablePath) & "\Help\PhotoCat.chm")
        Else
            'Hard debugging locally...
            Help.ShowHelp(Me, Path.GetDirectoryName(Application.ExecutablePath) & "\..\Help\PhotoCat.chm")
        End If
    End Sub

    Private Sub mnuHelp_RegDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp_RegDetails.Click
        ' Shown modally and disposed as soon as it closes; it receives the licence, which is
        ' Nothing when validation failed.
        Dim lo_Reg As frmRegistration = New frmRegistration(me_Licence)
        lo_Reg.ShowDialog(Me)
        lo_Reg.Dispose()
        lo_Reg = Nothing
    End Sub

    ''' <summary>
    ''' Flips the menu tick, stores the new state as "yes" or "no" under the Options key, then sends
    ''' an OptionChange message with that value to the catalogue and Search forms if they are open.
    ''' The CustomData and Subjects handlers below follow the same pattern.
    ''' </summary>
    Private Sub mnuOptions_CameraData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions_CameraData.Click
        Dim lo_AppKey As RegistryKey
        Dim ls_ShowCamData As String

        lo_AppKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")
        ' sender is late bound; the handler relies on it being the menu item whose Checked
        ' property it toggles.
        If CBool(sender.Checked) Then
            ls_ShowCamData = "no"
            sender.Checked = False
        Else
            ls_ShowCamData = "yes"
            sender.Checked = True
        End If
        lo_AppKey.SetValue("ShowCameraData", ls_ShowCamData)
        lo_AppKey.Close()
        lo_AppKey = Nothing

        'Pass option to sub-forms: 
        Dim lo_Notify As New AppFrame.AF_Notify(Me, Me)
        lo_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange
        lo_Notify.Params = "<Data Option=""ShowCameraData"" Value=""" & ls_ShowCamData & """ />"
        If Not me_CtgMain Is Nothing Then
            me_CtgMain.Notify(lo_Notify)
        End If
        If Not me_Search Is Nothing Then
            me_Search.Notify(lo_Notify)
        End If
        lo_Notify = Nothing

    End Sub

    Private Sub mnuOptions_CustomData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions_CustomData.Click
        Dim lo_AppKey As RegistryKey
        Dim ls_ShowCustomData As String

        lo_AppKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")
        If CBool(sender.Checked) Then
            ls_ShowCustomData = "no"
            sender.Checked = False
        Else
            ls_ShowCustomData = "yes"
            sender.Checked = True
        End If
        lo_AppKey.SetValue("ShowCustomData", ls_ShowCustomData)
        lo_AppKey.Close()
        lo_AppKey = Nothing

        'Pass option to sub-forms: 
        Dim lo_Notify As New AppFrame.AF_Notify(Me, Me)
        lo_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange
        lo_Notify.Params = "<Data Option=""ShowCustomData"" Value=""" & ls_ShowCustomData & """ />"
        If Not me_CtgMain Is Nothing Then
            me_CtgMain.Notify(lo_Notify)
        End If
        If Not me_Search Is Nothing Then
            me_Search.Notify(lo_Notify)
        End If
        lo_Notify = Nothing
    End Sub

    Private Sub mnuOptions_DiskCatalogue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions_DiskCatalogue.Click
        Dim lo_AppKey As RegistryKey
        Dim ls_ShowDiskCatalogue As String

        lo_AppKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")
        If CBool(sender.Checked) Then
            ls_ShowDiskCatalogue = "no"
            sender.Checked = False
        Else
            ls_ShowDiskCatalogue = "yes"
            sender.Checked = True
        End If
        lo_AppKey.SetValue("ShowDiskCatalogue", ls_ShowDiskCatalogue)
        lo_AppKey.Close()
        lo_AppKey = Nothing

        'Disk Catalogue applies to Search
        If Not me_Search Is Nothing Then
            Dim lo_Notify As New AppFrame.AF_Notify(Me, Me)
            lo_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange
            lo_Notify.Params = "<Data Option=""ShowDiskCatalogue"" Value=""" & ls_ShowDiskCatalogue & """ />"
            me_Search.Notify(lo_Notify)
            lo_Notify = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Stores the help-at-startup choice only; no message is sent, because the load code reads this
    ''' value once at start.
    ''' </summary>
    Private Sub mnuOptions_SHAS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions_SHAS.Click
        Dim lo_AppKey As RegistryKey

        lo_AppKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")
        If CBool(sender.Checked) Then
            lo_AppKey.SetValue("ShowHelpAtStartup", "no")
            sender.Checked = False
        Else
            lo_AppKey.SetValue("ShowHelpAtStartup", "yes")
            sender.Checked = True
        End If
        lo_AppKey.Close()
        lo_AppKey = Nothing
    End Sub

    Private Sub mnuOptions_Subjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions_Subjects.Click
        Dim lo_AppKey As RegistryKey
        Dim ls_UseIS As String

        lo_AppKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")
        If CBool(sender.Checked) Then
            ls_UseIS = "no"
            sender.Checked = False
        Else
            ls_UseIS = "yes"
            sender.Checked = True
        End If
        lo_AppKey.SetValue("UseImageSubjects", ls_UseIS)
        lo_AppKey.Close()
        lo_AppKey = Nothing

        'Pass option to sub-forms: 
        Dim lo_Notify As New AppFrame.AF_Notify(Me, Me)
        lo_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange
        lo_Notify.Params = "<Data Option=""UseImageSubjects"" Value=""" & ls_UseIS & """ />"
        If Not me_CtgMain Is Nothing Then
            me_CtgMain.Notify(lo_Notify)
        End If
        If Not me_Search Is Nothing Then
            me_Search.Notify(lo_Notify)
        End If
        lo_Notify = Nothing
    End Sub

    Private Sub mnuPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPageSetup.Click
        ' Page setup goes to Search only and does nothing while Search is closed.
        If Not (me_Search Is Nothing) Then
            Dim lo_Notify As New AppFrame.AF_Notify(Me, Me)
            lo_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_PageSetup
            lo_Notify.Params = ""
            me_Search.Notify(lo_Notify)
            lo_Notify = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shown modally with this window as its controller and disposed once closed.
    ''' </summary>
    Private Sub mnuView_HelpCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuView_HelpCards.Click
        Dim lo_HC As New frmHelpCards
        lo_HC.Controller = Me
        lo_HC.ShowDialog()
        lo_HC.Dispose()
        lo_HC = Nothing
    End Sub

    ''' <summary>
    ''' Startup order: size and show the window, detect a tight screen, show the splash, check the
    ''' licence, parse the run mode, run the database upgrade, reopen the last child, load the
    ''' option ticks, then optionally show the help cards and tag the title with the run mode.
    ''' </summary>
    Private Sub mdiMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ls_Arg As String
        Dim lo_Args() As String
        Dim lo_Test As Object
        Dim lo_OptionsKey As RegistryKey
        Dim lo_AppKey As RegistryKey

        'Set the initial form size, then check the screen size.
        Me.Size = New Drawing.Size(1024, 768)
        ' Showing and refreshing here makes the window visible at its initial size before the
        ' splash appears over it.
        Me.Show()
        Me.Refresh()

        Dim lo_Dims As Rectangle = Screen.PrimaryScreen.Bounds
        ' Only an exact 1024 width counts: a screen 1280 or 800 wide leaves mb_ScreenIsTight
        ' False.
        If lo_Dims.Width = 1024 Then
            mb_ScreenIsTight = True
            Me.WindowState = FormWindowState.Maximized
        End If

        '... Show the splash screen
        Dim lo_About As New frmSplash
        lo_About.LoadData(me_Licence)
        lo_About.Owner = Me
        lo_About.Location = New System.Drawing.Point(CInt(Me.Left + (Me.Width - lo_About.Width) / 2), CInt(Me.Top + (Me.Height - lo_About.Height) / 2)) 'locate in centre
        ' Modeless, so loading continues while it is shown; it is disposed only after the last
        ' child form has been reopened.
        lo_About.Show()
        lo_About.Refresh()

        '... Warn if we do not have a valid Licence
        Dim ls_Msg As String
        If PC_Main.gb_IsRegistered = False Then
            ls_Msg = "No valid licence file for PhotoCat was found!" & vbCr & vbCr & _
                     "No Image Number > " & CStr(100) & " can be entered."
            MessageBox.Show(ls_Msg, "Invalid Licence", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' Only the RN_VME_Version result revokes registration here; any other result keeps the
            ' flag as it is.
            If PeldeRex.RegNum.VersionIsOK( _
                Application.ProductVersion, PC_Main.gt_ReleaseDate, _
                me_Licence, 2) = PeldeRex.RegNum.RN_VersionMatchErrors.RN_VME_Version Then
                PC_Main.gb_IsRegistered = False
                ls_Msg = "Your licence file does not cover this version of PhotoCat!" & vbCr & vbCr & _
                         "No Image Number > " & CStr(100) & " can be entered."
                MessageBox.Show(ls_Msg, "Invalid Licence", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        '... Is this a commercial licence?
        If me_Licence Is Nothing Then
            PC_Main.gb_IsCommercial = False
        Else
            ' Case-insensitive: "y", "Yes" and "YES" all mark the licence commercial; with no
            ' licence the flag is False.
            Dim ls_IsCommercial As String = me_Licence.TextItem("Commercial").ToUpper
            PC_Main.gb_IsCommercial = (ls_IsCommercial = "Y") Or (ls_IsCommercial = "YES")
        End If

        '... Are we in some sort of TEST mode?
        PC_Main.g_RunMode = AppFrame.AF_DAL.DA_RunModes.DA_RunMode_Production

        ' A "/rN" argument sets the run mode, for example "/r2" sets mode 2 if it lies within
        ' DA_RunMode_Production..DA_RunMode_Develop. Non-numeric or out-of-range values are
        ' ignored, and a later valid switch overrides an earlier one.
        lo_Args = System.Environment.GetCommandLineArgs()
        For Each ls_Arg In lo_Args
            ' A bare "/r" has only two characters and is skipped.
            If ls_Arg.Length > 2 Then
                If ls_Arg.Substring(0, 2) = "/r" Then
                    lo_Test = ls_Arg.Substring(2, ls_Arg.Length - 2)
                    If IsNumeric(lo_Test) Then
                        If (lo_Test >= AppFrame.AF_DAL.DA_RunModes.DA_RunMode_Production) AndAlso _
                            (lo_Test <= AppFrame.AF_DAL.DA_RunModes.DA_RunMode_Develop) Then
                            PC_Main.g_RunMode = CInt(lo_Test)
                        End If
                    End If
                End If
            End If
        Next

        '... Retrieve the application settings from the registry.
        lo_AppKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat")

        '... Reopen the last form that was running, if any
        Dim po_LastForm As Object
        ' GetValue returns Nothing when LastForm was never saved, and then no Case below matches,
        ' so no child is reopened.
        po_LastForm = lo_AppKey.GetValue("LastForm")

        '... Recalculate the LBE Category(ies), in case program has been updated
        p_UpgradeDB()

        ' The names compared are the Name values saved by Notify on FormActivated; a saved name
        ' outside these four opens nothing. Each branch mirrors the toolbar code but always
        ' creates a new form, since no child exists yet.
        Select Case po_LastForm
            Case "frmCtgMain"
                '... Open the (re-)created CatalogueMain dialog
                me_CtgMain = New frmCtgMain
                me_CtgMain.MdiParent = Me
                AddHandler me_CtgMain.Closing, AddressOf p_FormCloser
                me_CtgMain.Controller = Me
                If mb_ScreenIsTight Then me_CtgMain.WindowState = FormWindowState.Maximized
                me_CtgMain.Show()
                me_CtgMain.Focus()
            Case "frmSearch"
                '... Open the Search module
                me_Search = New frmSearch
                me_Search.MdiParent = Me
                AddHandler me_Search.Closing, AddressOf p_FormCloser
                me_Search.Controller = Me
                If mb_ScreenIsTight Then me_Search.WindowState = FormWindowState.Maximized
                me_Search.Show()
                me_Search.Focus()
            Case "frmAdventureLog"
                '... Open the Log Books
                me_PSLog = New frmAdventureLog
                me_PSLog.MdiParent = Me
                AddHandler me_PSLog.Closing, AddressOf p_FormCloser
                me_PSLog.Controller = Me
                If mb_ScreenIsTight Then me_PSLog.WindowState = FormWindowState.Maximized
                me_PSLog.Show()
                me_PSLog.Focus()
            Case "frmPTBox"
                '... Open the Photographer's Toolbox
                me_PTBox = New frmPTBox
                me_PTBox.MdiParent = Me
                AddHandler me_PTBox.Closing, AddressOf p_FormCloser
                me_PTBox.Controller = Me
                If mb_ScreenIsTight Then me_PTBox.WindowState = FormWindowState.Maximized
                me_PTBox.Show()
                me_PTBox.Focus()
        End Select

        lo_AppKey.Close()
        lo_AppKey = Nothing

        'Release the SplashScreen information box
        lo_About.Dispose()
        lo_About = Nothing

        lo_OptionsKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")

        Dim ls_ShowHelp As String
        ' Defaults apply when a value is absent: help at startup starts ticked and the four
        ' display options start unticked; only the exact string "yes" ticks a menu.
        ls_ShowHelp = CStr(lo_OptionsKey.GetValue("ShowHelpAtStartup", "yes"))
        mnuOptions_SHAS.Checked = (ls_ShowHelp = "yes")

        Dim ls_ShowCameraData As String
        ls_ShowCameraData = CStr(lo_OptionsKey.GetValue("ShowCameraData", "no"))
        mnuOptions_CameraData.Checked = (ls_ShowCameraData = "yes")

        Dim ls_ShowCustomData As String
        ls_ShowCustomData = CStr(lo_OptionsKey.GetValue("ShowCustomData", "no"))
        mnuOptions_CustomData.Checked = (ls_ShowCustomData = "yes")

        Dim ls_UseSubjects As String
        ls_UseSubjects = CStr(lo_OptionsKey.GetValue("UseImageSubjects", "no"))
        mnuOptions_Subjects.Checked = (ls_UseSubjects = "yes")

        Dim ls_ShowDiskCatalogue As String
        ls_ShowDiskCatalogue = CStr(lo_OptionsKey.GetValue("ShowDiskCatalogue", "no"))
        mnuOptions_DiskCatalogue.Checked = (ls_ShowDiskCatalogue = "yes")

        'Release resources.
        lo_OptionsKey.Close()
        lo_OptionsKey = Nothing

        'Launch the help screen for new users
        If mnuOptions_SHAS.Checked Then
            ' Runs after the ticks are loaded, so a first start with no stored options shows the
            ' help cards.
            Dim lo_HC As New frmHelpCards
            lo_HC.Controller = Me
            lo_HC.ShowDialog(Me)
            lo_HC.Dispose()
            lo_HC = Nothing
        End If

        ' Production adds no suffix, so the title stays unchanged.
        Select Case PC_Main.g_RunMode
            Case AppFrame.AF_DAL.DA_RunModes.DA_RunMode_Develop
                Me.Text = Me.Text & " (DEVELOPMENT)"
            Case AppFrame.AF_DAL.DA_RunModes.DA_RunMode_Test
                Me.Text = Me.Text & " (TEST)"
            Case AppFrame.AF_DAL.DA_RunModes.DA_RunMode_Training
                Me.Text = Me.Text & " (TRAINING)"
        End Select

    End Sub

    ''' <summary>
    ''' Dispatches on the button's tooltip text, so changing a tooltip string disconnects its
    ''' action. For each child form a click creates and shows it when closed, or brings the existing
    ''' instance forward otherwise.
    ''' </summary>
    Private Sub tbrMain_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbrMain.ButtonClick
        Dim po_Child As Object
        Dim lo_Notify As AppFrame.AF_Notify

        Select Case e.Button.ToolTipText
            Case "Images"
                If me_CtgMain Is Nothing Then
                    me_CtgMain = New frmCtgMain
                    me_CtgMain.MdiParent = Me
                    AddHandler me_CtgMain.Closing, AddressOf p_FormCloser
                    me_CtgMain.Controller = Me
                    If mb_ScreenIsTight Then me_CtgMain.WindowState = FormWindowState.Maximized
                    me_CtgMain.Show()
                    me_CtgMain.Focus()
                Else
                    me_CtgMain.BringToFront()
                    ' DoEvents lets the z-order change be processed before Focus is called.
                    Application.DoEvents()
                    me_CtgMain.Focus()
                End If

            Case "Search"
                If me_Search Is Nothing Then
                    me_Search = New frmSearch
                    me_Search.MdiParent = Me
                    AddHandler me_Search.Closing, AddressOf p_FormCloser
                    me_Search.Controller = Me
                    If mb_ScreenIsTight Then me_Search.WindowState = FormWindowState.Maximized
                    me_Search.Show()
                    me_Search.Focus()
                Else
                    me_Search.BringToFront()
                    Application.DoEvents()
                    me_Search.Focus()
                End If

            Case "Log Books"
                If me_PSLog Is Nothing Then
                    me_PSLog = New frmAdventureLog
                    me_PSLog.MdiParent = Me
                    AddHandler me_PSLog.Closing, AddressOf p_FormCloser
                    me_PSLog.Controller = Me
                    If mb_ScreenIsTight Then me_PSLog.WindowState = FormWindowState.Maximized
                    me_PSLog.Show()
                    me_PSLog.Focus()
                Else
                    me_PSLog.BringToFront()
                    Application.DoEvents()
                    me_PSLog.Focus()
                End If

            Case "Photographer's Toolbox"
                If me_PTBox Is Nothing Then
                    me_PTBox = New frmPTBox
                    me_PTBox.MdiParent = Me
                    AddHandler me_PTBox.Closing, AddressOf p_FormCloser
                    me_PTBox.Controller = Me
                    If mb_ScreenIsTight Then me_PTBox.WindowState = FormWindowState.Maximized
                    me_PTBox.Show()
                    me_PTBox.Focus()
                Else
                    me_PTBox.BringToFront()
                    Application.DoEvents()
                    me_PTBox.Focus()
                End If

            Case "Print Preview"
                lo_Notify = New AppFrame.AF_Notify(Me, Me)
                lo_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_DoCommand
                lo_Notify.Params = "<Data Command=""PrintPreview"" />"
                ' The active child is called late bound and must expose a Notify method; with no
                ' active child the click does nothing.
                po_Child = ActiveMdiChild
                If Not po_Child Is Nothing Then po_Child.Notify(lo_Notify)
                po_Child = Nothing
                lo_Notify = Nothing

        End Select

    End Sub

    ''' <summary>
    ''' One-shot: the first tick disables the timer and clears the status text set by an
    ''' AF_NM_Message.
    ''' </summary>
    Private Sub tmrMessage_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMessage.Tick
        tmrMessage.Enabled = False
        sbrMain.Text = ""
    End Sub

    '********************
    Private Sub p_FormCloser(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' A close already cancelled by another handler is ignored, so the child stays open and
        ' tracked.
        If e.Cancel Then Exit Sub

        mb_FormIsClosing = True

        Dim lo_Closer As Form = CType(sender, Form)
        ' Unhooking first stops this handler from running again for the same form.
        RemoveHandler lo_Closer.Closing, AddressOf p_FormCloser
        lo_Closer = Nothing
        ' The form's Name decides which field is cleared, so it must match one of the four strings
        ' below; any other name leaves all fields untouched.
        ms_ClosingForm = sender.name

        Select Case ms_ClosingForm
            Case "frmCtgMain"
                Try
                    ' Disposal errors are swallowed so that the field is still cleared; after this
                    ' a toolbar click or a message creates a fresh instance.
                    me_CtgMain.Dispose()
                Catch
                End Try
                me_CtgMain = Nothing
            Case "frmSearch"
                Try
                    me_Search.Dispose()
                Catch
                End Try
                me_Search = Nothing
            Case "frmAdventureLog"
                Try
                    me_PSLog.Dispose()
                Catch
                End Try
                me_PSLog = Nothing
            Case "frmPTBox"
                Try
                    me_PTBox.Dispose()
                Catch
                End Try
                me_PTBox = Nothing
        End Select
        ' Resetting both flags lets later FormActivated messages save LastForm normally.
        mb_FormIsClosing = False
        ms_ClosingForm = ""
    End Sub

End Class
