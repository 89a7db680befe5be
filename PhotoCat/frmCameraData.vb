' Shows a picker dialog for camera frame data. On first load it creates the data layer, fills the
' film, film-speed and camera lookup lists, and asks the user for a Nikon data file.
' p_SelectDataFile loads the map file once, parses the chosen data file with it and passes the
' resulting XML to LoadData. LoadData fills the frame grid and labels, and remembers any roll
' record already stored for that file. After OK or a double-click stores the selected row, reading
' FrameData returns that frame's XML and also inserts or updates the roll record.
Imports Microsoft.Win32
Imports System.Xml
Imports AppFrame
Imports DataGrid

Public Class frmCameraData
    Inherits AppFrame.AF_TemplateForm

	''' <summary>
	''' The registry key is stored before anything else runs because it names both the data-layer
	''' connection and the LocalMachine subkey that remembers file locations.
	''' </summary>
	Public Sub New(ByVal s_RegKey As String)
		MyBase.New()

		ms_RegKey = s_RegKey

		'This call is required by the Windows Form Designer.
		InitializeComponent()

    End Sub

    ''' <summary>
    ''' The map is loaded at most once per form instance and is reused for every data file picked
    ''' afterwards.
    ''' </summary>
    Private me_NikonMap As PC_NikonMap = Nothing
    Private ms_RegKey As String
    ''' <summary>
    ''' A value of -1 means no frame has been chosen, and FrameData then returns Nothing.
    ''' </summary>
    Private mi_SelectedFrame As Integer = -1
    ''' <summary>
    ''' A value of -1 means no roll record exists yet for the current file, so FrameData inserts one
    ''' instead of updating.
    ''' </summary>
    Private mi_FRollID As Integer = -1

#Region "Form Events"

#Region "Buttons"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The grid index is zero-based and FrameData converts it to a frame number. Setting
        ' DialogResult closes the modal form.
        mi_SelectedFrame = dgFrames.SelectedIndex
		Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFile.Click
        p_SelectDataFile()
    End Sub

    Private Sub dgFrames_DoubleClick(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.ClickEventArgs) Handles dgFrames.DoubleClick
        mi_SelectedFrame = dgFrames.SelectedIndex
        Me.DialogResult = DialogResult.OK
    End Sub

#End Region

	Private Sub frmCameraData_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

	End Sub

	Private Sub frmCameraData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        p_BuildForm()

        ' The data layer and lookup lists are set up only on the first load. They must exist
        ' before p_SelectDataFile runs, because LoadData scrolls these lists and reads through
        ' me_DAL.
        If me_DAL Is Nothing Then

            me_DAL = New PC_DAL(ms_RegKey)

            Dim s_XML As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_List, "")
            dcFilm.LoadFromXML(s_XML, "MfrDsc,~ ,FilmDsc", False)

            s_XML = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_List, "")
            dcFilmSpeed.LoadFromXML(s_XML, "Description", False)

            s_XML = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_List, "")
            dcCameras.LoadFromXML(s_XML, "MfrDsc,~ ,CmrTypeDsc,~ ,SerialNo", False)

        End If

        ' The form is shown first so it is visible as the owner of the file dialogs that follow.
        If lblDataFile.Text.Length = 0 Then
            Me.Show()
            p_SelectDataFile()
        End If

        btnOK.Text = "Select"

	End Sub

#End Region

	''' <summary>
	''' Calls p_BuildForm so the grid has columns even when this is called before the form's Load.
	''' Header values come from the root element of the parsed file.
	''' </summary>
	Public Sub LoadData(ByVal e_XML As XmlDocument)
        p_BuildForm()

        dgFrames.LoadXML(e_XML, "", True, True)
		lblDataFile.Text = AF_Utils.GetXMLText(e_XML.ChildNodes(0), "FileName", True, "", "")
        lblFilmDate.Text = AF_Utils.GetXMLText(e_XML.ChildNodes(0), "FilmDate", True, "", "")

        Dim ms_FSpeed As String = AF_Utils.GetXMLText(e_XML.ChildNodes(0), "FilmSpeed", True, "", "")
        dcFilmSpeed.ScrollTo("Description", ms_FSpeed)
        ' ScrollTo moves to the matching row and ItemData with -1 reads the current row. A
        ' mismatch means the speed is missing, for example when the file says 400 and no list row
        ' holds 400.
        If dcFilmSpeed.ItemData("Description", -1) <> ms_FSpeed Then
            Dim ms_Message As String = "Film Speed " & ms_FSpeed & " is not in the data base. Do you wish to add it now?"
            If MessageBox.Show(ms_Message, "New Film Speed", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Dim ms_Description As String = "<Data><Description>" & ms_FSpeed & "</Description></Data>"
                ' After the insert the list is reloaded and repositioned so the new speed becomes
                ' the current row. Other listeners are then notified that lookup data changed.
                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_Insert, ms_Description, "", Nothing)

                ms_Description = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_List, "")
                dcFilmSpeed.LoadFromXML(ms_Description, "Description", False)
                dcFilmSpeed.ScrollTo("Description", ms_FSpeed)
                Dim e_Notify As New AF_Notify(Me, Me)
                e_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_NewLookupData
                e_Notify.Params = "<Data DataType=" & Chr(34) & CStr(4) & Chr(34) & " />"
                Controller.Notify(e_Notify)
            End If
        End If

		Dim e_Doc As XmlDocument
		' The roll is looked up by file name. Escape keeps quotes or ampersands in the path from
		' breaking the attribute.
		Dim ms_XML As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmRoll_Read_ByFile, "<Data FileName=" & Chr(34) & System.Security.SecurityElement.Escape(lblDataFile.Text) & Chr(34) & " />")
		e_Doc = New XmlDocument
		e_Doc.LoadXml(ms_XML)

		' Reads the first record under the root. It falls back to -1 when there is no FRollID,
		' which treats the file as a new roll.
		mi_FRollID = AF_Utils.GetXMLText(e_Doc.ChildNodes(0).ChildNodes(0), "FRollID", False, "-1", "")
		If mi_FRollID <> -1 Then
			' Only an existing roll restores the film and camera previously saved with it.
			dcFilm.ScrollTo("FilmID", AF_Utils.GetXMLText(e_Doc.ChildNodes(0).ChildNodes(0), "FilmID", False, "", ""))
			dcCameras.ScrollTo("CmrID", AF_Utils.GetXMLText(e_Doc.ChildNodes(0).ChildNodes(0), "CmrID", False, "", ""))
		End If
		e_Doc = Nothing
	End Sub

	''' <summary>
	''' Reading this property writes to the database. It copies the selected grid row, adds the
	''' file, camera, film, speed and roll context, and saves a separate roll document. A second
	''' read finds mi_FRollID already set and therefore updates rather than inserting again.
	''' </summary>
	Public ReadOnly Property FrameData() As XmlDocument
		Get
			Dim e_XML As XmlDocument = Nothing
			If mi_SelectedFrame <> -1 Then
				e_XML = dgFrames.GetXML(mi_SelectedFrame, False, "Data")

				AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FileName", lblDataFile.Text)
				AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "CmrID", dcCameras.ItemData("CmrID", -1))
				AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FilmDate", lblFilmDate.Text)
				AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FSpeedID", dcFilmSpeed.ItemData("FSpeedID", -1))
				AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FilmID", dcFilm.ItemData("FilmID", -1))
				' Converts the zero-based index to a one-based frame number, so row 0 becomes
				' frame 1.
				AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FrameNum", CStr(mi_SelectedFrame + 1))

				Dim e_Doc As New XmlDocument
				e_Doc.LoadXml("<Data />")
				AF_Utils.SetXMLAttribute(e_Doc.ChildNodes(0), "CmrID", dcCameras.ItemData("CmrID", -1))
				AF_Utils.SetXMLAttribute(e_Doc.ChildNodes(0), "FilmID", dcFilm.ItemData("FilmID", -1))
				AF_Utils.SetXMLAttribute(e_Doc.ChildNodes(0), "FSpeedID", dcFilmSpeed.ItemData("FSpeedID", -1))
				AF_Utils.SetXMLAttribute(e_Doc.ChildNodes(0), "FileName", lblDataFile.Text)
				AF_Utils.SetXMLAttribute(e_Doc.ChildNodes(0), "RollDate", lblFilmDate.Text)

				If mi_FRollID = -1 Then
					me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmRoll_Insert, e_Doc.OuterXml, "", Nothing)

					' The insert does not hand back the new key, so the roll is read again by file
					' name to obtain its FRollID for later reads and for the frame XML.
					Dim lms_XML As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmRoll_Read_ByFile, "<Data FileName=" & Chr(34) & System.Security.SecurityElement.Escape(lblDataFile.Text) & Chr(34) & " />")
					e_Doc.LoadXml(lms_XML)
					mi_FRollID = AF_Utils.GetXMLText(e_Doc.ChildNodes(0).ChildNodes(0), "FRollID", False, "-1", "")
				Else
					AF_Utils.SetXMLAttribute(e_Doc.ChildNodes(0), "FRollID", CStr(mi_FRollID))
					me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmRoll_Update, e_Doc.OuterXml, "", Nothing)
				End If

				' Every returned frame carries the roll ID, whether it was just created or already
				' existed.
				AF_Utils.SetXMLAttribute(e_XML.ChildNodes(0), "FRollID", CStr(mi_FRollID))

				e_Doc = Nothing
			End If
			Dim e As XmlDocument = e_XML
			e_XML = Nothing
			Return e
		End Get
	End Property

