' Implements a fixed-size input control that edits one latitude or longitude as degree, minute and
' second text boxes plus two hemisphere radio buttons. Dimension chooses latitude or longitude,
' relabels the buttons and replaces the coordinate held in me_CoOrd, so it should be set before
' any value. Getters parse the text boxes into me_CoOrd and read a value back from it. Setters
' write into me_CoOrd and then refill the boxes. The radio buttons carry the sign: p_GetValue
' turns the checked button into a sign on reading, and p_SetLabels picks a button from
' me_CoOrd.Hemisphere on writing.
Imports PeldeRex
Imports PeldeRex.ConquestLicenseProvider
Imports System.ComponentModel

<LicenseProvider(GetType(ConquestLicenseProvider))> _
Partial Public Class LatLonBox

    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
    Private mi_Dimension As LLTypeEnum
    ''' <summary>
    ''' Every value property routes through this object, and Dimension replaces it with a new
    ''' instance, which discards any stored value.
    ''' </summary>
    Private me_CoOrd As New aLatLon(LLTypeEnum.LL_Latitude)

    Public Sub New()
        MyBase.New()

        ' The registration fields are filled on this instance before LicenseManager.Validate
        ' receives it. Validate throws a LicenseException when no valid licence is granted, so
        ' construction then fails.
        With CType(Me, PeldeRex.RegInfo)
            .ApplicationNumber = Convert.ToUInt32(12)
            .CheckDate = Now
        End With
        me_Licence = DirectCast(LicenseManager.Validate(GetType(AstroTBox), Me), ConquestLicence)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Signs a magnitude from the checked button: latitude is positive for rb1 (N), and longitude
    ''' is negative for rb1 (W). For example, longitude 30 with rb1 checked gives -30, and latitude
    ''' 12 with rb2 checked gives -12. Any other Dimension returns the value unchanged.
    ''' </summary>
    Private Function p_GetValue(ByVal d_Value As Double) As Double

        Select Case mi_Dimension
            Case LLTypeEnum.LL_Latitude
                If rb1.Checked Then
                    d_Value = Math.Abs(d_Value)
                Else
                    d_Value = -1 * Math.Abs(d_Value)
                End If
            Case LLTypeEnum.LL_Longitude
                If rb1.Checked Then
                    d_Value = -1 * Math.Abs(d_Value)
                Else
                    d_Value = Math.Abs(d_Value)
                End If
        End Select

        Return d_Value

    End Function
    ''' <summary>
    ''' Checks rb1 only when the hemisphere is exactly "N" for latitude or "W" for longitude; any
    ''' other hemisphere string checks rb2.
    ''' </summary>
    Private Sub p_SetLabels()

        Select Case mi_Dimension
            Case LLTypeEnum.LL_Latitude
                If me_CoOrd.Hemisphere = "N" Then
                    rb1.Checked = True
                Else
                    rb2.Checked = True
                End If
            Case LLTypeEnum.LL_Longitude
                If me_CoOrd.Hemisphere = "W" Then
                    rb1.Checked = True
                Else
                    rb2.Checked = True
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Forces the control back to 144 by 21 pixels on every resize, so sizing from the designer or
    ''' from code has no lasting effect.
    ''' </summary>
    Private Sub LatLonBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        sender.size = New System.Drawing.Size(144, 21)

    End Sub
    ''' <summary>
    ''' Keeps focus in a box whose text is not numeric, because the getters convert this text with
    ''' CInt and CDbl.
    ''' </summary>
    Private Sub txtD_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtD.Validating, txtM.Validating, txtS.Validating
        If Not IsNumeric(sender.text) Then
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Only printable ASCII characters from space to tilde are screened, so backspace and other
    ''' control keys still reach the box; printable non-numeric characters are dropped.
    ''' </summary>
    Private Sub txtDM_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtD.KeyPress, txtM.KeyPress
        If CStr(e.KeyChar) >= " " AndAlso CStr(e.KeyChar) <= "~" Then
            If Not IsNumeric(e.KeyChar) Then
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same filter as txtDM_KeyPress, but a decimal point is let through so seconds can
    ''' hold a fraction.
    ''' </summary>
    Private Sub txtS_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtS.KeyPress
        If Not (CStr(e.KeyChar) = ".") Then
            If CStr(e.KeyChar) >= " " AndAlso CStr(e.KeyChar) <= "~" Then
                If Not IsNumeric(e.KeyChar) Then
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces me_CoOrd and relabels rb1/rb2 as N/S or W/E, which also changes how p_GetValue
    ''' signs later reads.
    ''' </summary>
    Public Property Dimension() As LLTypeEnum
        Get
            Return mi_Dimension
        End Get
        Set(ByVal Value As LLTypeEnum)
            mi_Dimension = Value
            If Not me_CoOrd Is Nothing Then me_CoOrd = Nothing
            me_CoOrd = New aLatLon(mi_Dimension)
            Select Case mi_Dimension
                Case LLTypeEnum.LL_Latitude
                    rb1.Text = "N"
                    rb2.Text = "S"
                Case LLTypeEnum.LL_Longitude
                    rb1.Text = "W"
                    rb2.Text = "E"
            End Select
        End Set
    End Property
    <Browsable(False)> Public Property Degrees() As Integer
        Get
            ' The sign is applied before CType rounds to Integer, so text 12.5 gives 12 under
            ' banker's rounding.
            me_CoOrd.Degrees = CType(p_GetValue(CDbl(txtD.Text)), Integer)
            Return me_CoOrd.Degrees
        End Get
        Set(ByVal Value As Integer)
            me_CoOrd.Degrees = Value
            ' The box shows only the magnitude, and p_SetLabels sets the hemisphere button from
            ' me_CoOrd.
            txtD.Text = CStr(Math.Abs(Value))
            p_SetLabels()
        End Set
    End Property
    <Browsable(False)> Public Property DegreesDec() As Double
        Get
            me_CoOrd.Degrees = CType(CDbl(txtD.Text), Integer)
            me_CoOrd.Minutes = CInt(txtM.Text)
            me_CoOrd.SecondsDec = CDbl(txtS.Text)
            ' The sign is put on the whole value, so it holds below one degree too.
            Return p_GetValue(me_CoOrd.DegreesDec)
        End Get
        Set(ByVal Value As Double)
            me_CoOrd.DegreesDec = Value
            txtD.Text = CStr(Math.Abs(me_CoOrd.Degrees))
            txtM.Text = CStr(me_CoOrd.Minutes)
            ' Seconds are shown rounded to one decimal, so a value read back can differ slightly
            ' from the one assigned.
            txtS.Text = CStr(Math.Round(me_CoOrd.SecondsDec, 1))
            p_SetLabels()
        End Set
    End Property
    <Browsable(False)> Public Property DegreesDec_R() As Double
        Get
            ' Unlike DegreesDec, the sign is applied to the degrees before the parts are combined.
            me_CoOrd.Degrees = CType(p_GetValue(CDbl(txtD.Text)), Integer)
            me_CoOrd.Minutes = CInt(txtM.Text)
            me_CoOrd.SecondsDec = CDbl(txtS.Text)
            Return me_CoOrd.DegreesDec_R
        End Get
        Set(ByVal Value As Double)
            me_CoOrd.DegreesDec_R = Value
            txtD.Text = CStr(Math.Abs(me_CoOrd.Degrees))
            txtM.Text = CStr(me_CoOrd.Minutes)
            txtS.Text = CStr(Math.Round(me_CoOrd.SecondsDec, 1))
            p_SetLabels()
        End Set
    End Property
    <Browsable(False)> Public Property Minutes() As Integer
        Get
            me_CoOrd.Minutes = CInt(txtM.Text)
            Return me_CoOrd.Minutes
        End Get
        Set(ByVal Value As Integer)
            ' Minutes and seconds are stored as magnitudes, and their setters leave the hemisphere
            ' buttons untouched.
            me_CoOrd.Minutes = Math.Abs(Value)
            txtM.Text = CStr(me_CoOrd.Minutes)
        End Set
    End Property
    <Browsable(False)> Public Property MinutesDec() As Double
        Get
            me_CoOrd.Minutes = CInt(txtM.Text)
            me_CoOrd.SecondsDec = CDbl(txtS.Text)
            Return me_CoOrd.MinutesDec
        End Get
        Set(ByVal Value As Double)
            me_CoOrd.MinutesDec = Math.Abs(Value)
            txtM.Text = CStr(me_CoOrd.Minutes)
            txtS.Text = CStr(Math.Round(me_CoOrd.SecondsDec, 1))
        End Set
    End Property
    <Browsable(False)> Public Property Seconds() As Integer
        Get
            ' CInt rounds fractional seconds text, so 12.5 becomes 12.
            me_CoOrd.Seconds = CInt(txtS.Text)
            Return me_CoOrd.Seconds
        End Get
        Set(ByVal Value As Integer)
            me_CoOrd.Seconds = Math.Abs(Value)
            txtS.Text = CStr(me_CoOrd.Seconds)
        End Set
    End Property
    <Browsable(False)> Public Property SecondsDec() As Double
        Get
            me_CoOrd.SecondsDec = CDbl(txtS.Text)
            Return me_CoOrd.SecondsDec
        End Get
        Set(ByVal Value As Double)
            me_CoOrd.SecondsDec = Math.Abs(Value)
            txtS.Text = CStr(Math.Round(me_CoOrd.SecondsDec, 1))
        End Set
    End Property

End Class
