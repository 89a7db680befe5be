Imports System.ComponentModel
Imports System.IO
Imports PeldeRex

' The licence check itself, without the helper: it refuses.
Public Class LicenceTests

   <Fact>
   Public Sub ControlWithoutLicenceFileIsRefused()
      ' Other tests grant DataCombo through the shared cache. Revoking removes that grant, so the
      ' constructor meets the real licence check and the exception's message can be compared.
      Licences.Revoke(GetType(DataCombo.DataCombo))
      Dim l_Ex = Assert.Throws(Of LicenseException)(Function() New DataCombo.DataCombo)
      Assert.Equal("Invalid Licence File", l_Ex.Message)
   End Sub

   <Fact>
   Public Sub MissingAndForgedLicenceFilesAreRefused()
      ' These receive IsValidLicenceFile's other arguments; the test checks only the returned
      ' code.
      Dim l_App, l_Sqnc As UInteger
      Dim l_Exp As Date
      Dim l_RegNum As String = "", l_Text As String = ""
      Dim l_Design As Boolean
      Dim l_File = Path.Combine(Path.GetTempPath(), "PhotoCatNoSuch.lic")
      ' File.Delete raises no error when the file is absent, so the path is sure to be missing and
      ' the call must return RN_ERR_NoLicence.
      File.Delete(l_File)
      Assert.Equal(RegNum.RN_Errors.RN_ERR_NoLicence,
                   RegNum.IsValidLicenceFile(1, l_App, Date.Now, l_Exp, l_Sqnc, l_File, l_RegNum, l_Text, l_Design))

      ' BinaryWriter writes each string with a length prefix. The file exists but holds no
      ' licence, so any result other than RN_ERR_IsValid passes.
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

   ' PhotoCat's start asks whether its licence covers this version (depth 2) at the release date:
   ' an older version's licence whose update months have run out does not.
   <Fact>
   Public Sub AnOlderVersionsLicenceOutOfUpdateMonthsIsRefused()
      ' The two licences differ only in Version. The refusal of the first and the acceptance of
      ' the second therefore come from the version alone.
      Dim s_Text = "<Licence Version=""{0}"" UMonths=""12"" RegDate=""2003-01-01"" />"
      Dim l_Old As New ConquestLicenseProvider.ConquestLicence(0, Date.MaxValue, 0, "", String.Format(s_Text, "0.9.0"), False)
      Dim l_Current As New ConquestLicenseProvider.ConquestLicence(0, Date.MaxValue, 0, "", String.Format(s_Text, "1.0.0"), False)
      Assert.Equal(RegNum.RN_VersionMatchErrors.RN_VME_Version, RegNum.VersionIsOK("1.0.0", Global.PhotoCat.PC_Main.gt_ReleaseDate, l_Old, 2))
      Assert.Equal(RegNum.RN_VersionMatchErrors.RN_VME_IsValid, RegNum.VersionIsOK("1.0.0", Global.PhotoCat.PC_Main.gt_ReleaseDate, l_Current, 2))
   End Sub

End Class
