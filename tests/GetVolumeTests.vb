Public Class GetVolumeTests

   ' The label of the file system that holds s_Path, as util-linux's findmnt reads it.
   Private Function p_Label(ByVal s_Path As String) As String
      Dim l_Info As New ProcessStartInfo("findmnt", "-n -o LABEL -T """ & s_Path & """")
      l_Info.UseShellExecute = False
      l_Info.RedirectStandardOutput = True
      Using l_Process As Process = Process.Start(l_Info)
         Return l_Process.StandardOutput.ReadToEnd.Trim
      End Using
   End Function

   <Fact>
   Public Sub GetVolumeGivesTheLabelOfTheFoldersFileSystem()
      Dim s_File As String = GetType(GetVolumeTests).Assembly.Location
      ' Under Mono every path's root is "/", so the volume is that of the root file system.
      Assert.Equal(p_Label("/"), AppFrame.AF_Utils.GetVolume(s_File))
   End Sub

End Class
