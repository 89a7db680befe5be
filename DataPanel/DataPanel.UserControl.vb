' Builds a licensed panel of labelled drop-down fields laid out in a grid of columns, and reads or
' writes their selections as XML. AddField places a label, a DataCombo and an optional update
' button at the current row and column, keeping each in a Hashtable keyed by the field ID;
' RemoveField takes them out and p_Reposition lays out the rest again. Each control's Tag holds a
' one-element XML string carrying the ID, and LoadDDData adds to it the names of the ID and text
' fields that GetValues and SetValues later read. Column and cell widths are set only by the
' Resize handler, so the panel should be sized before fields are added.
Imports System.ComponentModel
Imports System.Xml
Imports RegNum

<System.ComponentModel.LicenseProviderAttribute(GetType(PeldeRex.ConquestLicenseProvider))> _
Partial Public Class DataPanel

    ''' <summary>
    ''' Raised by any update button; the event args carry the ID of the field whose button was
    ''' clicked.
    ''' </summary>
    Public Event DataUpdateRequest(ByVal sender As DataPanel, ByVal e As DataUpdateRequestEventArgs)

    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence

    ''' <summary>
    ''' Width kept free for a scroll bar when column width is worked out.
    ''' </summary>
    Private Const mci_ScrollPad As Integer = 5
    Private Const mci_ColPad As Integer = 10
    Private Const mci_CellPad As Integer = 5

    ''' <summary>
    ''' Y position of the row where the next AddField places its controls; it moves down by one row
    ''' each time a row of mi_Columns fields is filled.
    ''' </summary>
    Private mi_CurrentY As Integer = mci_ColPad
    Private mi_Columns As Integer = 1
    Private mi_NumFields As Integer = 0
    ''' <summary>
    ''' Stays zero until the first Resize, so fields added earlier all start at the left padding.
    ''' </summary>
    Private mi_ColWidth As Integer
    Private mi_CellWidth As Integer = 0
    Private mi_LabelPercentage As Integer = 50

    Private me_Labels As New Hashtable
    Private me_Fields As New Hashtable
    Private me_UpdateButtons As New Hashtable
    ''' <summary>
    ''' The last update button removed, hidden and kept so the next AddField that allows updates can
    ''' reuse it instead of creating one.
    ''' </summary>
    Private me_LastButton As Button = Nothing

    Public Sub New()
        MyBase.New()

        Dim l_Reg As PeldeRex.RegInfo = Me
        With l_Reg
            .ApplicationNumber = 8
            .CheckDate = Date.Now
        End With

        ' The registration values must be set before this call, and LicenseManager.Validate throws
        ' if no valid licence is granted, so the panel is never built without one.
        me_Licence = CType(System.ComponentModel.LicenseManager.Validate(GetType(DataPanel), Me), PeldeRex.ConquestLicenseProvider.ConquestLicence)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


