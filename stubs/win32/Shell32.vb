' Stand-in for Windows' shell32 under Mono: the managed half of shell32.c (see README).
' SHBrowseForFolder shows a FolderBrowserDialog, calling the caller's callback with
' BFFM_INITIALIZED once the dialog's window exists; its PIDL is the chosen path as a string in
' task memory, which SHGetPathFromIDList copies out.
Imports System.Runtime.InteropServices

Public Class Shell32

   Private Const BIF_NONEWFOLDERBUTTON As Integer = &H200
   Private Const BFFM_INITIALIZED As UInteger = 1
   Private Const MAX_PATH As Integer = 260

   Private Delegate Function BrowseCallbackProc(ByVal hWnd As IntPtr, ByVal uMsg As UInteger, ByVal lParam As IntPtr, ByVal lpData As IntPtr) As Integer

   ''' <summary>
   ''' The dialog being shown, for BFFM_SETSELECTION sent to its window.
   ''' </summary>
   Private Shared me_Dialog As FolderBrowserDialog

   ' BROWSEINFO: hwndOwner, pidlRoot, pszDisplayName, lpszTitle, ulFlags, lpfn, lParam, iImage.
   Public Shared Function SHBrowseForFolder(ByVal lpbi As IntPtr) As IntPtr
      Dim i_Ptr As Integer = IntPtr.Size
      Dim l_Form As Form
      Dim s_Path As String = Nothing
      Using l_Dialog As New FolderBrowserDialog
         l_Dialog.Description = Marshal.PtrToStringAuto(Marshal.ReadIntPtr(lpbi, 3 * i_Ptr))
         l_Dialog.ShowNewFolderButton = (Marshal.ReadInt32(lpbi, 4 * i_Ptr) And BIF_NONEWFOLDERBUTTON) = 0
         l_Form = CType(User32.p_Field(l_Dialog, GetType(CommonDialog), "form"), Form)
         me_Dialog = l_Dialog
         Dim p_Callback As IntPtr = Marshal.ReadIntPtr(lpbi, 5 * i_Ptr)
         If p_Callback <> IntPtr.Zero Then
            ' Mono hands back the caller's own delegate for a pointer made from one.
            Dim l_Callback As [Delegate] = Marshal.GetDelegateForFunctionPointer(p_Callback, GetType(BrowseCallbackProc))
            l_Callback.DynamicInvoke(l_Form.Handle, BFFM_INITIALIZED, IntPtr.Zero, Marshal.ReadIntPtr(lpbi, 6 * i_Ptr))
         End If
         If l_Dialog.ShowDialog(Control.FromHandle(Marshal.ReadIntPtr(lpbi, 0))) = DialogResult.OK Then s_Path = l_Dialog.SelectedPath
         me_Dialog = Nothing
      End Using
      If String.IsNullOrEmpty(s_Path) Then Return IntPtr.Zero
      Dim p_DisplayName As IntPtr = Marshal.ReadIntPtr(lpbi, 2 * i_Ptr)
      If p_DisplayName <> IntPtr.Zero Then p_Write(p_DisplayName, System.IO.Path.GetFileName(s_Path.TrimEnd(System.IO.Path.DirectorySeparatorChar)))
      Return Marshal.StringToCoTaskMemAuto(s_Path)
   End Function

   Public Shared Function SHGetPathFromIDList(ByVal pidl As IntPtr, ByVal pszPath As IntPtr) As Boolean
      If pidl = IntPtr.Zero Then Return False
      p_Write(pszPath, Marshal.PtrToStringAuto(pidl))
      Return True
   End Function

   ''' <summary>
   ''' BFFM_SETSELECTION: lParam is a path (A or W) when b_IsPath, else one of our PIDLs.
   ''' </summary>
   Friend Shared Sub SetSelection(ByVal l_Window As Control, ByVal b_Wide As Boolean, ByVal b_IsPath As Boolean, ByVal lParam As IntPtr)
      If me_Dialog Is Nothing OrElse Not l_Window Is User32.p_Field(me_Dialog, GetType(CommonDialog), "form") Then Exit Sub
      If Not b_IsPath Then
         me_Dialog.SelectedPath = Marshal.PtrToStringAuto(lParam)
      ElseIf b_Wide Then
         me_Dialog.SelectedPath = Marshal.PtrToStringUni(lParam)
      Else
         me_Dialog.SelectedPath = Marshal.PtrToStringAnsi(lParam)
      End If
   End Sub

   ' Writes text as the platform's default characters into a MAX_PATH buffer.
   Private Shared Sub p_Write(ByVal p_Buffer As IntPtr, ByVal s_Text As String)
      Dim l_Encoding As System.Text.Encoding = If(Marshal.SystemDefaultCharSize = 1, System.Text.Encoding.UTF8, System.Text.Encoding.Unicode)
      Dim b_Text() As Byte = l_Encoding.GetBytes(s_Text & ChrW(0))
      Marshal.Copy(b_Text, 0, p_Buffer, Math.Min(b_Text.Length, MAX_PATH * Marshal.SystemDefaultCharSize))
   End Sub

End Class
