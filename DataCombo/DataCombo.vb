''' <summary>
''' A user control that wraps a combo box and pairs each visible entry with a child of the root of
''' an in-memory XML document, in the same order as the list. LoadFromXML replaces both the list and
''' the document, AddItem inserts one row into each at the same position, and RemoveItem takes one
''' out of each. The text shown for a row comes from a remembered field, which is read as an
''' attribute or as a child element depending on the mode. ItemData, ScrollTo and RemoveItem find
''' rows by position or by a name/value match, so they depend on a root child's index matching its
''' list index. The inner combo's drop-down and selection events are raised again with this control
''' as sender, and scComboBox reports the closing of the list as well as its opening.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(PeldeRex.ConquestLicenseProvider))> _
Public Class DataCombo

   Public Class DropDownEventArgs : Inherits EventArgs
      Public DropDown As Boolean
      Public Sub New(ByVal DropDown As Boolean)
         Me.DropDown = DropDown
      End Sub
   End Class
   Public Delegate Sub DropDownEventHandler(ByVal sender As Object, ByVal e As DataCombo.DropDownEventArgs)
   Public Event DropDown As DropDownEventHandler
   Public Delegate Sub SelectedIndexChangedEventHandler(ByVal sender As DataCombo, ByVal e As EventArgs)
   Public Shadows Event SelectedIndexChanged As SelectedIndexChangedEventHandler

   Private Sub cboMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles cboMain.Resize
      ' Keeps the control's height equal to the inner combo's, since the combo sets its own height
      ' from its font.
      Me.Size = New System.Drawing.Size(Me.Size.Width, cboMain.Size.Height)
   End Sub
   Private Sub cboMain_DropDown(ByVal sender As Object, ByVal e As DataCombo.DropDownEventArgs) Handles cboMain.DropDown
      RaiseEvent DropDown(Me, e)
   End Sub
   Private Sub cboMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMain.SelectedIndexChanged
      RaiseEvent SelectedIndexChanged(Me, e)
      m_SelectedIndex = cboMain.SelectedIndex
   End Sub

   Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
   Private Const mc_MinWidth As Integer = 40
   Private me_XML As New System.Xml.XmlDocument
   Public Sub New()
      MyBase.New()
      With CType(Me, PeldeRex.RegInfo)
         .ApplicationNumber = Convert.ToUInt32(6)
         .CheckDate = Date.Now
      End With
      me_Licence = System.ComponentModel.LicenseManager.Validate(GetType(DataCombo), Me)
      'This call is required by the Windows Form Designer.
      InitializeComponent()
   End Sub

   Private Sub DataCombo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
      ' Stops the control from shrinking below 40 pixels, for example a requested width of 25
      ' becomes 40, and the inner combo takes the same width.
      Dim l_Width As Integer = Math.Max(mc_MinWidth, Me.Size.Width)
      Me.Size = New System.Drawing.Size(l_Width, cboMain.Size.Height)
      cboMain.Size = New System.Drawing.Size(l_Width, cboMain.Size.Height)
   End Sub
   Private Sub DataCombo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      cboMain.Size = Me.Size
      ' Gives the document a root element when nothing has been loaded, so AddItem and RemoveItem
      ' can use ChildNodes(0) before any call to LoadFromXML.
      If me_XML.ChildNodes.Count = 0 Then
         me_XML.LoadXml("<NewDataSet />")
      End If
   End Sub
   Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
      MyBase.OnFontChanged(e)
      cboMain.Font = Me.Font
   End Sub

   ''' <summary>
   ''' Parses one row, shows its text field in the list and stores a copy of the row at the same
   ''' position in the document; Index -1 appends.
   ''' </summary>
   Public Sub AddItem(ByVal xmlData As String, Optional ByVal Index As Integer = -1, Optional ByVal textField As String = "", Optional ByVal asAttributes As Boolean = True)
      Dim l_xmlDocument As New System.Xml.XmlDocument
      l_xmlDocument.LoadXml(xmlData)

      Dim l_FieldText As String = ""
      Dim l_item As System.Xml.XmlNode = l_xmlDocument.ChildNodes(0)
      ' With no field given, the remembered field is used; a field given when none is remembered
      ' becomes the remembered one.
      If textField.Length = 0 Then
         textField = ms_TextField
      ElseIf textField = "." Then
         textField &= ms_TextField
      ElseIf ms_TextField.Length = 0 Then
         ms_TextField = textField
      Else
         ' Use existing ms_TextField
      End If
      l_FieldText = AppFrame.AF_Utils.GetXMLText(l_item, textField, asAttributes, "", "")
      If Index = -1 Then
         ' Example: with 3 entries, Index becomes 3, ChildNodes(3) is Nothing, and InsertBefore
         ' with a null reference node appends the row as the root's last child.
         Index = cboMain.Items.Count
         cboMain.Items.Add(l_FieldText)
      Else
         cboMain.Items.Insert(Index, l_FieldText)
      End If

      ' The row belongs to the parsed document, so it must be imported before it can be inserted
      ' here.
      Dim l_newItem As System.Xml.XmlNode = me_XML.ImportNode(l_item, True)

      me_XML.ChildNodes(0).InsertBefore(l_newItem, me_XML.ChildNodes(0).ChildNodes(Index))

      l_xmlDocument = Nothing
      l_item = Nothing
      l_newItem = Nothing
   End Sub

   Private m_SelectedIndex As Integer = -1
   Private ms_TextField As String = ""
   Private mb_AsAttributes As Boolean = True

   Public Sub LoadFromXML(ByVal xmlData As String, Optional ByVal textField As String = "", Optional ByVal asAttributes As Boolean = True)

      Dim l_nodes As System.Xml.XmlNode
      Dim l_item As System.Xml.XmlNode
      Dim l_attribute As System.Xml.XmlAttribute
      Dim l_FieldText As String = ""

      Try

         ' The entry count is saved before clearing so the code below can tell whether the list
         ' went from non-empty to empty.
         Dim l_Init As Integer = cboMain.Items.Count
         cboMain.Items.Clear()
         mb_AsAttributes = asAttributes
         me_XML.LoadXml(xmlData)
         If me_XML.ChildNodes(0).ChildNodes.Count = 0 Then
            ms_TextField = textField
         Else
            For Each l_item In me_XML.ChildNodes(0).ChildNodes
               ' The text field is chosen only once: the given name, or else the name of the
               ' second attribute (or second child element) of the first row.
               If ms_TextField = "" Then
                  If textField = "" Then
                     If asAttributes Then
                        ms_TextField = l_item.Attributes(1).Name
                     Else
                        ms_TextField = l_item.ChildNodes(1).Name
                     End If
                  Else
                     ms_TextField = textField
                  End If
               End If
               l_FieldText = AppFrame.AF_Utils.GetXMLText(l_item, ms_TextField, asAttributes, "", "")
               cboMain.Items.Add(l_FieldText)
            Next
         End If
         l_item = Nothing
         l_attribute = Nothing
         l_nodes = Nothing

         m_SelectedIndex = -1
         If cboMain.Items.Count > 0 Then
            ' Selecting the first entry goes through the inner combo; when the new list is empty
            ' but the old one had entries, the event is raised directly so listeners learn the
            ' list was emptied.
            cboMain.SelectedItem = cboMain.Items(0)
         ElseIf l_Init > 0 Then
            RaiseEvent SelectedIndexChanged(Me, New EventArgs)
         End If

      Catch exc As Exception
         ' Failures are shown to the user and not passed on to the caller.
         MessageBox.Show(exc.Message)
      End Try
   End Sub
   Public Sub RemoveItem(ByVal Index As Integer)
      ' The position is shared by document and list, so the same Index removes the matching row
      ' and entry.
      Dim l_item As System.Xml.XmlNode = me_XML.ChildNodes(0).ChildNodes(Index)
      me_XML.ChildNodes(0).RemoveChild(l_item)
      l_item = Nothing
      cboMain.Items.RemoveAt(Index)
   End Sub
   Public Sub RemoveItem(ByVal name As String, ByVal value As String)
      Dim l_item As System.Xml.XmlNode
      If mb_AsAttributes Then
         ' Attribute mode matches row elements by attribute; element mode matches Data elements by
         ' child element value.
         l_item = me_XML.ChildNodes(0).SelectSingleNode("row[@" & name & "=" & p_XPathLiteral(value) & "]")
      Else
         l_item = me_XML.ChildNodes(0).SelectSingleNode("Data[" & name & "=" & p_XPathLiteral(value) & "]")
      End If
      If l_item IsNot Nothing Then
         Dim l_index As Integer = p_NodeIndex(l_item)
         me_XML.ChildNodes(0).RemoveChild(l_item)
         ' The list entry is found by the row's position, as rows and entries share the same order.
         cboMain.Items.RemoveAt(l_index)
         l_item = Nothing
      End If
   End Sub
   Public Sub ScrollTo(ByVal name As String, ByVal value As String)
      Dim l_item As System.Xml.XmlNode
      If mb_AsAttributes Then
         l_item = me_XML.ChildNodes(0).SelectSingleNode("row[@" & name & "=" & p_XPathLiteral(value) & "]")
      Else
         l_item = me_XML.ChildNodes(0).SelectSingleNode("Data[" & name & "=" & p_XPathLiteral(value) & "]")
      End If
      If l_item IsNot Nothing Then
         ' Selecting the matched row's position raises SelectedIndexChanged through the inner
         ' combo; nothing happens if no row matches.
         cboMain.SelectedIndex = p_NodeIndex(l_item)
      End If
   End Sub
   ''' <summary>
   ''' Builds an XPath string literal for any value. Example: a"b has no single quote and becomes
   ''' 'a"b', while a"b'c becomes concat("a",'"',"b'c").
   ''' </summary>
   Private Shared Function p_XPathLiteral(ByVal value As String) As String
      If value Is Nothing Then value = ""
      If value.IndexOf(""""c) < 0 Then Return """" & value & """"
      If value.IndexOf("'"c) < 0 Then Return "'" & value & "'"
      Return "concat(""" & value.Replace("""", """,'""',""") & """)"
   End Function
   ''' <summary>
   ''' Counts preceding siblings, so a node with two siblings before it returns 2.
   ''' </summary>
   Private Shared Function p_NodeIndex(ByVal node As System.Xml.XmlNode) As Integer
      Dim l_index As Integer = 0
      Dim l_prev As System.Xml.XmlNode = node.PreviousSibling
      While l_prev IsNot Nothing
         l_index += 1
         l_prev = l_prev.PreviousSibling
      End While
      Return l_index
   End Function
   Public ReadOnly Property Count() As Integer
      Get
         Return cboMain.Items.Count
      End Get
   End Property
   <System.ComponentModel.Browsable(False)> Public Property DroppedDown() As Boolean
      Get
         Return cboMain.DroppedDown
      End Get
      Set(ByVal Value As Boolean)
         cboMain.DroppedDown = Value
      End Set
   End Property
   Public Property [ItemText](Optional ByVal index As Integer = -1) As String
      Get
         If index = -1 Then Return cboMain.Text
         If index >= 0 And index < cboMain.Items.Count Then
            Return cboMain.Items(index).ToString()
         End If
      End Get
      Set(ByVal Value As String)
      End Set
   End Property
   <System.ComponentModel.Browsable(False)> Default Public Property [ItemData](ByVal name As String, Optional ByVal index As Integer = -1) As String
      Get

         ' Index -1 means the current selection; with no selection the getter returns Nothing and
         ' the setter does nothing.
         If index = -1 Then index = cboMain.SelectedIndex

         If index = -1 Then
            Return Nothing
         ElseIf mb_AsAttributes Then
            Return AppFrame.AF_Utils.GetXMLAttribute(me_XML.ChildNodes(0).ChildNodes(index), name, "", "")
         Else
            Return AppFrame.AF_Utils.GetXMLText(me_XML.ChildNodes(0).ChildNodes(index), name, False, "", "")
         End If
      End Get
      Set(ByVal value As String)
         If index = -1 Then index = cboMain.SelectedIndex
         If index > -1 Then
            If mb_AsAttributes Then
               AppFrame.AF_Utils.SetXMLAttribute(me_XML.ChildNodes(0).ChildNodes(index), name, value)
            Else
               me_XML.ChildNodes(0).ChildNodes(index).SelectSingleNode(name).InnerText = value
            End If
            ' Changing the field used for display also updates the visible text of that entry.
            If name = ms_TextField Then cboMain.Items(index) = value
         End If
      End Set
   End Property
   Public ReadOnly Property Items() As System.Windows.Forms.ComboBox.ObjectCollection
      Get
         Return cboMain.Items
      End Get
   End Property
   Public Property MaxDropDownItems() As Integer
      Get
         Return cboMain.MaxDropDownItems
      End Get
      Set(ByVal value As Integer)
         cboMain.MaxDropDownItems = value
      End Set
   End Property
   <System.ComponentModel.Browsable(False)> Overloads Property SelectedIndex() As Integer
      Get
         Return cboMain.SelectedIndex
      End Get
      Set(ByVal value As Integer)
         cboMain.SelectedIndex = value
         m_SelectedIndex = value
      End Set
   End Property
