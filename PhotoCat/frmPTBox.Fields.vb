' Holds the form's shared state: six HTML documents whose events the form can handle, index
' counters, XML documents for f-stop and focus-distance lists, a two-row numeric table, an
' AstroTBox instance and OpenGL fields. The constructor passes two flags to the template base,
' then builds the designer controls.
Option Explicit On
Option Strict On
Imports System.Xml
Imports System.Xml.XPath
Imports AstroTBox
Imports AppFrame

Partial Public Class frmPTBox
    Inherits AppFrame.AF_TemplateForm

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class attach to each document's events; each field
    ''' starts as a new empty document.
    ''' </summary>
    Private WithEvents me_DOFDoc As New mshtml.HTMLDocumentClass
    Private WithEvents me_AstroDoc As New mshtml.HTMLDocumentClass
    Private WithEvents me_LPDoc As New mshtml.HTMLDocumentClass
    Private WithEvents me_DTDoc As New mshtml.HTMLDocumentClass
    Private WithEvents me_RSDoc As New mshtml.HTMLDocumentClass
    Private WithEvents me_RSWithinDoc As New mshtml.HTMLDocumentClass
    Private mi_FFIndex As Integer = 0
    Private mi_CofCIndex As Integer = 0
    Private mn_CofC As Single = 0
    Private me_fStops As New Xml.XmlDocument
    Private me_FocusDistances As New Xml.XmlDocument
    ''' <summary>
    ''' Bounds 1 and 6 make a 2-by-7 array: the first index picks a row, the second a column, so (1,
    ''' 5) reads 127.
    ''' </summary>
    Private mn_FilmDimensions As Single(,) = New Single(1, 6) {{36, 60, 60, 60, 60, 101.6F, 203.2F}, {24, 45, 60, 70, 90, 127, 254}}
    Private mi_fSIdx As Integer = 0
    Private mi_FDIdx As Integer = 0
    Private mi_RoundingPlaces As Integer = 1
    Private me_AstroTBox As New AstroTBox.AstroTBox
    Private pfd1 As New AppFrame.valtetiaOpenGL.PIXELFORMATDESCRIPTOR
    Private mi_wbIsWithinWidth As Integer = -1
    Private mi_Up As Integer = 30
    Private mi_Clockwise As Integer = 10
    Private mi_ZEye As Double = -1
    Private mi_hRC As Integer = 0
    Private mb_GLIsSetup As Boolean = False

    Private WithEvents me_DOFPrintDoc As System.Drawing.Printing.PrintDocument

    Public Sub New()
        ' VB requires the base constructor to run before InitializeComponent.
        MyBase.New(False, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