#Region "Privates"

    ''' <summary>
    ''' Columns are added only while the grid has none, so repeated calls from Load and LoadData do
    ''' not duplicate them.
    ''' </summary>
    Private Sub p_BuildForm()
        If dgFrames.Cols = 0 Then
            'Add columns for the grids
            dgFrames.AddColumn(50L, "Frame", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "FrameNum", "")
            dgFrames.AddColumn(85L, "Shutter Speed", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "SS", "")
            dgFrames.AddColumn(45L, "fStop", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "fS", "")
            dgFrames.AddColumn(130L, "Mode", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "Mode", "")
            dgFrames.AddColumn(100L, "Meter", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "Meter", "")
            dgFrames.AddColumn(110L, "Flash Sync.", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "FSync", "")
            dgFrames.AddColumn(76L, "Focal Length", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "FLength", "")
            dgFrames.AddColumn(80L, "Exposure +/-", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "EC", "")
            dgFrames.AddColumn(65L, "Flash +/-", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_Manual, "FC", "")
        End If
    End Sub

    ''' <summary>
    ''' v_OK becomes False if the user cancels the map-file dialog, which skips the data-file prompt
    ''' because the data cannot be parsed without a map. CreateSubKey opens the key, or creates it
    ''' if it is missing.
    ''' </summary>
    Private Sub p_SelectDataFile()

        Dim v_OK As Boolean = True
        ofdMain.CheckFileExists = True
        ofdMain.CheckPathExists = True

        Using e_Reg As RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(ms_RegKey)
        Dim e_Notify As AF_Notify

        'Get the Nikon map file if required 
        If me_NikonMap Is Nothing Then

            ' An empty value means no map file has been chosen yet. The chosen path is saved so
            ' the prompt appears only once.
            Dim ms_NikonMapFile As String = CStr(e_Reg.GetValue("NikonMapFile", ""))

            If ms_NikonMapFile.Length = 0 Then

                e_Notify = New AF_Notify(Me, Me)
                e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
                e_Notify.Params = "<Data Text=" & Chr(34) & "Select the Nikon Data map file!" & Chr(34) & " Interval=" & Chr(34) & "5" & Chr(34) & " Beep=" & Chr(34) & "N" & Chr(34) & " />"
                Controller.Notify(e_Notify)
                e_Notify = Nothing
                ofdMain.Title = "Select the Nikon Data map file"
                ofdMain.Filter = "Nikon Map File (Nikon.map)|Nikon.map"
                ofdMain.InitialDirectory = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                If ofdMain.ShowDialog(Me) = DialogResult.OK Then
                    e_Reg.SetValue("NikonMapFile", ofdMain.FileName)
                    me_NikonMap = New PC_NikonMap(ofdMain.FileName)
                Else
                    v_OK = False
                End If

            Else

                me_NikonMap = New PC_NikonMap(ms_NikonMapFile)

            End If

        End If

        'Get the Nikon data file if required
        If v_OK Then

            e_Notify = New AF_Notify(Me, Me)
            e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
            e_Notify.Params = "<Data Text=" & Chr(34) & "Select the Nikon Data file!" & Chr(34) & " Interval=" & Chr(34) & "5" & Chr(34) & " Beep=" & Chr(34) & "N" & Chr(34) & " />"
            Controller.Notify(e_Notify)
            e_Notify = Nothing
            ofdMain.Title = "Select the Nikon Data file"
            ofdMain.Filter = "Nikon Data Files (*.nkn, *.psh)|*.nkn;*.psh"
            ' Starts in the last folder used, or in the application folder when none has been
            ' saved.
            ofdMain.InitialDirectory = CStr(e_Reg.GetValue("LastDataFileFolder", System.IO.Path.GetDirectoryName(Application.ExecutablePath)))

            If ofdMain.ShowDialog(Me) = DialogResult.OK Then
                e_Reg.SetValue("LastDataFileFolder", System.IO.Path.GetDirectoryName(ofdMain.FileName))
                Dim me_ND As New PC_NikonData(ofdMain.FileName, me_NikonMap)

                ' Replaces the grid and header contents with the newly parsed file.
                LoadData(me_ND.GetXML())

                me_ND = Nothing
            End If

        End If

        End Using

    End Sub

    ''' <summary>
    ''' Created during the first Load. LoadData and FrameData both depend on it already being set.
    ''' </summary>
    Private WithEvents me_DAL As PC_DAL

#End Region

End Class
