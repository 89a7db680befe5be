' Loads one image record from the data access layer into the catalogue form and saves the form
' back, along with the lookup combos and multi-value tree selections the form depends on.
' p_LoadFormData reads a record, or its previous or next neighbour, as XML and fills the controls
' through me_DAL.LoadForm. It then fills in the extra data, the film-roll label, the custom data
' and each tree tab through p_LoadMVCD. p_Save goes the other way: it gathers control values with
' BuildFormData, appends rotation, extra data, custom data, tree selections and camera data, and
' then inserts or updates. Both share mi_ImageNum, me_ExtraData and ms_ImagePath_Hold, and the
' mb_IsNew flag set by the load decides whether the save inserts or updates.
Imports System.Data.SqlClient
Imports System.IO
Imports AppFrame
Imports DataImage
Imports System.Xml
Imports DataTree
Imports mvDataTree

Partial Public Class frmCtgMain
    Inherits AppFrame.AF_TemplateForm

#Region " Windows Form Designer generated code "

#End Region

#Region " Form Support Code "

    ''' <summary>
    ''' Shows image i_ImageNum, or the image before it (i_Offset -1) or after it (i_Offset 1). The
    ''' result is False when the overwrite choice rejects the record or the registration check
    ''' blocks the requested number, and True otherwise. i_OverwriteOption is ByRef, so a choice
    ''' made in the prompt dialog is handed back to the caller for later calls.
    ''' </summary>
    Private Function p_LoadFormData(ByVal i_ImageNum As Integer, Optional ByVal i_Offset As Integer = 0, Optional ByRef i_OverwriteOption As frmOverwriteOptions.OverwriteOptions = frmOverwriteOptions.OverwriteOptions.OWO_Always) As Boolean

        ' load general frame data
        Dim s_InputXML As String
        Dim s_OutputXML As String
        Dim o_XML As XmlDocument
        Dim b_Return As Boolean
        Dim b_Loaded As Boolean

        ' Exit Function returns the default Boolean, False, without touching the form.
        If me_DAL Is Nothing Then Exit Function

        b_Return = True
        b_Loaded = True

        ' mb_DoReload is cleared on every call and set True again only at the end of the branch
        ' that actually reads data. When no read happens, it stays False.
        Me.mb_DoReload = False

        ' A read is skipped only when all four hold: same image number, not -2, offset 0 and
        ' OWO_Always. For example, asking again for the image already shown with default arguments
        ' returns True and changes nothing.
        If i_ImageNum <> Me.mi_ImageNum Or i_ImageNum = -2 Or i_Offset <> 0 Or i_OverwriteOption <> frmOverwriteOptions.OverwriteOptions.OWO_Always Then
            ' This checks the requested number before any read. A later check covers the number
            ' actually returned by a previous or next read.
            If Not gb_IsRegistered And i_ImageNum > 100 Then
                Dim s1 As String = "Un-registered PhotoCat" & vbCr & vbCr & _
                                    "Image Numbers restricted to < " & _
                                    100
                MessageBox.Show(s1, "Invalid Licence", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                b_Loaded = False

            Else
                ' Image 42 gives the request <Data ImageNum="42" />. The same request is used for
                ' all three read processes; only the process identifier differs.
                s_InputXML = "<Data ImageNum=""" & (i_ImageNum) & """ />"

                Me.Cursor = Cursors.WaitCursor

                ' The offset selects the process: -1 reads the previous image, 0 the image itself,
                ' and 1 the next image.
                Select Case i_Offset
                    Case -1
                        s_OutputXML = Me.me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Previous, s_InputXML)
                    Case 0
                        s_OutputXML = Me.me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Read, s_InputXML)
                    Case 1
                        s_OutputXML = Me.me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Next, s_InputXML)
                End Select

                o_XML = New XmlDocument
                o_XML.LoadXml(s_OutputXML)

                ' A root element with no children means no record came back. With a nonzero offset
                ' there is no neighbour in that direction. With offset 0 the number is free, so
                ' the form is reset as a new image under that number.
                If o_XML.ChildNodes(0).ChildNodes.Count = 0 Then
                    If i_Offset <> 0 Then
                        ' b_Return False skips the button updates and the path hold below.
                        ' b_Loaded is not changed here.
                        b_Return = False
                        Dim o_Notify As AppFrame.AF_Notify
                        o_Notify = New AppFrame.AF_Notify(Me, Me)
                        o_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
                        o_Notify.Params = "<Data Text=""No more images"" Interval=""2"" Beep=""Y"" />"
                        Controller.Notify(o_Notify)
                        o_Notify = Nothing
                    Else
                        pbNewImage1.Visible = True
                        pbNewImage2.Visible = True

                        ' mb_IsNew makes the next p_Save insert rather than update, and it
                        ' disables the buttons that need a stored record.
                        Me.mb_IsNew = True

                        Me.txtTitle.Text = mcs_NewImage

                        txtDate.Text = Date.Now.ToString("dd MMM yyyy")

                        chkDIE.Checked = True

                        txtTime.Text = "12:00"

                        chkTIE.Checked = True

                        Me.dwKeywords.Words = ""
                        Me.dwKeywords.OwnerID = i_ImageNum

                        Me.txtIPath.Text = ""
                        Me.txtIVolume.Text = ""

                        Me.diThumbnail.Clear()

                        Me.txtXRes.Text = 0
                        Me.txtYRes.Text = 0
                        Me.txtWidth.Text = 0
                        Me.txtHeight.Text = 0

                        Me.txtSize.Text = 0

                        ' The requested number is kept, so a new record can be saved under it.
                        Me.mi_ImageNum = i_ImageNum
                        ' Resetting me_ExtraData to an empty <Data /> root removes frame data left
                        ' over from the previous image.
                        Me.me_ExtraData.LoadXml("<Data />")

                        Me.lblFilmInfo.Text = ""

                        ' The subjects tree is cleared only when its tab is present in tcTrees.
                        If Me.tcTrees.TabPages.Contains(Me.me_tpSubjects) Then
                            Me.mvdtSubjects.ClearSelected()
                        End If
                    End If
                Else
                    ' The number comes from the returned record, not the request, so a previous or
                    ' next read moves mi_ImageNum to the neighbour's number.
                    Me.mi_ImageNum = AF_Utils.GetXMLText(o_XML.ChildNodes(0).ChildNodes(0), "ImageNum", False, "", "")

                    If Not gb_IsRegistered And Me.mi_ImageNum > 100 Then
                        b_Return = False
                        Dim o_Notify As AppFrame.AF_Notify
                        o_Notify = New AppFrame.AF_Notify(Me, Me)
                        o_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
                        o_Notify.Params = "<Data Text=""Unregistered limit exceeded!"" Interval=""2"" Beep=""Y"" />"
                        Controller.Notify(o_Notify)
                        o_Notify = Nothing
                    Else
                        Me.pbNewImage1.Visible = False
                        Me.pbNewImage2.Visible = False

                        Dim b_OK As Boolean = True

                        ' Always accepts the record and Never rejects it. Both prompt options show
                        ' frmOverwriteOptions, where Cancel rejects and any other close accepts
                        ' when the option picked is Always or YesAndPrompt. b_OK only feeds the
                        ' return value: the record is loaded into the controls either way.
                        Select Case i_OverwriteOption
                            Case frmOverwriteOptions.OverwriteOptions.OWO_Always
                                b_OK = True
                            Case frmOverwriteOptions.OverwriteOptions.OWO_Never
                                b_OK = False
                            Case frmOverwriteOptions.OverwriteOptions.OWO_YesAndPrompt, _
                                frmOverwriteOptions.OverwriteOptions.OWO_NoAndPrompt
                                Dim o_OvrFm As frmOverwriteOptions

                                o_OvrFm = New frmOverwriteOptions
                                o_OvrFm.ImageNum = i_ImageNum
                                If o_OvrFm.ShowDialog(Me) = DialogResult.Cancel Then
                                    b_OK = False
                                Else
                                    i_OverwriteOption = o_OvrFm.OverwriteOption
                                    b_OK = i_OverwriteOption = frmOverwriteOptions.OverwriteOptions.OWO_Always Or _
                                        i_OverwriteOption = frmOverwriteOptions.OverwriteOptions.OWO_YesAndPrompt
                                End If
                                ' The dialog is created fresh on each prompt and disposed here
                                ' once its choice has been read.
                                o_OvrFm.Dispose()
                                o_OvrFm = Nothing
                        End Select

                        b_Loaded = b_OK

                        ' me_DAL.LoadForm fills the form's controls from the full reply XML. The
                        ' fields handled by hand below are read from the first record node.
                        Me.me_DAL.LoadForm(Me.Controls, s_OutputXML)

                        Dim s_ExtraData As String

                        Me.diThumbnail.RotationAngle = AF_Utils.GetXMLText(o_XML.ChildNodes(0).ChildNodes(0), "RotationAngle", False, "", "")

                        Me.diThumbnail.Source = AF_Utils.GetXMLText(o_XML.ChildNodes(0).ChildNodes(0), "ImagePath", False, "", "")

                        ' ExtraData is held in the record as XML text. This matches p_Save, which
                        ' writes me_ExtraData.OuterXml as the inner text of an ExtraData element.
                        s_ExtraData = AF_Utils.GetXMLText(o_XML.ChildNodes(0).ChildNodes(0), "ExtraData", False, "", "")

                        ' Text that fails to parse falls back to an empty <Data /> root, so the
                        ' FrameData lookup below always has a root node to search.
                        Try
                            Me.me_ExtraData.LoadXml(s_ExtraData)
                        Catch
                            Me.me_ExtraData.LoadXml("<Data />")
                        End Try

                        Dim x_FD As Xml.XmlNode
                        ' A FrameData child links the image to a frame on a film roll. Without
                        ' one, the film label is blanked.
                        x_FD = Me.me_ExtraData.ChildNodes(0).SelectSingleNode("FrameData")

                        If x_FD Is Nothing Then
                            Me.lblFilmInfo.Text = ""
                        Else
                            Dim s_FRollID, s_XML, s_Text As String
                            Dim o_XML_Frame As XmlDocument

                            s_FRollID = AF_Utils.GetXMLText(x_FD, "FRollID", True, "", "")
                            ' The film roll is read by the FRollID stored in the frame data, and
                            ' only its FileName is used.
                            s_XML = Me.me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_FilmRoll_Read_ByID, "<Data FRollID=""" & s_FRollID & """ />")

                            o_XML_Frame = New XmlDocument
                            o_XML_Frame.LoadXml(s_XML)

                            s_Text = AF_Utils.GetXMLText(o_XML_Frame.ChildNodes(0).ChildNodes(0), "FileName", False, "", "")

                            ' Names over 50 characters keep their first 25 and last 25 characters
                            ' around "...". A 60-character name becomes characters 0–24, then
                            ' "...", then characters 35–59: 53 characters in total.
                            If s_Text.Length > 50 Then s_Text = s_Text.Substring(0, 25) & "..." & s_Text.Substring(s_Text.Length - 25, 25)

                            Me.lblFilmInfo.Text = "Frame: " & _
                                AF_Utils.GetXMLText(x_FD, "FrameNum", True, "", "") & _
                                ", " & s_Text

                            o_XML_Frame = Nothing
                        End If

                        ' Custom data is loaded only when its tab is present on tcMain.
                        If Me.tcMain.TabPages.Contains(Me.me_tpCustomData) Then
                            p_LoadCustomData(Me.mi_ImageNum)
                        End If

                        ' load tree selections
                        Dim o_TP As TabPage
                        Dim i_TP As Integer
                        Dim o_XMLHold As XmlDocument
                        Dim i_TreeID As Integer

                        o_XMLHold = New XmlDocument

                        ' Tabs start at index 1, so the first tree tab is skipped. Each remaining
                        ' tab's Tag must hold XML with a TreeID attribute, and its first control
                        ' must be an mvDataTree, or the cast fails.
                        For i_TP = 1 To Me.tcTrees.TabPages.Count - 1
                            o_TP = Me.tcTrees.TabPages(i_TP)
                            o_XMLHold.LoadXml(CType(o_TP.Tag, String))
                            i_TreeID = AF_Utils.GetXMLText(o_XMLHold.ChildNodes(0), "TreeID", True, "", "")
                            ' Only tree IDs above 1 are loaded here. p_Save still writes every tab
                            ' from index 1.
                            If i_TreeID > 1 Then
                                p_LoadMVCD(CType(Me.mi_ImageNum, String), CType(i_TreeID, String), CType(o_TP.Controls(0), mvDataTree.mvDataTree))
                            End If
                        Next i_TP
                        o_XMLHold = Nothing

                        ' The keywords control is pointed at the loaded number only after the tree
                        ' selections are loaded.
                        Me.dwKeywords.OwnerID = Me.mi_ImageNum

                        Me.mb_IsNew = False
                    End If
                End If

                ' The buttons follow mb_IsNew: a new image cannot use the portfolio, the export or
                ' the release details, and the log book also needs me_xmlLBE. The loaded path is
                ' copied to ms_ImagePath_Hold so that p_Save can tell whether the user changed it.
                If b_Return Then
                    Me.gbPortfolio.Enabled = Not Me.mb_IsNew
                    Me.btnSetWP.Enabled = Not Me.mb_IsNew
                    Me.btnExport.Enabled = Not Me.mb_IsNew
                    Me.btnAutoLoad.Enabled = True
                    Me.btnRefresh.Enabled = Not Me.mb_IsNew

                    Me.btnLogBook.Enabled = Not (Me.me_xmlLBE Is Nothing) And Not Me.mb_IsNew

                    Me.btnReleaseDetails.Enabled = Not Me.mb_IsNew
                    lblFLength.Text = ""

                    'move path to hold
                    Me.ms_ImagePath_Hold = txtIPath.Text
                End If

                Me.Cursor = Cursors.Default

                Me.mb_DoReload = True

                o_XML = Nothing
            End If
        End If

        p_LoadFormData = b_Loaded
    End Function

    ''' <summary>
    ''' Keeps a typed lookup value in step with the database. If the combo cannot reach s_DataValue,
    ''' the user is asked whether to add it. On Yes, the value is inserted with s_Params, the combo
    ''' is reloaded from the list process, and the scroll is tried again.
    ''' </summary>
    Private Sub p_LoadNewLookup(ByVal s_DataValue As String, ByVal s_LookupName As String, _
        ByVal i_ProcessInsert As PC_DAL.PC_ProcessIdentifiers, _
        ByVal i_ProcessList As PC_DAL.PC_ProcessIdentifiers, ByRef e_DC As DataCombo.DataCombo, _
        ByVal s_TextFormat As String, ByVal s_TextField As String, _
        ByVal s_Params As String)

        '********************************************************************************************
        '
        '   Load new lookup
        '
        '   Input:  s_Params            = Database Params Parameters to pass
        '           s_DataValue    = New lookup text
        '           s_LookupName   = Lookup name to display
        '           s_TextFormat   = Format for combo text
        '           s_TextField    = field for above format
        '           e_DC           = data combo
        '           i_ProcessInsert = ID of insert process
        '           i_ProcessList   = ID of list process

        Dim s_Msg As String

        ' scroll to data value
        e_DC.ScrollTo(s_TextField, s_DataValue)

        ' check scroll succeeded
        If e_DC.ItemData(s_TextField, -1) <> s_DataValue Then
            ' failed, ask to add
            s_Msg = s_LookupName & " """ & s_DataValue & """ is not in the data base. Do you wish to add it now?"

            ' On No, nothing is written and the combo stays wherever the failed scroll left it.
            If MessageBox.Show(s_Msg, "New " & s_LookupName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' insert new lookup item
                Me.me_DAL.DataWrite(i_ProcessInsert, s_Params, "", Nothing)

                ' reload data combo
                e_DC.LoadFromXML(Me.me_DAL.DataRead(i_ProcessList, ""), s_TextFormat, False)

                ' The second scroll selects the row just inserted, now that it is in the reloaded
                ' list.
                e_DC.ScrollTo(s_TextField, s_DataValue)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored selections for one image and one tree, for example &lt;Data ImageNum="42"
    ''' TreeID="3" /&gt;, and marks them in the given tree control.
    ''' </summary>
    Private Sub p_LoadMVCD(ByVal s_ImageNum As String, ByVal s_TreeID As String, ByVal e_MVCD As mvDataTree.mvDataTree)
        Dim s_Data As String
        Dim s_Params As String

        s_Params = "<Data ImageNum=""" & s_ImageNum & """ TreeID=""" & s_TreeID & """ />"
        s_Data = Me.me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageMVCD_Read, s_Params)
        e_MVCD.LoadSelected(s_Data)
    End Sub

    ''' <summary>
    ''' Opens the general maintenance dialog for i_MaintType. Only an OK result reloads the combo,
    ''' and p_ReloadDC keeps the current selection when it does. The dialog is closed and disposed
    ''' however it ends.
    ''' </summary>
    Private Sub p_MaintainData_A(ByRef e_DC As DataCombo.DataCombo, ByVal i_MaintType As frmGeneralDataMaint.GeneralDataMaintenanceTypes, _
        ByVal s_IDField As String, ByVal i_ProcessID As PC_DAL.PC_ProcessIdentifiers, ByVal s_Format As String)

        Dim frm As frmGeneralDataMaint

        frm = New frmGeneralDataMaint(Me, i_MaintType)

        If frm.ShowDialog() = DialogResult.OK Then
            ' reload combo
            Me.p_ReloadDC(e_DC, i_ProcessID, s_Format, s_IDField)
        End If
        frm.Close()
        frm.Dispose()
        frm = Nothing
    End Sub

    ''' <summary>
    ''' Refreshes a combo and keeps its selection: the current item's s_ScrollField value is saved,
    ''' the list is reloaded from i_ProcessID, and the combo scrolls back to that value. The value
    ''' must convert to Integer, or CType throws to the caller.
    ''' </summary>
    Private Sub p_ReloadDC(ByVal e_DC As DataCombo.DataCombo, ByVal i_ProcessID As Integer, ByVal s_Format As String, ByVal s_ScrollField As String)

        'Note: This Function does not trap error

        Dim i_ID As Integer
        Dim s_Data As String

        ' preserve current selected item ID
        i_ID = CType(e_DC.ItemData(s_ScrollField, -1), Integer)

        ' retrieve new data
        s_Data = Me.me_DAL.DataRead(i_ProcessID, "")

        ' load into list
        e_DC.LoadFromXML(s_Data, s_Format, False)

        ' scroll to previous item
        e_DC.ScrollTo(s_ScrollField, CType(i_ID, String))

    End Sub

    ''' <summary>
    ''' Saves the form in two stages: a location check, then one XML request sent to the insert or
    ''' update process. Whether it inserts or updates depends on mb_IsNew, and success clears
    ''' mb_IsNew and enables the buttons that need a stored record.
    ''' </summary>
    Private Sub p_Save()
        'Loads data from controls into an xml doc
        'attach any extra element data (stored as xml docs themselves)
        'make data access layer request to save
        'handles setting flags and reading XMl doc to get new ID if applicable


        Dim o_XML, o_XML_Trees, o_XML_ImageCustomData, o_XMLHold As XmlDocument
        Dim b_SaveGood As Boolean
        Dim x_Export, x_Rotate As XmlNode
        ' reply data
        Dim s_OutputXML As String
        Dim e_XML As Xml.XmlElement
        Dim e_TP As TabPage
        Dim i_TP As Integer
        Dim s_AutoNum, s_Msg As String
        Dim b_Return As Boolean

        b_SaveGood = True

        b_Return = True

        ' The wait cursor is set before validation and reset at the end, on both the invalid and
        ' the saved paths.
        Me.Cursor = Cursors.WaitCursor

        ' validations
        Me.epMain.SetError(Me.tcTrees, "")

        ' A value of -1 from dtLocations means no location is chosen. The error is shown against
        ' tcTrees and no request is sent. The error text is cleared just before this check, so a
        ' mark from an earlier attempt does not stay once a location is set.
        If Me.dtLocations.ValueGet() = -1 Then
            Me.epMain.SetError(Me.tcTrees, "No Location selected")
            b_SaveGood = False
        End If

        'report save problems before attempting save.
        If Not b_SaveGood Then
            Dim o_Notify As AppFrame.AF_Notify
            o_Notify = New AppFrame.AF_Notify(Me, Me)
            o_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
            o_Notify.Params = "<Data Text=""Image information is invalid or incomplete!"" Interval=""2"" Beep=""Y"" />"
            Controller.Notify(o_Notify)
            o_Notify = Nothing
        Else
            ' compose form data xml
            s_OutputXML = Me.me_DAL.BuildFormData(Me)

            o_XML = New XmlDocument
            o_XML.LoadXml(s_OutputXML)

            ' add 'rotate' pictures stuff here
            x_Rotate = o_XML.CreateNode(XmlNodeType.Element, "RotationAngle", "")
            ' The rotation angle is added as its own element, which the load reads back into
            ' diThumbnail.
            x_Rotate.InnerText = CType(Me.diThumbnail.RotationAngle, String)
            ' append
            o_XML.ChildNodes(0).AppendChild(x_Rotate)
            x_Rotate = Nothing

            x_Rotate = o_XML.CreateNode(XmlNodeType.Element, "ExtraData", "")
            ' InnerText escapes the markup, so the extra data is stored as text and parsed again
            ' by the load.
            x_Rotate.InnerText = Me.me_ExtraData.OuterXml
            ' append
            o_XML.ChildNodes(0).AppendChild(x_Rotate)

            ' get custom data
            If Me.tcMain.TabPages.Contains(Me.me_tpCustomData) Then
                ' Custom values are imported into the main document only when the custom data tab
                ' is present. ImportNode is needed because the node belongs to another
                ' XmlDocument.
                o_XML_ImageCustomData = Me.dpCustomData.GetValues("CustomData")
                x_Export = o_XML.ImportNode(o_XML_ImageCustomData.ChildNodes(0), True)
                o_XML.ChildNodes(0).AppendChild(x_Export)
                x_Export = Nothing
                o_XML_ImageCustomData = Nothing
            End If

            Dim s_Params As String
            ' create MVCD node
            e_XML = o_XML.CreateElement("MVCD")
            o_XML.ChildNodes(0).AppendChild(e_XML)
            Dim e_MVCD As mvDataTree.mvDataTree
            o_XMLHold = New XmlDocument
            For i_TP = 1 To Me.tcTrees.TabPages.Count - 1
                e_TP = Me.tcTrees.TabPages(i_TP)
                e_MVCD = CType(e_TP.Controls(0), mvDataTree.mvDataTree)
                o_XML_Trees = e_MVCD.GetXML(e_TP.Text)
                o_XMLHold.LoadXml(CType(e_TP.Tag, String))
                AF_Utils.SetXMLAttribute(o_XML_Trees.ChildNodes(0), "TreeID", AF_Utils.GetXMLText(o_XMLHold.ChildNodes(0), "TreeID", True, "", ""))
                x_Export = o_XML.ImportNode(o_XML_Trees.ChildNodes(0), True)
                e_XML.AppendChild(x_Export)
                o_XML_Trees = Nothing
                x_Export = Nothing
            Next
            o_XMLHold = Nothing

            ' add camera datato form data
            If Me.tcMain.TabPages.Contains(Me.me_tpCameraData) Then
                ' CameraData="yes" tells the write that camera fields are included. Without the
                ' tab, a new image gets fixed default camera elements and also "yes", while an
                ' existing image gets "no".
                AF_Utils.SetXMLAttribute(o_XML.ChildNodes(0), "CameraData", "yes")
            Else
                If Me.mb_IsNew Then
                    Dim o_Node As Xml.XmlElement

                    ' no camera data on form, but new image being saved
                    o_Node = o_XML.CreateElement("CmrID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("LensID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("FilmID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("fSID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("SSID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("StrobeID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("FLength")
                    o_Node.InnerText = "0"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("EComp")
                    o_Node.InnerText = "0.0"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("FComp")
                    o_Node.InnerText = "0.0"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("MeterID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("PModeID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("FSyncID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)
                    o_Node = o_XML.CreateElement("FSpeedID")
                    o_Node.InnerText = "1"
                    o_XML.ChildNodes(0).AppendChild(o_Node)

                    AF_Utils.SetXMLAttribute(o_XML.ChildNodes(0), "CameraData", "yes")
                Else
                    AF_Utils.SetXMLAttribute(o_XML.ChildNodes(0), "CameraData", "no")
                End If
            End If

            Try
                If Me.mb_IsNew Then
                    ' The insert reply is read from s_Params after the call. Its ImageNum
                    ' attribute holds either the new number or "URLimit".
                    Me.me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Insert, o_XML.InnerXml, s_Params, Nothing)

                    o_XMLHold = New XmlDocument
                    o_XMLHold.LoadXml(s_Params)
                    s_AutoNum = AF_Utils.GetXMLText(o_XMLHold.ChildNodes(0), "ImageNum", True, "", "")
                    ' "URLimit" means the insert was refused by the registration limit: b_Return
                    ' goes False and mb_IsNew stays True. Any other value is taken as the new
                    ' image number.
                    If s_AutoNum = "URLimit" Then
                        b_Return = False
                        s_Msg = "Un-registered PhotoCat" & vbCr & vbCr & _
                                "Image Numbers restricted to <= " & _
                                100
                        MessageBox.Show(s_Msg, "Invalid Licence", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        Me.mi_ImageNum = CType(s_AutoNum, Integer)
                        Me.txtINum.Text = CType(Me.mi_ImageNum, String)
                    End If
                Else
                    ' An update keeps the current mi_ImageNum.
                    Me.me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Update, o_XML.InnerXml, s_Params, Nothing)
                End If
            Catch ex As Exception
                ' Any exception from the write or from parsing the reply is shown to the user and
                ' counts as a failed save.
                b_Return = False
                MessageBox.Show(ex.Message)
            End Try

            ' This runs whether or not the write succeeded. It compares the path with the one held
            ' at load time, moves the hold on, and sends PC_NM_ImageFile_Changed.
            If Me.ms_ImagePath_Hold <> Me.txtIPath.Text Then
                Me.ms_ImagePath_Hold = Me.txtIPath.Text
                Dim o_Notify As AppFrame.AF_Notify
                o_Notify = New AppFrame.AF_Notify(Me, Me)
                o_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_ImageFile_Changed
                o_Notify.Params = "<Data />"
                Controller.Notify(o_Notify)
                o_Notify = Nothing
            End If

            ' Only a good save clears mb_IsNew, hides the new-image markers and enables the
            ' export, log book and release buttons.
            If b_Return Then
                Me.mb_IsNew = False
                ' set image numbers to not visible
                Me.pbNewImage1.Visible = False
                Me.pbNewImage2.Visible = False
                Me.btnExport.Enabled = True
                Me.btnLogBook.Enabled = Not (Me.me_xmlLBE Is Nothing)
                Me.btnReleaseDetails.Enabled = True
            End If

            ' tidy up
            x_Rotate = Nothing
            o_XML = Nothing

            ' enable portfolio
            Me.gbPortfolio.Enabled = Not Me.mb_IsNew
            ' These buttons follow mb_IsNew, which is still True after a failed insert, so they
            ' stay disabled for an image that has not been stored.
            Me.btnSetWP.Enabled = Not Me.mb_IsNew
            Me.btnRefresh.Enabled = Not Me.mb_IsNew
        End If

        Me.Cursor = Cursors.Default
    End Sub

#End Region


End Class
