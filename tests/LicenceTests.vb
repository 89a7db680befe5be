Imports System.ComponentModel
Imports System.IO
Imports PeldeRex

' The licence check itself, without the helper: it refuses.
Public Class LicenceTests

   <Fact>
   Public Sub ControlWithoutLicenceFileIsRefused()
      Licences.Revoke(GetType(DataCombo.DataCombo))
      Dim l_Ex = Assert.Throws(Of LicenseException)(Function() New DataCombo.DataCombo)
      Assert.Equal("Invalid Licence File", l_Ex.Message)
   End Sub

   <Fact>
   Public Sub MissingAndForgedLicenceFilesAreRefused()
      Dim l_App, l_Sqnc As UInteger
      Dim l_Exp As Date
      Dim l_RegNum As String = "", l_Text As String = ""
      Dim l_Design As Boolean
      Dim l_File = Path.Combine(Path.GetTempPath(), "PhotoCatNoSuch.lic")
      File.Delete(l_File)
      Assert.Equal(RegNum.RN_Errors.RN_ERR_NoLicence,
                   RegNum.IsValidLicenceFile(1, l_App, Date.Now, l_Exp, l_Sqnc, l_File, l_RegNum, l_Text, l_Design))

      Using l_Writer As New BinaryWriter(File.Create(l_File))
         l_Writer.Write("ABCDEFGHIJKLMNOPQRSTUVWXYZ")
         l_Writer.Write("0123456789")
      End Using
      Try
         Assert.NotEqual(RegNum.RN_Errors.RN_ERR_IsValid,
                         RegNum.IsValidLicenceFile(1, l_App, Date.Now, l_Exp, l_Sqnc, l_File, l_RegNum, l_Text, l_Design))
      Finally
         File.Delete(l_File)
      End Try
   End Sub

End Class
