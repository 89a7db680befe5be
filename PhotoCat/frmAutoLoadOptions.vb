' Lets the user pick a folder of images, lists the image files found there in a checkable grid,
' and hands the chosen folder, volume, numbering method and file list back to the caller. On load
' it restores the last folder from the registry and opens the directory selector. Choosing a
' folder, or leaving the folder text box, rebuilds the list, and each rebuild resets the
' selected-count label that the grid's check events keep in step. OK records the folder and
' numbering choice and hides the form, so the caller then reads the read-only properties.
Option Strict On
Option Explicit On 

Imports RegNum.RegTools
Imports Microsoft.Win32
Imports AppFrame

Public Class frmAutoLoadOptions
    Inherits AF_TemplateForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Public Enumerations"

    Public Enum ALO_NumberGenMethods
        ALO_NGM_AlwaysPrompt = 0
        ALO_NGM_AutoCalc = 1
        ALO_NGM_FromImageName = 2
    End Enum

#End Region

#Region "Private Class variables"

    ''' <summary>
    ''' Starts as FromImageName, and keeps that value if OK is never clicked or no numbering radio
    ''' button is checked.
    ''' </summary>
    Private mi_GenMethod As ALO_NumberGenMethods = ALO_NumberGenMethods.ALO_NGM_FromImageName
    Private ms_ImageDir As String
    ''' <summary>
    ''' Set only by the directory selector, so it stays Nothing when the folder was only typed into
    ''' the text box.
    ''' </summary>
    Private ms_ImageVolume As String

#End Region

