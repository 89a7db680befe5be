' Responds to notifications sent to the catalogue form. The message's XML parameters are parsed
' once, then the message kind decides the work: load an image by its number, react to portfolio
' list changes, reload the film speed list, or show and hide the camera data, custom data and
' subject tabs when options change. Removed tab pages stay in fields so they can be added back,
' and image data is reloaded into them only for an existing image with a numeric number. Messages
' the form does not handle go on to the controller. A module declares a Win32 SendMessage import
' with tab-control hit-test types.
Imports System.Xml
Imports Microsoft.Win32
Imports AppFrame
Imports DirSelector
Imports LogiBox

Partial Public Class frmCtgMain
    Inherits AppFrame.AF_TemplateForm


#Region " Declarations "

    ' booleans

    ' i

    ' xml

    ' tabpages
    Private me_tpCameraData As TabPage
    ''' <summary>
    ''' These tab pages are held so they can be taken out of their tab controls and added back later
    ''' by the option handlers.
    ''' </summary>
    Private me_tpCustomData As TabPage
    Private me_tpSubjects As TabPage

    'dal

    ' booleans

    ' controls
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tcTrees As System.Windows.Forms.TabControl
    Friend WithEvents txtINum As System.Windows.Forms.TextBox
    Friend WithEvents btnAddToPF1 As System.Windows.Forms.Button
    Friend WithEvents lblPF As System.Windows.Forms.Label
    Friend WithEvents dcASA As DataCombo.DataCombo
    Friend WithEvents pbImageBanner As System.Windows.Forms.PictureBox
    Friend WithEvents dpCustomData As DataPanel.DataPanel
    Friend WithEvents mvdtSubjects As mvDataTree.mvDataTree

#End Region

