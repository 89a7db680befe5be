' Provides one dialog that maintains any of sixteen kinds of photographic reference data (cameras,
' lenses, films, f-stops, manufacturers and so on) in a single editable grid, with the kind fixed
' when the form is created. Kinds that belong to a parent record get an XML fragment through
' LoadData before the form is shown; the other kinds build their grid in the Load handler. Either
' way the setup adds the columns, reads rows and drop-down lists through me_DAL, and sizes the
' window. New adds one blank row of placeholder text, and OK walks the grid's XML, writing
' modified rows as updates and completed new rows as inserts. Type drop-downs that depend on a
' manufacturer are refilled as the user picks a manufacturer or moves between rows. Asking for a
' new drop-down entry opens a nested instance of this same form, then reloads the list and
' notifies the controller chain.
Option Strict Off
Option Explicit On 

Imports System.ComponentModel
Imports System.Xml
Imports DataGrid.DataGrid
Imports AppFrame

Public Class frmGeneralDataMaint
    Inherits AppFrame.AF_TemplateForm

#Region "General Declarations"

#Region "Constants"
    '  Column constants for the the constant column counts used in the code.
    '       Columns that are permanent and in the data set returned by the DAL Read requests that
    '       use them are given the matching numerical value in the DAL for documentary purposes, so that
    '       the cross reference between the two is obvious.
    '  Sql tables and columns names are almost all singular (don't add "s"), so copy those names for constants.
    Private Const mci_colIdx_C_MfrID As Integer = 1
    ''' <summary>
    ''' Cameras layout built by p_Setup_Cameras: MfrID is hidden in column 1, the Manufacturer
    ''' drop-down is column 2 and the camera type drop-down is column 4, with the hidden CmrTypeID
    ''' between them in column 3.
    ''' </summary>
    Private Const mci_colIdx_C_MfrDsc As Integer = 2
    Private Const mci_colIdx_C_CTDsc As Integer = 4

    ''' <summary>
    ''' Camera types have two layouts in p_Setup_CameraTypes. With no fixed manufacturer, column 2
    ''' is the Manufacturer drop-down and the type description is column 3 (the _B value). With a
    ''' fixed manufacturer there is no manufacturer column, so the description moves to column 2
    ''' (the _A value), which is why MfrDsc and CTDsc_A share the number 2.
    ''' </summary>
    Private Const mci_colIdx_CT_MfrID As Integer = 1
    Private Const mci_colIdx_CT_MfrDsc As Integer = 2
    Private Const mci_colIdx_CT_CTDsc_A As Integer = 2
    Private Const mci_colIdx_CT_CTDsc_B As Integer = 3


    ''' <summary>
    ''' Film layout: the Manufacturer drop-down is in column 2 and the film speed drop-down in
    ''' column 5; p_Setup_Films and the new-item handler load those lists by these indexes.
    ''' </summary>
    Private Const mci_colIdx_FLM_MfrDsc As Integer = 2
    Private Const mci_colIdx_FLM_FSpeed As Integer = 5

    ''' <summary>
    ''' Lens layout mirrors the cameras one: hidden MfrID in column 1, Manufacturer in 2 and the
    ''' manufacturer-dependent lens type drop-down in 4.
    ''' </summary>
    Private Const mci_colIdx_L_MfrID As Integer = 1
    Private Const mci_colIdx_L_MfrDsc As Integer = 2
    Private Const mci_colIdx_L_LTDsc As Integer = 4
    ''' <summary>
    ''' Lens type layout: the two f-stop drop-downs sit in columns 5 and 7, each right after its
    ''' hidden ID column (4 and 6), and both are filled from the same f-stop list.
    ''' </summary>
    Private Const mci_colIdx_LT_fSMin As Integer = 5
    Private Const mci_colIdx_LT_fSMax As Integer = 7

    ''' <summary>
    ''' Manufacturers layout set up in the Load handler: the description is the only visible column,
    ''' at 1, after the hidden MfrID.
    ''' </summary>
    Private Const mci_colIdx_MFR_MfrDsc As Integer = 1


    ''' <summary>
    ''' Strobe layout matches cameras and lenses column for column, so the type drop-down is again
    ''' column 4; AfterSelectionChange relies on that shared index when it reloads column 4 for all
    ''' three kinds.
    ''' </summary>
    Private Const mci_colIdx_S_MfrID As Integer = 1
    Private Const mci_colIdx_S_MfrDsc As Integer = 2
    Private Const mci_colIdx_S_STDsc As Integer = 4
    ''' <summary>
    ''' Shutter speeds: the hidden Sqnc column 2 receives the value that CalcShutterSpeedSequence
    ''' computes from the description.
    ''' </summary>
    Private Const mci_colIdx_SS_Sqnc As Integer = 2

    ''' <summary>
    ''' Every layout uses this height and only the widths differ. Each form is made 24 pixels wider
    ''' than its grid, for example a 248 wide grid in a 272 wide form, or 341 in 365 for cameras.
    ''' </summary>
    Private Const mci_FormHeight As Integer = 318
#End Region

    ''' <summary>
    ''' Set by the camera, lens and strobe setup routines to their Manufacturer column index, which
    ''' is 2 in all three layouts.
    ''' </summary>
    Private mi_colIdx_MfrDsc As Integer

    ''' <summary>
    ''' Placeholder text put into free-entry cells of a blank row. GridHasNewEntry and
    ''' GridRowIsForNew look for it, together with mcs_PS, by exact match, so a cell still showing
    ''' it marks its row as incomplete.
    ''' </summary>
    Private Const mcs_TNDH As String = "Type New Details Here"
    ''' <summary>
    ''' Placeholder for drop-down cells of a blank row. It is replaced only when the user picks a
    ''' list item, so while it remains, the new row is not inserted.
    ''' </summary>
    Private Const mcs_PS As String = "Please Select"

    ''' <summary>
    ''' Used three ways that must stay in step: as the data field of the lens Type column, as the
    ''' display format when that column's drop-down is loaded, and as the Case label the new-item
    ''' handler matches against e.DataField. Changing the text in only one place breaks the match.
    ''' </summary>
    Private Const mcs_Format_LensType As String = "FocalLength,~mm f,fSMin,~-,fSMax"

    ''' <summary>
    ''' Each form instance creates its own data access object, including every nested instance
    ''' opened for a new drop-down item. The Closing handler detaches and releases it.
    ''' </summary>
    Private WithEvents me_DAL As New PC_DAL("Software\Conquest\PhotoCat")

    ''' <summary>
    ''' Fixed by the constructor. It selects the grid layout, the blank-row XML, the update and
    ''' insert process identifiers, and which drop-down events are acted on.
    ''' </summary>
    Private mi_GDMType As GeneralDataMaintenanceTypes

    ''' <summary>
    ''' Parent key taken from LoadData's XML: the manufacturer for camera, lens and strobe types,
    ''' and the CDSID for custom data. btnNew_Click copies it into each blank row. For camera types,
    ''' -1 selects the layout that shows every manufacturer.
    ''' </summary>
    Private mi_ID As Integer
#End Region

#Region "Public Enums"
    ''' <summary>
    ''' Every Select Case in the form branches on these values, so a new value needs a case in Load
    ''' or LoadData, in btnNew_Click and in btnOK_Click. The value is also placed in the DataType
    ''' attribute of the new-lookup-data notification.
    ''' </summary>
    Public Enum GeneralDataMaintenanceTypes
        GDM_Cameras = 0
        GDM_CameraTypes = 1
        GDM_CustomData = 2
        GDM_Film = 3
        GDM_FilmSpeeds = 4
        GDM_fStops = 5
        GDM_FSync = 6
        GDM_ImageCreators = 7
        GDM_Lenses = 8
        GDM_LensTypes = 9
        GDM_Manufacturers = 10
        GDM_MeterSettings = 11
        GDM_ProgrmMode = 12
        GDM_SSpeeds = 13
        GDM_Strobes = 14
        GDM_StrobeTypes = 15
    End Enum
