' Test helper: lets the named control types pass LicenseManager.Validate in this test process
' only, by putting a granting provider into LicenseManager's provider cache (Mono's private
' Hashtable s_providers, keyed by the licensed type). No licence file is made.
Imports System.ComponentModel
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Licences

   Private Class GrantingProvider
      Inherits LicenseProvider
      Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
         Return New PeldeRex.ConquestLicenseProvider.ConquestLicence(0, Date.MaxValue, 0, "", "<Licence />", False)
      End Function
   End Class

   Private Function Cache() As Hashtable
      Dim l_Field = GetType(LicenseManager).GetField("s_providers", BindingFlags.NonPublic Or BindingFlags.Static)
      If l_Field.GetValue(Nothing) Is Nothing Then l_Field.SetValue(Nothing, New Hashtable)
      Return CType(l_Field.GetValue(Nothing), Hashtable)
   End Function

   Public Sub Grant(ByVal ParamArray Types() As Type)
      For Each l_Type In Types
         Cache()(l_Type) = New GrantingProvider
      Next
   End Sub

   Public Sub Revoke(ByVal ParamArray Types() As Type)
      For Each l_Type In Types
         Cache().Remove(l_Type)
      Next
   End Sub

   ' A licence with the text the test gives: RegNum's version check and PhotoCat read its
   ' attributes (Version, UMonths, RegDate, Commercial).
   Private Class TextProvider
      Inherits LicenseProvider
      Public Text As String
      Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
         Return New PeldeRex.ConquestLicenseProvider.ConquestLicence(0, Date.MaxValue, 0, "", Text, False)
      End Function
   End Class

   Public Sub GrantText(ByVal s_Text As String, ByVal ParamArray Types() As Type)
      For Each l_Type In Types
         Cache()(l_Type) = New TextProvider With {.Text = s_Text}
      Next
   End Sub

End Module
