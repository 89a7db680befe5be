' Handles the button clicks of the catalogue form, mostly by showing a modal picker or input box,
' confirming with the user, sending an XML payload through me_DAL.DataWrite, and then updating the
' cached XML, the on-screen panels and other listeners through Controller.Notify. The handlers
' share form state: mi_ImageNum is the current image, mi_PFInUse the last portfolio chosen,
' mb_NeedPortfolioListGen gates reloading the cached portfolio list, and mb_DoingAutoLoad with
' mb_AbortAutoLoad lets one button both start and stop an auto load. Navigation buttons all go
' through p_LoadFormData with a step of -1, 0 or 1. The maintenance buttons all hand their combo,
' data type, ID field, list process and display layout to p_MaintainData_A.
Option Explicit On 

Imports System.Windows.Forms
Imports System.Xml
Imports System.IO
Imports AppFrame
Imports DataTree
Imports LogiBox
Imports System.DirectoryServices
Imports Microsoft.Win32

Partial Public Class frmCtgMain
	Inherits AF_TemplateForm

#Region " Properties "

#End Region

#Region " Controls "

    ''' <summary>
    ''' Lets the user pick a portfolio, remembers it as the one in use, and adds the current image
    ''' to it. A successful pick also reveals btnAddToPF1 so later images can be added without
    ''' reopening the list.
    ''' </summary>
    Private Sub btnAddToPF0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToPF0.Click

        Dim lfrm_DataList As New frmDataList

        'First, load the portfolio list
        If mb_NeedPortfolioListGen Then

            ' The portfolio list is fetched once and cached in me_PortfolioList; the flag is
            ' cleared afterwards, so later clicks reuse the same document until something sets the
            ' flag again.
            If me_PortfolioList Is Nothing Then me_PortfolioList = New XmlDocument
            me_PortfolioList.LoadXml(me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolios_List, ""))
            ' The attribute goes on the root element of the cached document, so it stays in place
            ' for every later opening of the list.
            AF_Utils.SetXMLAttribute(me_PortfolioList.ChildNodes(0), "DSType", CStr(3)) '3 is used for selecting one portfolio.
            mb_NeedPortfolioListGen = False

        End If

        'Set the data for the form.
        lfrm_DataList.LoadData(me_PortfolioList, False)
        ' The dialog is owned by this form; any result other than OK leaves mi_PFInUse, lblPF and
        ' btnAddToPF1 as they were.
        If lfrm_DataList.ShowDialog(Me) = DialogResult.OK Then
            Dim lo_Data As Object = lfrm_DataList.SelectedData
            Dim lo_Doc As New XmlDocument
            Try
                lo_Doc.LoadXml(CStr(lo_Data))
                ' SelectedData is XML whose root's first child holds the chosen row, with PFID and
                ' PFDsc as its fields. mi_PFInUse is set before the quick-add button is shown, so
                ' that button always has an id to work with. Any exception raised here is caught,
                ' and the click then ends without a message.
                mi_PFInUse = CInt(AF_Utils.GetXMLText(lo_Doc.ChildNodes(0).ChildNodes(0), "PFID", False))
                lblPF.Text = AF_Utils.GetXMLText(lo_Doc.ChildNodes(0).ChildNodes(0), "PFDsc", False)
                btnAddToPF1.Visible = True
                p_AddToPF(mi_ImageNum, mi_PFInUse)
            Catch
            End Try
        End If

        ' The list form is disposed on every path, whether or not a portfolio was chosen.
        lfrm_DataList.Dispose()
        lfrm_DataList = Nothing

    End Sub

    ''' <summary>
    ''' Adds the current image to the portfolio last chosen through btnAddToPF0, with no picker
    ''' shown.
    ''' </summary>
    Private Sub btnAddToPF1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToPF1.Click

        p_AddToPF(mi_ImageNum, mi_PFInUse)

    End Sub

    Private Sub btnAutoLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoLoad.Click

        ' A click during a running auto load raises mb_AbortAutoLoad and returns, instead of
        ' starting a second load.
        If mb_DoingAutoLoad Then

            '---Already loading, so abort it.
            Dim lo_Notification As New AF_Notify(Me, Me)
            lo_Notification.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
            ' The notification's Params is an XML element whose Interval, Beep and Text attributes
            ' describe the message to show.
            lo_Notification.Params = "<Data Interval=""2"" Beep=""Y"" Text=""Auto Load aborted!"" />"
            Controller.Notify(lo_Notification)
            lo_Notification = Nothing
            mb_AbortAutoLoad = True
            Exit Sub

        End If

        ' Any earlier error marker on the tree tabs is cleared first, so a stale "No Location"
        ' warning disappears once a location is picked. A value of -1 from dtLocations is treated
        ' as no selection.
        epMain.SetError(tcTrees, "")
        If dtLocations.ValueGet() = -1 Then

            epMain.SetError(tcTrees, "No Location selected")
            Dim lo_Notification As New AF_Notify(Me, Me)
            lo_Notification.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
            lo_Notification.Params = "<Data Interval=""2"" Beep=""Y"" Text=""Select A Location!"" />"
            Controller.Notify(lo_Notification)
            lo_Notification = Nothing
            Exit Sub

        End If

        p_DoAutoLoad()

    End Sub

    ''' <summary>
    ''' Renames a custom data set in four steps: pick the set, enter a new label, confirm, then save
    ''' it under its existing CDSID. The same save process creates new sets when it is sent a CDSID
    ''' of -1.
    ''' </summary>
    Private Sub btnCustomData_Change_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCustomData_Change.Click

        Dim lfrm_DataList As New frmDataList
        Dim lsResponse As String

        lfrm_DataList.LoadData(me_CustomDatasets, False)
        If lfrm_DataList.ShowDialog() = DialogResult.OK Then

            Dim lfrm_Label As New AF_InputBox("Enter new data set label:")
            lfrm_Label.ShowDialog(Me)
            If lfrm_Label.DialogResult <> DialogResult.Cancel Then

                Dim lo_Doc As New XmlDocument
                Dim lsChangeSQL As String
                Dim lsMsg As String
                Dim lo_Element As XmlElement
                Dim lsCDSID As String

                ' The selected row is read from the first child of the root of SelectedData; both
                ' its CDSID and its current Label are needed for the confirmation text and the
                ' save payload.
                lo_Doc.LoadXml(lfrm_DataList.SelectedData)
                lsCDSID = AF_Utils.GetXMLText(lo_Doc.ChildNodes(0).ChildNodes(0), "CDSID", False)
                Dim lsLabel As String = AF_Utils.GetXMLText(lo_Doc.ChildNodes(0).ChildNodes(0), "Label", False)

                lsMsg = "You have selected to change the label for the custom data of:" & vbCr & vbCr & lsLabel & vbCr & vbCr & _
                        "to" & vbCr & vbCr & lfrm_Label.InputText & vbCr & vbCr & _
                        "Are you sure you wish to continue?"
                If MessageBox.Show(lsMsg, "Change Custom Data Label", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                    'Update the database
                    lsChangeSQL = "<Data CDSID=" & Chr(34) & lsCDSID & Chr(34) & " Label=" & Chr(34) & System.Security.SecurityElement.Escape(lfrm_Label.InputText) & Chr(34) & " CDSTypeID=" & Chr(34) & CStr(1) & Chr(34) & " />"
                    me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSet_Save, lsChangeSQL, lsResponse)

                    'Redraw the datset in the side list.
                    lo_Element = CType(me_CustomDatasets.ChildNodes(0).SelectSingleNode("//Label[../CDSID='" & lsCDSID & "']"), XmlElement)
                    lo_Element.InnerText = lfrm_Label.InputText
                    dpCustomData.ChangeLabel(lsCDSID, lfrm_Label.InputText)
                    lo_Element = Nothing

                End If
                lo_Doc = Nothing

            End If
            lfrm_Label.Close()
            lfrm_Label.Dispose()
            lfrm_Label = Nothing

        End If

        ' Both dialogs are closed and disposed whatever the user chose; the label box is released
        ' only if it was created.
        lfrm_DataList.Close()
        lfrm_DataList.Dispose()
        lfrm_DataList = Nothing

    End Sub

    ''' <summary>
    ''' Creates a new custom data set. An empty label or a cancelled input box does nothing.
    ''' Otherwise the set is saved with CDSID -1, the id assigned by the data layer is read back,
    ''' and that id is used for the cache, the panel and the notification.
    ''' </summary>
    Private Sub btnCustomData_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCustomData_New.Click

        Dim lfrm_New As New AF_InputBox("Enter new data set label:")
        Dim lsResponse As String
        lfrm_New.ShowDialog()
        If lfrm_New.DialogResult <> DialogResult.Cancel Then

            If lfrm_New.InputText.Length > 0 Then

                Dim lsNewCDSID As String
                Dim lo_Element As XmlElement
                Dim lo_Response As XmlDocument
                Dim lsSQLSafe As String

                'Insert into the database.
                lsSQLSafe = "<Data CDSID=" & Chr(34) & "-1" & Chr(34) & " Label=" & Chr(34) & System.Security.SecurityElement.Escape(lfrm_New.InputText) & Chr(34) & " CDSTypeID=" & Chr(34) & CStr(1) & Chr(34) & " />"
                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSet_Save, lsSQLSafe, lsResponse)

                'Extract the new ID.
                lo_Response = New XmlDocument
                ' The response is XML; the root's first child carries NewCDSID, and it is the only
                ' id used for the new entry everywhere below.
                lo_Response.LoadXml(lsResponse)
                ' The cached entry is built as a Data element with CDSID and Label children, the
                ' same shape that the rename and remove XPath queries look for.
                lo_Element = me_CustomDatasets.CreateElement("Data")
                lsNewCDSID = AF_Utils.GetXMLText(lo_Response.ChildNodes(0).ChildNodes(0), "NewCDSID", False)

                Dim lo_DSID As XmlElement = me_CustomDatasets.CreateElement("CDSID")
                lo_DSID.InnerText = lsNewCDSID
                lo_Element.AppendChild(lo_DSID)

                lo_DSID = me_CustomDatasets.CreateElement("Label")
                lo_DSID.InnerText = lfrm_New.InputText
                lo_Element.AppendChild(lo_DSID)

                me_CustomDatasets.ChildNodes(0).AppendChild(lo_Element)
                ' The panel field is keyed by the new CDSID, which is how btnCustomData_Change and
                ' btnCustomData_Remove later find it.
                dpCustomData.AddField(DataPanel.DataPanel.DP_FieldTypes.DP_FT_DataCombo, lsNewCDSID, lfrm_New.InputText, True)
                p_CustomDataButtons_Set()

                '---Send out a notification.
                Dim lo_Notification As New AF_Notify(Me, Me)
                lo_Notification.Message = PC_Main.PC_NotifyMessages.PC_NM_CustomData_NewField

                ' lo_Response is reused to build the payload. For example, id 7 with label Trip
                ' gives <Data CDSID="7" Label="Trip" />.
                lo_Response.LoadXml("<Data />")
                AF_Utils.SetXMLAttribute(lo_Response.ChildNodes(0), "CDSID", lsNewCDSID)
                AF_Utils.SetXMLAttribute(lo_Response.ChildNodes(0), "Label", lfrm_New.InputText)
                lo_Notification.Params = lo_Response.OuterXml
                Controller.Notify(lo_Notification)
                lo_Notification = Nothing

                lo_DSID = Nothing
                lo_Element = Nothing
                lo_Response = Nothing

            End If

        End If

        lfrm_New.Close()
        lfrm_New.Dispose()
        lfrm_New = Nothing

    End Sub

    ''' <summary>
    ''' Removes a custom data set after confirmation. The selected row's XML is sent unchanged as
    ''' the remove payload, and only after that write does the code delete the set from the cache
    ''' and the panel and send a notification.
    ''' </summary>
    Private Sub btnCustomData_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCustomData_Remove.Click

        Dim lfrm_DataList As New frmDataList
        Dim lsResponse As String

        lfrm_DataList.LoadData(me_CustomDatasets, False)
        If lfrm_DataList.ShowDialog() = DialogResult.OK Then

            Dim lo_DataDoc As New XmlDocument
            Dim lsMsg As String
            Dim lo_Element As XmlElement

            lo_DataDoc.LoadXml(lfrm_DataList.SelectedData)
            Dim lsLabel As String = AF_Utils.GetXMLText(lo_DataDoc.ChildNodes(0).ChildNodes(0), "Label", False)

            'Verify the delete.
            lsMsg = "You have selected to remove the custom data for:" & vbCr & vbCr & lsLabel & vbCr & vbCr & _
                    "All information for this data set will be removed." & vbCr & vbCr & _
                    "Are you sure you wish to continue?"
            If MessageBox.Show(lsMsg, "Remove Custom Data", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                'Remove it from the DB and then the UI.
                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSet_Remove, lo_DataDoc.OuterXml, lsResponse)
                Dim lsCDSID As String = AF_Utils.GetXMLText(lo_DataDoc.ChildNodes(0).ChildNodes(0), "CDSID", False)
                ' The XPath is relative to the root: it selects the direct Data child whose CDSID
                ' matches, which is the shape created in btnCustomData_New.
                lo_Element = CType(me_CustomDatasets.ChildNodes(0).SelectSingleNode("Data[CDSID='" & lsCDSID & "']"), XmlElement)
                me_CustomDatasets.ChildNodes(0).RemoveChild(lo_Element)
                lo_Element = Nothing
                dpCustomData.RemoveField(lsCDSID)
                p_CustomDataButtons_Set()

                '---Send out a notification.
                Dim lo_Notification As New AF_Notify(Me, Me)
                lo_Notification.Message = PC_Main.PC_NotifyMessages.PC_NM_CustomData_RemoveField

                ' lo_DataDoc is reused for the notification payload. Label is taken from before
                ' the delete, because the cached entry no longer exists at this point.
                lo_DataDoc.LoadXml("<Data />")
                AF_Utils.SetXMLAttribute(lo_DataDoc.ChildNodes(0), "CDSID", lsCDSID)
                AF_Utils.SetXMLAttribute(lo_DataDoc.ChildNodes(0), "Label", lsLabel)
                lo_Notification.Params = lo_DataDoc.OuterXml
                Controller.Notify(lo_Notification)
                lo_Notification = Nothing

                lo_DataDoc = Nothing

            End If

        End If

        lfrm_DataList.Close()
        lfrm_DataList.Dispose()
        lfrm_DataList = Nothing

    End Sub

    ''' <summary>
    ''' Export is delegated to PC_Main.ExportImage for the number shown in txtINum, starting with an
    ''' empty path and an unset source. A non-empty lsMsg afterwards is treated as failure and shown
    ''' together with lsError.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click

        Dim lo_DAL As PC_DAL = me_DAL
        Dim lsError As String
        Dim lsMsg As String
        Dim lsTitle As String
        Dim lsImageNum As String
        Dim lsPath As String = ""
        Dim lo_ExportSource As frmExportOptions.ExportSourceOptions = frmExportOptions.ExportSourceOptions.ES_NotSet

        lsImageNum = txtINum.Text
        PC_Main.ExportImage(lsImageNum, lo_DAL, lsPath, lo_ExportSource, lsError, lsMsg, Me)
        If lsMsg.Length > 0 Then
            lsTitle = "The export failed!" & vbCr & vbCr & lsMsg & vbCr & vbCr & lsError
            MessageBox.Show(Me, lsTitle, "Image Export", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick an image file and loads it into the thumbnail control. The folder of the
    ''' last pick is kept in the registry, so the dialog reopens there; on first use it starts in
    ''' the program's folder.
    ''' </summary>
    Private Sub btnFindImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindImage.Click

        Dim lo_DS As DataImage.DataImage.DI_ScreenSizes

        ofdMain.CheckFileExists = True
        ofdMain.CheckPathExists = True
        ofdMain.Filter = "Graphics Files|*.bmp;*.gif;*.jpg;*.jpeg;*.exif;*.png;*.tif"

        ' CreateSubKey opens the key, or creates it if absent, with write access, which the later
        ' SetValue needs. The key is closed on every path below.
        Dim lo_Reg As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat")
        Dim lsLastImagePath As String = CStr(lo_Reg.GetValue("LastImageFolder", ""))

        If lsLastImagePath.Length = 0 Then
            ofdMain.InitialDirectory = Path.GetDirectoryName(Application.ExecutablePath)
        Else
            ofdMain.InitialDirectory = lsLastImagePath
        End If

        If ofdMain.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            lo_DS = diThumbnail.SelectImageSize()
            ' A zero size from SelectImageSize is treated as a cancel. The folder is stored before
            ' RefreshImage runs, so it is remembered even if loading the image fails.
            If lo_DS <> 0 Then
                lo_Reg.SetValue("LastImageFolder", Path.GetDirectoryName(ofdMain.FileName))
                '---Beef up the DataImage control.
                If diThumbnail.RefreshImage(ofdMain.FileName, lo_DS, True) Then
                    ' The path and volume boxes are filled only when RefreshImage reports success,
                    ' so they never show a file the thumbnail could not load.
                    txtIPath.Text = ofdMain.FileName
                    txtIVolume.Text = AF_Utils.GetVolume(ofdMain.FileName)
                End If
            End If
        End If
        lo_Reg.Close()
        lo_Reg = Nothing

        txtIPath.Focus()

    End Sub

    ''' <summary>
    ''' Asks the controller for the current log book entry by notification. A responder returns it
    ''' as an XmlDocument in pObject, and Nothing there means there is no current entry, so the
    ''' click does nothing.
    ''' </summary>
    Private Sub btnLogBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogBook.Click

        Dim lo_Notification As New AF_Notify(Me, Me)
        lo_Notification.Message = PC_Main.PC_NotifyMessages.PC_NM_LBE_Current
        lo_Notification.Params = ""
        Controller.Notify(lo_Notification)

        If lo_Notification.pObject IsNot Nothing Then

            Dim lo_Response As XmlDocument
            Dim lsQuestion As String
            Dim lsEntryNum As String, lsLBID As String, lsLBName As String, lsWhen As String, lsNotes As String
            Dim lsResponse As String

            ' pObject is cleared straight away because the same notification object is reused
            ' below to announce the added image.
            lo_Response = CType(lo_Notification.pObject, XmlDocument)
            lo_Notification.pObject = Nothing

            lsLBName = AF_Utils.GetXMLText(lo_Response.ChildNodes(0), "LBName", True)
            lsWhen = AF_Utils.GetXMLText(lo_Response.ChildNodes(0), "When", True)
            lsNotes = AF_Utils.GetXMLText(lo_Response.ChildNodes(0), "Notes", True)
            ' Long notes are shortened for the prompt. For example, 250 characters become the
            ' first 100 followed by " ...".
            If lsNotes.Length > 100 Then lsNotes = lsNotes.Substring(0, Math.Min(100, lsNotes.Length)) & " ..."

            lsQuestion = "Do you wish to add image '" & CStr(mi_ImageNum) & "' to the log book entry:" & vbCr & vbCr & lsLBName & vbCr & vbCr & lsWhen & vbCr & vbCr & lsNotes
            If MessageBox.Show(lsQuestion, "Attach To Logbook", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                lsLBID = AF_Utils.GetXMLText(lo_Response.ChildNodes(0), "LBID", True)
                lsEntryNum = AF_Utils.GetXMLText(lo_Response.ChildNodes(0), "EntryNum", True)

                Dim lsSQLSafe As String
                ' The same attribute string is both the save payload and the Params of the
                ' follow-up notification, so listeners see exactly what was written.
                lsSQLSafe = "<Data LBID=" & Chr(34) & lsLBID & Chr(34) & " EntryNum=" & Chr(34) & lsEntryNum & Chr(34) & " ImageNum=" & Chr(34) & CStr(mi_ImageNum) & Chr(34) & " />"

                Try

                    'Insert into the database.
                    me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LBE_Image_Save, lsSQLSafe, lsResponse)

                    lo_Notification.Message = PC_Main.PC_NotifyMessages.PC_NM_LBE_AddingImage
                    lo_Notification.Params = lsSQLSafe
                    Controller.Notify(lo_Notification)
                    lo_Notification = Nothing

                Catch ex As Exception
                    ' A failed write is reported in a message box, and no notification is sent in
                    ' that case.
                    MessageBox.Show(ex.Message, "Attach To Logbook", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

        End If

        lo_Notification = Nothing

    End Sub

    Private Sub btnMaintASA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintASA.Click

        ' The last argument is a comma-separated layout of field names mixed with entries that
        ' start with ~, as the lens and camera layouts below show in longer form.
        p_MaintainData_A(dcASA, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_FilmSpeeds, "FSpeedID", PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_List, "Description")

    End Sub

    Private Sub btnMaintCameras_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintCameras.Click

        p_MaintainData_A(dcCameras, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_Cameras, "CmrID", PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_List, "MfrDsc,~ ,CmrTypeDsc,~ ,SerialNo")

    End Sub

    Private Sub btnMaintCreator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintCreator.Click

        p_MaintainData_A(dcCreators, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_ImageCreators, "CreatorID", PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_List, "Name")

    End Sub

    Private Sub btnMaintFilm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintFilm.Click

        ' mb_DoReload is False only while film maintenance runs and is set back to True once
        ' p_MaintainData_A returns.
        mb_DoReload = False
        p_MaintainData_A(dcFilm, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_Film, "FilmID", PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_List, "MfrDsc,~ ,FilmDsc")
        mb_DoReload = True

    End Sub

    Private Sub btnMaintfStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintfStop.Click

        p_MaintainData_A(dcfStop, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_fStops, "fSID", PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_List, "fSDsc")

    End Sub

    Private Sub btnMaintFSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintFSync.Click

        p_MaintainData_A(dcFSync, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_FSync, "FSyncID", PC_DAL.PC_ProcessIdentifiers.PC_PI_FlashSync_List, "Description")

    End Sub

    Private Sub btnMaintLenses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintLenses.Click

        ' In this layout, the field names MfrDsc, FocalLength, fSMin, fSMax and SerialNo alternate
        ' with ~ entries such as "~mm  f" and "~-".
        p_MaintainData_A(dcLens, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_Lenses, "LensID", PC_DAL.PC_ProcessIdentifiers.PC_PI_Lens_List, "MfrDsc,~ ,FocalLength,~mm  f,fSMin,~-,fSMax,~ ,SerialNo")

    End Sub

    Private Sub btnMaintMeterSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintMeterSettings.Click

        p_MaintainData_A(dcMeterSettings, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_MeterSettings, "MeterID", PC_DAL.PC_ProcessIdentifiers.PC_PI_MeterSettings_List, "Description")

    End Sub

    Private Sub btnMaintPMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintPMode.Click

        p_MaintainData_A(dcPMode, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_ProgrmMode, "PModeID", PC_DAL.PC_ProcessIdentifiers.PC_PI_ProgramModes_List, "Description")

    End Sub

    Private Sub btnMaintSSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintSSpeed.Click

        p_MaintainData_A(dcSSpeed, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_SSpeeds, "SSID", PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_List, "SSDsc")

    End Sub

    Private Sub btnMaintStrobe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaintStrobe.Click

        p_MaintainData_A(dcStrobes, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_Strobes, "StrobeID", PC_DAL.PC_ProcessIdentifiers.PC_PI_Strobes_List, "MfrDsc,~ ,StrobeTypeDsc,~ ,SerialNo")

    End Sub

    ''' <summary>
    ''' Steps forward one image from the number typed in txtINum; non-numeric text starts from 0.
    ''' OWO_Always is passed on every navigation call.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click

        If IsNumeric(txtINum.Text) Then
            Me.p_LoadFormData(CInt(txtINum.Text), 1, frmOverwriteOptions.OverwriteOptions.OWO_Always)
        Else
            Me.p_LoadFormData(0, 1, frmOverwriteOptions.OverwriteOptions.OWO_Always)
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Saving is handled entirely by p_Save.
        p_Save()

    End Sub

    ''' <summary>
    ''' Steps back one image. Non-numeric text falls through to the same call as btnNext, starting
    ''' from 0 with a step of +1.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click

        If IsNumeric(txtINum.Text) Then
            Me.p_LoadFormData(CInt(txtINum.Text), -1, frmOverwriteOptions.OverwriteOptions.OWO_Always)
        Else
            Me.p_LoadFormData(0, 1, frmOverwriteOptions.OverwriteOptions.OWO_Always)
        End If

    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click

        ' The current number is kept locally and mi_ImageNum is zeroed before the call, so
        ' p_LoadFormData reloads the same image (step 0) starting from a state with no current
        ' image number.
        Dim li_ImageNum As Integer = mi_ImageNum

        mi_ImageNum = 0
        p_LoadFormData(li_ImageNum, 0, frmOverwriteOptions.OverwriteOptions.OWO_Always)

    End Sub

    Private Sub btnReleaseDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReleaseDetails.Click

        ' The release dialog gets the current image number and title, and is disposed once closed.
        Dim lfrm_Release As New frmReleaseDetails
        lfrm_Release.LoadDetails(mi_ImageNum, txtTitle.Text)
        lfrm_Release.ShowDialog()
        lfrm_Release.Dispose()
        lfrm_Release = Nothing

    End Sub

#End Region

End Class
