' Declares the state of a photography toolbox form: the controls for a depth-of-field calculator
' tab, with film-format and circle-of-confusion choices, alongside embedded web-browser views and
' date, sun, moon and GMT-offset inputs. Fixed lists of f-stops and focus distances are held as
' small XML strings. XmlDocument, page-settings and coordinates-dialog fields are declared here
' but not assigned, so each stays Nothing until code elsewhere in the class sets it.
Option Explicit On 

Imports System.Xml
Imports mshtml
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class frmPTBox
    Inherits AppFrame.AF_TemplateForm

#Region "Controls *********************************************************************"
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents txtFLength As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents tpDOFCalc As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' Radio buttons inside this group box act as one mutually exclusive set, so only one film
    ''' format is checked at a time.
    ''' </summary>
    Friend WithEvents gbFilmFormat As System.Windows.Forms.GroupBox
    Friend WithEvents btnCalc As System.Windows.Forms.Button
    Friend WithEvents rbFF35mm As System.Windows.Forms.RadioButton
    Friend WithEvents rbFF456 As System.Windows.Forms.RadioButton
    Friend WithEvents rbFF6x6 As System.Windows.Forms.RadioButton
    Friend WithEvents chkForward As System.Windows.Forms.CheckBox
    Friend WithEvents txtBearing As System.Windows.Forms.TextBox
    Friend WithEvents rbFF6x7 As System.Windows.Forms.RadioButton
    Friend WithEvents rbFF6x9 As System.Windows.Forms.RadioButton
    Friend WithEvents rbFF4x5 As System.Windows.Forms.RadioButton
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents btnCoOrds As System.Windows.Forms.Button
    Friend WithEvents lblFL As System.Windows.Forms.Label
    Friend WithEvents rbFF8x10 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Options for how the circle of confusion is chosen: from the format's short side, from its
    ''' diagonal, or a custom value.
    ''' </summary>
    Friend WithEvents gbCofC As System.Windows.Forms.GroupBox
    Friend WithEvents rbCofCShortSide As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents rbCofCDiagonal As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' ActiveX web-browser control hosted through the AxSHDocVw interop wrapper, like wbRS, wbDT
    ''' and wbLunaPhases.
    ''' </summary>
    Friend WithEvents wbRSWithin As AxSHDocVw.AxWebBrowser
    Friend WithEvents rbCofCCustom As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents wbRS As AxSHDocVw.AxWebBrowser
    Friend WithEvents wbDT As AxSHDocVw.AxWebBrowser
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents wbLunaPhases As AxSHDocVw.AxWebBrowser
    Friend WithEvents chkDTMoon As System.Windows.Forms.CheckBox
    Friend WithEvents chkDTSun As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtGMTDeviation As System.Windows.Forms.TextBox

    Private components As System.ComponentModel.IContainer
#End Region

#Region "Declarations *****************************************************************"

#Region "Locals"
    ''' <summary>
    ''' Starts at 0 until assigned, as Integer fields default to zero.
    ''' </summary>
    Private mi_prt_DOFIdx As Integer

#End Region

#Region "Constants"
    ''' <summary>
    ''' Seven full f-stops, each about √2 times the one before, so each halves the light: 2.8 ×
    ''' 1.414 ≈ 4, and 4 × 1.414 ≈ 5.66, shown as 5.6.
    ''' </summary>
    Private Const mcs_fStops As String = "<fStops>" & _
                                         "<fS>2.8</fS>" & _
                                         "<fS>4</fS>" & _
                                         "<fS>5.6</fS>" & _
                                         "<fS>8</fS>" & _
                                         "<fS>11</fS>" & _
                                         "<fS>16</fS>" & _
                                         "<fS>22</fS>" & _
                                         "</fStops>"

    ''' <summary>
    ''' Seven focus distances under an FDs root element; the values double from 1 to 16, then jump
    ''' to 25 and 100.
    ''' </summary>
    Private Const mcs_FocusDistances As String = "<FDs><FD>1</FD><FD>2</FD><FD>4</FD><FD>8</FD><FD>16</FD><FD>25</FD><FD>100</FD></FDs>"

    ' default Coc is 0.254mm or 1/100 of an inch
    Private Const mcd_CofC As Double = 0.254
    ''' <summary>
    ''' Eight inches in millimetres: 8 × 25.4 = 203.2.
    ''' </summary>
    Private Const mcd_8inmm As Double = 203.2

    ''' <summary>
    ''' Diagonal of an 8x10 inch sheet in millimetres: √(203.2² + 254²) = √105806.24 ≈ 325.2787.
    ''' </summary>
    Private Const mcd_8x10Diagmm As Double = 325.2787
#End Region


#Region "XmlDocuments"
    ''' <summary>
    ''' Nothing until a document is created and assigned.
    ''' </summary>
    Private me_prt_DOFs As XmlDocument
    Private me_prt_HFDs As XmlDocument


#End Region


#Region "Arrays"
#End Region

#Region "Indexes"

#End Region

#End Region


#Region "Locals ***********************************************************************"

    ''' <summary>
    ''' Printing page settings; Nothing until assigned.
    ''' </summary>
    Private me_PageSettings As PageSettings

#Region "AstroTBox"

#End Region


#Region "Dynamic Dialogs"
    ''' <summary>
    ''' Coordinates dialog reference; Nothing until an instance is created.
    ''' </summary>
    Private me_CoOrds As frmCoOrdinates

    Private me_quadObj As Integer

#End Region
#Region "IsWithin"

#End Region


#End Region


End Class
