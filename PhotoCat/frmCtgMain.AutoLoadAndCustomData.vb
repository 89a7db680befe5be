' Builds data-tree tabs from XML descriptions, adds images to portfolios, loads per-image custom
' data, and runs a bulk "auto load". The auto load walks a list of image files, gives each one an
' image number, loads its thumbnail and saves it. It reuses the form's own editing path: each file
' is pushed into txtINum, txtIPath and txtIVolume, the thumbnail is refreshed, and then p_Save
' runs. Per-file failures are not thrown. They are added as Error elements to an in-memory
' LoadErrors document, which is shown in a list dialog at the end. The flags mb_DoingAutoLoad and
' mb_AbortAutoLoad are shared with the rest of the form, and the abort flag is checked after every
' file.
Option Strict Off
Option Explicit On 

Imports System.IO
Imports AppFrame

Partial Public Class frmCtgMain
    Inherits AppFrame.AF_TemplateForm

#Region "Custom Dataset Routines"




    ''' <summary>
    ''' Adds one tab page to tcTrees that hosts a data tree built from e_Node's TreeID, Name,
    ''' SubTreeName and NodeName values. b_AsAttributes is passed through unchanged to every
    ''' AF_Utils.GetXMLText call.
    ''' </summary>
    Private Sub p_AddMVCD(ByVal e_Node As Xml.XmlNode, Optional ByVal b_AsAttributes As Boolean = True)

        Dim i_LTID As Integer
        Dim tp As TabPage
        Dim mvdt As mvDataTree.mvDataTree

        ' CInt throws if the TreeID text is empty or not numeric, so the node must carry a numeric
        ' TreeID.
        i_LTID = CInt(AF_Utils.GetXMLText(e_Node, "TreeID", b_AsAttributes, "", ""))

        tp = New TabPage
        ' The tab's Tag keeps the tree id as a small XML fragment, e.g. TreeID 7 gives <TAG
        ' TreeID="7" />.
        tp.Tag = "<TAG TreeID=""" & i_LTID & """ />"
        tcTrees.TabPages.Add(tp)

        With tp
            .Location = New System.Drawing.Point(0, 0)
            ' The page is sized to the whole client area of tcTrees, and the tree is later sized
            ' to the page's client rectangle, so the tree fills its tab.
            .Size = New Size(tcTrees.ClientSize.Width, tcTrees.ClientSize.Height)
        End With

        mvdt = New mvDataTree.mvDataTree
        tp.Controls.Add(mvdt)

        tp.Text = AF_Utils.GetXMLText(e_Node, "Name", b_AsAttributes, "", "")

        With mvdt
            .Location = New System.Drawing.Point(0, 0)
            .IncludeSelectMenu = True
            .SelectOnly = False
            .Size = New Size(tp.ClientRectangle.Width, tp.ClientRectangle.Height)
            ' LoadTree receives the "PC_" prefix, the tree name, the DAL's database parameters,
            ' the subtree and node names, and the literal names "ID" and "Label".
            .LoadTree("PC_", AF_Utils.GetXMLText(e_Node, "Name", b_AsAttributes, "", ""), me_DAL.DBParams, AF_Utils.GetXMLText(e_Node, "SubTreeName", b_AsAttributes, "", ""), AF_Utils.GetXMLText(e_Node, "NodeName", b_AsAttributes, "", ""), "ID", "Label")
            ' All four delete events of the new tree are routed to this form's handlers.
            AddHandler .BeforeNodeDelete, AddressOf mvdt_BeforeNodeDelete
            AddHandler .BeforeSubTreeDelete, AddressOf mvdt_BeforeSubTreeDelete
            AddHandler .AfterNodeDelete, AddressOf mvdt_AfterNodeDelete
            AddHandler .BeforeTreeDelete, AddressOf mvdt_BeforeTreeDelete
        End With

        ' Clearing the locals removes nothing: the page stays in tcTrees and the tree stays in the
        ' page's Controls.
        mvdt = Nothing
        tp = Nothing

    End Sub


    ''' <summary>
    ''' Writes the image into portfolio i_PFID through the DAL. Only if that write returns without
    ''' an exception does it send a PC_NM_Portfolio_AddingImage notification carrying the same PFID
    ''' and ImageNum.
    ''' </summary>
    Private Sub p_AddToPF(ByVal i_ImageNum As Integer, ByVal i_PFID As Integer)

        Dim s_XML As String
        Dim s_Result As String
        Dim a_Notify As AppFrame.AF_Notify
        Dim e_OleEx As OleDb.OleDbException

        Try
            ' For example, image 12 into portfolio 3 gives <Data PFID="3" Index="-1"
            ' ><ImageNum>12</ImageNum></Data>.
            s_XML = "<Data PFID=""" & i_PFID & """ Index=""-1"" ><ImageNum>" & i_ImageNum & "</ImageNum></Data>"
            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_AddImage, s_XML, s_Result, Nothing)

            a_Notify = New AppFrame.AF_Notify(Me, Me)
            a_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_Portfolio_AddingImage
            a_Notify.Params = "<Data PFID=""" & i_PFID & """ ImageNum=""" & i_ImageNum & """ />"
            Controller.Notify(a_Notify)
            a_Notify = Nothing

        Catch e_OleEx
            ' Only the single listed error code is swallowed, and no notification is sent in that
            ' case. Every other OleDb error is rethrown, and other exception types are not caught
            ' here.
            Select Case e_OleEx.ErrorCode
                Case -2147467259
                    '-- image already in the folder - ignore

                Case Else
                    Throw e_OleEx
            End Select
        End Try

    End Sub

    ''' <summary>
    ''' Appends an Error element with ImageFile, ImageNum and Error attributes under the document's
    ''' first child. e_XML must already have a root element, which p_DoAutoLoad provides by loading
    ''' &lt;LoadErrors /&gt;.
    ''' </summary>
    Private Sub p_AutoLoadError_Log(ByVal e_XML As Xml.XmlDocument, ByVal s_ImageFile As String, ByVal s_ImageNum As String, ByVal s_Error As String)

        Dim e_Node As Xml.XmlNode

        e_Node = e_XML.CreateElement("Error")
        AF_Utils.SetXMLAttribute(e_Node, "ImageFile", s_ImageFile)
        AF_Utils.SetXMLAttribute(e_Node, "ImageNum", s_ImageNum)
        AF_Utils.SetXMLAttribute(e_Node, "Error", s_Error)

        e_XML.ChildNodes(0).AppendChild(e_Node)
        e_Node = Nothing

    End Sub


    Private Sub p_CustomDataButtons_Set()

        ' Change and Remove are enabled only when the root of me_CustomDatasets has at least one
        ' child; that root must exist or ChildNodes(0) fails.
        btnCustomData_Change.Enabled = (me_CustomDatasets.ChildNodes(0).ChildNodes.Count > 0)
        btnCustomData_Remove.Enabled = (me_CustomDatasets.ChildNodes(0).ChildNodes.Count > 0)

    End Sub

#End Region

    ''' <summary>
    ''' Shows the auto-load options dialog, then loads every listed file using one of two numbering
    ''' methods. Afterwards it reports the outcome and restores the button and flags.
    ''' </summary>
    Private Sub p_DoAutoLoad()

        Dim s_ImageVolume As String
        Dim e_AutoLoad As Xml.XmlDocument


        ' The button caption and flag are set before the dialog opens and are restored at the end
        ' even when the dialog is cancelled.
        btnAutoLoad.Text = "Abort"
        mb_DoingAutoLoad = True

        With New frmAutoLoadOptions
            .ShowDialog()

            If .DialogResult <> Windows.Forms.DialogResult.Cancel Then
                Dim e_LoadErrors As New Xml.XmlDocument
                e_LoadErrors.LoadXml("<LoadErrors />")

                Dim s_OldPath As String
                Dim s_OldVolume As String

                Dim b_OK As Boolean

                Dim sng As DataImage.DataImage.DI_ScreenSizes
                Dim s_ImageFile As String
                Dim s_ImageNum As String
                Dim o_FileTitle As Object
                Dim o_ImageNum As Object
                Dim s_Number As String
                Dim e_Attribute As Xml.XmlNode
                Dim i_TotalImages As Integer
                Dim i_Counter As Integer
                Dim i_Index As Integer
                Dim e_OWO As frmOverwriteOptions.OverwriteOptions
                Dim a_Notify As AF_Notify


                ' One thumbnail size is chosen for the whole run; Custom is replaced by Medium.
                sng = diThumbnail.SelectImageSize()
                If sng = DataImage.DataImage.DI_ScreenSizes.Custom Then sng = DataImage.DataImage.DI_ScreenSizes.Medium

                e_AutoLoad = .ImageFiles
                s_ImageVolume = .ImageVolume
                o_FileTitle = .FileNameAsTitle
                i_Counter = 0
                ' e_OWO starts as OWO_YesAndPrompt, and the same variable is passed to
                ' p_LoadFormData for every file in the run.
                e_OWO = frmOverwriteOptions.OverwriteOptions.OWO_YesAndPrompt

                Select Case .NumberGenMethod
                    Case frmAutoLoadOptions.ALO_NumberGenMethods.ALO_NGM_FromImageName

                        Try
                            i_TotalImages = e_AutoLoad.ChildNodes(0).ChildNodes.Count

                            ' Each child of the ImageFiles root is one file, whose path is read
                            ' from IFile with the attributes flag False.
                            For Each e_Attribute In e_AutoLoad.ChildNodes(0).ChildNodes

                                i_Counter += 1

                                s_ImageFile = AF_Utils.GetXMLText(e_Attribute, "IFile", False, "", "")
                                o_ImageNum = Path.GetFileNameWithoutExtension(s_ImageFile)
                                s_Number = ""

                                ' Every digit in the file name is joined regardless of position.
                                ' For example, "IMG_0042b" gives "0042", saved as number 42, and
                                ' "a1b2" gives 12.
                                For i_Index = 0 To o_ImageNum.Length - 1
                                    s_ImageNum = o_ImageNum.Substring(i_Index, 1)
                                    If IsNumeric(s_ImageNum) Then
                                        s_Number += s_ImageNum
                                    End If
                                Next i_Index

                                ' A file name with no digits is logged with ImageNum "new" and
                                ' skipped.
                                If s_Number.Length = 0 Then
                                    p_AutoLoadError_Log(e_LoadErrors, s_ImageFile, "new", "no number found in file name")

                                ElseIf CDbl(s_Number) > 100 And Not gb_IsRegistered Then
                                    p_AutoLoadError_Log(e_LoadErrors, s_ImageFile, s_Number, "un-registered PhotoCat - image number > " & 100)

                                Else

                                    txtINum.Text = CInt(s_Number)
                                    ' The file is pushed into the form only when p_LoadFormData
                                    ' returns True; otherwise nothing is logged and the loop moves
                                    ' on.
                                    If p_LoadFormData(CInt(s_Number), 0, e_OWO) Then


                                        ' The previous path and volume are kept so that a failed
                                        ' thumbnail load can put them back.
                                        s_OldPath = txtIPath.Text
                                        s_OldVolume = txtIVolume.Text

                                        txtIPath.Text = s_ImageFile
                                        txtIVolume.Text = s_ImageVolume

                                        ms_AutoLoadMessage = "Loading image " & Convert.ToInt32(s_Number) & " (" & i_Counter & " of " & i_TotalImages & ") ..."

                                        ' Refresh and DoEvents repaint the form with the progress
                                        ' message and process pending input between files, which
                                        ' is how a click can arrive before the abort check.
                                        Me.Refresh()
                                        System.Windows.Forms.Application.DoEvents()

                                        b_OK = diThumbnail.RefreshImage(s_ImageFile, sng, False)

                                        If b_OK Then
                                            ' The file name becomes the title only while the title
                                            ' still equals mcs_NewImage, so an existing title is
                                            ' kept.
                                            If o_FileTitle And txtTitle.Text = mcs_NewImage Then
                                                txtTitle.Text = Path.GetFileNameWithoutExtension(s_ImageFile)
                                            End If

                                            Me.Refresh()
                                            System.Windows.Forms.Application.DoEvents()

                                            p_Save()

                                        Else
                                            ' The path logged is the one just placed in txtIPath,
                                            ' i.e. this file. The number box is then cleared and
                                            ' focused.
                                            p_AutoLoadError_Log(e_LoadErrors, txtIPath.Text, s_Number, "thumbnail load failed")
                                            txtIVolume.Text = s_OldVolume
                                            txtIPath.Text = s_OldPath

                                            txtINum.Text = ""
                                            txtINum.Focus()

                                        End If

                                    End If

                                End If

                                ' The flag is reset before leaving so the next run does not stop
                                ' immediately.
                                If mb_AbortAutoLoad Then
                                    mb_AbortAutoLoad = False
                                    Exit For
                                End If

                            Next

                        Catch ex As Exception
                            ' Any exception ends the whole loop. Errors already logged are still
                            ' shown afterwards.
                            MessageBox.Show(ex.Message, "Bad Image Load", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        End Try


                    ' New numbers continue upward from a starting value, and each file is saved as
                    ' a new record.
                    Case frmAutoLoadOptions.ALO_NumberGenMethods.ALO_NGM_AutoCalc

                        Try

                            Dim i_MaxImageNum As Integer = 0
                            Dim doLoad As Boolean = True

                            ' Registered copies skip this block, so i_MaxImageNum stays 0 and only
                            ' drives the progress text.
                            If Not gb_IsRegistered Then
                                Dim s_Max As String

                                s_Max = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Images_HighestNumber, "")
                                Dim e_MaxXML As New Xml.XmlDocument
                                e_MaxXML.LoadXml(s_Max)
                                ' The reply must have a root whose first child carries
                                ' MaxImageNum.
                                i_MaxImageNum = CInt(AF_Utils.GetXMLText(e_MaxXML.ChildNodes(0).ChildNodes(0), "MaxImageNum", False, "", ""))

                                ' For example, highest number 95 with 8 files gives count 103, and
                                ' the message says 3 images will not be loaded. Answering No sets
                                ' doLoad False and loads nothing, but the completion notice is
                                ' still sent.
                                If i_MaxImageNum + e_AutoLoad.ChildNodes(0).ChildNodes.Count > 100 Then
                                    Dim count As Integer = i_MaxImageNum + e_AutoLoad.ChildNodes(0).ChildNodes.Count
                                    Dim images As String
                                    If count - 100 = 1 Then
                                        images = " image "
                                    Else
                                        images = " images "
                                    End If
                                    Dim s_Msg As String = "Can not load an image with number > " & 100 & " in an un-registered version of PhotoCat!" & vbCr & vbCr & (count - 100) & images & "will not be loaded" & vbCr & vbCr & "Do you wish to continue?"
                                    doLoad = (MessageBox.Show(s_Msg, "Un-registered Auto Load", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes)
                                End If
                            End If

                            If doLoad Then
                                i_TotalImages = e_AutoLoad.ChildNodes(0).ChildNodes.Count

                                For Each e_Attribute In e_AutoLoad.ChildNodes(0).ChildNodes

                                    i_Counter += 1

                                    s_ImageFile = AF_Utils.GetXMLText(e_Attribute, "IFile", False, "", "")
                                    ' The counter rises for every file, including skipped or
                                    ' failed ones. With highest 95 and 8 files, files six to eight
                                    ' get 101 to 103 and are logged.
                                    i_MaxImageNum += 1

                                    If Not gb_IsRegistered AndAlso i_MaxImageNum > 100 Then
                                        p_AutoLoadError_Log(e_LoadErrors, s_ImageFile, "new", "un-registered PhotoCat - image number > " & 100)

                                    Else
                                        ' txtINum "new" together with mb_IsNew True marks a new
                                        ' record for p_Save. Keywords are cleared so the previous
                                        ' image's words are not carried over.
                                        txtINum.Text = "new"
                                        dwKeywords.Words = ""
                                        s_OldPath = txtIPath.Text
                                        s_OldVolume = txtIVolume.Text

                                        txtIPath.Text = s_ImageFile
                                        txtIVolume.Text = s_ImageVolume

                                        ms_AutoLoadMessage = "Loading image " & i_MaxImageNum & " (" & i_Counter & " of " & i_TotalImages & ") ..."

                                        Me.Refresh()
                                        System.Windows.Forms.Application.DoEvents()

                                        b_OK = diThumbnail.RefreshImage(s_ImageFile, sng, False)

                                        If b_OK Then
                                            ' Unlike the file-name method, the title is
                                            ' overwritten whenever the option is on.
                                            If o_FileTitle Then
                                                txtTitle.Text = Path.GetFileNameWithoutExtension(s_ImageFile)
                                            End If

                                            Me.Refresh()
                                            System.Windows.Forms.Application.DoEvents()

                                            mb_IsNew = True
                                            p_Save()

                                        Else
                                            p_AutoLoadError_Log(e_LoadErrors, txtIPath.Text, "new", "thumbnail load failed")
                                            txtIVolume.Text = s_OldVolume
                                            txtIPath.Text = s_OldPath

                                            txtINum.Text = ""
                                            txtINum.Focus()

                                        End If
                                    End If

                                    If mb_AbortAutoLoad Then
                                        mb_AbortAutoLoad = False
                                        Exit For
                                    End If

                                Next
                            End If

                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "Bad Image Load", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        End Try

                End Select


                ' The summary notification is sent after either method, including after an abort
                ' or a caught exception.
                a_Notify = New AF_Notify(Me, Me)
                a_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message

                ' Any logged error switches the notice to a warning and opens the error list.
                If e_LoadErrors.ChildNodes(0).ChildNodes.Count > 0 Then
                    Dim f_LoadErrors As New frmDataList
                    ' Set on the root before LoadData so the list is loaded as auto-load errors.
                    AF_Utils.SetXMLAttribute(e_LoadErrors.ChildNodes(0), "DSType", frmDataList.DataSelectors.DS_AutoLoadErrors)
                    f_LoadErrors.LoadData(e_LoadErrors, True)

                    a_Notify.Params = "<Data Interval=""2"" Text=""Some images did not load correctly."" Beep=""Y"" />"
                    Controller.Notify(a_Notify)
                    ' The list is shown modally, then closed and disposed before the final flags
                    ' are reset.
                    f_LoadErrors.ShowDialog()
                    f_LoadErrors.Close()
                    f_LoadErrors.Dispose()
                    f_LoadErrors = Nothing

                Else
                    a_Notify.Params = "<Data Interval=""2"" Text=""AutoLoad complete."" Beep=""Y"" />"
                    Controller.Notify(a_Notify)
                End If

                a_Notify = Nothing

            End If

            ' The options dialog is disposed whether it was cancelled or accepted.
            .Dispose()

        End With

        mb_DoingAutoLoad = False
        btnAutoLoad.Text = "Auto Load"
        ms_AutoLoadMessage = ""

    End Sub

    ''' <summary>
    ''' Reads the custom data stored for one image number and hands the returned XML straight to
    ''' dpCustomData.SetValues. s_ImageNum is placed unescaped into the attribute.
    ''' </summary>
    Private Sub p_LoadCustomData(ByVal s_ImageNum As String)

        Dim s_SearchXML As String
        Dim s_ImageCustomXML As String

        s_SearchXML = "<Data ImageNum=""" & s_ImageNum & """ />"
        s_ImageCustomXML = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomImageData_Read, s_SearchXML)

        dpCustomData.SetValues(s_ImageCustomXML)

    End Sub
End Class
