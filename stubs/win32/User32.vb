' Stand-in for Windows' user32 under Mono: the managed half of user32.c (see README). SendMessage
' answers the list view and tab control messages that PhotoCat sends from the Mono control the
' window handle belongs to, and the folder dialog's BFFM_SETSELECTION from the FolderBrowserDialog
' of Shell32; GetSystemMetrics answers from SystemInformation.
Imports System.Reflection
Imports System.Runtime.InteropServices

Public Class User32

   Private Const LVM_SCROLL As Integer = &H1014
   Private Const LVM_GETHEADER As Integer = &H101F
   Private Const LVM_GETCOUNTPERPAGE As Integer = &H1028
   Private Const LVM_GETSUBITEMRECT As Integer = &H1038
   Private Const LVM_SUBITEMHITTEST As Integer = &H1039
   Private Const TCM_HITTEST As Integer = &H130D
   Private Const BFFM_SETSELECTIONA As Integer = &H466
   Private Const BFFM_SETSELECTIONW As Integer = &H467
   Private Const LVIR_BOUNDS As Integer = 0
   Private Const LVHT_NOWHERE As Integer = 1
   Private Const LVHT_ONITEMLABEL As Integer = 4
   Private Const TCHT_NOWHERE As Integer = 1
   Private Const TCHT_ONITEM As Integer = 6
   Private Const SM_CXHSCROLL As Integer = 21

   ''' <summary>
   ''' lParam is the message's pointer (a RECT, LVHITTESTINFO, TCHITTESTINFO or path) or number.
   ''' </summary>
   Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr
      Dim l_Control As Control = Control.FromHandle(hWnd)
      Select Case wMsg
         Case LVM_GETSUBITEMRECT
            Return New IntPtr(p_GetSubItemRect(CType(l_Control, ListView), wParam, lParam))
         Case LVM_SUBITEMHITTEST
            Return New IntPtr(p_SubItemHitTest(CType(l_Control, ListView), lParam))
         Case LVM_GETCOUNTPERPAGE
            Return New IntPtr(p_CountPerPage(CType(l_Control, ListView)))
         Case LVM_SCROLL
            p_Scroll(l_Control, "h_scroll", wParam)
            p_Scroll(l_Control, "v_scroll", CInt(lParam.ToInt64 << 32 >> 32))
            Return New IntPtr(1)
         Case LVM_GETHEADER
            Return CType(p_Field(l_Control, GetType(ListView), "header_control"), Control).Handle
         Case TCM_HITTEST
            Return New IntPtr(p_TabHitTest(CType(l_Control, TabControl), lParam))
         Case BFFM_SETSELECTIONA, BFFM_SETSELECTIONW
            Shell32.SetSelection(l_Control, wMsg = BFFM_SETSELECTIONW, wParam <> 0, lParam)
      End Select
      Return IntPtr.Zero
   End Function

   Public Shared Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
      Select Case nIndex
         Case SM_CXHSCROLL
            Return SystemInformation.HorizontalScrollBarArrowWidth
      End Select
      Return 0
   End Function

   ' RECT: Left, Top, Right, Bottom. On the way in Top holds the sub-item and Left the portion.
   Private Shared Function p_GetSubItemRect(ByVal l_List As ListView, ByVal i_Item As Integer, ByVal p_Rect As IntPtr) As Integer
      If i_Item < 0 Or i_Item >= l_List.Items.Count Then Return 0
      Dim i_SubItem As Integer = Marshal.ReadInt32(p_Rect, 4)
      Dim l_Item As ListViewItem = l_List.Items(i_Item)
      Dim r_Rect As Rectangle
      If i_SubItem = 0 Then
         ' Sub-item 0 is the whole row for LVIR_BOUNDS and the first column otherwise.
         r_Rect = l_Item.Bounds
         If Marshal.ReadInt32(p_Rect, 0) <> LVIR_BOUNDS Then r_Rect.Width = l_List.Columns(0).Width
      ElseIf i_SubItem < l_Item.SubItems.Count Then
         r_Rect = l_Item.SubItems(i_SubItem).Bounds
      Else
         Return 0
      End If
      Marshal.WriteInt32(p_Rect, 0, r_Rect.Left)
      Marshal.WriteInt32(p_Rect, 4, r_Rect.Top)
      Marshal.WriteInt32(p_Rect, 8, r_Rect.Right)
      Marshal.WriteInt32(p_Rect, 12, r_Rect.Bottom)
      Return 1
   End Function

   ' LVHITTESTINFO: pt.x, pt.y, flags, iItem, iSubItem. Off every row iItem is -1 and iSubItem 0.
   Private Shared Function p_SubItemHitTest(ByVal l_List As ListView, ByVal p_Info As IntPtr) As Integer
      Dim l_Hit As ListViewHitTestInfo = l_List.HitTest(Marshal.ReadInt32(p_Info, 0), Marshal.ReadInt32(p_Info, 4))
      Dim i_Item As Integer = -1
      Dim i_SubItem As Integer = 0
      If Not l_Hit.Item Is Nothing Then
         i_Item = l_Hit.Item.Index
         If Not l_Hit.SubItem Is Nothing Then i_SubItem = l_Hit.Item.SubItems.IndexOf(l_Hit.SubItem)
      End If
      Marshal.WriteInt32(p_Info, 8, If(i_Item < 0, LVHT_NOWHERE, LVHT_ONITEMLABEL))
      Marshal.WriteInt32(p_Info, 12, i_Item)
      Marshal.WriteInt32(p_Info, 16, i_SubItem)
      Return i_Item
   End Function

   ' The rows that fit whole below the header, measured from the top row.
   Private Shared Function p_CountPerPage(ByVal l_List As ListView) As Integer
      If l_List.TopItem Is Nothing Then Return 0
      Dim r_Top As Rectangle = l_List.TopItem.Bounds
      Return Math.Max(0, (l_List.ClientSize.Height - r_Top.Top) \ r_Top.Height)
   End Function

   ' Mono's list view scrolls through its own scroll bars.
   Private Shared Sub p_Scroll(ByVal l_List As Control, ByVal s_Bar As String, ByVal i_Delta As Integer)
      Dim l_Bar As ScrollBar = CType(p_Field(l_List, GetType(ListView), s_Bar), ScrollBar)
      If i_Delta = 0 Or Not l_Bar.Visible Then Exit Sub
      l_Bar.Value = Math.Max(l_Bar.Minimum, Math.Min(l_Bar.Maximum - l_Bar.LargeChange + 1, l_Bar.Value + i_Delta))
   End Sub

   ' TCHITTESTINFO: pt.x, pt.y, flags.
   Private Shared Function p_TabHitTest(ByVal l_Tabs As TabControl, ByVal p_Info As IntPtr) As Integer
      Dim l_Point As New Point(Marshal.ReadInt32(p_Info, 0), Marshal.ReadInt32(p_Info, 4))
      Dim i_Tab As Integer
      For i_Tab = 0 To l_Tabs.TabCount - 1
         If l_Tabs.GetTabRect(i_Tab).Contains(l_Point) Then
            Marshal.WriteInt32(p_Info, 8, TCHT_ONITEM)
            Return i_Tab
         End If
      Next
      Marshal.WriteInt32(p_Info, 8, TCHT_NOWHERE)
      Return -1
   End Function

   Friend Shared Function p_Field(ByVal o_Object As Object, ByVal t_Type As Type, ByVal s_Name As String) As Object
      Return t_Type.GetField(s_Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o_Object)
   End Function

End Class