#Region "Private Methods"

    ''' <summary>
    ''' Detaches the click handler from each update button and empties all three lookup tables.
    ''' </summary>
    Private Sub p_Clear()
        Dim l_Button As Button
        For Each l_Button In me_UpdateButtons.Values
            RemoveHandler l_Button.Click, AddressOf btnUpdate_Click
        Next

        Me.me_Labels.Clear()
        Me.me_Fields.Clear()
        Me.me_UpdateButtons.Clear()
    End Sub

    ''' <summary>
    ''' Appends a DataPair with the selected item's Value and Text to the root of e_XML, using the
    ''' IDField and TextField names stored in the combo's Tag; if the ID lookup returns Nothing, no
    ''' pair is added.
    ''' </summary>
    Private Sub p_GetValue(ByVal e_XML As XmlDocument, ByVal e_DC As DataCombo.DataCombo)
        Dim x_XML As New XmlDocument
        x_XML.LoadXml(CType(e_DC.Tag, String))
        Dim x_Val As String
        Dim s_ID As String = AppFrame.AF_Utils.GetXMLText(x_XML.ChildNodes(0), "IDField", True, "", "")
        Dim x_Item As XmlElement
        Dim x_New As XmlElement
        Dim s_Text As String = AppFrame.AF_Utils.GetXMLText(x_XML.ChildNodes(0), "TextField", True, "", "")

        x_Val = e_DC.ItemData(s_ID, -1)
        If (Not (x_Val Is Nothing)) Then
            x_Item = e_XML.CreateElement("DataPair")
            x_New = e_XML.CreateElement("Value")
            x_New.InnerText = x_Val
            x_Item.AppendChild(x_New)
            x_New = e_XML.CreateElement("Text")
            x_New.InnerText = e_DC.ItemData(s_Text, -1)
            x_Item.AppendChild(x_New)
            e_XML.ChildNodes(0).AppendChild(x_Item)
        End If
    End Sub

    ''' <summary>
    ''' Lays out every remaining field again from the top, using the same column and row rules as
    ''' AddField, so mi_CurrentY ends where the next AddField expects it; control widths are kept as
    ''' they are.
    ''' </summary>
    Private Sub p_Reposition()
        Dim x_XML As New XmlDocument
        Dim l_ColIndex As Integer
        Dim l_LabelCount As Integer = 0
        mi_CurrentY = mci_ColPad

        Dim x_Val As Integer
        Dim s_ID As String

        Dim l_Label As Label
        Dim l_Data As DataCombo.DataCombo
        Dim l_UpdateButton As Button
        For Each l_Label In me_Labels.Values
            x_XML.LoadXml(CStr(l_Label.Tag))
            s_ID = AppFrame.AF_Utils.GetXMLText(x_XML.ChildNodes(0), "ID", True, "", "")
            l_Data = CType(me_Fields.Item(s_ID), DataCombo.DataCombo)

            ' Example with two columns: fields 0 and 1 share a row in columns 0 and 1, and the Y
            ' position moves down only after field 1.
            l_ColIndex = l_LabelCount Mod mi_Columns
            x_Val = mci_ColPad + l_ColIndex * mi_ColWidth
            l_Label.Location = New Point(x_Val, mi_CurrentY)
            l_Data.Location = New Point(x_Val + l_Label.Width + 5, mi_CurrentY)

            l_UpdateButton = CType(me_UpdateButtons.Item(s_ID), Button)
            If (Not (l_UpdateButton Is Nothing)) Then
                l_UpdateButton.Location = New Point(l_Data.Left + l_Data.Width + 5, mi_CurrentY)
            End If
            l_LabelCount = l_LabelCount + 1
            If (l_LabelCount Mod mi_Columns = 0) Then
                mi_CurrentY = mi_CurrentY + l_Label.Height + mci_ColPad
            End If
        Next

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim x_XML As New XmlDocument
        Dim l_Event As DataUpdateRequestEventArgs
        ' The sender is late-bound, so it must be a control whose Tag is the ID string set in
        ' AddField.
        x_XML.LoadXml(CType(sender.Tag, String))
        l_Event = New DataUpdateRequestEventArgs(AppFrame.AF_Utils.GetXMLText(x_XML.ChildNodes(0), "ID", True, "", ""))
        RaiseEvent DataUpdateRequest(Me, l_Event)
        l_Event = Nothing
        x_XML = Nothing
    End Sub

    Private Sub DataPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.pnlMain.Size = New Size(Me.Size.Width, Me.Size.Height)
        ' Example: width 415 with two columns gives (415 - 10 - 5) / 2 = 200 per column; the cell
        ' width is then (200 - 15) / 2 = 92.5, which CInt rounds to the even 92.
        mi_ColWidth = CInt((Me.Width - mci_ColPad - mci_ScrollPad) / mi_Columns)
        mi_CellWidth = CInt((mi_ColWidth - (mci_CellPad * 3)) / 2)
    End Sub

#End Region

    Public Enum DP_FieldTypes
        DP_FT_DataCombo = 1
    End Enum

    ''' <summary>
    ''' A duplicate s_ID makes Hashtable.Add throw after the label is already on the panel. Example
    ''' with a cell width of 92 and 50 percent: the label is 92 wide, and the combo is 92 wide, or
    ''' 92 minus the update button width plus 5 when updates are allowed.
    ''' </summary>
    Public Sub AddField(ByVal i_FieldType As DP_FieldTypes, ByVal s_ID As String, ByVal s_Label As String, ByVal b_AllowUpdate As Boolean)
        Dim l_ColIndex As Integer = mi_NumFields Mod mi_Columns
        Dim l_XPos As Integer = mci_ColPad + l_ColIndex * mi_ColWidth

        Dim l_Label As New Label
        pnlMain.Controls.Add(l_Label)
        l_Label.Text = s_Label
        l_Label.Width = mi_CellWidth * 2 * mi_LabelPercentage / 100
        With l_Label
            .Location = New Point(l_XPos, mi_CurrentY)
            .Tag = "<TAG ID=""" & s_ID & """ />"
        End With
        me_Labels.Add(s_ID, l_Label)

        Select Case i_FieldType
            Case DP_FieldTypes.DP_FT_DataCombo
                Dim l_Data As New DataCombo.DataCombo
                Dim l_Width As Integer
                Dim l_Button As Button
                pnlMain.Controls.Add(l_Data)
                If (b_AllowUpdate) Then
                    ' Room is left for the update button and its 5-pixel gap so the button stays
                    ' inside the cell.
                    l_Width = mi_CellWidth * 2 * (100 - mi_LabelPercentage) / 100 - (btnUpdate.Width + 5)
                Else
                    l_Width = mi_CellWidth * 2 * (100 - mi_LabelPercentage) / 100
                End If
                l_Data.Width = l_Width
                l_Data.Tag = "<TAG ID=""" & s_ID & """ />"
                With l_Data
                    .Location = New Point(l_XPos + l_Label.Width + 5, mi_CurrentY)
                End With
                me_Fields.Add(s_ID, l_Data)

                If (b_AllowUpdate) Then
                    ' Reuses the button that RemoveField hid when the last update button was
                    ' removed.
                    If Not Me.me_LastButton Is Nothing Then
                        l_Button = Me.me_LastButton
                        Me.me_LastButton = Nothing
                    Else
                        l_Button = New Button
                    End If
                    ' RemoveField detaches this handler, so it is attached again here even on a
                    ' reused button.
                    AddHandler l_Button.Click, AddressOf btnUpdate_Click
                    Me.pnlMain.Controls.Add(l_Button)
                    l_Button.Text = Me.btnUpdate.Text
                    l_Button.Font = Me.btnUpdate.Font
                    l_Button.Size = Me.btnUpdate.Size
                    l_Button.Tag = "<TAG ID=""" & s_ID & """ />"
                    Me.me_UpdateButtons.Add(s_ID, l_Button)
                    l_Button.Location = New Point(l_Data.Left + l_Width + 5, mi_CurrentY)
                    l_Button.Visible = True
                End If

                l_Data = Nothing
        End Select
        mi_NumFields = mi_NumFields + 1

        If (mi_NumFields Mod mi_Columns = 0) Then
            mi_CurrentY = mi_CurrentY + l_Label.Height + mci_ColPad
        End If

        l_Label = Nothing
    End Sub

    Public Sub ChangeLabel(ByVal ID As String, ByVal NewLabel As String)
        Dim l_Label As System.Windows.Forms.Label
        l_Label = CType(Me.me_Labels.Item(ID), Label)
        If (Not (l_Label Is Nothing)) Then
            l_Label.Text = NewLabel
        End If
    End Sub

    ''' <summary>
    ''' The Tag argument becomes the root element name, so "Values" yields a Values root with one
    ''' DataPair for each field that has a selection.
    ''' </summary>
    Public Function GetValues(ByVal Tag As String) As XmlDocument
        Dim x_XML As New XmlDocument
        x_XML.LoadXml("<" & Tag & " />")
        Dim l_Data As DataCombo.DataCombo

        For Each l_Data In Me.me_Fields.Values
            p_GetValue(x_XML, l_Data)
        Next

        GetValues = x_XML
        x_XML = Nothing
        l_Data = Nothing
    End Function

    ''' <summary>
    ''' An empty or unknown ID returns just the empty root element.
    ''' </summary>
    Public Function GetValues(ByVal Tag As String, ByVal ID As String) As XmlDocument
        Dim x_XML As New XmlDocument
        x_XML.LoadXml("<" & Tag & " />")
        Dim l_Data As DataCombo.DataCombo

        If (ID.Length > 0) Then
            l_Data = CType(Me.me_Fields.Item(ID), DataCombo.DataCombo)
            If (Not (l_Data Is Nothing)) Then
                p_GetValue(x_XML, l_Data)
            End If

        End If

        GetValues = x_XML
        x_XML = Nothing
        l_Data = Nothing
    End Function

    Public Sub LoadDDData(ByVal CDSID As String, ByVal Data As String, ByVal IDField As String, ByVal TextField As String, ByVal AsAttributes As Boolean)

        Dim l_Combo As DataCombo.DataCombo = CType(Me.me_Fields.Item(CDSID), DataCombo.DataCombo)
        If (Not (l_Combo Is Nothing)) Then
            Dim l_OldID As Integer
            ' Remembers the current selection so it can be restored after reloading; an empty list
            ' or no selected ID gives -1, meaning nothing to restore.
            If l_Combo.Items.Count = 0 OrElse l_Combo.ItemData(IDField, -1) Is Nothing Then
                l_OldID = -1
            Else
                l_OldID = CInt(l_Combo.ItemData(IDField, -1))
            End If

            l_Combo.LoadFromXML(Data, TextField, AsAttributes)

            Dim x_XML As New XmlDocument
            x_XML.LoadXml(CType(l_Combo.Tag, String))
            ' Records the field names in the combo's Tag, where p_GetValue and SetValues read them
            ' later.
            AppFrame.AF_Utils.SetXMLAttribute(x_XML.ChildNodes(0), "IDField", IDField)
            AppFrame.AF_Utils.SetXMLAttribute(x_XML.ChildNodes(0), "TextField", TextField)
            l_Combo.Tag = x_XML.OuterXml()

            ' Example: if ID 7 was selected before, the combo scrolls back to the item whose
            ' IDField is "7".
            If l_OldID >= 0 Then
                l_Combo.ScrollTo(IDField, CStr(l_OldID))
            End If

            l_Combo = Nothing

        End If

    End Sub

    Public Sub RemoveField(ByVal ID As String)
        Dim l_Label As System.Windows.Forms.Label
        Dim l_Field As DataCombo.DataCombo
        l_Label = CType(me_Labels.Item(ID), Label)
        l_Field = CType(Me.me_Fields.Item(ID), DataCombo.DataCombo)
        ' Nothing is removed unless both the label and the combo exist for this ID.
        If (Not (l_Label Is Nothing)) AndAlso (Not (l_Field Is Nothing)) Then
            me_Labels.Remove(ID)
            Me.pnlMain.Controls.Remove(l_Label)
            l_Label.Dispose()
            l_Label = Nothing
            me_Fields.Remove(ID)
            Me.pnlMain.Controls.Remove(l_Field)
            l_Field.Dispose()
            l_Field = Nothing

            mi_NumFields = mi_NumFields - 1
            Dim l_UpdateButton As Button = CType(Me.me_UpdateButtons.Item(ID), Button)
            If Not (l_UpdateButton Is Nothing) Then
                Me.me_UpdateButtons.Remove(ID)
                ' The last update button is hidden and kept for reuse instead of being disposed.
                If (Me.me_UpdateButtons.Values.Count > 0) Then
                    Me.pnlMain.Controls.Remove(l_UpdateButton)
                    l_UpdateButton.Dispose()
                Else
                    Me.me_LastButton = l_UpdateButton
                    Me.me_LastButton.Visible = False
                End If
                RemoveHandler l_UpdateButton.Click, AddressOf Me.btnUpdate_Click
                l_UpdateButton = Nothing
            End If

            p_Reposition()
        End If

    End Sub

    ''' <summary>
    ''' Each child of Data's root names a field by CDSID and the ID to select by CDID; children
    ''' naming no known field are skipped.
    ''' </summary>
    Public Sub SetValues(ByVal Data As String)
        Dim x_XML As New XmlDocument
        ' With no resolver, the loader does not fetch external resources named in Data.
        x_XML.XmlResolver = Nothing
        x_XML.LoadXml(Data)
        Dim l_Node As XmlNode
        Dim l_Data As DataCombo.DataCombo
        Dim x_XML2 As New XmlDocument
        Dim s_ID, s_CDID As String
        Dim s_ListID As String

        ' Every field is cleared first, so a field that Data does not name shows no value.
        For Each l_Data In Me.me_Fields.Values
            l_Data.SelectedIndex = -1
        Next
        For Each l_Node In x_XML.ChildNodes(0).ChildNodes
            s_ListID = AppFrame.AF_Utils.GetXMLText(l_Node, "CDSID", False, "", "")
            l_Data = CType(Me.me_Fields.Item(s_ListID), DataCombo.DataCombo)
            If Not l_Data Is Nothing Then
                s_CDID = AppFrame.AF_Utils.GetXMLText(l_Node, "CDID", False, "", "")
                x_XML2.LoadXml(CStr(l_Data.Tag))
                s_ID = AppFrame.AF_Utils.GetXMLText(x_XML2.ChildNodes(0), "IDField", True, "", "")
                l_Data.ScrollTo(s_ID, s_CDID)
            End If
        Next

        x_XML = Nothing
        x_XML2 = Nothing
        l_Node = Nothing
        l_Data = Nothing
    End Sub

    Public Property Columns() As Integer
        Get
            Return mi_Columns
        End Get
        Set(ByVal Value As Integer)
            ' Kept at 1 or more because layout divides by this value and takes Mod of it; changing
            ' it does not move existing fields until a later Resize or layout.
            mi_Columns = Math.Max(1, Value)
        End Set
    End Property

    Public Property LabelPercentage() As Integer
        Get
            Return mi_LabelPercentage
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 0 to 100, since it is the share of the cell given to the label.
            mi_LabelPercentage = Math.Max(0, Value)
            mi_LabelPercentage = Math.Min(100, mi_LabelPercentage)
        End Set
    End Property

    Public Class DataUpdateRequestEventArgs
        Inherits EventArgs
        Public ID As String
        Public Sub New(ByVal ID As String)
            MyBase.New()
            Me.ID = ID
        End Sub
    End Class
End Class
