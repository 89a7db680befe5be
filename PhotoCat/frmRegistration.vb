Imports AppFrame

Public Class frmRegistration

    ''' <summary>
    ''' Shows the registration details of e_Licence, which is Nothing when PhotoCat is
    ''' unregistered. It only shows them; nothing is registered here.
    ''' </summary>
    Public Sub New(ByVal e_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' As on the splash screen: without the registered flag or a licence, "UNREGISTERED".
        If PC_Main.gb_IsRegistered And Not e_Licence Is Nothing Then
            lblUser.Text = e_Licence.TextItem("User")
            lblRegNum.Text = e_Licence.RegistrationNumber
            lblOrganisation.Text = e_Licence.TextItem("Organisation")
        Else
            lblUser.Text = "UNREGISTERED"
            lblOrganisation.Text = ""
            lblRegNum.Text = ""
        End If

    End Sub

End Class