End Class

Friend Class scComboBox
   Inherits System.Windows.Forms.ComboBox
   Public Delegate Sub DropDownEventHandler(ByVal sender As Object, ByVal e As DataCombo.DropDownEventArgs)
   ''' <summary>
   ''' Raised with True when the list opens and with False on the next window-position change after
   ''' that.
   ''' </summary>
   Public Event DropDown As DropDownEventHandler
   Public Sub New()
      MyBase.New()
   End Sub
   Private mb_DropDownShown As Boolean = False
   Private Sub p_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.DropDown
      mb_DropDownShown = True
      Dim l_Args As New DataCombo.DropDownEventArgs(True)
      RaiseEvent DropDown(Me, l_Args)
      l_Args = Nothing
   End Sub

   Friend Const WM_WINDOWPOSCHANGING As Integer = (70)

   Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
      Select Case m.Msg
         Case WM_WINDOWPOSCHANGING
            ' The flag means only one closing notification follows each opening, and the message
            ' is always passed on to the base class.
            If mb_DropDownShown Then
               Dim l_Args As New DataCombo.DropDownEventArgs(False)
               RaiseEvent DropDown(Me, l_Args)
               l_Args = Nothing
               mb_DropDownShown = False
            End If
            MyBase.WndProc(m)

         Case Else
            MyBase.WndProc(m)
      End Select
   End Sub
End Class
