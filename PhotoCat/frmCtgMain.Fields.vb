Imports AppFrame
Imports DataPanel
Imports mvDataTree
Imports System.Xml

Partial Public Class frmCtgMain
    Inherits AF_TemplateForm

    ''Required by the Windows Form Designer

    '*************************************************************************************
    Private WithEvents me_DAL As New PC_DAL("Software\Conquest\PhotoCat")

    Private mb_IsNew As Boolean = True

    Private mi_ImageNum As Integer = -1

    Private mb_NeedPortfolioListGen As Boolean = True

    '   The portfolio that the selected image appears in.
    Private mi_PFInUse As Integer = -1

    ''' <summary>
    ''' Both documents exist from construction, so they are never Nothing unless reassigned.
    ''' </summary>
    Private me_ExtraData As New XmlDocument()
    Private me_CustomDatasets As New XmlDocument()

    Private mb_DoReload As Boolean = False

    Private mb_DoingAutoLoad As Boolean = False
    Private mb_AbortAutoLoad As Boolean = False
    Private ms_AutoLoadMessage As String = ""

    Private mi_NumSubjects As Integer = 0
    Private mb_SubjectsLoaded As Boolean = False

    Public Sub New()

        ' The base constructor runs before InitializeComponent, so base setup is in place before
        ' the designer controls are created.
        MyBase.New(True, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed members are released only on an explicit Dispose call, because on the finalizer
        ' path they may already have been collected.
        If disposing Then
            ' XmlDocument is not IDisposable, so dropping the reference is all that can be done
            ' here.
            me_xmlLBE = Nothing

            'Required by the Windows Form Designer
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed on both paths, after this form's own members.
        MyBase.Dispose(disposing)
    End Sub

End Class
