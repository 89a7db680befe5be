' Holds the search form's per-instance state fields, its constructor and its disposal. The fields
' are shared with the form's other partial-class members, which read and set them.
#Region " Imports "

Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Windows.Forms.DialogResult
Imports System.Xml

#End Region

Partial Public Class frmSearch
    Inherits AppFrame.AF_TemplateForm

#Region " Declarations "

    ''' <summary>
    ''' These four IDs and row indexes start at -1 rather than 0, so a zero can still be told apart
    ''' as a real assigned value.
    ''' </summary>
    Private mi_PFID As Integer = -1
    Private mi_PFRowIdx As Integer = -1
    Private mi_PFDestID As Integer = -1
    Private mi_PFDestRow As Integer = -1
    Private ms_KeyWords As String = ""
    Private mb_OwnerUNION As Boolean = False
    Private mb_AbortSearch As Boolean = False
    Private mb_IsNewSearch As Boolean = False
    Private mb_PFHasChanged As Boolean = False
    Private mb_SettingChecks As Boolean = False

    Private mb_DCNeedsRefresh As Boolean = False
    Private mi_DCSelected As Integer = 0
    Private me_CustomDatasets As New XmlDocument
    Private mb_LocationsNeedsRefresh As Boolean = False
    Private mb_SubjectsNeedsRefresh As Boolean = False

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New(True, True)
        ' The data access object is created before InitializeComponent, so it already exists while
        ' the designer setup runs.
        me_DAL = New PC_DAL("Software\Conquest\PhotoCat")
        InitializeComponent()
    End Sub

    'Required by the Windows Form Designer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only when disposing is True, not on the finalizer path.
        ' The base class is disposed in both cases.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
