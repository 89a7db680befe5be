' Stand-in for WMI (System.Management), which Mono leaves unimplemented. It holds only what
' PhotoCat calls: New ManagementObject("Win32_Logicaldisk=""<root>"""), Properties("VolumeName")
' .Value and Dispose. The volume name is the label of the file system that holds the root, read
' from the machine with findmnt (util-linux); a file system without a label gives "".
Imports System.ComponentModel

Public Class ManagementBaseObject
   Inherits Component

   Private me_Properties As New PropertyDataCollection

   Public ReadOnly Property Properties() As PropertyDataCollection
      Get
         Return me_Properties
      End Get
   End Property

End Class

Public Class ManagementObject
   Inherits ManagementBaseObject

   ''' <summary>
   ''' path is a WMI object path, Class="Key"; only Win32_LogicalDisk is known.
   ''' </summary>
   Public Sub New(ByVal path As String)
      Dim l_Parts() As String = path.Split(New Char() {"="c}, 2)
      If l_Parts.Length < 2 OrElse String.Compare(l_Parts(0).Trim, "Win32_LogicalDisk", True) <> 0 Then
         Throw New ArgumentException("Not found: " & path)
      End If
      Dim s_Root As String = l_Parts(1).Trim.Trim(""""c)
      Me.Properties.Add("VolumeName", p_Label(s_Root))
   End Sub

   Private Shared Function p_Label(ByVal s_Root As String) As String
      Dim l_Info As New ProcessStartInfo("findmnt", "-n -o LABEL -T """ & System.IO.Path.GetFullPath(s_Root) & """")
      l_Info.UseShellExecute = False
      l_Info.RedirectStandardOutput = True
      Using l_Process As Process = Process.Start(l_Info)
         Dim s_Label As String = l_Process.StandardOutput.ReadToEnd.Trim
         l_Process.WaitForExit()
         Return s_Label
      End Using
   End Function

End Class

Public Class PropertyDataCollection

   Private me_Items As New Hashtable(StringComparer.OrdinalIgnoreCase)

   Friend Sub Add(ByVal s_Name As String, ByVal o_Value As Object)
      me_Items(s_Name) = New PropertyData(o_Value)
   End Sub

   ''' <summary>
   ''' Property names are matched without regard to case, as WMI does.
   ''' </summary>
   Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyData
      Get
         If Not me_Items.ContainsKey(propertyName) Then Throw New ArgumentException("Not found: " & propertyName)
         Return CType(me_Items(propertyName), PropertyData)
      End Get
   End Property

End Class

Public Class PropertyData

   Private mo_Value As Object

   Friend Sub New(ByVal o_Value As Object)
      mo_Value = o_Value
   End Sub

   Public ReadOnly Property Value() As Object
      Get
         Return mo_Value
      End Get
   End Property

End Class
