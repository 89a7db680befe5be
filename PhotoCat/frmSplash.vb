''' <summary>
''' A splash window that paints its own gradient background, logos and border, shows the version,
''' release date and licence details, and closes on any key press or on a mouse press over the form
''' or its labels. The caller fills the licence labels through LoadData; the Load handler fills the
''' version and date.
''' </summary>
Public Class frmSplash
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim rRect As Rectangle
        Dim bBmp As Bitmap
        Dim brBrush As Drawing2D.LinearGradientBrush

        ' The rectangle is one pixel short in each direction, so the white border drawn later
        ' stays inside the client area.
        rRect = New Rectangle(0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
        brBrush = New Drawing2D.LinearGradientBrush(rRect, System.Drawing.Color.Black, System.Drawing.Color.DarkGreen, Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(brBrush, 0, 0, Me.Width, Me.Height)
        brBrush.Dispose()

        bBmp = pbCIT.Image
        ' MakeTransparent changes the picture box's own bitmap on every paint, so black pixels let
        ' the gradient show through.
        bBmp.MakeTransparent(Color.Black)
        e.Graphics.DrawImage(bBmp, 12, 12)

        bBmp = pbPhotoCat.Image
        bBmp.MakeTransparent(Color.Black)
        e.Graphics.DrawImage(bBmp, 238, 0)

        bBmp = pbConAdv.Image
        ' This logo's background is a particular dark green rather than black, so that colour is
        ' made transparent instead.
        bBmp.MakeTransparent(ColorTranslator.FromWin32(RGB(23, 56, 11)))
        e.Graphics.DrawImage(bBmp, 8, 128)


        e.Graphics.DrawRectangle(Pens.White, rRect)

        ' The base call comes last, after the custom drawing, so the Paint event still reaches any
        ' handlers.
        MyBase.OnPaint(e)
    End Sub


    Private Sub frmSplash_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Me.Close()
    End Sub


    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Size = New Size(Me.Width, 296)
        lblVersion.Text = "Version: " & Application.ProductVersion.Substring(0, Application.ProductVersion.Length - 2)
        lblRelDate.Text = PC_Main.gt_ReleaseDate.ToString("dd MMMM yyyy")
    End Sub


    ''' <summary>
    ''' One handler covers the form and every label, so a press almost anywhere on the window closes
    ''' it.
    ''' </summary>
    Private Sub frmSplash_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown, Label7.MouseDown, lblVersion.MouseDown, Label3.MouseDown, Label2.MouseDown, Label1.MouseDown, lnkPelderex.MouseDown, Label6.MouseDown, Label5.MouseDown, Label4.MouseDown, lblRegNum.MouseDown, lblUser.MouseDown, lblOrganisation.MouseDown
        Me.Close()
    End Sub

    Private Sub lnkPelderex_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPelderex.LinkClicked
        Dim objTempProcess As New Process
        objTempProcess.EnableRaisingEvents = False
        Process.Start("http://www.cv.example")
        objTempProcess = Nothing
    End Sub

    Public Sub LoadData(ByVal e_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence)
        ' The user, registration number and organisation are shown only when both the registered
        ' flag is set and a licence is given.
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
