' Shared helpers for the photo catalogue: names of registry keys and option values, desktop
' wallpaper setting, single-image export and loading of custom data fields into a data panel.
' SetWallpaper calls ImageExists first, renders a screen-sized bitmap and hands its path to the
' Win32 SystemParametersInfo call declared at the end. ExportImage reads an image record through
' the data layer and writes one file into an export folder. It reports failures through ByRef
' error strings instead of throwing. The folder and source choices go back to the caller, so a
' loop over several images prompts only once.
Imports Microsoft.Win32
Imports AppFrame
Imports AppFrame.AF_Utils
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports AppFrame.AF_DAL

Public Module PC_Main

	Public g_RunMode As DA_RunModes
	''' <summary>
	''' Subkey for the program's settings; ExportImage opens it under LocalMachine to remember the
	''' last export folder.
	''' </summary>
	Public Const gcs_RegKey As String = "Software\Conquest\PhotoCat"
	Public Const gcs_OPT_UIS As String = "UseImageSubjects"
	Public Const gcs_OPT_SCD As String = "ShowCustomData"
	Public Const gcs_OPT_SCMRD As String = "ShowCameraData"
	Public Const gcs_OPT_SDC As String = "ShowDiskCatalogue"
	''' <summary>
	''' Value names stored under gcs_RegKey; the ATB ones hold a date range, latitude, longitude and
	''' GMT setting.
	''' </summary>
	Public Const gcs_RegVal_LF As String = "LastForm"
	Public Const gcs_RegVal_fStops As String = "fStops"
	Public Const gcs_RegVal_FDs As String = "FocusDistances"
	Public Const gcs_RegVal_ATB_DateFrom As String = "DateFrom"
	Public Const gcs_RegVal_ATB_DateTo As String = "DateTo"
	Public Const gcs_RegVal_ATB_Lat As String = "Latitude"
	Public Const gcs_RegVal_ATB_Lon As String = "Longitude"
	Public Const gcs_RegVal_ATB_GMT As String = "GMT"
	Public Const gci_NumImagesUR As Integer = 100
	Public gb_IsCommercial As Boolean = False
	Public gb_IsRegistered As Boolean = False
	Public gt_ReleaseDate As DateTime = Convert.ToDateTime("10 July 2004")

	Public Function SetWallpaper(ByVal s_File As String, Optional ByVal i_RotationAngle As Integer = 0)
		Dim e_Reg As RegistryKey
		Dim e_Image As Image
		Dim e_Ori As Image
		Dim i_Result As Integer
		Dim s_Path As String
		Dim s_Dir As String

		' ImageExists already shows the warning, so the function just returns.
		If Not ImageExists(s_File, "Set Wallpaper") Then Exit Function

		e_Ori = Image.FromFile(s_File)
		' PaintImage fills e_Image through its last argument with the original rotated and fitted
		' to the primary screen size on a black background.
		DataImage.DataImage.PaintImage(i_RotationAngle, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height, e_Ori, Color.Black, e_Image)
		' Joined with Path.Combine: the image is saved by GDI+, which does not read "\" as a separator
		' on Linux.
		s_Dir = Path.Combine(GetSpecialFolder_LocalAppData(), "Zallaro", "PhotoCat")
		' Creates any missing intermediate folders and does nothing if the folder already exists.
		Directory.CreateDirectory(s_Dir)
		' The name is fixed, so each call overwrites the previous wallpaper bitmap.
		s_Path = Path.Combine(s_Dir, "Wallpaper.bmp")

		e_Image.Save(s_Path, System.Drawing.Imaging.ImageFormat.Bmp)
		e_Image.Dispose()
		' Image.FromFile keeps the source file locked until the image is disposed.
		e_Ori.Dispose()
		e_Image = Nothing
		e_Ori = Nothing
		e_Reg = Registry.CurrentUser.CreateSubKey("Control Panel\Desktop")
		' Style 0 shows the bitmap without stretching, which suits an image already rendered at
		' screen size.
		e_Reg.SetValue("WallpaperStyle", "0")
		e_Reg = Nothing
		' SPIF_UPDATEINIFILE makes the change persist in the user profile; the result is not
		' checked.
		i_Result = SystemParametersInfo(SPI_SETDESKWALLPAPER, 0, s_Path, SPIF_UPDATEINIFILE)

	End Function

	''' <summary>
	''' Returns False and warns the user under the given title when the file is missing, so callers
	''' need no message of their own.
	''' </summary>
	Public Function ImageExists(ByVal s_ImagePath As String, ByVal s_Title As String) As Boolean
		Dim b_Return As Boolean = True
		Dim s_Message As String

		If Not File.Exists(s_ImagePath) Then
			s_Message = "The image file:" & vbCr & vbCr & s_ImagePath & vbCr & vbCr & "can not be found."
			MessageBox.Show(s_Message, s_Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
			b_Return = False
		End If

		Return b_Return

	End Function

	''' <summary>
	''' s_ExportDir and i_ExportSource are in/out: when empty or ES_NotSet the user is asked, and
	''' the choice is returned for later calls. Both error strings come back empty on success.
	''' </summary>
	Public Sub ExportImage(ByVal s_ImageNum As String, ByVal e_DAL As PC_DAL, ByRef s_ExportDir As String, ByRef i_ExportSource As frmExportOptions.ExportSourceOptions, ByRef s_ErrorFile As String, ByRef s_ErrorMessage As String, ByRef e_Caller As AF_TemplateForm)
		Dim e_Key As RegistryKey
		Dim e_Notify As AF_Notify
		Dim e_Doc As XmlDocument
		Dim s_File As String
		Dim s_Path As String
		Dim s_Vol As String
		Dim s_XML As String
		Dim e_Stream As FileStream
		Dim s_Thumb As String
		Dim x_Data() As Byte

		s_ErrorFile = ""
		s_ErrorMessage = ""
		e_Key = Registry.LocalMachine.CreateSubKey(PC_Main.gcs_RegKey)
		If s_ExportDir.Length = 0 Then
			Dim s_Last As String
			Dim e_DirSel As PeldeRex.DirSelector.DirSelector
			s_Last = CStr(e_Key.GetValue("LastExportFolder", ""))
			e_DirSel = New PeldeRex.DirSelector.DirSelector()
			' Without a stored folder the selector starts in the executable's folder.
			If s_Last.Length = 0 Then
				e_DirSel.InitialFolder = Path.GetDirectoryName(Application.ExecutablePath)
			Else
				e_DirSel.InitialFolder = s_Last
			End If
			e_DirSel.ShowDS(e_Caller.Handle)
			s_ExportDir = e_DirSel.Path
			e_DirSel = Nothing
		End If
		' A cancelled folder selector leaves the path empty, so nothing is exported and no error
		' is set.
		If Not s_ExportDir Is Nothing AndAlso s_ExportDir.Length > 0 Then
			If i_ExportSource = frmExportOptions.ExportSourceOptions.ES_NotSet Then
				Dim e_FO As frmExportOptions
				e_FO = New frmExportOptions
				If e_FO.ShowDialog(e_Caller) = DialogResult.OK Then
					i_ExportSource = e_FO.Source
				End If
				' A cancelled options dialog leaves ES_NotSet, which skips the export below.
				e_FO.Close()
				e_FO.Dispose()
				e_FO = Nothing
			End If
			If i_ExportSource <> frmExportOptions.ExportSourceOptions.ES_NotSet Then
				' The folder is remembered only once a source has been chosen.
				e_Key.SetValue("LastExportFolder", s_ExportDir)
				e_Notify = New AF_Notify(e_Caller, e_Caller)
				e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
				e_Doc = New XmlDocument
				If i_ExportSource <> frmExportOptions.ExportSourceOptions.ES_Thumbnail Then
					s_XML = e_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Read, "<Data ImageNum=""" & s_ImageNum & """ />")
					e_Doc.LoadXml(s_XML)
					' The response's root element holds the image record as its first child.
					s_Path = GetXMLText(e_Doc.ChildNodes(0).ChildNodes(0), "ImagePath", False, "", "")
					s_Vol = GetXMLText(e_Doc.ChildNodes(0).ChildNodes(0), "ImageVolume", False, "", "")
					If s_Path.Length = 0 Then
						s_ErrorFile = ""
						s_ErrorMessage = "No image file"
					Else
						e_Notify.Params = "<Data Interval=""0"" Text=""Exporting image " & s_ImageNum & " ..."" Beep=""N"" />"
						e_Caller.Notify(e_Notify)
						' The output always gets a .jpg extension, e.g. D:\Pics\beach.png becomes
						' beach.jpg in the export folder.
						s_File = Path.GetFileNameWithoutExtension(s_Path) & ".jpg"
						' File.Delete does not fail when the file is absent.
						File.Delete(s_ExportDir & "\" & s_File)
						If i_ExportSource = frmExportOptions.ExportSourceOptions.ES_DataBase Then

							s_Thumb = GetXMLText(e_Doc.ChildNodes(0).ChildNodes(0), "Thumbnail", False, "", "")
							Try
								e_Stream = New FileStream(s_ExportDir & "\" & s_File, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
								' The database holds the stored image as Base64, so the decoded
								' bytes are written unchanged.
								x_Data = Convert.FromBase64String(s_Thumb)
								e_Stream.Write(x_Data, 0, x_Data.Length)
								e_Stream.Close()
								' Clears attributes such as read-only so the exported file can be
								' overwritten on a later export.
								File.SetAttributes(s_ExportDir & "\" & s_File, FileAttributes.Normal)
							Catch
								s_ErrorFile = s_ExportDir & "\" & s_File
								s_ErrorMessage = "Can not create export file"
							End Try
							e_Stream = Nothing

						Else	' Not DB
							If File.Exists(s_Path) Then
								Try
									File.Copy(s_Path, s_ExportDir & "\" & s_File, True)
									File.SetAttributes(s_ExportDir & "\" & s_File, FileAttributes.Normal)
								Catch
									s_ErrorFile = s_ExportDir & "\" & s_File
									s_ErrorMessage = "Can not create export file"
								End Try
							Else
								' The volume label is put in front of the path so the user knows
								' which disk holds the source, e.g. "(Disk1) D:\beach.png".
								s_ErrorFile = "(" & s_Vol & ") " & s_Path
								s_ErrorMessage = "Could not locate source file"
							End If
						End If
						' An empty Text clears the status message shown before the export.
						e_Notify.Params = "<Data Interval=""0"" Text="""" Beep=""N"" />"
						e_Caller.Notify(e_Notify)
					End If
				End If
				e_Doc = Nothing
				e_Notify = Nothing
			End If
		End If
		e_Key.Close()
		e_Key = Nothing
	End Sub

	''' <summary>
	''' For each custom data set node under the root, adds a combo field keyed by its CDSID and
	''' fills it with one data-layer read. CDID is used as the key and DataValue as the shown text.
	''' </summary>
	Public Sub CustomData_LoadFields(ByVal e_CustomDataSets As XmlDocument, ByVal e_DataPanel As DataPanel.DataPanel, ByVal e_DAL As PC_DAL, ByVal b_AllowUpdate As Boolean)
		Dim s_XML As String
		Dim s_CDSID As String
		Dim s_Label As String
		Dim s_List As String
		Dim o_Node As XmlNode

		For Each o_Node In e_CustomDataSets.ChildNodes(0).ChildNodes
			s_CDSID = GetXMLText(o_Node, "CDSID", False, "", "")
			s_Label = GetXMLText(o_Node, "Label", False, "", "")
			e_DataPanel.AddField(DataPanel.DataPanel.DP_FieldTypes.DP_FT_DataCombo, s_CDSID, s_Label, b_AllowUpdate)
			s_XML = "<Data CDSID=""" & s_CDSID & """ />"
			s_List = e_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_List, s_XML)
			e_DataPanel.LoadDDData(s_CDSID, s_List, "CDID", "DataValue", False)
		Next

	End Sub

	''' <summary>
	''' Values run upward from 7: RemoveField is 8, NewValues 9, and so on up to TreeData_Changed at
	''' 18.
	''' </summary>
	Public Enum PC_NotifyMessages As Integer
		PC_NM_CustomData_NewField = 7
		PC_NM_CustomData_RemoveField
		PC_NM_CustomData_NewValues
		PC_NM_ImageFile_Changed
		PC_NM_LBE_AddingImage
		PC_NM_LBE_Current
		PC_NM_NewLookupData
		PC_NM_PageSetup
		PC_NM_Portfolio_AddingImage
		PC_NM_PortFolio_ListChange
		PC_NM_SetImageNum
		PC_NM_TreeData_Changed
	End Enum

	''' <summary>
	''' Locations is 1 and Subjects 2.
	''' </summary>
	Public Enum PC_TreeIDs As Integer
		PC_TI_Locations = 1
		PC_TI_Subjects
	End Enum

	Public Const SPIF_UPDATEINIFILE As Integer = &H1
	Public Const SPI_SETDESKWALLPAPER As Integer = 20

	''' <summary>
	''' A Declare without Ansi or Unicode marshals pvParam as an ANSI string; uiParam is unused for
	''' this action and passed as 0.
	''' </summary>
	Declare Function SystemParametersInfo Lib "user32" (ByVal uiAction As Integer, ByVal uiParam As Integer, ByVal pvParam As String, ByVal fWinIni As Integer) As Integer

End Module
