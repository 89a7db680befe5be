' Handles the catalogue form's life cycle and the events of its controls: binding fields, loading
' lookups and option-driven tabs, pulling a frame record from the camera data dialog, and driving
' status messages around thumbnail refreshes. Load must run first, because it binds controls to
' fields through me_DAL, fills the combos and seeds me_ExtraData with a root that the frame
' selection later writes into. Status text travels to the controller as AF_Notify objects whose
' Params is a small XML element with Text and Interval. The mb_DoReload flag is shared between the
' frame selection and the film combo handler so that a chosen film's speed does not override the
' recorded one.
Imports System.Xml
Imports AppFrame

Partial Public Class frmCtgMain
    Inherits AppFrame.AF_TemplateForm

    ''' <summary>
    ''' Copies a frame record chosen in the camera data dialog onto this form: frame attributes into
    ''' me_ExtraData, combo positions for camera, film and speed, lookup values for exposure
    ''' settings, compensation text, and a lens picked by focal length. Nothing changes unless the
    ''' dialog returns OK with non-null FrameData.
    ''' </summary>
    Private Sub btnSelectData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectData.Click
        Dim xmlCM As XmlDocument
        Dim xmlFD As XmlNode
        Dim s_FL, s_FLen, s_FLmin, s_FLMax As String
        Dim n_ID, n_min, n_max As Integer
        Dim n_Idx As Integer
        Dim b_FASRL As Boolean

        ' The dialog is built once and then kept, so later clicks reopen the same instance; it is
        ' closed and disposed only when the form closes.
        If me_CameraData Is Nothing Then
            me_CameraData = New frmCameraData("Software\Conquest\PhotoCat")
            me_CameraData.Controller = Me
        End If
        If me_CameraData.ShowDialog() = DialogResult.OK Then
            xmlCM = me_CameraData.FrameData
            If Not xmlCM Is Nothing Then
                ' The FrameData element sits under the root that Load created in me_ExtraData; it
                ' is added on first use, and its FRollID and FrameNum attributes are overwritten
                ' on each later selection.
                xmlFD = me_ExtraData.ChildNodes(0).SelectSingleNode("FrameData")
                If xmlFD Is Nothing Then
                    xmlFD = me_ExtraData.CreateElement("FrameData")
                    me_ExtraData.ChildNodes(0).AppendChild(xmlFD)
                End If
                AppFrame.AF_Utils.SetXMLAttribute(xmlFD, "FRollID", AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0), "FRollID", True, "", ""))
                AppFrame.AF_Utils.SetXMLAttribute(xmlFD, "FrameNum", AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0), "FrameNum", True, "", ""))
                Dim FrameNumStr As String = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0), "FileName", True, "", "")
                ' Long names are shortened to keep the label readable: a 60-character name becomes
                ' its first 25 characters, "..." and its last 25, which is 53 characters in all.
                If FrameNumStr.Length > 50 Then
                    FrameNumStr = FrameNumStr.Substring(0, 25) & "..." & FrameNumStr.Substring(FrameNumStr.Length - 25, 25)
                End If
                lblFilmInfo.Text = "Frame: " & AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0), "FrameNum", True, "", "") & ", " & FrameNumStr
                dcCameras.ScrollTo("CmrID", AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0), "CmrID", True, "", ""))
                ' mb_DoReload is cleared around the film change so that
                ' dcFilm_SelectedIndexChanged does not move the ASA combo to the film's default
                ' speed or post its message; the saved flag is restored and the recorded speed is
                ' applied next.
                b_FASRL = mb_DoReload
                mb_DoReload = False
                dcFilm.ScrollTo("FilmID", AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0), "FilmID", True, "", ""))
                mb_DoReload = b_FASRL
                dcASA.ScrollTo("FSpeedID", AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0), "FSpeedID", True, "", ""))
                ' Exposure values come from the first child of the record's root, while the frame,
                ' camera and film ids above are read from the root itself.
                Dim s_SS As String = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "SS", False, "", "")
                ' Only the shutter speed also gets a sort sequence, computed from its text and
                ' sent inside the XML record alongside the description.
                Dim s_Sqnc As String = frmGeneralDataMaint.CalcShutterSpeedSequence(s_SS)
                ' Each call passes the recorded value, a label, the insert and list process ids,
                ' the combo to update, two field names and an XML record holding the value; the
                ' same pattern repeats for fStop, meter, program mode and flash sync.
                p_LoadNewLookup(s_SS, "Shutter Speed", PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_Insert, PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_List, dcSSpeed, "SSDsc", "SSDsc", _
                                "<Data><SSDsc>" & s_SS & "</SSDsc><Sqnc>" & s_Sqnc & "</Sqnc></Data>")
                s_SS = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "fS", False, "", "")
                p_LoadNewLookup(s_SS, "fStop", PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_Insert, PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_List, dcfStop, "fSDsc", "fSDsc", _
                                "<Data><fSDsc>" & s_SS & "</fSDsc></Data>")
                s_SS = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "Meter", False, "", "")
                p_LoadNewLookup(s_SS, "Meter Setting", PC_DAL.PC_ProcessIdentifiers.PC_PI_MeterSettings_Insert, PC_DAL.PC_ProcessIdentifiers.PC_PI_MeterSettings_List, dcMeterSettings, "Description", "Description", _
                                "<Data><Description>" & s_SS & "</Description></Data>")
                s_SS = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "Mode", False, "", "")
                p_LoadNewLookup(s_SS, "Program Mode", PC_DAL.PC_ProcessIdentifiers.PC_PI_ProgramModes_Insert, PC_DAL.PC_ProcessIdentifiers.PC_PI_ProgramModes_List, dcPMode, "Description", "Description", _
                                "<Data><Description>" & s_SS & "</Description></Data>")
                s_SS = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "FSync", False, "", "")
                p_LoadNewLookup(s_SS, "Flash Sync", PC_DAL.PC_ProcessIdentifiers.PC_PI_FlashSync_Insert, PC_DAL.PC_ProcessIdentifiers.PC_PI_FlashSync_List, dcFSync, "Description", "Description", _
                                "<Data><Description>" & s_SS & "</Description></Data>")
                txtEComp.Text = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "EC", False, "", "")
                txtFComp.Text = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "FC", False, "", "")
                ' The focal length comes either as a plain number or as a length, a space and a
                ' bracketed range. For "35 (24-70)" the text box gets "35", the label "(24-70)",
                ' and after the first and last characters are dropped the min and max become "24"
                ' and "70".
                s_FL = AppFrame.AF_Utils.GetXMLText(xmlCM.ChildNodes(0).ChildNodes(0), "FLength", False, "", "")
                n_ID = 0
                If s_FL.IndexOf(" ") > -1 Then
                    s_FLen = s_FL.Substring(0, s_FL.IndexOf(" "))
                    txtFLength.Text = s_FLen
                    s_FL = s_FL.Substring(s_FL.IndexOf(" ") + 1, s_FL.Length - (s_FL.IndexOf(" ") + 1))
                    lblFLength.Text = s_FL
                    ' The range part is expected to have one enclosing character on each side and
                    ' a hyphen between its limits.
                    s_FL = s_FL.Substring(1, s_FL.Length - 2)
                    s_FLmin = s_FL.Substring(0, s_FL.IndexOf("-"))
                    s_FLMax = s_FL.Substring(s_FL.IndexOf("-") + 1, s_FL.Length - (s_FL.IndexOf("-") + 1))
                Else
                    ' A plain length clears the range label and is used as min, max and length
                    ' alike, so "50" gives 50, 50 and 50.
                    lblFLength.Text = ""
                    txtFLength.Text = s_FL
                    s_FLen = s_FL
                    s_FLmin = s_FLen
                    s_FLMax = s_FLen
                End If
                ' The first pass looks for a lens whose range equals the recorded range, so a zoom
                ' is matched by its own limits. With no space in the focal length, min and max
                ' equal the length and only a fixed lens matches. An empty focal length matches
                ' no lens.
                For n_Idx = 0 To dcLens.Items.Count - 1
                    n_min = dcLens.ItemData("FocalLengthMin", n_Idx)
                    n_max = dcLens.ItemData("FocalLengthMax", n_Idx)
                    If s_FLen.Length > 0 AndAlso (CInt(s_FLmin) = n_min And CInt(s_FLMax) = n_max) Then
                        n_ID = dcLens.ItemData("LensID", n_Idx)
                        Exit For
                    End If
                Next n_Idx
                ' The fallback pass takes the first lens whose range contains the length, so 35
                ' matches a 28-105 zoom when no lens is exactly 24-70. With several candidates,
                ' the order of dcLens items decides which one wins.
                If n_ID = 0 Then
                    For n_Idx = 0 To dcLens.Items.Count - 1
                        n_min = dcLens.ItemData("FocalLengthMin", n_Idx)
                        n_max = dcLens.ItemData("FocalLengthMax", n_Idx)
                        If s_FLen.Length > 0 AndAlso (CInt(s_FLen) >= n_min And CInt(s_FLen) <= n_max) Then
                            n_ID = dcLens.ItemData("LensID", n_Idx)
                            Exit For
                        End If
                    Next n_Idx
                End If
                ' n_ID stays 0 when neither pass matches, and the lens combo keeps its current
                ' selection.
                If n_ID > 0 Then
                    dcLens.ScrollTo("LensID", n_ID)
                End If
            End If
        End If
    End Sub

    Private Sub btnSetWP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetWP.Click
        ' The thumbnail's current rotation is passed with the path so the wallpaper is turned the
        ' same way as the thumbnail.
        PC_Main.SetWallpaper(txtIPath.Text, diThumbnail.RotationAngle)
    End Sub

    ''' <summary>
    ''' When a film is picked, the ASA combo follows the film's speed, and the user is told when
    ''' that speed differs from the one shown.
    ''' </summary>
    Private Sub dcFilm_SelectedIndexChanged(ByVal sender As DataCombo.DataCombo, ByVal e As System.EventArgs) Handles dcFilm.SelectedIndexChanged
        Dim n_ASA As Integer
        Dim _RqNotify As AppFrame.AF_Notify

        ' The check is skipped while btnSelectData has cleared mb_DoReload, so a recorded film
        ' speed is not replaced.
        If mb_DoReload Then
            n_ASA = dcFilm.ItemData("FSpeedID", -1)
            If n_ASA <> dcASA.ItemData("FSpeedID", -1) Then
                dcASA.ScrollTo("FSpeedID", n_ASA)
                _RqNotify = New AppFrame.AF_Notify(Me, Me)
                _RqNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
                ' A message with an interval of 2 and a beep, unlike the interval-0 messages
                ' posted around thumbnail refreshes.
                _RqNotify.Params = "<Data Interval=""2"" Text=""Film Speed has changed."" Beep=""Y"" />"
                Me.Controller.Notify(_RqNotify)
                _RqNotify = Nothing
            End If
        End If
    End Sub

    Private Sub diThumbnail_RefreshEnded(ByVal sender As DataImage.DataImage, ByVal e As DataImage.DataImage.RefreshEventArgs) Handles diThumbnail.RefreshEnded
        ' An interval-0 message with empty text replaces the "Refreshing image" text posted by
        ' RefreshStarted.
        Dim _Notify As New AppFrame.AF_Notify(Me, Me)

        _Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
        _Notify.Params = "<Data Interval=""0"" Text="""" />"
        Me.Controller.Notify(_Notify)
        _Notify = Nothing
        ' Image details are written only for a refresh that was not cancelled; after a cancel the
        ' earlier values stay in the fields.
        If Not e.Cancel Then
            ' e.Source is the path supplied in RefreshInfo, so the volume shown is the one holding
            ' that path.
            txtIVolume.Text = AppFrame.AF_Utils.GetVolume(e.Source)
            txtWidth.Text = e.Width
            txtHeight.Text = e.Height
            txtXRes.Text = e.XRes
            txtYRes.Text = e.YRes
            ' The size is shown as it is saved, an integer without thousands separators.
            txtSize.Text = e.Size.ToString()
        End If
    End Sub

    Private Sub diThumbnail_RefreshInfo(ByVal sender As DataImage.DataImage, ByVal e As DataImage.DataImage.RefreshEventArgs) Handles diThumbnail.RefreshInfo
        ' The refresh reads the image from whatever path is in txtIPath at that moment.
        e.Source = txtIPath.Text
    End Sub

    Private Sub diThumbnail_RefreshStarted(ByVal sender As DataImage.DataImage, ByVal e As DataImage.DataImage.RefreshEventArgs) Handles diThumbnail.RefreshStarted
        Dim _Msg As String
        Dim _Notify As New AppFrame.AF_Notify(Me, Me)

        _Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
        ' ms_AutoLoadMessage, when set, replaces the default text, which names the image number.
        If ms_AutoLoadMessage = "" Then
            _Msg = "Refreshing image: " & txtINum.Text & " ..."
        Else
            _Msg = ms_AutoLoadMessage
        End If
        ' The message is built into the Text attribute of the Params element, giving an interval
        ' of 0.
        _Notify.Params = "<Data Interval=""0"" Text=""" & _Msg & """ />"
        Me.Controller.Notify(_Notify)
        _Notify = Nothing
    End Sub

    Private Sub frmCtgMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        '---------------------
        ' Form closing
        '---------------------
        me_tpCameraData = Nothing
        ' Drops the form's references to tab pages and XML holders, and detaches the data layer
        ' before releasing it.
        me_tpCustomData = Nothing
        me_tpSubjects = Nothing
        me_ExtraData = Nothing
        me_CustomDatasets = Nothing
        me_DAL.Detach()
        me_DAL = Nothing
        ' The camera data dialog exists only if btnSelectData was clicked at least once, so it is
        ' closed and disposed only then.
        If Not (me_CameraData Is Nothing) Then
            me_CameraData.Close()
            me_CameraData.Dispose()
            me_CameraData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs on both focus and activation. The same notify object is sent twice: first to announce
    ''' activation, then to ask for the current log book entry, which comes back in pObject.
    ''' </summary>
    Private Sub frmCtgMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus, Me.Activated
        Dim _RqNotify As AppFrame.AF_Notify

        '---------------------
        ' Set the status line
        '---------------------
        _RqNotify = New AppFrame.AF_Notify(Me, Me)
        _RqNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_FormActivated
        Me.Controller.Notify(_RqNotify)
        _RqNotify.Message = PC_Main.PC_NotifyMessages.PC_NM_LBE_Current
        _RqNotify.Params = ""
        Me.Controller.Notify(_RqNotify)
        me_xmlLBE = DirectCast(_RqNotify.pObject, Xml.XmlDocument)
        ' The log book button is enabled only for a record that is not new while a current log
        ' book entry exists.
        btnLogBook.Enabled = Not mb_IsNew And Not me_xmlLBE Is Nothing
        _RqNotify = Nothing
    End Sub

    ''' <summary>
    ''' Binds each control to its data field, fills the lookup combos and trees, sets default
    ''' values, and removes or adds tab pages according to registry options and commercial mode.
    ''' </summary>
    Private Sub frmCtgMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim _Data As String
        Dim key As Microsoft.Win32.RegistryKey
        Dim _OptionValue As String
        Dim O_Node As Xml.XmlNode
        Dim O_XMLDoc As Xml.XmlDocument
        Dim n_TreeID As Integer
        Dim _RqNotify As AppFrame.AF_Notify

        '-------------------------------
        ' Set up some data value things
        '-------------------------------
        With me_DAL
            '-----------------
            ' Image tab page
            '-----------------
            .SetFieldParams(txtINum, "ImageNum", "", "", "")
            .SetFieldParams(txtTitle, "Title", "", "", "")
            ' The date and time fields are bound with "dd MMM yyyy" and "HH:mm" formats, the same
            ' formats used for the defaults set below.
            .SetFieldParams(txtDate, "ImageDate", "", "dd MMM yyyy", "")
            .SetFieldParams(txtTime, "ImageTime", "", "HH:mm", "")
            .SetFieldParams(chkDIE, "DateIsEstimate", "", "", "")
            .SetFieldParams(chkTIE, "TimeIsEstimate", "", "", "")
            .SetFieldParams(txtRating, "Rating", "", "", "")
            .SetFieldParams(txtNotes, "Notes", "", "", "")
            .SetFieldParams(txtIPath, "ImagePath", "", "", "")
            .SetFieldParams(txtIVolume, "ImageVolume", "", "", "")
            .SetFieldParams(dcCameras, "CmrID", "", "", "")
            .SetFieldParams(dcFilm, "FilmID", "", "", "")
            .SetFieldParams(dcfStop, "fSID", "", "", "")
            .SetFieldParams(dcLens, "LensID", "", "", "")
            .SetFieldParams(dcSSpeed, "SSID", "", "", "")
            .SetFieldParams(dcStrobes, "StrobeID", "", "", "")
            .SetFieldParams(txtFLength, "FLength", "", "", "")
            .SetFieldParams(dcCreators, "CreatorID", "", "", "")
            .SetFieldParams(dtLocations, "LcnID", "", "", "")
            .SetFieldParams(dwKeywords, "Keywords", "", "", "")
            .SetFieldParams(diThumbnail, "Thumbnail", "", "", "")
            .SetFieldParams(txtEComp, "EComp", "", "", "")
            .SetFieldParams(txtFComp, "FComp", "", "", "")
            .SetFieldParams(dcMeterSettings, "MeterID", "", "", "")
            .SetFieldParams(dcPMode, "PModeID", "", "", "")
            .SetFieldParams(dcFSync, "FSyncID", "", "", "")
            .SetFieldParams(dcASA, "FSpeedID", "", "", "")
            .SetFieldParams(txtWidth, "Width", "", "", "")
            .SetFieldParams(txtHeight, "Height", "", "", "")
            .SetFieldParams(txtXRes, "XRes", "", "", "")
            .SetFieldParams(txtYRes, "YRes", "", "", "")
            .SetFieldParams(txtSize, "ImageSize", "", "", "")
            '------------------------------------------------------
            ' Set up all the first table lookups from ProcessCodes
            '------------------------------------------------------
            .ClearForm(Me.Controls)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_List, Nothing)
            dcCameras.LoadFromXML(_Data, "MfrDsc,~ ,CmrTypeDsc,~ ,SerialNo", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_List, Nothing)
            dcFilm.LoadFromXML(_Data, "MfrDsc,~ ,FilmDsc", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_List, Nothing)
            dcfStop.LoadFromXML(_Data, "fSDsc", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Lens_List, Nothing)
            dcLens.LoadFromXML(_Data, "MfrDsc,~ ,FocalLength,~mm  f,fSMin,~-,fSMax,~ ,SerialNo", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_List, Nothing)
            dcSSpeed.LoadFromXML(_Data, "SSDsc", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Strobes_List, Nothing)
            dcStrobes.LoadFromXML(_Data, "MfrDsc,~ ,StrobeTypeDsc,~ ,SerialNo", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_List, Nothing)
            dcCreators.LoadFromXML(_Data, "Name", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_MeterSettings_List, Nothing)
            dcMeterSettings.LoadFromXML(_Data, "Description", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ProgramModes_List, Nothing)
            dcPMode.LoadFromXML(_Data, "Description", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FlashSync_List, Nothing)
            dcFSync.LoadFromXML(_Data, "Description", False)
            _Data = .DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_List, Nothing)
            dcASA.LoadFromXML(_Data, "Description", False)
            dtLocations.Size = New System.Drawing.Size(tpLocations.ClientRectangle.Width, tpLocations.ClientRectangle.Height)
            dtLocations.LoadData("PC_", "Locations", .DBParams)
            dtLocations.SubTreeName = "Region"
            dtLocations.NodeName = "Location"
            ' Locations is tree 1 and Subjects tree 2; the commercial loop below adds only trees
            ' with larger ids, so these two are never added twice.
            tpLocations.Tag = "<TAG TreeID=""" & 1 & """ />"
        End With
        '----------------------------
        ' Set the default form size.
        '----------------------------
        _RqNotify = New AppFrame.AF_Notify(Me, Me)
        _RqNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_GetWindowSize
        Me.Controller.Notify(_RqNotify)
        ' The controller answers the size request in pObject, which is cast to a Size.
        Me.Size = CType(_RqNotify.pObject, System.Drawing.Size)
        dwKeywords.DBParams = me_DAL.DBParams
        ' New records start with rating 50, focal length 0, today's date and 12:00, with both date
        ' and time marked as estimates.
        txtRating.Text = "50"
        txtFLength.Text = "0"
        txtDate.Text = Now.ToString("dd MMM yyyy")
        txtTime.Text = "12:00"
        chkDIE.Checked = True
        chkTIE.Checked = True
        hpMain.HelpNamespace = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Help\" & "PhotoCat.chm"
        '------------------------------------------------------
        ' Prepare the data holder for the CameraData form
        '------------------------------------------------------
        me_ExtraData.LoadXml("<Data />")
        '---------------------------------------------------
        ' Get the rest and load up the data to the controls
        '---------------------------------------------------
        txtINum.Text = ""
        '--------------------------------------------------------------------
        ' In non-commercial mode, hide the select data button.
        '--------------------------------------------------------------------
        btnSelectData.Visible = PC_Main.gb_IsCommercial
        '--------------------------------------------------------
        ' Check whether the Custom Data sheet is to be displayed
        '--------------------------------------------------------
        me_tpCameraData = tpCameraDetails
        me_tpCustomData = tpCustomData
        me_tpSubjects = tpSubjects
        tpSubjects.Tag = "<TAG TreeID=""" & 2 & """ />"
        ' CreateSubKey opens the options key under HKEY_LOCAL_MACHINE, creating it if absent; each
        ' option missing from the key defaults to "no", so those tabs are removed.
        key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")
        _OptionValue = key.GetValue("ShowCameraData", "no")
        If _OptionValue = "no" Then tcMain.TabPages.Remove(me_tpCameraData)
        _OptionValue = key.GetValue("ShowCustomData", "no")
        If _OptionValue = "no" Then
            tcMain.TabPages.Remove(me_tpCustomData)
        Else
            _Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSets_List, Nothing)
            me_CustomDatasets.LoadXml(_Data)
            ' The dataset list's root gets DSType 1 before the custom fields are built from it.
            AppFrame.AF_Utils.SetXMLAttribute(me_CustomDatasets.ChildNodes(0), "DSType", 1)
            PC_Main.CustomData_LoadFields(me_CustomDatasets, dpCustomData, me_DAL, True)
            p_CustomDataButtons_Set()
        End If
        _OptionValue = key.GetValue("UseImageSubjects", "no")
        If _OptionValue = "yes" Then
            mvdtSubjects.LoadTree("PC_", "Subjects", me_DAL.DBParams, "Category", "Subject", "ID", "Label")
            mb_SubjectsLoaded = True
        Else
            tcTrees.TabPages.Remove(me_tpSubjects)
        End If
        btnReleaseDetails.Visible = PC_Main.gb_IsCommercial
        If PC_Main.gb_IsCommercial Then
            _Data = DataTree.DataTree.ListTrees("PC_", "I", me_DAL.DBParams)
            O_XMLDoc = New System.Xml.XmlDocument
            O_XMLDoc.LoadXml(_Data)
            For Each O_Node In O_XMLDoc.ChildNodes(0).ChildNodes
                n_TreeID = CInt(AppFrame.AF_Utils.GetXMLText(O_Node, "TreeID", False, "", ""))
                ' Trees 1 and 2 are the fixed Locations and Subjects trees; every other tree in
                ' category "I" gets its own page through p_AddMVCD.
                If n_TreeID > 2 Then
                    p_AddMVCD(O_Node, False)
                End If
            Next O_Node
        End If
        ' With every main tab removed by the options, the banner image takes the tab control's
        ' place.
        pbImageBanner.Visible = (tcMain.TabPages.Count = 0)
        tcMain.Visible = (tcMain.TabPages.Count > 0)
        ' Mono leaves the page that takes the place of a removed selected page hidden.
        If tcMain.Visible Then tcMain.SelectedTab.Show()
        ' The key is closed only after the last option is read.
        key.Close()
        key = Nothing
    End Sub

    ''' <summary>
    ''' Creates a new tree in category "I" and adds a page for it. The request carries TreeID -1,
    ''' and SaveTree returns a document whose TreeID is still -1 when no tree was created, in which
    ''' case nothing is added. The True passed here differs from the False used for trees loaded in
    ''' Load.
    ''' </summary>
    Private Sub mnu_MVCD_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_MVCD_Add.Click
        Dim O_XML As Xml.XmlDocument
        Dim n_TreeID As Integer

        O_XML = New Xml.XmlDocument
        O_XML.LoadXml("<Data />")
        AF_Utils.SetXMLAttribute(O_XML.ChildNodes(0), "Prefix", "PC_")
        AF_Utils.SetXMLAttribute(O_XML.ChildNodes(0), "TreeID", "-1")
        AF_Utils.SetXMLAttribute(O_XML.ChildNodes(0), "Name", "")
        AF_Utils.SetXMLAttribute(O_XML.ChildNodes(0), "SubTreeName", "")
        AF_Utils.SetXMLAttribute(O_XML.ChildNodes(0), "NodeName", "")
        AF_Utils.SetXMLAttribute(O_XML.ChildNodes(0), "Category", "I")
        O_XML = DataTree.DataTree.SaveTree(O_XML, me_DAL.DBParams, Nothing)
        n_TreeID = CInt(AF_Utils.GetXMLText(O_XML.ChildNodes(0), "TreeID", True, "", ""))
        If n_TreeID <> -1 Then
            p_AddMVCD(O_XML.ChildNodes(0), True)
        End If
    End Sub

End Class