#Region "Private Control Events"

    Private Sub btnDeselectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeselectAll.Click
        Dim i As Integer

        ' Rows is the row count, so an empty grid skips the loop.
        For i = 0 To dgImageFiles.Rows - 1
            dgImageFiles.Checked(i) = False
        Next i
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ms_ImageDir = txtDirName.Text

        ' If none of the three buttons is checked, the previous method is kept.
        If rbINOAlwaysPrompt.Checked Then
            mi_GenMethod = ALO_NumberGenMethods.ALO_NGM_AlwaysPrompt
        ElseIf rbINOAutoCalc.Checked Then
            mi_GenMethod = ALO_NumberGenMethods.ALO_NGM_AutoCalc
        ElseIf rbINOFromName.Checked Then
            mi_GenMethod = ALO_NumberGenMethods.ALO_NGM_FromImageName
        End If

        ' Hiding rather than closing keeps the controls alive, so FileNameAsTitle and ImageFiles
        ' can still read them.
        Me.Hide()
    End Sub

    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        Dim i As Integer

        For i = 0 To dgImageFiles.Rows - 1
            dgImageFiles.Checked(i) = True
        Next i
    End Sub

    Private Sub dgImageFiles_ItemCheck(ByVal sender As DataGrid.DataGrid, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles dgImageFiles.ItemCheck
        ' The label's text is parsed as a number and adjusted by one per check change, so "3"
        ' becomes "4" on a check; it relies on the rebuild having set it to "0".
        If e.NewValue = CheckState.Checked Then
            lblSelected.Text = CStr(CDbl(lblSelected.Text) + 1)
        Else
            lblSelected.Text = CStr(CDbl(lblSelected.Text) - 1)
        End If
    End Sub

    Private Sub dsImageDir_Selected(ByVal sender As Object, ByVal e As PeldeRex.DirSelector.DSSelectEventArgs) Handles dsImageDir.Selected

        txtDirName.Text = e.Path
        ms_ImageDir = e.Path
        ms_ImageVolume = e.Volume

        ' Same key and value name that the Load handler reads, so the next session starts in this
        ' folder.
        With Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat")
            .SetValue("LastAutoLoadFolder", ms_ImageDir)
            .Close()
        End With

        dsImageDir.InitialFolder = ms_ImageDir

        p_BuildFileList(ms_ImageDir)

    End Sub

    Private Sub frmAutoLoadOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s_Dir As String

        With Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat")
            ' A missing value comes back as the empty default, which selects the executable's
            ' folder below.
            s_Dir = CStr(.GetValue("LastAutoLoadFolder", ""))

            If s_Dir.Length = 0 Then
                dsImageDir.InitialFolder = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
            Else
                dsImageDir.InitialFolder = s_Dir
            End If
            .Close()
        End With

        dgImageFiles.AddColumn(500, "Image File", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "IFile", "")

        ' The form is shown before the selector so the selector opens over the visible dialog.
        Me.Show()
        dsImageDir.ShowDS()
    End Sub

    Private Sub txtDirName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDirName.Validated
        ' Rebuilds the list for a typed path, but ms_ImageDir only picks that path up when OK is
        ' clicked.
        p_BuildFileList(txtDirName.Text)
    End Sub

#End Region

#Region "Private Class Procedures"

    Private Sub p_BuildFileList(ByVal s_ImageDir As String)
        Dim s_Files As String()
        Dim s_ImageType As String
        Dim s_File As String
        Dim s_FileInfo As String
        Dim s_TempNum As String
        Dim s_NewNum As String
        Dim i_Loop As Integer
        Dim s_AddFile As Boolean
        Dim s_ChildFiles() As String
        Dim i_Child As Integer
        Dim s_ImageFiles(5) As String

        ' For a missing folder the grid keeps its old rows, though the counts are still reset
        ' below.
        If Not System.IO.Directory.Exists(s_ImageDir) Then
            MessageBox.Show("Invalid image directory", "Image Auto Load", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            dgImageFiles.Clear()

            s_ImageFiles(0) = "*.jpg"
            s_ImageFiles(1) = "*.jpeg"
            s_ImageFiles(2) = "*.bmp"
            s_ImageFiles(3) = "*.gif"
            s_ImageFiles(4) = "*.png"
            s_ImageFiles(5) = "*.tif"
            s_Files = s_ImageFiles

            ' Only the from-name option recomputes this flag, so for the other numbering methods
            ' every matching file is added.
            s_AddFile = True

            Try
                ' The folder is listed again for each pattern, so rows come out grouped by type in
                ' the order of the array above.
                For Each s_ImageType In s_Files
                    ' Extensions match without regard to case, as on Windows, and "*.tif" also lists
                    ' ".tiff" files, as a three-character extension in a Windows pattern does.
                    s_ChildFiles = System.IO.Directory.GetFiles(s_ImageDir).Where(Function(f) System.IO.Path.GetExtension(f).ToLower.StartsWith(s_ImageType.Substring(1))).ToArray()

                    For i_Child = 0 To s_ChildFiles.Length - 1
                        s_File = s_ChildFiles(i_Child)

                        If rbINOFromName.Checked Then
                            s_FileInfo = System.IO.Path.GetFileNameWithoutExtension(s_File)
                            s_NewNum = ""

                            ' Keeps only the digit characters of the name, so "IMG_0042" yields
                            ' "0042", and a name with no digits is left out of the list.
                            For i_Loop = 0 To s_FileInfo.Length - 1
                                s_TempNum = s_FileInfo.Substring(i_Loop, 1)

                                If IsNumeric(s_TempNum) Then
                                    s_NewNum = s_NewNum & s_TempNum
                                End If
                            Next i_Loop

                            s_AddFile = (s_NewNum.Length > 0)

                        End If

                        If s_AddFile Then
                            dgImageFiles.AddItem(s_File, DataGrid.DataGrid.DG_ItemStructure.DG_IS_TabDelimited, DataGrid.DataGrid.DG_ItemStatus.DG_IS_NoChange, True)
                        End If
                    Next i_Child
                Next s_ImageType
            Catch ex As Exception
                ' An error ends the scan, and rows added before it stay in the grid.
                MessageBox.Show(ex.Message, "Bad Image Load", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If

        ' Runs whether or not the scan succeeded, so the labels always match the grid after a
        ' rebuild.
        lblInList.Text = CStr(dgImageFiles.Rows)
        lblSelected.Text = CStr(0)
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property NumberGenMethod() As ALO_NumberGenMethods
        Get
            Return mi_GenMethod
        End Get
    End Property

    Public ReadOnly Property FileNameAsTitle() As Boolean
        Get
            ' Reads the check box live rather than a value saved at OK.
            Return chkUFN.Checked
        End Get
    End Property

    Public ReadOnly Property ImageDirectory() As String
        Get
            Return ms_ImageDir
        End Get
    End Property

    Public ReadOnly Property ImageVolume() As String
        Get
            Return ms_ImageVolume
        End Get
    End Property

    Public ReadOnly Property ImageFiles() As Xml.XmlDocument
        Get
            ' Builds a new XML document from the grid's rows each time it is read.
            Return dgImageFiles.GetXML(-1, True, "Data")
        End Get
    End Property

#End Region

End Class