#End Region ' Public Enums

    ''' <summary>
    ''' Stores the maintenance type and controller before InitializeComponent, so both are set
    ''' before any Load handler runs. The grid is not built here: kinds that need a parent key wait
    ''' for LoadData, and the rest are built when the form loads. Nested instances pass the calling
    ''' form as e_Controller, so their notifications reach that form first.
    ''' </summary>
    Public Sub New(ByRef e_Controller As Object, ByVal i_GDMType As GeneralDataMaintenanceTypes)
        MyBase.New(True, True)

        mi_GDMType = i_GDMType
        Controller = e_Controller

        InitializeComponent()
    End Sub

#Region "Public Functions"
    ''' <summary>
    ''' Scans every cell row by row and stops at the first placeholder; b carries the find out of
    ''' the inner loop because Exit For leaves only that loop. If no cell holds a placeholder, or
    ''' the grid is empty, the unassigned result is the Boolean default False. For a six-column grid
    ''' with a placeholder in row 2, column 4, seventeen cells are read before it returns True.
    ''' btnNew_Click uses it to allow only one pending blank row at a time.
    ''' </summary>
    Public Shared Function GridHasNewEntry(ByRef dgCheck As DataGrid.DataGrid) As Boolean
        Dim x As Integer
        Dim y As Integer
        Dim s As String
        Dim b As Boolean

        For x = 0 To dgCheck.Rows - 1 Step 1
            For y = 0 To dgCheck.Cols - 1 Step 1
                s = dgCheck.CellText(x, y)
                If s = mcs_TNDH Or s = mcs_PS Then
                    ' Found an incomplete row.
                    GridHasNewEntry = True
                    b = True
                    Exit For
                End If
            Next
            If b Then
                Exit For
            End If
        Next x
    End Function
    ''' <summary>
    ''' Checks one row the same way. btnOK_Click calls it for each row marked new, and a True result
    ''' means the row is skipped rather than inserted. A row with no placeholder gets the default
    ''' result, False.
    ''' </summary>
    Public Shared Function GridRowIsForNew(ByRef dgCheck As DataGrid.DataGrid, _
                                            ByVal i_Row As Integer) As Boolean

        ' Had been a problem around items that have just been filled
        ' using a dropdown list. These are not necesseraly flagged as dirty.
        '
        ' So Instead of checking for data, check for "Type New Details Here" or "Please Select".
        Dim s As String
        Dim y As Integer

        For y = 0 To dgCheck.Cols - 1 Step 1
            s = dgCheck.CellText(i_Row, y)
            If s = mcs_TNDH Or s = mcs_PS Then
                ' Found an incomplete row.
                Return True
            End If
        Next
    End Function
#End Region ' Public Functions

