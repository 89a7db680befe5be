''' <summary>
''' Dialog that lists rows from an XML document in a grid and hands back the row the user picks, as
''' XML. A caller passes the data to LoadData, shows the dialog, and reads SelectedData once it
''' closes with OK. The DSType value in the document's first child node decides the grid's columns,
''' the caption and the width of both the grid and the form.
''' </summary>
Public Class frmDataList
	Inherits AppFrame.AF_TemplateForm

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

       ''' <summary>
       ''' DSType is converted with CType, so its text must be the number of a member, counted in
       ''' this order: DS_AutoLoadErrors is 0, DS_CustomData 1, DS_ExportErrors 2, DS_Portfolios 3.
       ''' </summary>
       Enum DataSelectors
           DS_AutoLoadErrors
           DS_CustomData
           DS_ExportErrors
           DS_Portfolios
       End Enum
       ''' <summary>
       ''' Stays empty unless a row was selected when OK was pressed or a row was double-clicked.
       ''' </summary>
       Private ms_SelectedData As String = ""

       Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
           ' SelectedIndex is -1 when no row is selected; SelectedData then keeps its previous
           ' value, yet the dialog still closes with OK.
           If Me.dgData.SelectedIndex <> -1 Then
               ms_SelectedData = dgData.GetXML(dgData.SelectedIndex, False, "Data").OuterXml
           End If

           Me.DialogResult = DialogResult.OK
       End Sub
	Private Sub dgData_DoubleClick(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.ClickEventArgs) Handles dgData.DoubleClick
		' Double-clicking takes the selected row and closes the dialog as if OK had been pressed.
		ms_SelectedData = dgData.GetXML(dgData.SelectedIndex, False, "Data").OuterXml
		Me.DialogResult = DialogResult.OK
		Me.Hide()
	End Sub

	Private Sub p_LoadData(ByVal e_XML As Xml.XmlDocument, _
                              ByVal b_AsAttributes As Boolean)
		Dim e_DataType As DataSelectors = _
		 CType(AppFrame.AF_Utils.GetXMLText(e_XML.ChildNodes(0), "DSType", True, "", ""), DataSelectors)

		Select Case e_DataType
               Case DataSelectors.DS_CustomData
                   ' The zero-width first column carries the ID without showing it, beside the
                   ' visible label.
                   dgData.AddColumn(0, "", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "CDSID", "")
                   dgData.AddColumn(251, "Data Set", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Label", "")

                   Me.Text = "Select A Data Set"
                   dgData.Size = New Size(272, Me.dgData.Height)

                   ' The form is kept 24 wider than the grid: 272 to 296 here, 706 to 730 for the
                   ' error lists.
                   Me.Size = New Size(296, Me.Height)
               Case DataSelectors.DS_Portfolios
                   dgData.AddColumn(0, "", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "PFID", "")
                   dgData.AddColumn(251, "Portfolio", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "PFDsc", "")

                   Me.Text = "Select A Portfolio"
                   dgData.Size = New Size(272, Me.dgData.Height)

                   Me.Size = New Size(296, Me.Height)
               Case DataSelectors.DS_AutoLoadErrors
                   dgData.AddColumn(85, "Image Number", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "ImageNum", "")
                   dgData.AddColumn(350, "Image File", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "ImageFile", "")
                   dgData.AddColumn(250, "Error", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Error", "")

                   Me.Text = "Auto-load Errors"
                   dgData.Size = New Size(706, Me.dgData.Height)

                   Me.Size = New Size(730, Me.Height)
               Case DataSelectors.DS_ExportErrors
                   dgData.AddColumn(85, "Image Number", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "ImageNum", "")
                   dgData.AddColumn(350, "Source File", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "ImageFile", "")
                   dgData.AddColumn(250, "Error", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Error", "")

                   Me.Text = "Export Errors"
                   dgData.Size = New Size(706, Me.dgData.Height)

                   Me.Size = New Size(730, Me.Height)
		End Select

		' Columns are set up before the rows are loaded.
		dgData.LoadXML(e_XML, "", True, b_AsAttributes)
		' The first row is preselected so OK returns it; with no rows, OK stays disabled.
		If dgData.Rows > 0 Then
			dgData.SelectedIndex = 0
		Else
			btnOK.Enabled = False
		End If
	End Sub
	Public Sub LoadData(ByVal s_Data As String, Optional ByVal b_AsAttributes As Boolean = False)
		Dim e_Doc As New Xml.XmlDocument
		' Text that is not well-formed XML raises an error here, before the grid is touched.
		e_Doc.LoadXml(s_Data)

		p_LoadData(e_Doc, b_AsAttributes)
	End Sub
	Public Sub LoadData(ByVal e_XML As Xml.XmlDocument, Optional ByVal b_AsAttributes As Boolean = False)
		p_LoadData(e_XML, b_AsAttributes)
	End Sub

	Public ReadOnly Property SelectedData() As String
		Get
			Return ms_SelectedData
		End Get
	End Property
End Class