#Region " Notify/Validation/Dataload etc "

    ''' <summary>
    ''' Handles notifications sent to the form
    ''' </summary>
    ''' <param name="Msg">The message details</param>
    ''' <remarks></remarks>
    Public Overrides Sub Notify(ByRef Msg As AppFrame.AF_Notify)

        ' Adds to from others must be grouped up at the top

        Dim oNode As XmlDocument
        oNode = New XmlDocument

        ' Bad or empty Params is ignored, so the message still reaches the dispatch below,
        ' including forwarding to the controller.
        Try
            oNode.LoadXml(Msg.Params)
        Catch ex As Exception
        End Try

        Select Case Msg.Message
            Case PC_Main.PC_NotifyMessages.PC_NM_SetImageNum
                'Code to comply with the inclusion of an Image Browser - refer to form level notification handler
                'in frmMain

                txtINum.Text = AF_Utils.GetXMLText(oNode.ChildNodes(0), "ImageNum", True, "", "")
                p_LoadFormData(txtINum.Text, 0, frmOverwriteOptions.OverwriteOptions.OWO_Always)

            Case PC_Main.PC_NotifyMessages.PC_NM_PortFolio_ListChange
                Dim iPFID As Integer, sDelState As String
                ' A missing PFID reads as 0 and a missing Delete as "n", so only an explicit "Y"
                ' for the portfolio in use clears it.
                iPFID = AF_Utils.GetXMLText(oNode.ChildNodes(0), "PFID", True, "0", "")
                sDelState = AF_Utils.GetXMLText(oNode.ChildNodes(0), "Delete", True, "n", "")

                ' For example, with Delete="Y" and PFID equal to mi_PFInUse, the add button is
                ' hidden, the label is cleared and mi_PFInUse becomes -1.
                If sDelState = "Y" And iPFID = mi_PFInUse Then
                    btnAddToPF1.Visible = False
                    mi_PFInUse = -1
                    lblPF.Text = ""
                End If

                ' This flag is set on every list change, not only on deletions, so the portfolio
                ' list is rebuilt later.
                mb_NeedPortfolioListGen = True

            Case PC_Main.PC_NotifyMessages.PC_NM_NewLookupData
                Dim eDataType As frmGeneralDataMaint.GeneralDataMaintenanceTypes
                eDataType = CInt(AF_Utils.GetXMLText(oNode.ChildNodes(0), "DataType", True, "0", ""))
                Select Case eDataType
                    Case frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_FilmSpeeds
                        ' Only film speed changes reload a combo here; other lookup types fall
                        ' through with no action.
                        p_ReloadDC(dcASA, 26, "Description", "FSpeedID")
                End Select
            Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange

                Dim sOption As String = AF_Utils.GetXMLText(oNode.ChildNodes(0), "Option", True, "", "")
                Dim sValue As String = AF_Utils.GetXMLText(oNode.ChildNodes(0), "Value", True, "", "")

                Select Case sOption

                    Case "ShowCameraData"
                        ' show or hide the camera data form
                        If sValue = "no" Then
                            ' Only the exact value "no" hides the page; any other value, an empty
                            ' one included, shows it.
                            tcMain.TabPages.Remove(me_tpCameraData)
                        Else
                            ' put the tab page back in if necessary
                            tcMain.TabPages.Add(me_tpCameraData)
                            If Not mb_IsNew And IsNumeric(txtINum.Text) Then
                                ' The stored image number is cleared before the typed number is
                                ' loaded into the restored page.
                                mi_ImageNum = -1
                                p_LoadFormData(txtINum.Text, 0, frmOverwriteOptions.OverwriteOptions.OWO_Always)
                            End If
                        End If

                    Case "ShowCustomData"
                        ' show or hide the custom data form
                        If sValue = "no" Then
                            tcMain.TabPages.Remove(me_tpCustomData)
                        Else
                            ' put the tab page back in if necessary
                            If me_CustomDatasets.ChildNodes.Count = 0 Then
                                ' need to retrieve the xml structures that are about to be shown
                                Dim sXML As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSets_List, "")
                                ' Custom dataset definitions are fetched only while the cached
                                ' document is empty. The root then gets DSType 1 before the
                                ' panel's fields are built from it.
                                me_CustomDatasets.LoadXml(sXML)
                                AF_Utils.SetXMLAttribute(me_CustomDatasets.ChildNodes(0), "DSType", 1)
                                PC_Main.CustomData_LoadFields(me_CustomDatasets, dpCustomData, me_DAL, True)
                            End If
                            ' The page is added after its fields exist, and the button state is
                            ' set after that.
                            tcMain.TabPages.Add(me_tpCustomData)
                            p_CustomDataButtons_Set()
                            If Not mb_IsNew And IsNumeric(txtINum.Text) Then
                                p_LoadCustomData(mi_ImageNum)
                            End If

                        End If

                    Case "UseImageSubjects"
                        If sValue = "no" Then
                            tcTrees.TabPages.Remove(me_tpSubjects)
                        Else
                            tcTrees.TabPages.Add(me_tpSubjects)

                            If Not mb_SubjectsLoaded Then
                                mvdtSubjects.LoadTree("PC_", "Subjects", me_DAL.DBParams, "Category", "Subject", "ID", "Label")
                                ' The subjects tree is loaded at most once for the form, whatever
                                ' the number of show/hide toggles.
                                mb_SubjectsLoaded = True
                            End If

                            If Not mb_IsNew And IsNumeric(txtINum.Text) Then
                                p_LoadMVCD(mi_ImageNum, 2, mvdtSubjects)
                            End If

                        End If


                End Select
                ' When every main page has been removed, the tab control is hidden and the banner
                ' picture is shown in its place.
                tcMain.Visible = (tcMain.TabPages.Count > 0)
                pbImageBanner.Visible = Not tcMain.Visible
                ' Mono leaves the page that takes the place of a removed selected page hidden.
                If tcMain.Visible Then tcMain.SelectedTab.Show()
                tcTrees.SelectedTab.Show()

            Case Else

                ' not meant for us
                ' pass on to the parent
                If Not Msg.Sender Is Controller Then
                    ' Sender is set to this form while the message is forwarded and then restored,
                    ' because Msg is passed by reference. The guard stops messages from the
                    ' controller going back to it.
                    Dim oTemp As Object = Msg.Sender
                    Msg.Sender = Me
                    Controller.Notify(Msg)
                    Msg.Sender = oTemp
                End If

        End Select

        oNode = Nothing

    End Sub

#End Region


End Class

#Region "Externals Classes"
''' <summary>
''' Constants for the tab-control hit-test message. &amp;H1300S is a Short literal widened to
''' Integer, and 13 is added to it.
''' </summary>
Module DTExternals
    Friend Const TCM_FIRST As Integer = &H1300S
    Friend Const TCM_HITTEST As Integer = TCM_FIRST + 13

    ''' <summary>
    ''' The layout matches the Win32 hit-test block: a point in client coordinates, then the flags
    ''' that the call fills in.
    ''' </summary>
    Friend Structure TCHITTESTINFO
        Dim pt As POINTAPI
        Dim flags As Integer

    End Structure

    Friend Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' lParam is ByRef, so the structure goes to the native call by address and can be written by
    ''' it.
    ''' </summary>
    Friend Declare Function SendMessage Lib "user32" Alias "SendMessage" _
        (ByVal hwnd As IntPtr, _
         ByVal wMsg As Integer, _
         ByVal wParam As Integer, _
         ByRef lParam As TCHITTESTINFO) As Integer

End Module
#End Region