#Region "Private Functions"
    ''' <summary>
    ''' Refills the dependent type drop-down after a manufacturer is chosen. It acts only when an ID
    ''' came with the selection, that ID differs from the previous one, and the event came from the
    ''' manufacturer column i_DscCol. Choosing the same manufacturer again, or picking in another
    ''' column, leaves the list alone. For a camera row where manufacturer 7 replaces 3, it reads
    ''' the types for MfrID 7 and loads them into column 4, keyed by CmrTypeID.
    ''' </summary>
    Private Sub p_FillDropDown(ByVal e As DataGrid.DataGrid.DropDownEventArgs, _
                                ByVal i_DscCol As Integer, _
                                ByVal i_RelatedCol As Integer, _
                                ByVal i_Process As PC_DAL.PC_ProcessIdentifiers, _
                                ByVal s_IDField As String, _
                                ByVal s_Format As String)

        Dim s_Data As String
        Dim s_Params As String

        If Not e.NewIDValue Is Nothing Then
            If Not e.NewIDValue = e.OldIDValue Then
                Select Case e.Col
                    Case i_DscCol
                        ' All three callers pass a process that lists types for one manufacturer,
                        ' which matches this single MfrID parameter.
                        s_Params = "<Data MfrID=""" & e.NewIDValue & """ />"
                        s_Data = me_DAL.DataRead(i_Process, s_Params)
                        ' The drop-down is loaded for the whole column rather than one row, so
                        ' after this it shows the types of the manufacturer picked last.
                        dgGeneralData.LoadDropDown(i_RelatedCol, s_IDField, s_Format, s_Data, False, True)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user add entries to a lookup list without leaving the current row. It opens a modal
    ''' nested form of kind i_GDMType, hands it s_Params through LoadData, and on OK reloads column
    ''' i_DDCol from i_Process with the same parameters. On any other result it sets e.Cancel
    ''' instead and leaves the list as it was.
    ''' </summary>
    Private Sub p_NewDropDownItem(ByRef e As DataGrid.DataGrid.NewDropDownItemEventArgs, _
                                    ByVal i_GDMType As GeneralDataMaintenanceTypes, _
                                    ByVal s_Params As String, _
                                    ByVal i_Process As PC_DAL.PC_ProcessIdentifiers, _
                                    ByVal i_DDCol As Integer, _
                                    ByVal s_IDField As String, _
                                    ByVal s_Format As String)

        Dim frmNewDropDown As frmGeneralDataMaint
        Dim Msg As AppFrame.AF_Notify
        Dim s_Data As String

        frmNewDropDown = New frmGeneralDataMaint(Me, i_GDMType)
        ' For film speeds and manufacturers s_Params is empty, but LoadData has no case for those
        ' kinds, so the empty string is never parsed; the nested form's Load handler builds their
        ' grids instead.
        frmNewDropDown.LoadData(s_Params)
        ' ShowDialog blocks until the nested form closes. Its Load handler runs here, after
        ' LoadData has already built the grid for kinds that have a parent key.
        If frmNewDropDown.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            ' Reload the drop down in case new entries were created.
            Msg = New AppFrame.AF_Notify(Me, Me)
            ' The notice goes to this form's controller, not to the nested form's, and tells it
            ' that lookup data of kind i_GDMType may have changed.
            Msg.Message = PC_Main.PC_NotifyMessages.PC_NM_NewLookupData
            Msg.Params = "<Data DataType=""" & i_GDMType & """ />"
            Controller.Notify(Msg)
            Msg = Nothing

            ' The nested form's btnOK_Click writes its rows before it sets OK, so this read
            ' includes any entries just created.
            s_Data = me_DAL.DataRead(i_Process, s_Params)
            dgGeneralData.LoadDropDown(i_DDCol, s_IDField, s_Format, s_Data, False, True)
        Else
            e.Cancel = True
        End If

        frmNewDropDown.Close()
        ' Dispose is needed because a form shown with ShowDialog is not disposed when it closes.
        frmNewDropDown.Dispose()
        frmNewDropDown = Nothing
    End Sub

    ''' <summary>
    ''' Builds the camera grid. Zero-width, non-editing columns hold CmrID, MfrID and CmrTypeID, so
    ''' the IDs stay with each row without being shown. Only the Manufacturer drop-down is loaded
    ''' here; the type list depends on the manufacturer and is filled later by p_FillDropDown or
    ''' AfterSelectionChange.
    ''' </summary>
    Private Sub p_Setup_Cameras()

        ' The Camera form is in reality a longer than usual and wider grid
        ' with drop down entries.

        ' Setup the columns.
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CmrID", "") ' 0
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "") ' 1
        dgGeneralData.AddColumn(120, "Manufacturer", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "MfrDsc", "") ' 2
        dgGeneralData.AddColumn(0, "CmrTypeID", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CmrTypeID", "") ' 3
        dgGeneralData.AddColumn(100, "Type", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "CmrTypeDsc", "") ' 4
        dgGeneralData.AddColumn(100, "Serial Number", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "SerialNo", "") ' 5

        ' Load the data.
        Dim s_Data As String
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_List, "")
        dgGeneralData.LoadXML(s_Data, "", True, False)

        ' Set a column to have a drop down list.
        ' This must be done after the data is loaded or the results
        ' may be unpredictable.
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_List, "")
        dgGeneralData.LoadDropDown(2, "MfrID", "MfrDsc", s_Data, False, True)

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(341, dgGeneralData.Height)
        Me.Size = New Drawing.Size(365, mci_FormHeight)
        Me.Text = "Camera Maintenance"

        ' Now set a couple of column values so they can be addressed using constants.
        mi_colIdx_MfrDsc = mci_colIdx_C_MfrDsc
    End Sub

    ''' <summary>
    ''' Reads MfrID from the first node of s_Params into mi_ID and picks one of two layouts. With
    ''' -1, the grid lists every camera type beside an editable Manufacturer drop-down, splitting
    ''' 227 pixels as 114 plus 113. With a real ID, it lists only that manufacturer's types in one
    ''' 227 pixel column, and new rows take the manufacturer from mi_ID. A camera row whose MfrID
    ''' cell still holds -1 therefore opens this form in the all-manufacturers layout.
    ''' </summary>
    Private Sub p_Setup_CameraTypes(ByVal s_Params As String)

        Dim xmlSubset As New XmlDocument    ' where the xml used to populate the grid and control the form Name etc...
        Dim s_Data As String
        xmlSubset.LoadXml(s_Params)

        ' The attribute text is assigned to an Integer through an implicit conversion under Option
        ' Strict Off, so it must be a whole number.
        mi_ID = AF_Utils.GetXMLText(xmlSubset.ChildNodes(0), "MfrID", True, "", "")

        If mi_ID = -1 Then
            ' Setup the columns.
            dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CmrTypeID", "") ' 0
            dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "") ' 1
            dgGeneralData.AddColumn(114, "Manufacturer", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "MfrDsc", "") ' 2
            dgGeneralData.AddColumn(113, "Camera Type", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "CmrTypeDsc", "") ' 3

            ' Load the data.
            s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_List, "")
            dgGeneralData.LoadXML(s_Data, "", True, False)

            ' Set a column to have a drop down list.
            ' This must be done after the data is loaded or the results
            ' may be unpredictable.
            s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_List, "")
            dgGeneralData.LoadDropDown(2, "MfrID", "MfrDsc", s_Data, False, True)
        Else
            ' Setup the columns.
            dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CmrTypeID", "") ' 0
            dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "") ' 1
            dgGeneralData.AddColumn(227, "Camera Type", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "CmrTypeDsc", "") ' 2

            ' Load the data.
            s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_ForMfr_List, "<Data MfrID=""" & CStr(mi_ID) & """ />")
            dgGeneralData.LoadXML(s_Data, "", True, False)
        End If

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
        Me.Size = New Drawing.Size(272, mci_FormHeight)
        Me.Text = "Camera Type Maintenance"

        xmlSubset = Nothing
    End Sub

    ''' <summary>
    ''' Builds a one-column grid of values for a custom data set. The CDSID from s_Params goes into
    ''' mi_ID for new rows, and s_Params itself is passed unchanged as the parameters of the
    ''' CustomData_List read.
    ''' </summary>
    Private Sub p_Setup_CustomData(ByVal s_Params As String)

        Dim xmlSubset As XmlDocument    ' where the xml used to populate the grid and control the form Name etc...

        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CDID", "") ' 0
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CDSID", "") ' 1
        dgGeneralData.AddColumn(227, "Data Value", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "DataValue", "") ' 2

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
        Me.Size = New Drawing.Size(272, mci_FormHeight)
        Me.Text = "Custom Data Maintenance"

        xmlSubset = New XmlDocument
        xmlSubset.LoadXml(s_Params)
        mi_ID = AF_Utils.GetXMLText(xmlSubset.ChildNodes(0), "CDSID", True, "", "")

        Dim s_Data As String
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_List, s_Params)
        dgGeneralData.LoadXML(s_Data, "", True, False)
    End Sub

    ''' <summary>
    ''' Builds the film grid with two drop-downs: Manufacturer in column 2 and film speed in column
    ''' 5, each after a hidden ID column. Unlike the camera type list, neither list depends on the
    ''' row, so both are loaded once here from the full manufacturer and film speed lists.
    ''' </summary>
    Private Sub p_Setup_Films()
        Dim s_Data As String

        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "FilmID", "") ' 0
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "") ' 1
        dgGeneralData.AddColumn(114, "Manufacturer", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "MfrDsc", "") ' 2
        dgGeneralData.AddColumn(113, "Film", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "FilmDsc", "") ' 3
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "FSpeedID", "") ' 4
        ' The last argument names FSpeedID, the field of the hidden column just before this one.
        ' The lens type f-stop columns use the same pairing.
        dgGeneralData.AddColumn(80, "Speed", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "FSpeed", "FSpeedID") ' 5
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_List, "")
        dgGeneralData.LoadXML(s_Data, "", True, False)

        ' Set a column to have a drop down list.
        ' This must be done after the data is loaded or the results
        ' may be unpredictable.
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_List, "")
        dgGeneralData.LoadDropDown(mci_colIdx_FLM_MfrDsc, "MfrID", "MfrDsc", s_Data, False, True)
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_List, "")
        ' The film speed list is displayed by its Description field, which is the field the film
        ' speed maintenance grid edits.
        dgGeneralData.LoadDropDown(mci_colIdx_FLM_FSpeed, "FSpeedID", "Description", s_Data, False, True)

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(328, dgGeneralData.Height)
        Me.Size = New Drawing.Size(352, mci_FormHeight)
        Me.Text = "Film Maintenance"
    End Sub

    ''' <summary>
    ''' Same shape as the camera grid, with the lens Type column keyed by mcs_Format_LensType and
    ''' left without a list until a manufacturer is known. Column positions match the mci_colIdx_L_
    ''' constants: LensID 0, MfrID 1, Manufacturer 2, LensTypeID 3, Type 4 and serial number 5.
    ''' </summary>
    Private Sub p_Setup_Lenses()

        ' The Lens form is in reality a longer than usual and wider grid
        ' with drop down entries.

        ' Setup the columns.
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "LensID", "")
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "")
        dgGeneralData.AddColumn(120, "Manufacturer", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "MfrDsc", "")
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "LensTypeID", "")
        dgGeneralData.AddColumn(150, "Type", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, _
                mcs_Format_LensType, "")
        dgGeneralData.AddColumn(100, "Serial Number", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "SerialNo", "")

        ' Load the data.
        Dim s_Data As String
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Lens_List, "")
        dgGeneralData.LoadXML(s_Data, "", True, False)

        ' Set a column to have a drop down list.
        ' This must be done after the data is loaded or the results
        ' may be unpredictable.
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_List, "")
        dgGeneralData.LoadDropDown(2, "MfrID", "MfrDsc", s_Data, False, True)

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(391, dgGeneralData.Height)
        Me.Size = New Drawing.Size(415, mci_FormHeight)
        Me.Text = "Lens Maintenance"

        ' Now set a couple of column values so they can be addressed using constants.
        mi_colIdx_MfrDsc = mci_colIdx_L_MfrDsc
    End Sub

    ''' <summary>
    ''' Builds the lens type grid for the manufacturer in s_Params. The parameters must carry MfrID,
    ''' which is kept in mi_ID for new rows and used to filter the read, and MfrDsc, which is shown
    ''' in the title. Focal lengths are typed in; the f-stop limits are two drop-downs.
    ''' </summary>
    Private Sub p_Setup_LensTypes(ByVal s_Params As String)

        Dim xmlSubset As New XmlDocument    ' where the xml used to populate the grid and control the form Name etc...
        xmlSubset.LoadXml(s_Params)
        mi_ID = AF_Utils.GetXMLText(xmlSubset.ChildNodes(0), "MfrID", True, "", "")

        ' Setup the columns.
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "LensTypeID", "") ' 0
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "") ' 1
        dgGeneralData.AddColumn(110, "Focal Length Min.", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "FocalLengthMin", "") ' 2
        dgGeneralData.AddColumn(110, "Focal Length Max.", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "FocalLengthMax", "") ' 3
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "fSIDMin", "") ' 4
        dgGeneralData.AddColumn(65, "f-Stop Min.", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "fSMin", "fSIDMin") ' 5
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "fSIDMax", "") ' 6
        dgGeneralData.AddColumn(65, "f-Stop Max.", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "fSMax", "fSIDMax") ' 7

        ' Load the data.
        Dim s_Data As String
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_LensTypes_ForMfr_List, "<Data MfrID=""" _
                & CStr(mi_ID) & """ />")
        dgGeneralData.LoadXML(s_Data, "", True, False)

        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_List, "")

        ' Two loads are needed because each drop-down belongs to one column, although both draw on
        ' the single read above.
        dgGeneralData.LoadDropDown(mci_colIdx_LT_fSMin, "fSID", "fSDsc", s_Data, False, True)
        dgGeneralData.LoadDropDown(mci_colIdx_LT_fSMax, "fSID", "fSDsc", s_Data, False, True)

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(371, dgGeneralData.Height)
        Me.Size = New Drawing.Size(395, mci_FormHeight)
        ' MfrDsc arrives here with XML escaping already undone by LoadXml; the lens grid escaped
        ' it when it built s_Params.
        Me.Text = "Lens Type Maintenance - for " & AF_Utils.GetXMLText(xmlSubset.ChildNodes(0), "MfrDsc", True, "", "")
    End Sub

    ''' <summary>
    ''' Builds the shutter speed grid: the visible description plus a hidden Sqnc column that the
    ''' ValueChange handler fills, so the user never types the sequence.
    ''' </summary>
    Private Sub p_Setup_SSpeeds()
        Dim s_Data As String

        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "SSID", "") ' 0
        dgGeneralData.AddColumn(227, "Shutter Speed", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "SSDsc", "") ' 1
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "Sqnc", "") ' 2

        ' Load the data.
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_List, "")
        dgGeneralData.LoadXML(s_Data, "", True, False)

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
        Me.Size = New Drawing.Size(272, mci_FormHeight)
        Me.Text = "Shutter Speed Maintenance"
    End Sub

    ''' <summary>
    ''' Same shape as the camera grid, with strobe fields. The strobe type drop-down in column 4 is
    ''' filled for each manufacturer by p_FillDropDown and AfterSelectionChange.
    ''' </summary>
    Private Sub p_Setup_Strobes()

        ' The Strobe form is in reality a longer than usual and wider grid
        ' with drop down entries.

        ' Setup the columns.
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "StrobeID", "")
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "")
        dgGeneralData.AddColumn(120, "Manufacturer", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "MfrDsc", "")
        dgGeneralData.AddColumn(0, "StrobeTypeID", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "StrobeTypeID", "")
        dgGeneralData.AddColumn(100, "Type", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "StrobeTypeDsc", "")
        dgGeneralData.AddColumn(100, "Serial Number", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "SerialNo", "")

        ' Load the data.
        Dim s_Data As String
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Strobes_List, "")
        dgGeneralData.LoadXML(s_Data, "", True, False)

        ' Set a column to have a drop down list.
        ' This must be done after the data is loaded or the results
        ' may be unpredictable.
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_List, "")
        dgGeneralData.LoadDropDown(2, "MfrID", "MfrDsc", s_Data, False, True)

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(341, dgGeneralData.Height)
        Me.Size = New Drawing.Size(365, mci_FormHeight)
        Me.Text = "Strobe Maintenance"

        ' Now set a couple of column values so they can be addressed using constants.
        mi_colIdx_MfrDsc = mci_colIdx_S_MfrDsc
    End Sub
    ''' <summary>
    ''' Builds a strobe type grid for one manufacturer. Unlike camera types there is no
    ''' all-manufacturers layout, so s_Params must hold the MfrID whose types are listed and copied
    ''' into new rows.
    ''' </summary>
    Private Sub p_Setup_StrobeTypes(ByVal s_Params As String)

        Dim xmlSubset As New XmlDocument    ' where the xml used to populate the grid and control the form Name etc...
        xmlSubset.LoadXml(s_Params)
        mi_ID = AF_Utils.GetXMLText(xmlSubset.ChildNodes(0), "MfrID", True, "", "")

        ' Setup the columns.
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "StrobeTypeID", "")
        dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "")
        dgGeneralData.AddColumn(227, "Strobe Type", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "StrobeTypeDsc", "")

        ' Load the data.
        Dim s_Data As String
        s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_STypes_ForMfr_List, "<Data MfrID=""" _
                & CStr(mi_ID) & """ />")
        dgGeneralData.LoadXML(s_Data, "", True, False)

        ' Setup the form size.
        dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
        Me.Size = New Drawing.Size(272, mci_FormHeight)
        Me.Text = "Strobe Type Maintenance"

        xmlSubset = Nothing
    End Sub

#Region "Buttons"

    ' 20080302 New button now appropriate to all sorts of maintenance.
    '   Add an ID to certain var names to use cross display (only cameras for now)
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click

        Dim s_BlankRow As String

        ' Only one pending blank row is allowed. While any cell still shows a placeholder, New
        ' does nothing.
        If Not GridHasNewEntry(dgGeneralData) Then

            ' Populate the XML based on the data grid type.
            Select Case mi_GDMType
                ' Every ID starts as -1 and every field the user must fill holds a placeholder.
                ' The attribute names repeat the data fields given to AddColumn for the same kind,
                ' one attribute per column.
                Case GeneralDataMaintenanceTypes.GDM_Cameras
                    s_BlankRow = "<Data CmrID=""-1"" MfrID=""-1"" MfrDsc=""" & mcs_PS & """ CmrTypeID=""-1"" CmrTypeDsc=""" _
                        & mcs_PS & """ SerialNo=""" & mcs_TNDH & """ />"
                ' The two blank rows match the two camera type layouts: with no fixed manufacturer
                ' the row needs a Manufacturer choice, otherwise it takes its MfrID from mi_ID.
                Case GeneralDataMaintenanceTypes.GDM_CameraTypes
                    If mi_ID = -1 Then
                        s_BlankRow = "<Data CmrTypeID=""-1"" MfrID=""-1"" MfrDsc=""" & mcs_PS & """ CmrTypeDsc=""" _
                                    & mcs_TNDH & """ />"
                    Else
                        s_BlankRow = "<Data CmrTypeID=""-1"" MfrID=""" & CStr(mi_ID) & """ CmrTypeDsc=""" _
                                    & mcs_TNDH & """ />"
                    End If
                ' The custom data set comes from mi_ID, so LoadData must have run for this kind
                ' before New is pressed, as it must for lens and strobe types.
                Case GeneralDataMaintenanceTypes.GDM_CustomData
                    s_BlankRow = "<Data CDID=""-1"" CDSID=""" & CStr(mi_ID) & """ DataValue=""" _
                                    & mcs_TNDH & """ />"

                Case GeneralDataMaintenanceTypes.GDM_Film
                    s_BlankRow = "<Data FilmID=""-1"" MfrID=""-1"" MfrDsc=""" & mcs_PS _
                                & """ FilmDsc=""" & mcs_TNDH & """ FSpeedID=""-1"" FSpeed=""" & mcs_PS & """ />"
                Case GeneralDataMaintenanceTypes.GDM_FilmSpeeds
                    s_BlankRow = "<Data FSpeedID=""-1"" Description=""" _
                                    & mcs_TNDH & """ />"
                Case GeneralDataMaintenanceTypes.GDM_FSync
                    s_BlankRow = "<Data FSyncID=""-1"" Description=""" _
                                    & mcs_TNDH & """ />"
                Case GeneralDataMaintenanceTypes.GDM_fStops
                    s_BlankRow = "<Data fSID=""-1"" fSDsc=""" _
                                & mcs_TNDH & """ />"

                Case GeneralDataMaintenanceTypes.GDM_ImageCreators
                    s_BlankRow = "<Data CreatorID=""-1"" Name=""" _
                                    & mcs_TNDH & """ />"
                Case GeneralDataMaintenanceTypes.GDM_Lenses
                    s_BlankRow = "<Data LensID=""-1"" MfrID=""-1"" MfrDsc=""" & mcs_PS _
                                & """ LensTypeID=""-1"" FocalLength=""" & mcs_PS & """ fSMin=""" _
                                & """ fSMax=""" & """ SerialNo=""" & mcs_TNDH & """ />"

                ' Both focal lengths start as placeholders. btnOK_Click fills a missing one from
                ' the other, so once both f-stops are chosen, typing one focal length is enough
                ' for the row to be inserted.
                Case GeneralDataMaintenanceTypes.GDM_LensTypes
                    s_BlankRow = "<Data LensTypeID=""-1"" MfrID=""" & CStr(mi_ID) & """ FocalLengthMin=""" & mcs_TNDH _
                                & """ FocalLengthMax=""" & mcs_TNDH & """ fSIDMin=""-1"" fSMin=""" & mcs_PS _
                                & """ fSIDMax=""-1"" fSMax=""" & mcs_PS & """ />"
                Case GeneralDataMaintenanceTypes.GDM_Manufacturers
                    s_BlankRow = "<Data MfrID=""-1"" MfrDsc=""" & mcs_TNDH & """ />"

                Case GeneralDataMaintenanceTypes.GDM_MeterSettings
                    s_BlankRow = "<Data MeterID=""-1"" Description=""" _
                                    & mcs_TNDH & """ />"
                Case GeneralDataMaintenanceTypes.GDM_ProgrmMode
                    s_BlankRow = "<Data PModeID=""-1"" Description=""" _
                                    & mcs_TNDH & """ />"
                Case GeneralDataMaintenanceTypes.GDM_SSpeeds
                    ' Sqnc starts at 0 and is replaced by ValueChange once a description is typed.
                    s_BlankRow = "<Data SSID=""-1"" SSDsc=""" _
                                & mcs_TNDH & """ Sqnc=""0"" />"

                Case GeneralDataMaintenanceTypes.GDM_Strobes
                    s_BlankRow = "<Data StrobeID=""-1"" MfrID=""-1"" MfrDsc=""" & mcs_PS _
                                & """ StrobeTypeID=""-1"" StrobeTypeDsc=""" & mcs_PS & """ SerialNo=""" _
                                & mcs_TNDH & """ />"

                Case GeneralDataMaintenanceTypes.GDM_StrobeTypes
                    s_BlankRow = "<Data StrobeTypeID=""-1"" MfrID=""" & CStr(mi_ID) _
                                & """ StrobeTypeDsc=""" & mcs_TNDH & """ />"
            End Select

            ' Add the new item to the grid.
            dgGeneralData.AddItem(s_BlankRow, DG_ItemStructure.DG_IS_XML_Attributes, DG_ItemStatus.DG_IS_New, False)
            dgGeneralData.EnsureVisible(dgGeneralData.Rows - 1)
        End If

    End Sub

    ''' <summary>
    ''' Writes the grid back through me_DAL one row at a time, then closes with OK. Each row's
    ''' Status decides the call: modified rows become updates, new rows become inserts unless they
    ''' still show a placeholder, and rows with any other status are not written. A new row that
    ''' still has a placeholder is dropped without a message.
    ''' </summary>
    Protected Overrides Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim s_Msg As String
        Dim s_MsgCaption As String
        Dim xmlCurr As XmlNode
        Dim xmlData As XmlDocument
        Dim DGStatus As DataGrid.DataGrid.DG_ItemStatus
        Dim sTmp As String
        Dim s_Low As String
        Dim s_High As String
        Dim xmlNode As XmlNode
        Dim i_DataRow As Integer

        ' The rows come back as children of the document's first node, each carrying the Status
        ' value that GetXMLText reads below.
        xmlData = dgGeneralData.GetXML(-1, False, "Data")
        i_DataRow = 0
        ' i_DataRow advances once per XML child, so it names the matching grid row only while
        ' GetXML returns every grid row in grid order. GridRowIsForNew reads the grid, not the XML.
        For Each xmlCurr In xmlData.ChildNodes(0).ChildNodes
            ' Determine how the record is to be updated.
            DGStatus = AF_Utils.GetXMLText(xmlCurr, "Status", True, "", "")
            Select Case mi_GDMType

                Case GeneralDataMaintenanceTypes.GDM_Cameras
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            ' A new row that still shows a placeholder is incomplete: either a
                            ' blank row never filled in, or one whose drop-down was left at Please
                            ' Select.
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_CameraTypes
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New

                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_CustomData
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_Film
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_FilmSpeeds
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_fStops
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_FSync
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_FlashSync_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_FlashSync_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_ImageCreators
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_Lenses
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Lens_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Lens_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If

                    End Select

                ' Focal lengths are put in order before writing. If only one is numeric, it is
                ' copied to the other, and if min exceeds max the two are swapped: 200 and 70
                ' become 70 and 200, and 50 with a placeholder becomes 50 and 50. The comparison
                ' uses CInt, so 70.4 and 70.2 both round to 70 and stay in their order. A row with
                ' neither value numeric is not written at all, whatever its status.
                Case GeneralDataMaintenanceTypes.GDM_LensTypes
                    s_Low = AF_Utils.GetXMLText(xmlCurr, "FocalLengthMin", False, "", "")
                    s_High = AF_Utils.GetXMLText(xmlCurr, "FocalLengthMax", False, "", "")
                    If IsNumeric(s_Low) Or IsNumeric(s_High) Then

                        ' Just swap if needed for rows that are part complete.

                        If Not IsNumeric(s_Low) Then
                            s_Low = s_High
                        End If
                        If Not IsNumeric(s_High) Then
                            s_High = s_Low
                        End If
                        If CInt(s_Low) > CInt(s_High) Then
                            sTmp = s_Low
                            s_Low = s_High
                            s_High = sTmp
                        End If
                        ' SelectSingleNode expects each field as a child element named after it;
                        ' the corrected text replaces what the grid supplied.
                        xmlNode = xmlCurr.SelectSingleNode("FocalLengthMin")
                        xmlNode.InnerText = s_Low
                        xmlNode = xmlCurr.SelectSingleNode("FocalLengthMax")
                        xmlNode.InnerText = s_High
                        ' The grid takes them too: GridRowIsForNew reads the grid, where a focal
                        ' length left untyped still shows mcs_TNDH.
                        dgGeneralData.CellText(i_DataRow, "FocalLengthMin") = s_Low
                        dgGeneralData.CellText(i_DataRow, "FocalLengthMax") = s_High

                        Select Case DGStatus
                            Case DG_ItemStatus.DG_IS_IsModified
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LensTypes_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                            Case DG_ItemStatus.DG_IS_New
                                If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                    ' Skip blank vlues more or less.
                                Else
                                    me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LensTypes_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                                End If
                        End Select

                    End If

                Case GeneralDataMaintenanceTypes.GDM_Manufacturers
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_MeterSettings
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_MeterSettings_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_MeterSettings_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If

                    End Select

                Case GeneralDataMaintenanceTypes.GDM_ProgrmMode
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_ProgramModes_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_ProgramModes_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_SSpeeds
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_Strobes
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Strobes_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Strobes_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

                Case GeneralDataMaintenanceTypes.GDM_StrobeTypes
                    Select Case DGStatus
                        Case DG_ItemStatus.DG_IS_IsModified
                            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_STypes_Update, xmlCurr.OuterXml, s_Msg, Nothing)
                        Case DG_ItemStatus.DG_IS_New
                            If GridRowIsForNew(dgGeneralData, i_DataRow) Then
                                ' Skip blank vlues more or less.
                            Else
                                me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_STypes_Insert, xmlCurr.OuterXml, s_Msg, Nothing)
                            End If
                    End Select

            End Select
            i_DataRow = i_DataRow + 1
        Next

        ' Callers of ShowDialog, such as p_NewDropDownItem, test for this OK result before they
        ' reload their lists.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

#End Region ' Buttons

#Region "DataGrid Functions"
    ''' <summary>
    ''' Only cameras, lenses and strobes have a type column that depends on the manufacturer, so
    ''' other kinds ignore the event. Each call names its manufacturer and type columns and the ID
    ''' and display fields of its type list.
    ''' </summary>
    Private Sub dgGeneralData_DropDownSelect(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.DropDownEventArgs) Handles dgGeneralData.DropDownSelect

        Select Case mi_GDMType
            Case GeneralDataMaintenanceTypes.GDM_Cameras
                p_FillDropDown(e, mci_colIdx_C_MfrDsc, mci_colIdx_C_CTDsc, _
                        PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_ForMfr_List, _
                        "CmrTypeID", "CmrTypeDsc")
            Case GeneralDataMaintenanceTypes.GDM_Lenses
                p_FillDropDown(e, mci_colIdx_L_MfrDsc, mci_colIdx_L_LTDsc, _
                        PC_DAL.PC_ProcessIdentifiers.PC_PI_LensTypes_ForMfr_List, _
                        "LensTypeID", mcs_Format_LensType)
            Case GeneralDataMaintenanceTypes.GDM_Strobes
                p_FillDropDown(e, mci_colIdx_S_MfrDsc, mci_colIdx_S_STDsc, _
                        PC_DAL.PC_ProcessIdentifiers.PC_PI_STypes_ForMfr_List, _
                        "StrobeTypeID", "StrobeTypeDsc")
        End Select

    End Sub

    ''' <summary>
    ''' Each type drop-down is loaded for the whole column, so moving to a row with a different
    ''' manufacturer must reload it, or the list would still show the previous row's types. Column 4
    ''' is used as a literal for all three kinds because cameras, lenses and strobes all place the
    ''' type there. Moving between two rows with MfrID 3 reads nothing; moving from 3 to 5 reads the
    ''' types for MfrID 5.
    ''' </summary>
    Private Sub dgGeneralData_AfterSelectionChange(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.SelectionChangeEventArgs) Handles dgGeneralData.AfterSelectionChange
        ' Check if manufacturer has changed.
        ' If so - reload the Types drop down.

        Dim i_LastMfrID As Integer
        Dim i_NewMfrID As Integer
        Dim s_Data As String
        Dim s_Params As String

        ' The MfrID text is converted to Integer implicitly; a blank row gives -1, the ID
        ' btnNew_Click put there.
        i_LastMfrID = dgGeneralData.CellText(e.LastRow, "MfrID")
        i_NewMfrID = dgGeneralData.CellText(e.NewRow, "MfrID")

        If Not i_LastMfrID = i_NewMfrID Then
            s_Params = "<Data MfrID=""" & CStr(i_NewMfrID) & """ />"
            Select Case mi_GDMType

                Case GeneralDataMaintenanceTypes.GDM_Cameras
                    s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_ForMfr_List, s_Params)
                    dgGeneralData.LoadDropDown(4, "CmrTypeID", "CmrTypeDsc", s_Data, False, True)
                Case GeneralDataMaintenanceTypes.GDM_Lenses
                    s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_LensTypes_ForMfr_List, s_Params)
                    dgGeneralData.LoadDropDown(4, "LensTypeID", mcs_Format_LensType, s_Data, False, True)
                Case GeneralDataMaintenanceTypes.GDM_Strobes
                    s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_STypes_ForMfr_List, s_Params)

                    dgGeneralData.LoadDropDown(4, "StrobeTypeID", "StrobeTypeDsc", s_Data, False, True)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Chooses what to open by the data field of the column where a new item was requested: which
    ''' maintenance kind, and which list to reload afterwards. Kinds tied to a manufacturer get the
    ''' row's MfrID in their parameters, so the nested form lists and creates entries for that
    ''' manufacturer only. The free-standing lists get no parameters.
    ''' </summary>
    Private Sub dgGeneralData_NewDropDownItem(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.NewDropDownItemEventArgs) Handles dgGeneralData.NewDropDownItem

        Dim i_MfrID As Integer
        Dim s_Mfr As String
        Dim s_Data As String
        Dim frmNewDropDown As frmGeneralDataMaint
        Dim i_MfrIDLens As Integer

        Select Case e.DataField
            Case "CmrTypeDsc"
                i_MfrID = dgGeneralData.CellText(e.Row, mci_colIdx_C_MfrID)
                p_NewDropDownItem(e, GeneralDataMaintenanceTypes.GDM_CameraTypes, _
                                    "<Data MfrID=""" & CStr(i_MfrID) & """ />", _
                                    PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_ForMfr_List, _
                                    mci_colIdx_C_CTDsc, _
                                    "CmrTypeID", "CmrTypeDsc")
            ' f-stops need no parameters and are set up by the nested form's Load handler, so this
            ' path skips the LoadData call that p_NewDropDownItem makes. On OK it reloads both
            ' f-stop columns from one read because they share the list.
            Case "fSMin", "fSMax"
                frmNewDropDown = New frmGeneralDataMaint(Me, GeneralDataMaintenanceTypes.GDM_fStops)
                If frmNewDropDown.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                    ' The controller chain is told that the f-stop list may have changed, as
                    ' p_NewDropDownItem tells it for the other lists.
                    Dim Msg As New AppFrame.AF_Notify(Me, Me)
                    Msg.Message = PC_Main.PC_NotifyMessages.PC_NM_NewLookupData
                    Msg.Params = "<Data DataType=""" & GeneralDataMaintenanceTypes.GDM_fStops & """ />"
                    Controller.Notify(Msg)

                    ' Reload all fStop lists in case new entries were created.
                    s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_List, "")
                    dgGeneralData.LoadDropDown(mci_colIdx_LT_fSMin, "fSID", "fSDsc", s_Data, False, True)
                    dgGeneralData.LoadDropDown(mci_colIdx_LT_fSMax, "fSID", "fSDsc", s_Data, False, True)

                Else
                    e.Cancel = True
                End If

                frmNewDropDown.Close()
                frmNewDropDown.Dispose()
                frmNewDropDown = Nothing

            Case "FSpeed"
                p_NewDropDownItem(e, GeneralDataMaintenanceTypes.GDM_FilmSpeeds, "", _
                        PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_List, mci_colIdx_FLM_FSpeed, "FSpeedID", "Description")

            Case "MfrDsc"
                p_NewDropDownItem(e, GeneralDataMaintenanceTypes.GDM_Manufacturers, "", _
                                    PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_List, e.Col, "MfrID", "MfrDsc")

            ' Matches the lens Type column by its data field, which is the format string itself.
            Case mcs_Format_LensType

                i_MfrIDLens = dgGeneralData.CellText(e.Row, mci_colIdx_L_MfrID)
                s_Mfr = dgGeneralData.CellText(e.Row, mci_colIdx_L_MfrDsc)

                ' MfrDsc is escaped with SecurityElement.Escape because it goes inside an XML
                ' attribute; otherwise a name containing a quote or an ampersand would make
                ' LoadXml fail in the nested form's setup.
                p_NewDropDownItem(e, GeneralDataMaintenanceTypes.GDM_LensTypes, _
                                    "<Data MfrID=""" & CStr(i_MfrIDLens) & """ MfrDsc=""" & System.Security.SecurityElement.Escape(s_Mfr) & """ />", _
                                    PC_DAL.PC_ProcessIdentifiers.PC_PI_LensTypes_ForMfr_List, _
                                    mci_colIdx_L_LTDsc, _
                                    "LensTypeID", mcs_Format_LensType)

            Case "StrobeTypeDsc"
                i_MfrID = dgGeneralData.CellText(e.Row, mci_colIdx_S_MfrID)
                p_NewDropDownItem(e, GeneralDataMaintenanceTypes.GDM_StrobeTypes, _
                                    "<Data MfrID=""" & CStr(i_MfrID) & """ />", _
                                    PC_DAL.PC_ProcessIdentifiers.PC_PI_STypes_ForMfr_List, _
                                    mci_colIdx_S_STDsc, _
                                    "StrobeTypeID", "StrobeTypeDsc")

        End Select
    End Sub

    Private Sub dgGeneralData_ValueChange(ByVal sender As DataGrid.DataGrid, _
                                        ByVal e As DataGrid.DataGrid.ValueChangeEventArgs) Handles dgGeneralData.ValueChange

        ' If the changes are on the shutter speed form.
        ' then whatever the user enters, the sequence must
        ' be calculated as such for instance...
        ' 1/15 -> .0667
        ' 1/30 -> .0333
        ' 1/60 -> .0167
        '
        ' So at least the calculations will be consistent.
        '
        ' -- Personally I would go for .0616 instead of .0667
        ' But calulations are as in the book.

        Select Case mi_GDMType
            Case GeneralDataMaintenanceTypes.GDM_SSpeeds
                Select Case e.DataField
                    Case "SSDsc"
                        ' Worked examples: typing "1/250" stores 0.004, "2" stores 2, and text
                        ' with no number, such as "Bulb", stores 0. CStr turns the result into the
                        ' cell text.
                        dgGeneralData.CellText(e.Row, mci_colIdx_SS_Sqnc) = CStr(CalcShutterSpeedSequence(e.NewValue))
                End Select
        End Select
    End Sub

#End Region ' DataGrid Functions

    Private Sub frmGeneralDataMaint_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' me_DAL is Nothing from here on, so no read or write may follow Close on this form; a
        ' second Close (a caller's, after ShowDialog) finds it released already.
        If me_DAL Is Nothing Then Exit Sub
        me_DAL.Detach()
        me_DAL = Nothing
    End Sub

    ''' <summary>
    ''' Builds the grid for every kind that needs no parent key. The four kinds that do need one
    ''' (camera, lens and strobe types, and custom data) have no case here; LoadData builds their
    ''' grid, and the caller runs it before showing the form, as p_NewDropDownItem does. The simple
    ''' lookup kinds share one layout: a hidden ID in column 0 and a 227 pixel editable column 1, in
    ''' a 248 pixel grid.
    ''' </summary>
    Private Sub frmGeneralDataMaint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim s_Data As String

        Select Case mi_GDMType

            Case GeneralDataMaintenanceTypes.GDM_Cameras
                p_Setup_Cameras()

            Case GeneralDataMaintenanceTypes.GDM_Film
                p_Setup_Films()

            Case GeneralDataMaintenanceTypes.GDM_FilmSpeeds
                dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "FSpeedID", "") ' 0
                dgGeneralData.AddColumn(227, "Film Speed (iso/asa)", "", HorizontalAlignment.Left, _
                                        DG_ColEditOptions.DG_CE_Manual, "Description", "") ' 1
                s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmSpeed_List, "")
                dgGeneralData.LoadXML(s_Data, "", True, False)
                dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
                Me.Size = New Drawing.Size(272, mci_FormHeight)
                Me.Text = "Film Speed Maintenance"

            Case GeneralDataMaintenanceTypes.GDM_fStops
                dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "fSID", "") ' 0
                dgGeneralData.AddColumn(227, "fStop", "", HorizontalAlignment.Left, _
                                        DG_ColEditOptions.DG_CE_Manual, "fSDsc", "") ' 1
                s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_List, "")
                dgGeneralData.LoadXML(s_Data, "", True, False)
                dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
                Me.Size = New Drawing.Size(272, mci_FormHeight)
                Me.Text = "f-Stop Maintenance"

            Case GeneralDataMaintenanceTypes.GDM_FSync
                dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "FSyncID", "") ' 0
                dgGeneralData.AddColumn(227, "Flash Sync.", "", HorizontalAlignment.Left, _
                                        DG_ColEditOptions.DG_CE_Manual, "Description", "") ' 1
                s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FlashSync_List, "")
                dgGeneralData.LoadXML(s_Data, "", True, False)
                dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
                Me.Size = New Drawing.Size(272, mci_FormHeight)
                Me.Text = "Flash Sync. Maintenance"

            Case GeneralDataMaintenanceTypes.GDM_ImageCreators
                dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CreatorID", "") ' 0
                dgGeneralData.AddColumn(227, "Image Creator", "", HorizontalAlignment.Left, _
                                        DG_ColEditOptions.DG_CE_Manual, "Name", "") ' 1
                s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_List, "")
                dgGeneralData.LoadXML(s_Data, "", True, False)
                dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
                Me.Size = New Drawing.Size(272, mci_FormHeight)
                Me.Text = "Image Creator Maintenance"

            Case GeneralDataMaintenanceTypes.GDM_Lenses
                p_Setup_Lenses()

            Case GeneralDataMaintenanceTypes.GDM_Manufacturers
                dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID", "") ' 0
                dgGeneralData.AddColumn(227, "Manufacturer Description", "", HorizontalAlignment.Left, _
                                        DG_ColEditOptions.DG_CE_Manual, "MfrDsc", "") ' 1
                s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_List, "")
                dgGeneralData.LoadXML(s_Data, "", True, False)
                dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
                Me.Size = New Drawing.Size(272, mci_FormHeight)
                Me.Text = "Manufacturer Maintenance"

            Case GeneralDataMaintenanceTypes.GDM_MeterSettings
                dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MeterID", "") ' 0
                dgGeneralData.AddColumn(227, "Meter Setting", "", HorizontalAlignment.Left, _
                                        DG_ColEditOptions.DG_CE_Manual, "Description", "") ' 1
                s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_MeterSettings_List, "")
                dgGeneralData.LoadXML(s_Data, "", True, False)
                dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
                Me.Size = New Drawing.Size(272, mci_FormHeight)
                Me.Text = "Meter Setting Maintenance"

            Case GeneralDataMaintenanceTypes.GDM_ProgrmMode
                dgGeneralData.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "PModeID", "") ' 0
                dgGeneralData.AddColumn(227, "Program Mode", "", HorizontalAlignment.Left, _
                                        DG_ColEditOptions.DG_CE_Manual, "Description", "") ' 1
                s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ProgramModes_List, "")
                dgGeneralData.LoadXML(s_Data, "", True, False)
                dgGeneralData.Size = New System.Drawing.Size(248, dgGeneralData.Height)
                Me.Size = New Drawing.Size(272, mci_FormHeight)
                Me.Text = "Program Mode Maintenance"

            Case GeneralDataMaintenanceTypes.GDM_SSpeeds
                p_Setup_SSpeeds()

            Case GeneralDataMaintenanceTypes.GDM_Strobes
                p_Setup_Strobes()
        End Select

    End Sub
    ''' <summary>
    ''' Entry point for the four kinds that belong to a parent record; for any other kind nothing is
    ''' done, which is why an empty s_Params does no harm for them. Camera, lens and strobe types
    ''' need MfrID, lens types also need MfrDsc for the title, and custom data needs CDSID.
    ''' </summary>
    Public Sub LoadData(ByVal s_Params As String)

        ' Data should be in the form of xml, such as..
        ' <Data MfrID="3" MfrDsc="Nikon" />

        Select Case mi_GDMType
            Case GeneralDataMaintenanceTypes.GDM_CameraTypes
                p_Setup_CameraTypes(s_Params)
            Case GeneralDataMaintenanceTypes.GDM_CustomData
                p_Setup_CustomData(s_Params)
            Case GeneralDataMaintenanceTypes.GDM_LensTypes
                p_Setup_LensTypes(s_Params)
            Case GeneralDataMaintenanceTypes.GDM_StrobeTypes
                p_Setup_StrobeTypes(s_Params)
        End Select
    End Sub

    ''' <summary>
    ''' Passes messages from nested forms and other senders up to this form's controller, except
    ''' those whose Sender is the controller itself, so a message is never sent straight back to
    ''' where it came from. Through a chain of nested forms, a message climbs one level at a time.
    ''' </summary>
    Public Overrides Sub Notify(ByRef Msg As AppFrame.AF_Notify)

        ' Simply pass the message to the controller
        ' so all concerned parties know of it.

        If Not Msg.Sender Is Controller Then
            Controller.Notify(Msg)
        End If
    End Sub

    ''' <summary>
    ''' Turns a shutter speed description into a number. Text containing a slash is split at the
    ''' first slash and the numerator is divided by the denominator, so "1/125" gives 0.008. A plain
    ''' number passes through as its value, and anything else gives 0. With no declared return type,
    ''' the result comes back as an Object holding a Double.
    ''' </summary>
    Public Shared Function CalcShutterSpeedSequence(ByVal s_SSValue As String)
        Dim s_Numerator As String
        Dim s_Denominator As String
        Dim i_Pos As Integer

        i_Pos = s_SSValue.IndexOf("/")
        If i_Pos >= 0 Then
            ' Is a fraction strictly.
            s_Numerator = s_SSValue.Substring(0, i_Pos)
            ' Takes everything after the slash. For "1/" that is an empty string, and for "1/2/3"
            ' it is "2/3"; IsNumeric rejects both, so each gives 0.
            s_Denominator = s_SSValue.Substring(i_Pos + 1, s_SSValue.Length - (i_Pos + 1))
            If IsNumeric(s_Numerator) And IsNumeric(s_Denominator) Then
                CalcShutterSpeedSequence = CDbl(s_Numerator) / CDbl(s_Denominator)
            Else
                CalcShutterSpeedSequence = 0.0
            End If

        ElseIf IsNumeric(s_SSValue) Then
            ' Seems to be a numeric value already. (1 second minimum for my nimble brain)
            CalcShutterSpeedSequence = CDbl(s_SSValue)

        Else
            CalcShutterSpeedSequence = 0.0
        End If
    End Function
#End Region ' Private Functions

End Class
