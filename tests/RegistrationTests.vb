Imports PeldeRex

' Help > Registration Details (frmRegistration): it shows the licence's details as the splash
' screen does, and "UNREGISTERED" without a registration.
Public Class RegistrationTests

   ''' <summary>
   ''' Joins the three labels of a newly built form with "|", so an unregistered window reads
   ''' "UNREGISTERED||": the user label carries the word and the other two labels are empty.
   ''' </summary>
   Private Function Shown(ByVal e_Licence As ConquestLicenseProvider.ConquestLicence) As String
      Using l_Form As New frmRegistration(e_Licence)
         Return l_Form.Controls("lblUser").Text & "|" & l_Form.Controls("lblOrganisation").Text & "|" & l_Form.Controls("lblRegNum").Text
      End Using
   End Function

   <Fact>
   Public Sub UnregisteredShowsUnregistered()
      PC_Main.gb_IsRegistered = False
      Assert.Equal("UNREGISTERED||", Shown(Nothing))
   End Sub

   <Fact>
   Public Sub RegisteredShowsTheLicencesUserOrganisationAndNumber()
      Dim l_Licence As New ConquestLicenseProvider.ConquestLicence(0, Date.MaxValue, 0, "PC-1234", "<Licence User=""Ann Lee"" Organisation=""Lee Photo"" />", False)
      ' The global flag, not the licence alone, decides what the form shows; the Finally below
      ' resets it so later tests start unregistered.
      PC_Main.gb_IsRegistered = True
      Try
         Assert.Equal("Ann Lee|Lee Photo|PC-1234", Shown(l_Licence))
         PC_Main.gb_IsRegistered = False
         ' Same licence object with the flag cleared: the licence details are no longer shown.
         Assert.Equal("UNREGISTERED||", Shown(l_Licence))
      Finally
         PC_Main.gb_IsRegistered = False
      End Try
   End Sub

End Class
