' Runs the form's image search and fills its results grid, thumbnail view, disk-catalogue tree and
' portfolio row counts. p_DoSearch drives a search: it checks for unsaved portfolio changes,
' builds an owner filter from the keywords (p_BuildOwnerList, which calls p_GetOwners once per
' word), adds join conditions for the logibox tables (p_BuildJoins), and reads the matching images
' through me_DAL before loading thumbnails. The disk catalogue is built by p_DiskCatalogue_Load
' with p_LoadImagePath creating folder branches. p_DiskCatalogue_DisplayThumbNails then walks that
' tree to show the checked images. Both use the "IMG" keyword in each node's Tag, where "0" marks
' a volume or folder node and any other value is an image number. The shared flag mb_AbortSearch
' lets a long thumbnail load be stopped.
Imports System.Xml
Imports AppFrame
Imports System.IO
Imports System.Management
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Printing

Imports DataImage
Imports DataTree
Imports LogiBox

Partial Public Class frmSearch
    Inherits AF_TemplateForm

#Region " Search "
    ''' <summary>
    ''' Adds one to the image count shown for a portfolio and, when that portfolio is the one on
    ''' display, warns the user and turns the Show button into a Refresh button.
    ''' </summary>
    Private Sub p_AddImage(ByVal i_PFID As Integer, Optional ByVal b_External As Boolean = False)
        Dim i_Row As Integer
        Dim i_Count As Integer
        Dim e_Notify As AF_Notify

        'If external then pf id is passed
        If b_External Then
            ' External callers may target any portfolio, so the row is looked up on every call
            ' rather than taken from the cache.
            i_Row = dgPortfolios.FindItem("PFID", CStr(i_PFID), False)
        Else
            'Get dest row if we haven't already
            If mi_PFDestRow = -1 Then
                ' The row found here is cached and reused until mi_PFDestRow is set back to -1. It
                ' must be reset before images go to a different portfolio, or the count lands on
                ' the old row.
                mi_PFDestRow = dgPortfolios.FindItem("PFID", CStr(i_PFID), False)
            End If
            i_Row = mi_PFDestRow
        End If

        ' A row of -1 means the portfolio id is not in the grid, and the image is then not counted
        ' anywhere.
        If i_Row <> -1 Then
            'Increment count of selected images
            i_Count = CInt(dgPortfolios.CellText(i_Row, 2))
            dgPortfolios.CellText(i_Row, 2) = CStr(i_Count + 1)

            'Set portfolio state if current portfolio is being updated
            If i_PFID = mi_PFID Then
                ' Re-selects the displayed portfolio row so the grid selection stays on it after
                ' the cell edit.
                dgPortfolios.SelectedIndex = mi_PFRowIdx
                e_Notify = New AF_Notify(Me, Me)
                e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
                e_Notify.Params = "<Data Text=""Portfolio " & dgPortfolios.CellText(i_Row, 1) & " is on display, needs refreshing"" Interval=""2"" Beep=""Y"" />"
                Controller.Notify(e_Notify)
                e_Notify = Nothing
                btnPFShow.BackColor = Color.Salmon
                btnPFShow.Text = "Refresh"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a new tab for one data tree described by e_Node, which supplies TreeID and Name as
    ''' attributes or child elements depending on b_AsAttributes. The tab holds a tree, two
    ''' match-type radio buttons and an Include button, all sized and placed to copy the template
    ''' controls on the subject tab.
    ''' </summary>
    Private Sub p_AddMVCD(ByVal e_Node As XmlNode, Optional ByVal b_AsAttributes As Boolean = True)
        Dim t_Page As TabPage
        Dim t_DataTree As DataTree.DataTree
        Dim t_Button As Button
        Dim t_Radio As RadioButton
        Dim i_ID As Integer

        ' TreeID must be numeric; CInt fails on an empty or non-numeric value before any tab is
        ' added.
        i_ID = CInt(GetXMLText(e_Node, "TreeID", b_AsAttributes, "", ""))

        'Create Subject Page
        t_Page = New TabPage
        ' The tree id is kept in the tab's Tag as an XML fragment so handlers can tell which tree
        ' a tab belongs to.
        t_Page.Tag = "<TAG TreeID=""" & CStr(i_ID) & """ />"
        tcDataTrees.TabPages().Add(t_Page)

        t_Page.Location = New System.Drawing.Point(0, 0)
        t_Page.Size = New System.Drawing.Size(tcDataTrees.ClientSize.Width, tpLocations.Height)

        'Create Tree Control
        t_DataTree = New DataTree.DataTree
        t_Page.Controls.Add(t_DataTree)

        t_Page.Text = GetXMLText(e_Node, "Name", b_AsAttributes, "", "")

        t_DataTree.Location = New System.Drawing.Point(0, 0)
        ' The select menu is enabled and SelectOnly cleared only while LoadData runs, and the two
        ' are reversed right after. The loaded tree therefore ends up select-only with no select
        ' menu.
        t_DataTree.IncludeSelectMenu = True
        t_DataTree.SelectOnly = False
        t_DataTree.Size = New System.Drawing.Size(t_Page.ClientRectangle.Width, dtSubjects.Height)
        ' The tree's Name is used as the tree to load, with the "PC_" prefix and the shared DAL
        ' connection parameters.
        t_DataTree.LoadData("PC_", GetXMLText(e_Node, "Name", b_AsAttributes, "", ""), me_DAL.DBParams)
        t_DataTree.SelectOnly = True
        t_DataTree.IncludeSelectMenu = False
        ' Each dynamic tree reports selections through the same dtMVCD_Click handler.
        AddHandler t_DataTree.Selected, AddressOf dtMVCD_Click

        'Create SubjectIsA option
        t_Radio = New RadioButton
        t_Page.Controls.Add(t_Radio)

        t_Radio.Location = rbSBJ_IsA.Location
        t_Radio.Size = rbSBJ_IsA.Size
        t_Radio.Text = "Is A"
        t_Radio.Visible = True

        'Create SubjectIsATypeOf option
        t_Radio = New RadioButton
        t_Page.Controls.Add(t_Radio)

        t_Radio.Location = rbSBJ_IsATypeOf.Location
        t_Radio.Size = rbSBJ_IsATypeOf.Size
        t_Radio.Text = "Is A Type Of"
        t_Radio.Visible = True
        ' "Is A Type Of" is the default choice. Both radios sit in the same tab container, so
        ' checking it leaves "Is A" unchecked.
        t_Radio.Checked = True

        t_Button = New Button
        t_Page.Controls.Add(t_Button)

        t_Button.Location = btnIncludeSubject.Location
        t_Button.Size = btnIncludeSubject.Size
        t_Button.Text = "Include"
        t_Button.Visible = True

        ' All dynamic Include buttons share btnIncludeMVCD_Click and must find their own tab
        ' through their parent.
        AddHandler t_Button.Click, AddressOf btnIncludeMVCD_Click

        t_DataTree = Nothing
        t_Page = Nothing
        t_Radio = Nothing
        t_Button = Nothing

    End Sub

    ''' <summary>
    ''' Builds the join conditions that tie each extra table found in s_FROM back to PC_Images.
    ''' Tables are detected by substring match on the FROM text, and the conditions are ANDed in the
    ''' fixed order of the checks below, not in FROM order. For example, ", PC_Lenses, PC_Cameras"
    ''' gives "PC_Cameras.CmrId = PC_Images.CmrId AND PC_Lenses.LensId = PC_Images.LensId".
    ''' </summary>
    Private Sub p_BuildJoins(ByVal s_FROM As String, _
            ByRef s_JOINs As String)

        ' Resets the result so that whichever table matches first takes the empty-string branch
        ' and gets no leading " AND ".
        s_JOINs = ""

        If s_FROM.IndexOf("PC_Cameras") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_Cameras.CmrId = PC_Images.CmrId"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_Cameras.CmrId = PC_Images.CmrId"
            End If
        End If

        If s_FROM.IndexOf("PC_Films") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_Films.FilmID = PC_Images.FilmID"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_Films.FilmID = PC_Images.FilmID"
            End If
        End If

        If s_FROM.IndexOf("PC_fStops") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_fStops.fSId = PC_Images.fSId"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_fStops.fSId = PC_Images.fSId"
            End If
        End If

        ' Tree nodes join on the image's LcnId, not on a column named after the table.
        If s_FROM.IndexOf("PC_DTNodes") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_DTNodes.ID = PC_Images.LcnId"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_DTNodes.ID = PC_Images.LcnId"
            End If
        End If

        If s_FROM.IndexOf("PC_Lenses") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_Lenses.LensId = PC_Images.LensId"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_Lenses.LensId = PC_Images.LensId"
            End If
        End If

        If s_FROM.IndexOf("PC_ImageCreators") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_ImageCreators.CreatorID = PC_Images.CreatorID"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_ImageCreators.CreatorID = PC_Images.CreatorID"
            End If
        End If

        If s_FROM.IndexOf("PC_ShutterSpeeds") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_ShutterSpeeds.SSId = PC_Images.SSId"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_ShutterSpeeds.SSId = PC_Images.SSId"
            End If
        End If

        If s_FROM.IndexOf("PC_Strobes") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_Strobes.StrobeId = PC_Images.StrobeId"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_Strobes.StrobeId = PC_Images.StrobeId"
            End If
        End If

        If s_FROM.IndexOf("PC_CustomImageData") >= 0 Then
            If s_JOINs.Length = 0 Then
                s_JOINs = "PC_CustomImageData.ImageNum = PC_Images.ImageNum"
            Else
                s_JOINs = s_JOINs & " AND " & _
                        "PC_CustomImageData.ImageNum = PC_Images.ImageNum"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns the keyword box into the set of image numbers that own those words, saves that set
    ''' through the DAL, and returns an EXISTS clause restricting PC_Images to it. With b_UNION the
    ''' sets for all words are merged (any word matches); otherwise they are intersected (all words
    ''' must match).
    ''' </summary>
    Private Sub p_BuildOwnerList(ByVal b_UNION As Boolean, _
            ByRef s_SQL As String)

        Dim o_UnionalOwners As ArrayList = New ArrayList
        Dim o_DiffOwners As ArrayList
        Dim s_Error As String
        Dim i_OwnerId As Integer
        Dim i_Index As Integer
        Dim b_First As Boolean
        Dim s_Text As String
        Dim i_Pos As Integer
        Dim i_OwnerPos As Integer
        Dim s_ID As String

        ' Words are matched in upper case. Only one pass of double-space replacement is done
        ' before splitting on single spaces.
        s_Text = txtKeywords.Text.Replace("  ", " ").Trim.ToUpper
        ms_KeyWords = s_Text
        mb_OwnerUNION = b_UNION

        'The text is split on spaces to create an array of words
        i_Pos = 0
        b_First = True

        While i_Pos < s_Text.Length

            i_OwnerPos = s_Text.IndexOf(" ", i_Pos)
            If i_OwnerPos = -1 Then
                s_ID = s_Text.Substring(i_Pos, s_Text.Length - i_Pos)
                i_Pos = s_Text.Length
            Else
                s_ID = s_Text.Substring(i_Pos, i_OwnerPos - i_Pos)
                i_Pos = i_OwnerPos + 1
            End If

            p_GetOwners(s_ID, o_DiffOwners)

            'Now build owners string from array
            If b_UNION Or b_First Then
                For Each i_OwnerId In o_DiffOwners
                    If o_UnionalOwners.IndexOf(i_OwnerId) = -1 Then
                        o_UnionalOwners.Add(i_OwnerId)
                    End If
                Next
            Else
                ' Walks backwards because RemoveAt shifts later items down, so counting downward
                ' keeps the indices still to be visited valid.
                For i_Index = o_UnionalOwners.Count - 1 To 0 Step -1
                    i_OwnerId = CInt(o_UnionalOwners(i_Index))
                    If o_DiffOwners.IndexOf(i_OwnerId) = -1 Then
                        o_UnionalOwners.RemoveAt(i_Index)
                    End If
                Next
            End If

            b_First = False
        End While

        Dim s_Owners As New System.Text.StringBuilder("<Data>")
        For Each i_OwnerId In o_UnionalOwners
            s_Owners.Append("<Owner OwnerID=""" & CStr(i_OwnerId) & """ />")
        Next
        s_Owners.Append("</Data>")

        ' The surviving owner ids are written as one <Data><Owner OwnerID=".."/>...</Data>
        ' document under the owner-search save process.
        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_OwnerSearch_Save, s_Owners.ToString, s_Error, Nothing)

        o_DiffOwners.Clear()
        o_DiffOwners = Nothing
        o_UnionalOwners.Clear()
        o_UnionalOwners = Nothing

        If Len(ms_KeyWords) = 0 Then
            s_SQL = ""
        Else
            ' The clause matches an image when the PC_OwnerSearch rows for search ::1 include its
            ' ImageNum. The ::1 token is passed on unchanged in the SQL text.
            s_SQL = "EXISTS (SELECT OwnerId FROM PC_OwnerSearch WHERE SearchID = ::1 AND OwnerId = PC_Images.ImageNum)"
        End If

    End Sub

    ''' <summary>
    ''' Recursively walks a catalogue tree level and adds each checked image node to the thumbnail
    ''' view and results grid. Folder and volume nodes, tagged IMG=0, are descended into whatever
    ''' their check state.
    ''' </summary>
    Private Sub p_DiskCatalogue_DisplayThumbNails(ByVal e_TreeNodes As TreeNodeCollection)

        Dim e_Notify As AF_Notify
        Dim e_Node As TreeNode
        Dim e_XML As XmlDocument = New XmlDocument
        Dim s_XML As String
        Dim s_Title As String
        Dim s_Rating As String

        e_Notify = New AF_Notify(Me, Me)
        e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
        ' The registration warning is shown once per call, so it repeats for every folder level
        ' the recursion enters.
        If Not PC_Main.gb_IsRegistered Then
            e_Notify.Params = "<Data Interval=""2"" Text=""Un-registered search limited to image numbers &lt;= " & CStr(100) & "!"" Beep=""Y"" />"
            Controller.Notify(e_Notify)
        End If
        ' From here on the same notify object carries the limit-exceeded message, sent once for
        ' each checked image above the cap.
        e_Notify.Params = "<Data Text=""Unregistered limit exceeded!"" Interval=""2"" Beep=""N"" />"
        'Parse through the selected images
        For Each e_Node In e_TreeNodes
            Dim s_Value As String
            GetKeywordValue("IMG", CStr(e_Node.Tag), s_Value)
            If s_Value = "0" Then
                p_DiskCatalogue_DisplayThumbNails(e_Node.Nodes)
            Else
                If e_Node.Checked Then
                    ' Unregistered copies skip any image number above 100; for example IMG=150
                    ' only raises the limit message.
                    If Not PC_Main.gb_IsRegistered And CDbl(s_Value) > 100 Then
                        Controller.Notify(e_Notify)
                    Else
                        s_XML = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Read, "<Data ImageNum=""" & s_Value & """ />")

                        e_XML.LoadXml(s_XML)

                        ' The image read returns a root whose first child carries ImageNum,
                        ' Thumbnail and RotationAngle. RotationAngle must be numeric or CInt
                        ' fails.
                        tnvResults.AddThumbnail(GetXMLText(e_XML.ChildNodes.Item(0).ChildNodes.Item(0), "ImageNum", False, "", ""), _
                                GetXMLText(e_XML.ChildNodes.Item(0).ChildNodes.Item(0), "Thumbnail", False, "", ""), _
                                CInt(GetXMLText(e_XML.ChildNodes.Item(0).ChildNodes.Item(0), "RotationAngle", False, "", "")))

                        s_Title = GetXMLText(e_XML.ChildNodes.Item(0).ChildNodes.Item(0), "Title", False, "", "")
                        s_Rating = GetXMLText(e_XML.ChildNodes.Item(0).ChildNodes.Item(0), "Rating", False, "", "")

                        ' The title is escaped because it is placed inside an XML attribute value;
                        ' an unescaped quote or ampersand would break the row's XML.
                        s_XML = "<Data ImageNum=""" & s_Value & """ Title=""" & System.Security.SecurityElement.Escape(s_Title) & """ Rating=""" & s_Rating & """ />"

                        dgResults.AddItem(s_XML, DataGrid.DataGrid.DG_ItemStructure.DG_IS_XML_Attributes, DataGrid.DataGrid.DG_ItemStatus.DG_IS_NoChange, True)
                    End If
                End If
            End If

            ' DoEvents lets the abort control's handler run and set mb_AbortSearch during a long
            ' load. The flag stays set until the outermost level, so every level stops.
            System.Windows.Forms.Application.DoEvents()
            If mb_AbortSearch = True Then
                ' Only the call that was given the tree's root collection reports the abort and
                ' clears the flag. Nested calls just exit, leaving the flag set for the levels
                ' above.
                If e_TreeNodes Is tvwDiskCatalogue.Nodes Then p_DoAbort()
                Exit For
            End If
        Next

        e_XML = Nothing
        e_Node = Nothing
        e_Notify = Nothing

    End Sub

    ''' <summary>
    ''' Clears the abort flag so the next load starts fresh, and tells the user the load was
    ''' stopped.
    ''' </summary>
    Private Sub p_DoAbort()

        Dim e_Notify As AF_Notify

        mb_AbortSearch = False
        e_Notify = New AF_Notify(Me, Me)
        e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
        e_Notify.Params = "<Data Interval=""5"" Text=""Image load aborted!"" Beep=""Y"" />"
        Controller.Notify(e_Notify)
        e_Notify = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds the disk-catalogue tree from the DAL's path-ordered image list, with a node per
    ''' volume and drive, folder branches beneath it, and an image leaf per file tagged with its
    ''' image number.
    ''' </summary>
    Private Sub p_DiskCatalogue_Load()

        Dim e_XML As XmlDocument
        Dim s_XML As String
        Dim e_Image As XmlNode
        Dim e_Node As TreeNode
        Dim e_ImageNode As TreeNode
        Dim s_DirPath As String
        Dim s_LastPath As String
        Dim s_ImageVol As String
        Dim s_LastVol As String
        Dim s_ImageDrive As String
        Dim s_LastDrive As String
        Dim s_ImageFile As String
        Dim s_ImageNum As String

        'Get list of filenames
        s_XML = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Images_ListByPath, "")

        'Create an XML document from the response which contains a list of image files
        e_XML = New XmlDocument
        e_XML.LoadXml(s_XML)

        'Now loop through the image files an create folders as required, adding the specific images to the selected folders.
        tvwDiskCatalogue.Nodes.Clear()

        For Each e_Image In e_XML.ChildNodes(0).ChildNodes

            ' Rows with an empty ImagePath are skipped and get no node.
            s_ImageFile = GetXMLText(e_Image, "ImagePath", False, "", "")
            If s_ImageFile.Length > 0 Then

                ' Keeps everything before the last slash or backslash. "C:\Pics\a.jpg" gives
                ' "C:\Pics", and a path with no separator gives "" through the Math.Max floor.
                s_DirPath = s_ImageFile.Substring(0, Math.Max(s_ImageFile.LastIndexOfAny("\/".ToCharArray), 0))
                ' The drive is just the first character of the path, so "C:\Pics\a.jpg" gives "C"
                ' and the volume node reads "Vol (C:)".
                s_ImageDrive = s_ImageFile.Substring(0, 1)
                s_ImageVol = GetXMLText(e_Image, "ImageVolume", False, "", "")

                ' The list must arrive grouped by volume and drive, and within that by folder. A
                ' new volume node is made only when either value differs from the previous row,
                ' and a folder branch when the directory differs or the volume node is new. On the
                ' first row s_LastDrive is Nothing, which never equals a one-character drive, so a
                ' volume node always exists before any image is added.
                If s_ImageVol <> s_LastVol Or s_ImageDrive <> s_LastDrive Then
                    s_LastVol = s_ImageVol
                    s_LastDrive = s_ImageDrive
                    ' Clearing the last path forces the folder branch to be rebuilt under the new
                    ' volume node even when the directory text repeats.
                    s_LastPath = Nothing
                    e_Node = tvwDiskCatalogue.Nodes.Add(s_ImageVol & " (" & s_ImageDrive & ":)")
                    e_Node.Tag = SetKeywordValue("IMG", "0", CStr(e_Node.Tag))
                End If

                If s_DirPath <> s_LastPath Then
                    ' e_Node is the previous folder branch (or the new volume node), and
                    ' p_LoadImagePath climbs from it to find the shared ancestor before adding the
                    ' new folders.
                    e_Node = p_LoadImagePath(e_Node, s_ImageFile)
                    e_Node.Tag = SetKeywordValue("IMG", "0", CStr(e_Node.Tag))
                    s_LastPath = s_DirPath
                End If

                s_ImageNum = GetXMLText(e_Image, "ImageNum", False, "", "")

                ' Leaf text is "file: number, title, rating", for example "a.jpg: 12, Sunset, 3";
                ' the image number itself is kept only in the Tag.
                e_ImageNode = e_Node.Nodes.Add(System.IO.Path.GetFileName(s_ImageFile) & ": " & _
                        s_ImageNum & ", " & _
                        GetXMLText(e_Image, "Title", False, "", "") & ", " & _
                        GetXMLText(e_Image, "Rating", False, "", ""))

                e_ImageNode.Tag = SetKeywordValue("IMG", s_ImageNum, CStr(e_ImageNode.Tag))

                e_ImageNode = Nothing

            End If

        Next

        ' Marks the tree as current so callers can skip rebuilding it until the flag is set again.
        mb_DCNeedsRefresh = False

    End Sub

    ''' <summary>
    ''' Runs a full search: it builds the FROM list and a WHERE clause from joins, logibox
    ''' conditions and the keyword owner filter, reads the results, fills the grid and the counts,
    ''' then loads thumbnails and updates form state.
    ''' </summary>
    Private Sub p_DoSearch()

        Dim b_OK As Boolean
        Dim s_JOINs As String
        Dim s_LogiSQL As String
        Dim s_WHERE As String
        Dim s_FROM As String
        Dim s_MESG As String
        Dim e_Notify As AF_Notify
        Dim s_XML As String
        Dim e_XML As XmlDocument
        Dim i_SeqMax As Integer
        Dim i_SeqMin As Integer
        Dim s_Plural As String

        'First check for changes to the loaded portfolio
        'And if user cancels the save, abort the search.
        If p_SaveChangedCheck() = DialogResult.Cancel Then Exit Sub

        'Display images tab
        tcMain.SelectedTab = tpResults

        'Refresh the tab nicely
        tcMain.TabPages.Item(tcMain.SelectedIndex).Refresh()
        ' Results are cleared before any query work, so a cancelled "every record" prompt below
        ' leaves the results empty.
        dgResults.Clear()
        tnvResults.Clear()

        'Build the owner list
        Dim s_OwnerSQL As String

        ' An empty keyword box skips p_BuildOwnerList altogether, so no owner rows are saved and
        ' no owner condition is added.
        If txtKeywords.Text.Trim.Length = 0 Then
            'This prevents use of the owners table
            s_OwnerSQL = ""
        Else
            p_BuildOwnerList(rbKeywordsAny.Checked, s_OwnerSQL)
        End If

        'Get hard coded FROMs from the logibox
        s_FROM = lbMain.FROMText
        If s_FROM.Length > 0 Then
            ' The logibox tables follow PC_Images as a comma list, giving for example "FROM
            ' PC_Images , PC_Lenses ". The joins below are what relate them.
            s_FROM = ", " & s_FROM
        End If
        ms_SearchSQL = "FROM PC_Images " & s_FROM & " "

        'Build hard coded JOINs required (depends on FROMs in search)
        p_BuildJoins(s_FROM, s_JOINs)

        'Now we can build the complete WHERE clause and execute the SQL
        'Start with the hard coded JOINs
        s_WHERE = s_JOINs

        'Add the static logibox conditioned
        s_LogiSQL = lbMain.LogiText
        If s_LogiSQL.Length > 0 Then
            'Add the dynamic logibox checks
            If s_WHERE.Length > 0 Then
                s_WHERE = s_WHERE & " AND " & s_LogiSQL
            Else
                s_WHERE = s_LogiSQL
            End If
        End If

        'Now add the owner WHERE
        If s_OwnerSQL.Length > 0 Then
            If s_WHERE.Length > 0 Then
                s_WHERE = s_WHERE & " AND " & s_OwnerSQL
            Else
                s_WHERE = s_OwnerSQL
            End If
        End If

        b_OK = True
        If s_WHERE.Length > 0 Then

            If PC_Main.gb_IsRegistered Then
                ' For example the query may read "FROM PC_Images , PC_Lenses WHERE
                ' PC_Lenses.LensId = PC_Images.LensId AND <logibox> AND EXISTS (...)".
                ms_SearchSQL = ms_SearchSQL & "WHERE " & s_WHERE
            Else
                e_Notify = New AF_Notify(Me, Me)
                e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
                e_Notify.Params = "<Data Interval=""5"" Text=""Un-registered search limited to image numbers &lt;= " & CStr(100) & "!"" Beep=""Y"" />"
                Controller.Notify(e_Notify)
                e_Notify = Nothing
                ' Unregistered copies get the image number cap, here ANDed with the conditions.
                ms_SearchSQL = ms_SearchSQL & "WHERE (PC_Images.ImageNum <= " & CStr(100) & ") AND " & s_WHERE
            End If
        Else
            s_MESG = "This will retrieve every record in the database." & vbCr & "Do you wish to continue?"
            ' With no conditions at all, the search runs only if the user confirms fetching every
            ' image.
            b_OK = MessageBox.Show(s_MESG, "Too many records", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
            ' The cap is appended even when the user declines, but that query text is then never
            ' run.
            If Not PC_Main.gb_IsRegistered Then ms_SearchSQL = ms_SearchSQL & "WHERE PC_Images.ImageNum <= " & CStr(100)
        End If

        If b_OK Then

            ' Ordering by image number gives a fixed order to both the grid and the thumbnail
            ' load.
            ms_SearchSQL = ms_SearchSQL & " ORDER BY PC_Images.ImageNum"

            s_XML = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Search, ms_SearchSQL)
            dgResults.LoadXML(s_XML, "", True, False)

            e_XML = New XmlDocument
            e_XML.LoadXml(s_XML)
            ' The row count is the number of children under the result's root element.
            If e_XML.ChildNodes(0).ChildNodes.Count = 0 Then
                lblNumImages.Text = "No images found"
                btnPFSaveAs.Enabled = False
                btnPFSave.Enabled = False
            Else
                If e_XML.ChildNodes(0).ChildNodes.Count = 1 Then
                    s_Plural = " image "
                Else
                    s_Plural = " images "
                End If
                lblNumImages.Text = CStr(e_XML.ChildNodes(0).ChildNodes.Count) & s_Plural & "found"
                btnPFSaveAs.Enabled = True
                ' Overwrite is only possible when a portfolio row is selected in the portfolio
                ' grid.
                btnPFSave.Enabled = dgPortfolios.SelectedIndex <> -1
                btnPFSave.Text = "Overwrite"

            End If
            lblNumImages.Refresh()

            'Now load the thumbnails
            i_SeqMin = CInt(GetXMLText(e_XML.ChildNodes(0), "MinSequence", True, "-1", ""))
            i_SeqMax = CInt(GetXMLText(e_XML.ChildNodes(0), "MaxSequence", True, "-2", ""))
            tnvResults.Clear()

            p_LoadThumbnails(i_SeqMin, i_SeqMax, ms_SearchSQL)

            ' Both flags are set before p_SetFormState so it sees a fresh, unsaved result set.
            mb_IsNewSearch = True
            mb_PFHasChanged = True

            p_SetFormState()

        End If

    End Sub

    ''' <summary>
    ''' Exports every image listed in the results grid, one row at a time. Per-image errors are
    ''' collected and shown in a list dialog at the end; otherwise the user is told the export
    ''' completed.
    ''' </summary>
    Private Sub p_Export()

        Dim e_XML As New XmlDocument
        Dim e_Notify As AF_Notify
        Dim e_DispOption As frmExportOptions.ExportSourceOptions = frmExportOptions.ExportSourceOptions.ES_NotSet
        Dim s_CatPath As String
        Dim s_Error As String
        Dim s_Path As String = ""
        Dim i_Ptr As Integer
        Dim s_Key As String
        Dim e_Error As XmlNode
        Dim f_List As frmDataList

        e_XML.LoadXml("<Errors />")

        ' Column 0 of each row holds the image key passed to the exporter. s_Path and e_DispOption
        ' are passed again on each call, so whatever values the exporter leaves in them are what
        ' the next row receives.
        For i_Ptr = 0 To dgResults.Rows - 1

            s_Key = dgResults.CellText(i_Ptr, 0)
            PC_Main.ExportImage(s_Key, me_DAL, s_Path, e_DispOption, s_CatPath, s_Error, Me)
            ' If the display option is still ES_NotSet after an export call, the remaining rows
            ' are abandoned, but errors already collected are still reported.
            If e_DispOption = frmExportOptions.ExportSourceOptions.ES_NotSet Then Exit For

            If s_Error.Length > 0 Then
                ' Each failure becomes <Error ImageNum ImageFile Error/> under the <Errors> root,
                ' for the data-list form to display.
                e_Error = e_XML.CreateElement("Error")
                SetXMLAttribute(e_Error, "ImageNum", s_Key)
                SetXMLAttribute(e_Error, "ImageFile", s_CatPath)
                SetXMLAttribute(e_Error, "Error", s_Error)
                e_XML.ChildNodes(0).AppendChild(e_Error)
                e_Error = Nothing
            End If
        Next

        e_Notify = New AF_Notify(Me, Me)
        e_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
        If e_XML.ChildNodes(0).ChildNodes.Count > 0 Then
            f_List = New frmDataList
            ' The DSType attribute is set on the root before the document is handed to the
            ' data-list form.
            SetXMLAttribute(e_XML.ChildNodes(0), "DSType", "2")
            f_List.LoadData(e_XML, True)
            e_Notify.Params = "<Data Interval=""2"" Text=""Some images did not export correctly."" Beep=""Y"" />"
            Controller.Notify(e_Notify)
            f_List.ShowDialog()
            f_List.Close()
            f_List.Dispose()
            f_List = Nothing
        Else
            e_Notify.Params = "<Data Interval=""2"" Text=""Export complete."" Beep=""Y"" />"
            Controller.Notify(e_Notify)
        End If

        e_Notify = Nothing

    End Sub

    ''' <summary>
    ''' Replaces o_Owners with a new list of the ids that own s_Word, read from the keyword index.
    ''' The caller's variable is always given a fresh list, even when the word has no owners.
    ''' </summary>
    Private Sub p_GetOwners(ByVal s_Word As String, ByRef o_Owners As ArrayList)

        Dim e_XML As XmlDocument = New XmlDocument
        Dim s_XML As String
        Dim s_Key As String
        Dim s_IDList As String

        If Not o_Owners Is Nothing Then
            o_Owners.Clear()
        End If

        o_Owners = Nothing
        o_Owners = New ArrayList
        s_Word = s_Word.ToUpper

        ' The word goes into an XML attribute unescaped, so a quote or ampersand in a keyword
        ' would make the request malformed.
        s_Key = "<Data IndexWord=""" & s_Word & """ />"
        s_XML = Me.me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_KeywordOwners_List, s_Key)
        e_XML.LoadXml(s_XML)
        s_IDList = (GetXMLText(e_XML.ChildNodes.Item(0).ChildNodes.Item(0), "WordOwners", False, "", ""))

        'The owner list is a base64 string of 4-byte integers
        If s_IDList.Length > 0 Then
            Dim b_Ids() As Byte
            Dim i_ID As Integer
            b_Ids = Convert.FromBase64String(s_IDList)
            ' Each four bytes form one id, so a 12-byte decode yields three ids from offsets 0, 4
            ' and 8. A trailing group shorter than four bytes still starts a final BytesToInteger
            ' call.
            For i_Ptr As Integer = 0 To b_Ids.Length - 1 Step 4
                i_ID = BytesToInteger(b_Ids, i_Ptr)
                o_Owners.Add(i_ID)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Finds or creates the folder branch for s_Path's directory, starting from the previously used
    ''' branch, and returns the deepest folder node. It reuses the longest run of folders shared
    ''' with the start branch and adds only the segments below it.
    ''' </summary>
    Private Function p_LoadImagePath(ByVal e_StartBranch As TreeNode, ByVal s_Path As String) As TreeNode

        ' The segments hold the drive first, such as "C:", then the folders. For
        ' "C:\Pics\2020\a.jpg" this gives ["C:","Pics","2020"].
        Dim s_Dirs As String() = s_Path.Substring(0, Math.Max(s_Path.LastIndexOfAny("\/".ToCharArray), 0)).Split("\"c, "/"c)
        ' Element 0 of the node path is the volume label, not the drive, so comparisons on both
        ' sides start at index 1.
        Dim s_DirPath As String() = e_StartBranch.FullPath.Split("\"c)
        Dim i_MaxDepth As Integer
        Dim i_MinDepth As Integer
        Dim i_CatDepth As Integer
        Dim i_Depth As Integer
        Dim e_Branch As TreeNode

        e_Branch = e_StartBranch

        ' A trailing separator leaves an empty last segment, which is excluded from the depth.
        If s_Dirs(s_Dirs.Length - 1).Length = 0 Then
            i_CatDepth = s_Dirs.Length - 2
        Else
            i_CatDepth = s_Dirs.Length - 1
        End If

        i_MaxDepth = s_DirPath.Length - 1

        ' A start branch that is the volume root has no folders to compare, so every folder
        ' segment is added beneath it. In the example, "Pics" and then "2020" are added.
        If i_MaxDepth = 0 Then
            i_Depth = 1
        Else

            ' The walk climbs from the start branch toward the volume root, comparing the folders
            ' from the volume down to each node with the path's segments to that depth. On a match
            ' the segments below it are added under it. With no match the loop leaves i_Depth at 0
            ' and e_Branch at the volume root, so the +1 below adds from segment 1 under the root.
            For i_Depth = i_MaxDepth To 1 Step -1
                'Look in required branch
                If i_Depth <= i_CatDepth AndAlso String.Join("\", s_Dirs, 1, i_Depth) = String.Join("\", s_DirPath, 1, i_Depth) Then
                    Exit For
                End If

                e_Branch = e_Branch.Parent
                If e_Branch Is Nothing Then
                    Exit For
                End If
            Next

            ' If climbing goes past the top of the tree, it falls back to the start branch and
            ' adds all folder segments beneath it.
            If e_Branch Is Nothing Then
                e_Branch = e_StartBranch
                i_Depth = 1
            Else
                i_Depth += 1
            End If
        End If

        'Now add any remaining branches
        For i_Depth = i_Depth To i_CatDepth
            ' Every new folder branch is tagged IMG=0 so the thumbnail walk recurses into it
            ' instead of treating it as an image.
            e_Branch = e_Branch.Nodes.Add(s_Dirs(i_Depth))
            e_Branch.Tag = SetKeywordValue("IMG", "0", CStr(e_Branch.Tag))
        Next

        Return e_Branch

    End Function

#End Region

End Class
