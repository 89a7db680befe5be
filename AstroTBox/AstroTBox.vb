' Computes positions of the Sun and Moon, their rise and set times, and the times of the Moon's
' four principal phases for a location and a date range, returning each result as an XmlDocument.
' The public Luna and Sun methods hand off to Positions, RSTimes and LunaPhases. Positions come
' from the series in SunPos and MoonPos, which SunEqu and MoonEqu rotate from ecliptic to
' equatorial co-ordinates of date. They are served through one-day Chebyshev fits held in the two
' Cheb3D fields, which p_EquPos reads after moving UT to ephemeris time with ETminUT. Rise and set
' times come from sampling the sine of the altitude at hourly steps and fitting parabolas with
' p_Quad; phases are bracketed a week at a time and refined with Pegasus, with mi_Phase as state
' shared with PhasesFunc. Dates pass through JD, MJD and CalendarDate, and the constructor runs a
' licence check when the component is created.
Imports PeldeRex
Imports System.ComponentModel
Imports System.Math
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml

<LicenseProvider(GetType(ConquestLicenseProvider))> _
Partial Public Class AstroTBox
    Implements RegInfo

#Region "RegInfo Sub Implementation..."
    Private mi_AppNum As UInteger
    ''' <summary>
    ''' The RegInfo members are Private, so outside code reaches them only through the RegInfo
    ''' interface; the constructor sets both before the licence check runs.
    ''' </summary>
    Private Property ApplicationNumber() As UInteger Implements RegInfo.ApplicationNumber
        Get
            Return mi_AppNum
        End Get
        Set(ByVal Value As UInteger)
            mi_AppNum = Value
        End Set
    End Property

    Private mt_CheckDate As Date
    Private Property CheckDate() As Date Implements RegInfo.CheckDate
        Get
            Return mt_CheckDate
        End Get
        Set(ByVal Value As Date)
            mt_CheckDate = Value
        End Set
    End Property
#End Region

#Region "Chapter 4 Specific Constants..."
    ''' <summary>
    ''' JD minus MJD: DateString and RSTimes add this to an MJD to get a Julian Day, and MJD
    ''' subtracts it.
    ''' </summary>
    Private Const mcd_MJDModifier As Double = 2400000.5
    ''' <summary>
    ''' Offset JD adds to its day count A+B+C+Day; in the 2000 Jan 1 12:00 trace in JD this lands on
    ''' 2451545.0.
    ''' </summary>
    Private Const mcd_BCADCrossOver As Double = 1720994.5
    Private Const mcd_DaysPerYear_J As Double = 365.25
    Private Const mcd_DaysPerMonth_J As Double = 30.6001
    ''' <summary>
    ''' Used with mcd_100Years_J_a in CalendarDate to count the centuries whose leap day the
    ''' Gregorian calendar drops (the A term there).
    ''' </summary>
    Private Const mcd_400YearsAbout_J As Double = 1867216.25
    Private Const mcd_100Years_J_a As Double = 36524.25
    Private Const mcd_100Years_J_b As Double = 36525.0
    ''' <summary>
    ''' MJD of the reference epoch; T = (MJD - 51544.5) / 36525 gives Julian centuries from it
    ''' throughout the class, so MJD 51544.5 is T = 0.
    ''' </summary>
    Private Const mcd_MJD_J2000 As Double = 51544.5
    ''' <summary>
    ''' The aDateTime.Year setter rejects any year below the negative of this value.
    ''' </summary>
    Private Const mci_EpochYear As Integer = 4713
    ''' <summary>
    ''' Compared in JD against 10000*year + 100*month + day, after January and February are moved to
    ''' months 13 and 14 of the previous year, to decide whether the Gregorian correction applies.
    ''' </summary>
    Private Const mcl_CalendarChange As Long = 15821004
    ''' <summary>
    ''' Year from which the aDateTime.Day setter applies the Gregorian leap rule instead of the
    ''' Julian one.
    ''' </summary>
    Private Const mcl_CalendarChange_Year As Integer = 1582
    ''' <summary>
    ''' Integer Julian Day above which CalendarDate applies the Gregorian century correction.
    ''' </summary>
    Private Const mcl_CalendarChange_J As Long = 2299160
#End Region

#Region "Chapter 12 Specific Constants..."
    ''' <summary>
    ''' Converts Delta T seconds to days, and fractional days to seconds in GMST.
    ''' </summary>
    Private Const mcd_SecsPerDay As Double = 86400.0
#End Region

#Region "Chapter 14 Specific Constants..."
    Private Const mcd_PI2 As Double = PI * 2.0
    ''' <summary>
    ''' Arcseconds per radian; the perturbation series give their terms in arcseconds and divide by
    ''' this to get radians.
    ''' </summary>
    Private Const mcd_Arcs As Double = 206264.80624709636
    Private Const mcd_Rad As Double = PI / 180
    Private Const mcd_Deg As Double = 180 / PI
    Private Const mcd_REarth As Double = 6378.137 '(km)
    Private Const mcd_RSun As Double = 696000.0 '(km)
    Private Const mcd_RMoon As Double = 1738.0 '(km)
    Private Const mcd_AU As Double = 149597870.0 '(km)
    ''' <summary>
    ''' Degree of both Chebyshev fits, so each fit takes 11 samples per day; TimeString also uses
    ''' this value, 10, as its two-digit padding limit.
    ''' </summary>
    Private Const mci_Degree As Integer = 10
    Private Const mcd_Interval As Double = 2.7378507871321012E-05 '1 day in Julian Centuries
#End Region

    ''' <summary>
    ''' Licence object returned by LicenseManager.Validate in the constructor.
    ''' </summary>
    Private me_Licence As ConquestLicenseProvider.ConquestLicence
    'Sine of the altitude of a rise/set event (Moon, Sun)
    Private md_sinH0() As Double = {Sin(DegToRad(8.0 / 60.0)), Sin(DegToRad(-50.0 / 60.0))}
    ''' <summary>
    ''' Phase currently sought. LunaPhases sets it before each search and PhasesFunc reads it, so
    ''' any phase search must set it before calling PhasesFunc or Pegasus.
    ''' </summary>
    Private mi_Phase As LunaPhase
    'Equatorial positions of Moon and Sun, fitted by Chebyshev polynomials one day at a time
    Private me_ChebMoonEqu As New Cheb3D(AddressOf MoonEqu, mci_Degree, mcd_Interval)
    Private me_ChebSunEqu As New Cheb3D(AddressOf SunEqu, mci_Degree, mcd_Interval)

    ''' <summary>
    ''' Picks the AngleString branch: Dd is the raw decimal value, DMM rounds to whole minutes, DMMm
    ''' to hundredths of a minute, DMMSS to whole seconds and DMMSSs to hundredths of a second.
    ''' </summary>
    Private Enum AngleFormat
        Dd
        DMM
        DMMm
        DMMSS
        DMMSSs
    End Enum
    ''' <summary>
    ''' Picks the DateString branch; HM and DMYHM round to the nearest minute, DMY does no rounding.
    ''' </summary>
    Private Enum DateFormat
        DMYHM
        DMY
        HM
    End Enum
    Private Enum TimeFormat
        HHMM
    End Enum
    ''' <summary>
    ''' The numeric values matter: PhasesFunc subtracts mi_Phase quarter turns of PI/2 and
    ''' LunaPhases counts from 0 to 3, so the order must stay new, first quarter, full, last.
    ''' </summary>
    Private Enum LunaPhase As Integer
        NewMoon
        FirstQuarter
        FullMoon
        LastQuarter
    End Enum
    ''' <summary>
    ''' The numeric values index md_sinH0 in p_FindEvents, Moon 0 and Sun 1, so their order must
    ''' match that array.
    ''' </summary>
    Public Enum AstralObjects
        Moon
        Sun
    End Enum

    ''' <summary>
    ''' Each setter below silently ignores a value out of range and keeps the previous one, which
    ''' starts at 0 for a new instance; callers get no error.
    ''' </summary>
    Private Class aDateTime
        'Stores universal date/time (i.e. UTC)

        Private mi_Year As Integer
        Private mi_Month As Integer
        Private mi_Day As Integer
        Private mi_Hour As Integer
        Private mi_Minute As Integer
        Private md_Seconds As Double

        'Implementation...
        Public Property Year() As Integer
            Get
                Return mi_Year
            End Get
            Set(ByVal Value As Integer)
                ' Years are signed integers; anything below -4713 is dropped.
                If Value >= -mci_EpochYear Then
                    mi_Year = Value
                End If
            End Set
        End Property
        Public Property Month() As Integer
            Get
                Return mi_Month
            End Get
            Set(ByVal Value As Integer)
                If (Value >= 1) And (Value <= 12) Then
                    mi_Month = Value
                End If
            End Set
        End Property
        Public Property Day() As Integer
            Get
                Return mi_Day
            End Get
            Set(ByVal Value As Integer)
                ' Validity depends on Month and Year already being set, as CalendarDate does; with
                ' Month still 0 no case matches and the day is not stored. February accepts 29
                ' only in a leap year of the calendar in force for that year.
                If (Value >= 1) And (Value <= 31) Then
                    Select Case mi_Month
                        Case 1, 3, 5, 7, 8, 10, 12 'Thirty-one day months
                            mi_Day = Value
                        Case 4, 6, 9, 11 'Thirty days months
                            If Value <= 30 Then
                                mi_Day = Value
                            End If
                        Case 2 'Test Februaries for length based on Calendar (Jul or Greg)
                            If Value <= 29 Then
                                ' Years before 1582 use the Julian rule, every fourth year a leap
                                ' year; later years use the Gregorian rule below.
                                If Year < mcl_CalendarChange_Year Then
                                    'Julian Calendar...
                                    If (Year Mod 4 = 0) Or (Value <= 28) Then
                                        'Leap year Or regular February
                                        mi_Day = Value
                                    End If 'Else nothing required
                                Else
                                    'Gregorian Calendar...
                                    If ((Year Mod 4 = 0) And (Not (Year Mod 100 = 0) Or (Year Mod 400 = 0))) Or (Value <= 28) Then
                                        'Leap year Or regular February
                                        mi_Day = Value
                                    End If 'Else nothing required
                                End If
                            End If
                    End Select
                End If
            End Set
        End Property
        Public Property Hour() As Integer
            Get
                Return mi_Hour
            End Get
            Set(ByVal Value As Integer)
                If (Value >= 0) And (Value <= 23) Then
                    mi_Hour = Value
                End If
            End Set
        End Property
        Public Property Minute() As Integer
            Get
                Return mi_Minute
            End Get
            Set(ByVal Value As Integer)
                If (Value >= 0) And (Value <= 59) Then
                    mi_Minute = Value
                End If
            End Set
        End Property
        Public Property Seconds() As Double
            Get
                Return md_Seconds
            End Get
            Set(ByVal Value As Double)
                If (Value >= 0.0) And (Value < 60) Then
                    md_Seconds = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Joins the two strings below and lets Visual Basic convert the text to a Date under the
        ''' current culture; DateString then reformats that Date.
        ''' </summary>
        Public ReadOnly Property DateTimeMerged() As Date
            Get
                Return DateMerged & " " & TimeMerged
            End Get
        End Property
        Public ReadOnly Property DateMerged() As String
            Get
                ' The fixed year 2000 is a leap year, so 29 February can be built and formatted;
                ' the real year is appended as a plain number, which also shows years a Date
                ' cannot hold, such as negative ones.
                Dim us_Date As New Date(2000, mi_Month, mi_Day)
                DateMerged = (us_Date.ToString("dd MMM")) & " " & mi_Year
                us_Date = Nothing
            End Get
        End Property
        Public ReadOnly Property TimeMerged() As String
            Get
                ' Date takes whole seconds, so the fractional seconds are floored; only hours and
                ' minutes reach the string.
                Dim us_Date As New Date(2000, mi_Month, mi_Day, mi_Hour, mi_Minute, Floor(md_Seconds))
                TimeMerged = us_Date.ToString("HH:mm")
                us_Date = Nothing
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Immutable spherical co-ordinates: phi is the angle in the x-y plane from the x axis, theta
    ''' the angle above that plane and R the distance, all kept as given with no normalisation.
    ''' </summary>
    Private Class PolarCoOrd
        'Equatorial is the default
        Private md_phi As Double
        Private md_theta As Double
        Private md_R As Double

        Public Sub New(ByVal phi As Double, ByVal theta As Double, ByVal R As Double)
            md_phi = phi
            md_theta = theta
            md_R = R
        End Sub
        Public ReadOnly Property phi() As Double
            Get
                Return md_phi
            End Get
        End Property
        Public ReadOnly Property theta() As Double
            Get
                Return md_theta
            End Get
        End Property
        Public ReadOnly Property R() As Double
            Get
                Return md_R
            End Get
        End Property
    End Class
    ''' <summary>
    ''' 3x3 matrix stored by row and column, all zeros when created; e_Mat(row, col) goes through
    ''' the default property.
    ''' </summary>
    Private Class Mat3D
        Private md_Mat(,) As Double = New Double(2, 2) {}

        Default Public Property MatValue(ByVal Row As Integer, ByVal Col As Integer) As Double
            Get
                Return md_Mat(Row, Col)
            End Get
            Set(ByVal Value As Double)
                md_Mat(Row, Col) = Value
            End Set
        End Property
        ''' <summary>
        ''' Standard product e_Mat1 * e_Mat2; the result starts at zero, so += sums over k. Applied
        ''' to a vector, the right-hand matrix acts first.
        ''' </summary>
        Public Shared Function Multiply(ByVal e_Mat1 As Mat3D, ByVal e_Mat2 As Mat3D) As Mat3D
            Dim e_Mat As New Mat3D
            Dim i, j, k As Integer
            For i = 0 To 2
                For j = 0 To 2
                    For k = 0 To 2
                        e_Mat(i, j) += e_Mat1(i, k) * e_Mat2(k, j)
                    Next
                Next
            Next
            Return e_Mat
        End Function
        ''' <summary>
        ''' Rotates the co-ordinate frame (not the vector) by d_Angle radians about the x axis.
        ''' </summary>
        Public Shared Function R_X(ByVal d_Angle As Double) As Mat3D
            Dim e_Mat As New Mat3D
            e_Mat(0, 0) = 1.0
            e_Mat(1, 1) = Cos(d_Angle) : e_Mat(1, 2) = Sin(d_Angle)
            e_Mat(2, 1) = -Sin(d_Angle) : e_Mat(2, 2) = Cos(d_Angle)
            Return e_Mat
        End Function
        ''' <summary>
        ''' Rotates the co-ordinate frame (not the vector) by d_Angle radians about the z axis.
        ''' </summary>
        Public Shared Function R_Z(ByVal d_Angle As Double) As Mat3D
            Dim e_Mat As New Mat3D
            e_Mat(0, 0) = Cos(d_Angle) : e_Mat(0, 1) = Sin(d_Angle)
            e_Mat(1, 0) = -Sin(d_Angle) : e_Mat(1, 1) = Cos(d_Angle)
            e_Mat(2, 2) = 1.0
            Return e_Mat
        End Function
        ''' <summary>
        ''' Transpose; for the rotation matrices built by R_X and R_Z this is also the inverse,
        ''' which Ecl2EquMatrix relies on.
        ''' </summary>
        Public Shared Function Transp(ByVal e_Mat As Mat3D) As Mat3D
            Dim e_MatT As New Mat3D
            Dim i, j As Integer
            For i = 0 To 2
                For j = 0 To 2
                    e_MatT(i, j) = e_Mat(j, i)
                Next
            Next
            Return e_MatT
        End Function

    End Class
    ''' <summary>
    ''' Stores a Cartesian vector and derives its polar form on demand, caching it in md_phi,
    ''' md_theta and md_r behind mb_PolarValid.
    ''' </summary>
    Private Class Vec3D
        'Equatorial is the default
        Public Enum PolarIndex
            phi
            theta
            r
        End Enum
        Private md_Vec(2) As Double
        Private md_phi As Double = 0.0
        Private md_theta As Double = 0.0
        Private md_r As Double = 0.0
        Private mb_PolarValid As Boolean = False

        ''' <summary>
        ''' Fills the cache from the Cartesian values: r is the length, phi lies in [0, 2*PI) and
        ''' theta in [-PI/2, PI/2].
        ''' </summary>
        Private Sub CalcPolarAngles()
            Dim ld_XYsqr As Double
            Dim ld_XY As Double

            ld_XYsqr = md_Vec(0) * md_Vec(0) + md_Vec(1) * md_Vec(1)
            md_r = Sqrt(ld_XYsqr + md_Vec(2) * md_Vec(2))
            ' At the origin of the x-y plane the angle is undefined, so phi is set to 0; theta is
            ' likewise set to 0 for the zero vector.
            If md_Vec(0) = 0.0 And md_Vec(1) = 0.0 Then
                md_phi = 0.0
            Else
                md_phi = Atan2(md_Vec(1), md_Vec(0))
            End If
            ' Atan2 returns values in (-PI, PI]; e.g. -PI/2 becomes 3*PI/2 here.
            If md_phi < 0.0 Then md_phi = md_phi + mcd_PI2
            ld_XY = Sqrt(ld_XYsqr)
            If md_Vec(2) = 0.0 And ld_XY = 0.0 Then
                md_theta = 0.0
            Else
                md_theta = Atan2(md_Vec(2), ld_XY)
            End If
        End Sub
        Public Sub New()
            md_Vec(0) = 0.0
            md_Vec(1) = 0.0
            md_Vec(2) = 0.0
        End Sub
        ''' <summary>
        ''' The given angles go straight into the cache, so reading phi back returns the input
        ''' unchanged; a phi of 7 radians stays 7 rather than 7 - 2*PI.
        ''' </summary>
        Public Sub New(ByVal Polar As PolarCoOrd)
            Dim ld_RCosTheta As Double
            md_phi = Polar.phi
            md_theta = Polar.theta
            md_r = Polar.R
            mb_PolarValid = True
            ld_RCosTheta = Cos(md_theta)
            md_Vec(0) = Polar.R * Cos(md_phi) * ld_RCosTheta
            md_Vec(1) = Polar.R * Sin(md_phi) * ld_RCosTheta
            md_Vec(2) = Polar.R * Sin(md_theta)
        End Sub
        Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
            md_Vec(0) = X
            md_Vec(1) = Y
            md_Vec(2) = Z
        End Sub
        ''' <summary>
        ''' Writes here change only the Cartesian values and leave mb_PolarValid as it is, so
        ''' components should be set before the first polar read.
        ''' </summary>
        Public Property VecValue(ByVal Index As Integer) As Double
            Get
                Return md_Vec(Index)
            End Get
            Set(ByVal Value As Double)
                md_Vec(Index) = Value
            End Set
        End Property
        ''' <summary>
        ''' Default property, so callers write v(Vec3D.PolarIndex.phi); the first read computes the
        ''' polar cache.
        ''' </summary>
        Default Public Property PolarValue(ByVal Index As PolarIndex) As Double
            Get
                If Not mb_PolarValid Then
                    CalcPolarAngles()
                    mb_PolarValid = True
                End If
                Select Case Index
                    Case PolarIndex.phi
                        Return md_phi
                    Case PolarIndex.theta
                        Return md_theta
                    Case PolarIndex.r
                        Return md_r
                End Select
            End Get
            Set(ByVal Value As Double)
            End Set
        End Property
        Public Shared Function Add(ByVal e_Vec1 As Vec3D, ByVal e_Vec2 As Vec3D) As Vec3D
            Return New Vec3D(e_Vec1.VecValue(0) + e_Vec2.VecValue(0), e_Vec1.VecValue(1) + e_Vec2.VecValue(1), e_Vec1.VecValue(2) + e_Vec2.VecValue(2))
        End Function
        ''' <summary>
        ''' Field-by-field copy, including the polar cache and its flag, so the result shares no
        ''' array with the source.
        ''' </summary>
        Public Shared Function Assign(ByVal e_VecFrom As Vec3D) As Vec3D
            Dim e_Vec As New Vec3D
            e_Vec.md_phi = e_VecFrom.md_phi
            e_Vec.md_r = e_VecFrom.md_r
            e_Vec.md_theta = e_VecFrom.md_theta
            e_Vec.mb_PolarValid = e_VecFrom.mb_PolarValid
            e_Vec.VecValue(0) = e_VecFrom.VecValue(0)
            e_Vec.VecValue(1) = e_VecFrom.VecValue(1)
            e_Vec.VecValue(2) = e_VecFrom.VecValue(2)
            Assign = e_Vec
            e_Vec = Nothing
        End Function
        Public Shared Function Multiply(ByVal d_Scalar As Double, ByVal e_Vec As Vec3D) As Vec3D
            Return New Vec3D(d_Scalar * e_Vec.VecValue(0), d_Scalar * e_Vec.VecValue(1), d_Scalar * e_Vec.VecValue(2))
        End Function
        ''' <summary>
        ''' Matrix times column vector; with the combined matrix in MoonEqu and SunEqu this turns
        ''' ecliptic into equatorial co-ordinates.
        ''' </summary>
        Public Shared Function Multiply(ByVal e_Mat As Mat3D, ByVal e_Vec As Vec3D) As Vec3D
            Return New Vec3D(e_Mat(0, 0) * e_Vec.VecValue(0) + e_Mat(0, 1) * e_Vec.VecValue(1) + e_Mat(0, 2) * e_Vec.VecValue(2), _
                             e_Mat(1, 0) * e_Vec.VecValue(0) + e_Mat(1, 1) * e_Vec.VecValue(1) + e_Mat(1, 2) * e_Vec.VecValue(2), _
                             e_Mat(2, 0) * e_Vec.VecValue(0) + e_Mat(2, 1) * e_Vec.VecValue(1) + e_Mat(2, 2) * e_Vec.VecValue(2))
        End Function
        Public Shared Function Subtract(ByVal e_Vec1 As Vec3D, ByVal e_Vec2 As Vec3D) As Vec3D
            Return New Vec3D(e_Vec1.VecValue(0) - e_Vec2.VecValue(0), e_Vec1.VecValue(1) - e_Vec2.VecValue(1), e_Vec1.VecValue(2) - e_Vec2.VecValue(2))
        End Function
    End Class

    ''' <summary>
    ''' Holds an angle as unsigned degrees, minutes and seconds plus a sign in mi_Hemisphere (+1 or
    ''' -1); mi_LLType only picks the N/S or E/W letter.
    ''' </summary>
    Public Class aLatLon
        Private mi_Degrees As Integer
        Private mi_Minutes As Integer
        Private md_Seconds As Double
        Private mi_Hemisphere As Integer = 1
        Private mi_LLType As LLTypeEnum

        'Implementation...
        Public Sub New(ByVal LLType As LLTypeEnum)
            mi_LLType = LLType
        End Sub
        ''' <summary>
        ''' Decimals applies only to the last part shown, and the hemisphere letter comes from the
        ''' stored sign. E.g. 51.5 north as decimal minutes with 1 decimal gives "N 51 30".
        ''' </summary>
        Public Shadows Function ToString(ByVal Format As FormatEnum, ByVal Decimals As Integer) As String
            Dim ls_FormattedLL As String
            Select Case Format
                Case FormatEnum.LLF_DecimalDegrees 'Is the easiest
                    ls_FormattedLL = CStr(Round(DegreesDec, Decimals))
                Case FormatEnum.LLF_DecimalMinutes
                    ls_FormattedLL = mi_Degrees & " " & Round(MinutesDec, Decimals)
                Case FormatEnum.LLF_DecimalSeconds
                    ls_FormattedLL = mi_Degrees & " " & mi_Minutes & " " & Round(md_Seconds, Decimals)
            End Select
            Select Case mi_LLType
                Case LLTypeEnum.LL_Latitude
                    If mi_Hemisphere < 0 Then
                        ls_FormattedLL = "S " & ls_FormattedLL
                    Else
                        ls_FormattedLL = "N " & ls_FormattedLL
                    End If
                Case LLTypeEnum.LL_Longitude
                    If mi_Hemisphere < 0 Then
                        ls_FormattedLL = "W " & ls_FormattedLL
                    Else
                        ls_FormattedLL = "E " & ls_FormattedLL
                    End If
            End Select
            Return ls_FormattedLL
        End Function
        ''' <summary>
        ''' The setter takes the sign from the value; an angle between -1 and 0 degrees cannot be
        ''' made negative this way because 0 counts as positive, so DegreesDec is the setter for
        ''' such angles.
        ''' </summary>
        Public Property Degrees() As Integer
            Get
                Return mi_Degrees * mi_Hemisphere
            End Get
            Set(ByVal Value As Integer)
                mi_Degrees = Abs(Value)
                If Value < 0 Then
                    mi_Hemisphere = -1
                Else
                    mi_Hemisphere = 1
                End If

            End Set
        End Property
        Public Property DegreesDec() As Double
            Get
                ' E.g. 51 degrees, 30 minutes, 36 seconds south gives -(51 + 0.5 + 0.01) = -51.51.
                Dim ld_Degrees As Double = ((mi_Degrees + (mi_Minutes / 60) + (md_Seconds / 3600))) * mi_Hemisphere
                Return ld_Degrees
            End Get
            Set(ByVal Value As Double)
                ' Splits the magnitude, rounding minutes to three decimals before flooring. E.g.
                ' -33.8675: degrees 33, 0.8675*60 = 52.05 so minutes 52, seconds 0.05*60 = 3.0,
                ' hemisphere -1.
                Dim ld_PiEqDeg As Double = Abs(Value)
                mi_Degrees = Floor(ld_PiEqDeg)
                mi_Minutes = Floor((Round((ld_PiEqDeg - mi_Degrees) * 60, 3)))
                md_Seconds = Round((Round((ld_PiEqDeg - mi_Degrees) * 60, 3) - mi_Minutes) * 60, 3)
                If Value < 0 Then
                    mi_Hemisphere = -1
                Else
                    mi_Hemisphere = 1
                End If
            End Set
        End Property
        ''' <summary>
        ''' Radian form used by Positions and RSTimes; the setter converts radians to degrees and
        ''' reuses the DegreesDec split.
        ''' </summary>
        Public Property DegreesDec_R() As Double
            Get
                Return DegToRad(Abs(DegreesDec)) * mi_Hemisphere
            End Get
            Set(ByVal Value As Double)
                DegreesDec = Value * mcd_Deg
            End Set
        End Property
        ''' <summary>
        ''' Only magnitudes are stored here; the sign comes solely from the Degrees or DegreesDec
        ''' setters.
        ''' </summary>
        Public Property Minutes() As Integer
            Get
                Return mi_Minutes
            End Get
            Set(ByVal Value As Integer)
                mi_Minutes = Abs(Value)
            End Set
        End Property
        ''' <summary>
        ''' The setter splits into whole minutes and seconds rounded to three decimals, leaving
        ''' degrees and the sign unchanged.
        ''' </summary>
        Public Property MinutesDec() As Double
            Get
                Return mi_Minutes + (md_Seconds / 60)
            End Get
            Set(ByVal Value As Double)
                Dim ld_Min As Double
                ld_Min = Abs(Value)
                mi_Minutes = Floor(ld_Min)
                md_Seconds = Round((ld_Min - mi_Minutes) * 60, 3)
            End Set
        End Property
        ''' <summary>
        ''' Whole seconds, floored; SecondsDec keeps the fraction.
        ''' </summary>
        Public Property Seconds() As Integer
            Get
                Return Floor(md_Seconds)
            End Get
            Set(ByVal Value As Integer)
                md_Seconds = Abs(CDbl(Value))
            End Set
        End Property
        Public Property SecondsDec() As Double
            Get
                Return md_Seconds
            End Get
            Set(ByVal Value As Double)
                md_Seconds = Abs(Value)
            End Set
        End Property
        Public ReadOnly Property Hemisphere() As String
            Get
                Select Case mi_LLType
                    Case LLTypeEnum.LL_Latitude
                        If mi_Hemisphere < 0 Then
                            Return "S"
                        Else
                            Return "N"
                        End If
                    Case LLTypeEnum.LL_Longitude
                        If mi_Hemisphere < 0 Then
                            Return "W"
                        Else
                            Return "E"
                        End If
                End Select
            End Get
        End Property
    End Class
    Public Enum FormatEnum
        LLF_DecimalDegrees
        LLF_DecimalMinutes
        LLF_DecimalSeconds
    End Enum
    Public Enum LLTypeEnum
        LL_Latitude
        LL_Longitude
    End Enum
    ''' <summary>
    ''' Location record passed to the public methods: latitude, longitude (east positive, as the
    ''' hour-angle sums add it to sidereal time) and the zone offset.
    ''' </summary>
    Public Class CoOrd_LatLon
        'Class will store a latitude and a longitude
        Private me_Lat As New aLatLon(LLTypeEnum.LL_Latitude)
        Private me_Lon As New aLatLon(LLTypeEnum.LL_Longitude)
        ''' <summary>
        ''' Offset in hours added to UT to get local time; at the default 0 every input and output
        ''' time is UT.
        ''' </summary>
        Private md_UTDeviation As Double = 0.0

        Public ReadOnly Property Latitude() As aLatLon
            Get
                Return me_Lat
            End Get
        End Property
        Public ReadOnly Property Longitude() As aLatLon
            Get
                Return me_Lon
            End Get
        End Property
        Public Property UTDeviation() As Double
            Get
                Return md_UTDeviation
            End Get
            Set(ByVal Value As Double)
                md_UTDeviation = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Sums periodic perturbation terms in two mean anomalies M1 and M2. The constructor tabulates
    ''' cos and sin of their integer multiples, and each Term call adds one term to the longitude,
    ''' radius and latitude totals.
    ''' </summary>
    Private Class Pert
        Private md_T As Double
        ''' <summary>
        ''' Multiples are stored at index mci_o + k, so k runs from -10 to 10 in arrays of 21
        ''' entries.
        ''' </summary>
        Private Const mci_o As Integer = 10
        Private Const mci_dim As Integer = 2 * mci_o + 1

        Private md_C1(mci_dim - 1) As Double
        Private md_S1(mci_dim - 1) As Double
        Private md_C2(mci_dim - 1) As Double
        Private md_S2(mci_dim - 1) As Double
        Private md_Longitude As Double = 0.0
        Private md_Radius As Double = 0.0
        Private md_Latitude As Double = 0.0

        Private md_u As Double
        Private md_v As Double

        Public Sub New(ByVal T As Double, ByVal M1 As Double, ByVal Imin1 As Integer, ByVal Imax1 As Integer, _
                       ByVal M2 As Double, ByVal Imin2 As Integer, ByVal Imax2 As Integer)

            Dim i As Integer

            md_T = T

            md_C1(mci_o) = 1.0
            md_C1(mci_o + 1) = Cos(M1)
            ' Entry mci_o - 1 starts at 0, so adding and subtracting gives cos(-M1) = cos M1 and
            ' sin(-M1) = -sin M1.
            md_C1(mci_o - 1) = md_C1(mci_o - 1) + md_C1(mci_o + 1)
            md_S1(mci_o) = 0.0
            md_S1(mci_o + 1) = Sin(M1)
            md_S1(mci_o - 1) = md_S1(mci_o - 1) - md_S1(mci_o + 1)
            ' Each pass multiplies the multiple-i entry by the multiple-1 entry through AddThe to
            ' get multiple i+1, up to Imax1; e.g. i = 1 gives cos 2M1 and sin 2M1.
            For i = 1 To Imax1 - 1
                AddThe(md_C1(mci_o + i), md_S1(mci_o + i), md_C1(mci_o + 1), md_S1(mci_o + 1), md_C1(mci_o + i + 1), md_S1(mci_o + i + 1))
            Next
            ' Same for negative multiples down to Imin1, stepping with the multiple -1 entry.
            For i = -1 To Imin1 + 1 Step -1
                AddThe(md_C1(mci_o + i), md_S1(mci_o + i), md_C1(mci_o - 1), md_S1(mci_o - 1), md_C1(mci_o + i - 1), md_S1(mci_o + i - 1))
            Next

            md_C2(mci_o) = 1.0
            md_C2(mci_o + 1) = Cos(M2)
            md_C2(mci_o - 1) = md_C2(mci_o - 1) + md_C2(mci_o + 1)
            md_S2(mci_o) = 0.0
            md_S2(mci_o + 1) = Sin(M2)
            md_S2(mci_o - 1) = md_S2(mci_o - 1) - md_S2(mci_o + 1)
            For i = 1 To Imax2 - 1
                AddThe(md_C2(mci_o + i), md_S2(mci_o + i), md_C2(mci_o + 1), md_S2(mci_o + 1), md_C2(mci_o + i + 1), md_S2(mci_o + i + 1))
            Next
            For i = -1 To Imin2 + 1 Step -1
                AddThe(md_C2(mci_o + i), md_S2(mci_o + i), md_C2(mci_o - 1), md_S2(mci_o - 1), md_C2(mci_o + i - 1), md_S2(mci_o + i - 1))
            Next

        End Sub
        ''' <summary>
        ''' Adds one term for the argument I1*M1 + I2*M2, times T to the power iT. Calls must come
        ''' in order: an iT = 0 call sets md_u and md_v, and each following iT &gt; 0 call
        ''' multiplies them by T once more, so iT = 1 and 2 must directly follow the iT = 0 call
        ''' with the same I1 and I2.
        ''' </summary>
        Public Sub Term(ByVal I1 As Integer, ByVal I2 As Integer, ByVal iT As Integer, _
                        ByVal dlc As Double, ByVal dls As Double, ByVal drc As Double, ByVal drs As Double, ByVal dbc As Double, ByVal dbs As Double)
            If iT = 0 Then
                ' md_u + i*md_v = (cos I1*M1 + i sin I1*M1)(cos I2*M2 + i sin I2*M2), i.e. the
                ' cosine and sine of the combined argument.
                AddThe(md_C1(mci_o + I1), md_S1(mci_o + I1), md_C2(mci_o + I2), md_S2(mci_o + I2), md_u, md_v)
            Else
                ' E.g. Term(1,0,0,...), Term(1,0,1,...) and Term(1,0,2,...) in SunPos use u, then
                ' u*T, then u*T^2.
                md_u = md_u * md_T
                md_v = md_v * md_T
            End If
            ' Cosine coefficients multiply md_u and sine coefficients md_v; SunPos treats the
            ' totals as arcseconds for longitude and latitude and millionths for radius.
            md_Longitude = md_Longitude + (dlc * md_u) + (dls * md_v)
            md_Radius = md_Radius + (drc * md_u) + (drs * md_v)
            md_Latitude = md_Latitude + (dbc * md_u) + (dbs * md_v)
        End Sub
        Public ReadOnly Property Longitude() As Double
            Get
                Return md_Longitude
            End Get
        End Property
        Public ReadOnly Property Radius() As Double
            Get
                Return md_Radius
            End Get
        End Property
        Public ReadOnly Property Latitude() As Double
            Get
                Return md_Latitude
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Builds the lunar series. The constructor forms mean arguments with long-period corrections
    ''' and tables of cos and sin of their multiples; AddSol, AddN and Planetary then accumulate
    ''' terms, and lambda, beta and dist read the results.
    ''' </summary>
    Private Class ILE_Pert
        'Lunar ephemeris perturbation terms

        Private Const mci_o As Integer = 6
        Private Const mci_dim As Integer = 2 * mci_o + 1

        Private md_Dgam As Double
        Private md_Dlam As Double = 0.0
        Private md_DS As Double = 0.0
        Private md_gam1C As Double = 0.0
        ''' <summary>
        ''' Starting value to which AddSol adds its coeffP terms; dist divides by the total.
        ''' </summary>
        Private md_sinPI As Double = 3422.7
        Private md_N As Double = 0.0

        Private md_L0 As Double
        Private md_l As Double
        Private md_ls As Double
        Private md_F As Double
        Private md_D As Double

        ''' <summary>
        ''' Column j holds argument j (0 l, 1 ls, 2 F, 3 D), and row mci_o + k holds its multiple k,
        ''' for k from -6 to 6.
        ''' </summary>
        Private md_Cos(mci_dim, 4) As Double
        Private md_Sin(mci_dim, 4) As Double

        Public Sub New(ByVal T As Double)

            Dim i As Integer
            Dim j As Integer
            Dim ld_x As Double
            Dim ld_Factor As Double
            Dim ld_T2 As Double
            Dim ld_S1 As Double
            Dim ld_S2 As Double
            Dim ld_S3 As Double
            Dim ld_S4 As Double
            Dim ld_S5 As Double
            Dim ld_S6 As Double
            Dim ld_S7 As Double
            Dim ld_dL0 As Double
            Dim ld_dl As Double
            Dim ld_dls As Double
            Dim ld_dF As Double
            Dim ld_dD As Double

            ld_T2 = T * T

            'Long-period perturbations
            ld_S1 = Sine(0.19833 + 0.05611 * T)
            ld_S2 = Sine(0.27869 + 0.04508 * T)
            ld_S3 = Sine(0.16827 - 0.36903 * T)
            ld_S4 = Sine(0.34734 - 5.37261 * T)
            ld_S5 = Sine(0.10498 - 5.37899 * T)
            ld_S6 = Sine(0.42681 - 0.41855 * T)
            ld_S7 = Sine(0.14943 - 5.37511 * T)
            ' These corrections are in arcseconds; each is divided by mcd_Arcs when added to its
            ' mean argument below.
            ld_dL0 = 0.84 * ld_S1 + 0.31 * ld_S2 + 14.27 * ld_S3 + 7.26 * ld_S4 + 0.28 * ld_S5 + 0.24 * ld_S6
            ld_dl = 2.94 * ld_S1 + 0.31 * ld_S2 + 14.27 * ld_S3 + 9.34 * ld_S4 + 1.12 * ld_S5 + 0.83 * ld_S6
            ld_dls = -6.4 * ld_S1 - 1.89 * ld_S6
            ld_dF = 0.21 * ld_S1 + 0.31 * ld_S2 + 14.27 * ld_S3 - 88.7 * ld_S4 - 15.3 * ld_S5 + 0.24 * ld_S6 - 1.86 * ld_S7
            ' The correction for D is taken as L0's minus ls's rather than from its own series.
            ld_dD = ld_dL0 - ld_dls

            ' Used below to scale the F multiples and again in the latitude factor in beta.
            md_Dgam = -0.000003332 * Sine(0.59734 - 5.37261 * T) - 0.000000539 * Sine(0.35498 - 5.37899 * T) - 0.000000064 * Sine(0.39943 - 5.37511 * T)

            'Mean arguments including long-period perturbations
            md_L0 = mcd_PI2 * Frac(0.60643382 + 1336.85522467 * T - 0.00000313 * ld_T2) + ld_dL0 / mcd_Arcs
            ' Each argument is 2*PI times the fractional revolutions of a polynomial in T, plus
            ' its arcsecond correction in radians.
            md_l = mcd_PI2 * Frac(0.37489701 + 1325.55240982 * T + 0.00002565 * ld_T2) + ld_dl / mcd_Arcs
            md_ls = mcd_PI2 * Frac(0.99312619 + 99.99735956 * T - 0.00000044 * ld_T2) + ld_dls / mcd_Arcs
            md_F = mcd_PI2 * Frac(0.25909118 + 1342.2278298 * T - 0.00000892 * ld_T2) + ld_dF / mcd_Arcs
            md_D = mcd_PI2 * Frac(0.82736186 + 1236.85308708 * T - 0.00000397 * ld_T2) + ld_dD / mcd_Arcs

            ' Per argument: the highest multiple tabulated (4, 3, 4, 6) and a factor scaling the
            ' first multiple, which the products below carry into the higher ones (factor squared
            ' for multiple 2, and so on).
            For j = 0 To 3
                Select Case j
                    Case 0
                        ld_x = md_l
                        i = 4
                        ld_Factor = 1.000002208
                    Case 1
                        ld_x = md_ls
                        i = 3
                        ld_Factor = 0.997504612 - 0.002495388 * T
                    Case 2
                        ld_x = md_F
                        i = 4
                        ld_Factor = 1.000002708 + 139.978 * md_Dgam
                    Case 3
                        ld_x = md_D
                        i = 6
                        ld_Factor = 1.0
                End Select
                ' Seeds as in Pert: multiple 0 is 1 + 0i and multiple -1 is the conjugate of
                ' multiple 1.
                md_Cos(mci_o, j) = 1.0
                md_Cos(mci_o + 1, j) = Cos(ld_x) * ld_Factor
                md_Cos(mci_o - 1, j) = md_Cos(mci_o - 1, j) + md_Cos(mci_o + 1, j)
                md_Sin(mci_o, j) = 0.0
                md_Sin(mci_o + 1, j) = Sin(ld_x) * ld_Factor
                md_Sin(mci_o - 1, j) = md_Sin(mci_o - 1, j) - md_Sin(mci_o + 1, j)
                ' Builds multiple it from it-1 and 1, then mirrors it into -it as its conjugate.
                For it As Integer = 2 To i
                    AddThe(md_Cos(mci_o + it - 1, j), md_Sin(mci_o + it - 1, j), md_Cos(mci_o + 1, j), md_Sin(mci_o + 1, j), md_Cos(mci_o + it, j), md_Sin(mci_o + it, j))
                    md_Cos(mci_o - it, j) = md_Cos(mci_o - it, j) + md_Cos(mci_o + it, j)
                    md_Sin(mci_o - it, j) = md_Sin(mci_o - it, j) - md_Sin(mci_o + it, j)
                Next
            Next

        End Sub
        ''' <summary>
        ''' Returns x + i*y as the product over the four arguments of the tabulated multiples, i.e.
        ''' the factor-scaled cos and sin of p*l + q*ls + r*F + s*D. Zero multipliers are skipped;
        ''' the table covers p up to 4, q up to 3, r up to 4 and s up to 6 in size.
        ''' </summary>
        Public Sub Term(ByVal p As Integer, ByVal q As Integer, ByVal r As Integer, ByVal s As Integer, ByRef x As Double, ByRef y As Double)
            Dim ai(4) As Integer
            Dim j As Integer

            ai(0) = p
            ai(1) = q
            ai(2) = r
            ai(3) = s
            x = 1.0
            y = 0.0
            For j = 0 To 3
                If Not (ai(j) = 0) Then
                    ' x and y are both input and output; AddThe takes its inputs ByVal, so they
                    ' are copied before being overwritten.
                    AddThe(x, y, md_Cos(mci_o + ai(j), j), md_Sin(mci_o + ai(j), j), x, y)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Longitude (coeffl) and the S argument (coeffS) take the sine part; the latitude factor
        ''' (coeffg) and md_sinPI (coeffP) take the cosine part. E.g. AddSol(22639.5, ..., 1, 0, 0,
        ''' 0) adds 22639.5 * 1.000002208 * sin l arcseconds to md_Dlam.
        ''' </summary>
        Public Sub AddSol(ByVal coeffl As Double, ByVal coeffS As Double, ByVal coeffg As Double, ByVal coeffP As Double, _
                          ByVal p As Integer, ByVal q As Integer, ByVal r As Integer, ByVal s As Integer)
            Dim lx As Double
            Dim ly As Double

            Term(p, q, r, s, lx, ly)
            md_Dlam = md_Dlam + (coeffl * ly)
            md_DS = md_DS + (coeffS * ly)
            md_gam1C = md_gam1C + (coeffg * lx)
            md_sinPI = md_sinPI + (coeffP * lx)
            Exit Sub

        End Sub
        ''' <summary>
        ''' Adds a sine term in arcseconds to md_N, which beta adds to the latitude.
        ''' </summary>
        Public Sub AddN(ByVal coeffN As Double, ByVal p As Integer, ByVal q As Integer, ByVal r As Integer, ByVal s As Integer)
            Dim lx As Double
            Dim ly As Double

            Term(p, q, r, s, lx, ly)
            md_N = md_N + (coeffN * ly)
            Exit Sub

        End Sub
        ''' <summary>
        ''' Small planetary terms with arguments in revolutions through Sine and amplitudes in
        ''' arcseconds, added to the longitude only.
        ''' </summary>
        Public Sub Planetary(ByVal T As Double)
            md_Dlam = md_Dlam + _
            0.82 * Sine(0.7736 - 62.5512 * T) + 0.31 * Sine(0.0466 - 125.1025 * T) + _
            0.35 * Sine(0.5785 - 25.1042 * T) + 0.66 * Sine(0.4591 + 1335.8075 * T) + _
            0.64 * Sine(0.313 - 91.568 * T) + 1.14 * Sine(0.148 + 1331.2898 * T) + _
            0.21 * Sine(0.5918 + 1056.5859 * T) + 0.44 * Sine(0.5784 + 1322.8595 * T) + _
            0.24 * Sine(0.2275 - 5.7374 * T) + _
            0.28 * Sine(0.2965 + 2.6929 * T) + 0.33 * Sine(0.3132 + 6.3368 * T)
        End Sub
        ''' <summary>
        ''' Mean longitude plus the summed correction, wrapped to [0, 2*PI).
        ''' </summary>
        Public Function lambda() As Double
            Return Modulo(md_L0 + md_Dlam / mcd_Arcs, mcd_PI2)
        End Function
        Public Function beta() As Double
            Dim ld_gam As Double
            Dim ld_S As Double
            Dim ld_B As Double
            ld_S = md_F + (md_DS / mcd_Arcs)
            ld_gam = 1.000002708 + 139.978 * md_Dgam
            ' The main term scales sin S by the latitude factor; the 3S term and N follow, and the
            ' arcsecond total is turned into radians.
            ld_B = ((ld_gam * (18519.699999999997 + md_gam1C) * Sin(ld_S)) - 6.24 * Sin(3 * ld_S) + md_N) / mcd_Arcs

            Return ld_B
        End Function
        ''' <summary>
        ''' A constant over the total md_sinPI, so every AddSol call changes the distance; read it
        ''' only after all terms are in.
        ''' </summary>
        Public Function dist() As Double
            Dim ld_Lunar_Disp As Double

            ld_Lunar_Disp = 1.3155851925224364E+09
            Return ld_Lunar_Disp / (md_sinPI * 0.999953253)
        End Function
    End Class
    ''' <summary>
    ''' Approximates a vector function of T by Chebyshev series on one interval at a time, refitting
    ''' automatically when asked for a T outside the current interval.
    ''' </summary>
    Private Class Cheb3D
        Delegate Function Cheb3DFunction(ByVal T As Double) As Vec3D
        Private mf_C3DFunction As Cheb3DFunction
        Private mi_Degree As Integer
        Private mb_Valid As Boolean
        Private md_Interval As Double
        Private md_ta As Double
        Private md_tb As Double
        Private d_Cx() As Double
        Private d_Cy() As Double
        Private d_Cz() As Double

        ''' <summary>
        ''' Coefficient arrays hold Degree + 1 entries, indices 0 to Degree.
        ''' </summary>
        Public Sub New(ByVal C3DFunction As Cheb3DFunction, ByVal Degree As Integer, ByVal Interval As Double)
            mf_C3DFunction = C3DFunction
            mi_Degree = Degree
            md_Interval = Interval
            ReDim d_Cx(Degree)
            ReDim d_Cy(Degree)
            ReDim d_Cz(Degree)
        End Sub
        ''' <summary>
        ''' Samples the function at the Degree + 1 Chebyshev nodes mapped into [d_ta, d_tb] and
        ''' forms c_i = 2/(n+1) * sum over j of f(t_j) * T_i(x_j), with n = Degree.
        ''' </summary>
        Public Sub Fit(ByVal d_ta As Double, ByVal d_tb As Double)
            Dim d_fac As Double
            Dim d_T As Double
            Dim d_cheb As Double
            Dim v_P As Vec3D

            Dim d_d(mi_Degree) As Double
            Dim i As Integer
            Dim j As Integer

            For i = 0 To mi_Degree
                d_Cx(i) = 0.0
                d_Cy(i) = 0.0
                d_Cz(i) = 0.0
            Next

            For j = 0 To mi_Degree
                ' Node x_j = cos((2j+1)*PI/(2n+2)); for n = 10 the first is cos(PI/22), about
                ' 0.9898, which maps near d_tb.
                d_cheb = Cos((2 * j + 1) * PI / (2 * mi_Degree + 2))
                d_T = (d_tb - d_ta) / 2.0 * d_cheb + (d_tb + d_ta) / 2.0
                v_P = mf_C3DFunction(d_T)
                ' d_d(i) is T_i(x_j), built by the recurrence T_i = 2x*T_(i-1) - T_(i-2), which is
                ' why i must run upward.
                For i = 0 To mi_Degree
                    Select Case i
                        Case 0
                            d_d(i) = 1.0
                        Case 1
                            d_d(i) = d_cheb
                        Case Else
                            d_d(i) = 2.0 * d_cheb * d_d(i - 1) - d_d(i - 2)
                    End Select
                    d_Cx(i) = d_Cx(i) + v_P.VecValue(0) * d_d(i)
                    d_Cy(i) = d_Cy(i) + v_P.VecValue(1) * d_d(i)
                    d_Cz(i) = d_Cz(i) + v_P.VecValue(2) * d_d(i)
                Next
            Next
            ' Every coefficient, c_0 included, gets 2/(n+1); Value adds only half of c_0 to make
            ' up for it.
            d_fac = 2.0 / (mi_Degree + 1)
            For i = 0 To mi_Degree
                d_Cx(i) = d_Cx(i) * d_fac
                d_Cy(i) = d_Cy(i) * d_fac
                d_Cz(i) = d_Cz(i) * d_fac
            Next
            ' The span is stored only after the coefficients are complete; Value refits whenever T
            ' lies outside it.
            md_ta = d_ta
            md_tb = d_tb
            mb_Valid = True
        End Sub
        ''' <summary>
        ''' Evaluates the series at T with Clenshaw's recurrence, fitting first if needed.
        ''' </summary>
        Public Overloads Function Value(ByVal T As Double) As Vec3D
            Dim d_Tau As Double
            Dim v_P0 As New Vec3D
            Dim v_P1 As New Vec3D
            Dim v_P2 As Vec3D

            Dim i As Integer

            ' The refit window is the whole interval containing T plus 1% on each side. E.g. T =
            ' 0.01 centuries is 365.25 days, so X = 365 and the fit covers days 364.99 to 366.01
            ' after the epoch, expressed in centuries.
            If Not mb_Valid Or (T < md_ta) Or (md_tb < T) Then
                Dim X As Double = Floor(T / md_Interval)
                Fit((X - 0.01) * md_Interval, (X + 1 + 0.01) * md_Interval)
            End If
            ' Maps T to tau in [-1, 1]: d_ta gives -1 and d_tb gives +1.
            d_Tau = (2.0 * T - md_ta - md_tb) / (md_tb - md_ta)
            ' Clenshaw: b_i = 2*tau*b_(i+1) - b_(i+2) + c_i from the top down; v_P0 holds b_(i+1)
            ' and v_P1 holds b_(i+2) on entry to each pass.
            For i = mi_Degree To 1 Step -1
                v_P2 = Vec3D.Assign(v_P0)
                v_P0 = Vec3D.Assign(Vec3D.Add(Vec3D.Subtract(Vec3D.Multiply(2.0 * d_Tau, v_P0), v_P1), New Vec3D(d_Cx(i), d_Cy(i), d_Cz(i))))
                v_P1 = Vec3D.Assign(v_P2)
            Next
            ' f(tau) = tau*b_1 - b_2 + c_0/2.
            Return Vec3D.Add(Vec3D.Subtract(Vec3D.Multiply(d_Tau, v_P0), v_P1), Vec3D.Multiply(0.5, New Vec3D(d_Cx(0), d_Cy(0), d_Cz(0))))
        End Function
    End Class

    ''' <summary>
    ''' Signature of the function whose root Pegasus seeks, taking Julian centuries.
    ''' </summary>
    Delegate Function dPhasesFunc(ByVal T As Double) As Double

    ''' <summary>
    ''' Runs the licence check when the component is created; on failure the user sees a stop
    ''' message and the application is told to exit.
    ''' </summary>
    Public Sub New()
        Dim lb_LicApproved As Boolean
        Dim a As System.Reflection.Assembly
        Dim G As GuidAttribute
        Dim i As Integer
        Dim lo_Attributes() As Object
        Dim aname As AssemblyName
        Dim aguid As String
        Dim ex As Exception

        Me.ApplicationNumber = 12
        Me.CheckDate = RegNum.StartDate

        ' Starts as approved; each failed test below, or any exception, sets it False, and no
        ' later test can turn a failure back into approval.
        lb_LicApproved = True

        'Validate licence
        Try
            ' LicenseManager.Validate throws a LicenseException when the provider refuses a
            ' licence; the Catch below turns that into a failure.
            me_Licence = LicenseManager.Validate(GetType(AstroTBox), Me)
            'By using Assembly info we are able to see if this component was compiled in the
            'context of the current Project.  If not, assume component
            'has been copied and illicitly used.
            a = Reflection.Assembly.GetEntryAssembly
            aname = a.GetName
            lo_Attributes = a.GetCustomAttributes(False)

            ' Only the first GuidAttribute found counts. Its value must match a fixed GUID for one
            ' expected entry assembly name, and any other name fails; with no GuidAttribute this
            ' test is skipped.
            For i = 0 To lo_Attributes.Length - 1
                If TypeOf lo_Attributes(i) Is GuidAttribute Then
                    G = CType(lo_Attributes(i), GuidAttribute)
                    aguid = aname.Name
                    Select Case aguid
                        Case "PhotoCat"
                            lb_LicApproved = G.Value = "0FA3743E-BCC6-425A-A549-371E7D85F6AF"
                        Case Else
                            lb_LicApproved = False
                    End Select
                    Exit For
                End If
            Next
            ' Added on 29/11/2010 as sometimes Entry Assembly name doesn't match
            If Not a.FullName.StartsWith("PhotoCat") Then
                ' Separate from the GUID test: an entry assembly whose full name lacks the
                ' expected prefix fails on its own.
                lb_LicApproved = False
            End If

        Catch ex
            lb_LicApproved = False
        End Try
        ' The message box is modal, so the user dismisses it before Application.Exit asks the
        ' running message loops to close.
        If Not lb_LicApproved Then
            Dim ls_LicenceBreach As String

            ls_LicenceBreach = "AstroTBox is improperly licenced." & vbCr & vbCr & "The application has been aborted!"

            MessageBox.Show(ls_LicenceBreach, "AstroTBox Licencing", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Formats degrees for Positions. For every format but Dd, the magnitude is rounded and split
    ''' by DMS, and the sign is prefixed at the end.
    ''' </summary>
    Private Function AngleString(ByVal d_Angle As Double, ByVal Format As AngleFormat) As String
        Dim i_Degrees As Integer
        Dim i_Minutes As Integer
        Dim d_Seconds As Double
        Dim d_PiEqDeg As Double
        Dim d_Residual As Double
        Dim i_Decimals As Integer = 2
        Dim s_AngStr As String

        Select Case Format
            Case AngleFormat.Dd
                ' Returned at once, with its own sign and all the digits of Double.ToString.
                Return d_Angle.ToString()
            Case AngleFormat.DMM
                ' Rounds to the nearest minute and adds 0.00001 degree so the floors in DMS do not
                ' fall just short. E.g. 12.9999: 60*12.9999 + 0.5 = 780.494, floor 780, /60 = 13,
                ' giving "13 0".
                d_PiEqDeg = Floor(60.0 * Abs(d_Angle) + 0.5) / 60.0 + 0.00001
                Call DMS(d_PiEqDeg, i_Degrees, i_Minutes, d_Residual)
                s_AngStr = i_Degrees & " " & i_Minutes
            Case AngleFormat.DMMm
                ' d_Residual first serves as the scale, 6000 per degree (hundredths of a minute).
                ' DMS then overwrites it with the seconds, and minutes + seconds/60 are printed
                ' with 2 decimals.
                d_Residual = 60.0 * System.Math.Pow(10.0, i_Decimals)
                d_PiEqDeg = Floor(d_Residual * Abs(d_Angle) + 0.5) / d_Residual + 0.1 / d_Residual
                Call DMS(d_PiEqDeg, i_Degrees, i_Minutes, d_Residual)
                s_AngStr = i_Degrees & " " & (i_Minutes + d_Residual / 60).ToString("F" & i_Decimals)
            Case AngleFormat.DMMSS
                d_PiEqDeg = Floor(3600.0 * Abs(d_Angle) + 0.5) / 3600.0 + 0.00001
                Call DMS(d_PiEqDeg, i_Degrees, i_Minutes, d_Residual)
                ' Seconds are floored after rounding to the nearest second, so the 0.00001 degree
                ' of padding never shows.
                d_Seconds = Floor(d_Residual)
                s_AngStr = i_Degrees & " " & i_Minutes & " " & d_Seconds
            Case AngleFormat.DMMSSs
                ' Scale 360000 per degree, i.e. hundredths of a second; "F" prints the seconds
                ' with the culture's default number of decimals.
                d_Residual = 3600 * System.Math.Pow(10.0, i_Decimals)
                d_PiEqDeg = Floor(d_Residual * Abs(d_Angle) + 0.5) / d_Residual + 0.1 / d_Residual
                Call DMS(d_PiEqDeg, i_Degrees, i_Minutes, d_Residual)
                s_AngStr = i_Degrees & " " & i_Minutes & " " & d_Residual.ToString("F")
        End Select

        ' DMS saw only the magnitude, so the sign is added once here; a negative value that rounds
        ' to zero still gets "-".
        If d_Angle < 0.0 Then s_AngStr = "-" & s_AngStr

        Return s_AngStr

    End Function
    ''' <summary>
    ''' Converts a Julian Day, including its fraction, to calendar date and time fields: the Julian
    ''' calendar up to integer day 2299160, the Gregorian after it.
    ''' </summary>
    Private Function CalendarDate(ByVal JulianDate As Double) As aDateTime
        Dim A As Integer
        Dim B As Double
        Dim C As Double
        Dim d As Double
        Dim E As Double
        Dim I As Integer
        Dim F As Double
        Dim X As Integer
        Dim sDateTime As aDateTime

        ' Julian Days begin at noon, so +0.5 moves the day boundary to midnight. E.g. JD 2451545.0
        ' gives I = 2451545 and F = 0.5.
        I = Floor(JulianDate + 0.5)
        F = (JulianDate + 0.5) - I
        X = 0

        If I > mcl_CalendarChange_J Then
            ' Century correction: for I = 2451545, A = floor(584328.75 / 36524.25) = 15 and X =
            ' 2451545 + 1 + 15 - 3 = 2451558.
            A = Floor((I - mcd_400YearsAbout_J) / mcd_100Years_J_a)
            X = I + 1 + A - Floor(A / 4)
        Else
            X = I
        End If

        ' Continuing the example: B = 2453082, C = floor(2452959.9 / 365.25) = 6715, d = 2452653
        ' and E = floor(429 / 30.6001) = 14.
        B = X + 1524
        C = Floor((B - 122.1) / mcd_DaysPerYear_J)
        d = Floor(mcd_DaysPerYear_J * C)
        E = Floor((B - d) / mcd_DaysPerMonth_J)

        sDateTime = New aDateTime()

        ' Months are counted from March, so an E of 14 or 15 maps to January or February; E = 14
        ' gives month 1.
        If E < 13.5 Then
            sDateTime.Month = E - 1
        Else
            sDateTime.Month = E - 13
        End If

        ' January and February belong to the next year of the March-based count: month 1 with C =
        ' 6715 gives year 2000.
        If sDateTime.Month > 2.5 Then
            sDateTime.Year = C - 4716
        Else
            sDateTime.Year = C - 4715
        End If

        ' The output has no year 0: astronomical year 0 becomes -1 and -1 becomes -2, matching JD,
        ' which adds 1 to negative years.
        If sDateTime.Year < 0 Then
            sDateTime.Year -= 1
        End If

        ' F becomes the day of the month plus its fraction: 429 + 0.5 - 428 = 1.5, i.e. day 1 at
        ' 12:00. Month and Year are set above, before Day, because the Day setter checks them.
        F = B - d + F - Floor(mcd_DaysPerMonth_J * E)

        sDateTime.Day = Floor(F)

        ' The fraction left over after the day is split into hours, minutes and seconds in turn.
        d = F - sDateTime.Day
        sDateTime.Hour = Floor(d * 24)
        d = d * 24 - sDateTime.Hour
        sDateTime.Minute = Floor(d * 60)
        sDateTime.Seconds = (d * 60 - sDateTime.Minute) * 60

        CalendarDate = sDateTime
        sDateTime = Nothing

    End Function
    ''' <summary>
    ''' The sign is negative if any part is negative, and the magnitudes are added, so (0, -30, 0)
    ''' gives -0.5 and (-1, 30, 0) gives -1.5.
    ''' </summary>
    Private Function Ddd(ByVal Degrees As Integer, ByVal Minutes As Integer, ByVal Seconds As Double) As Double
        Dim d_Sign As Double
        If (Degrees < 0) Or (Minutes < 0) Or (Seconds < 0) Then
            d_Sign = -1.0
        Else
            d_Sign = 1.0
        End If
        Return d_Sign * (Math.Abs(Degrees) + Math.Abs(Minutes) / 60.0 + Math.Abs(Seconds) / 3600.0)
    End Function
    ''' <summary>
    ''' Splits a decimal value through ByRef into whole units, whole sixtieths and the remaining
    ''' 3600ths; the function itself returns nothing. For a negative value only the first non-zero
    ''' part carries the sign, e.g. -0.5 gives 0, -30, 0.
    ''' </summary>
    Private Function DMS(ByVal Dd As Double, ByRef D As Integer, ByRef M As Integer, ByRef S As Double)
        Dim d_Hold As Double

        d_Hold = Abs(Dd)

        D = Floor(d_Hold)

        d_Hold = (d_Hold - D) * 60

        M = Floor(d_Hold)

        S = (d_Hold - M) * 60

        If Dd < 0 Then
            If Not D = 0 Then
                D = D * -1
            ElseIf Not M = 0 Then
                M = M * -1
            Else
                S = S * -1
            End If
        End If
    End Function
    ''' <summary>
    ''' Delta T in seconds for T in Julian centuries from the epoch, computed by a cubic for each
    ''' quarter-century segment. Outside -1.75 to 0.05 it returns 0 with Valid False.
    ''' </summary>
    Private Sub ETminUT(ByVal T As Double, ByRef DTSec As Double, ByRef Valid As Boolean)
        'Delta T (ET - UT) calculator
        Dim TrunkT As Integer
        Dim fract As Double

        ' fract is the offset into the segment, from 0 to 0.25. E.g. T = -0.2: TrunkT =
        ' floor(-0.8) = -1 and fract = 0.05, so DTSec = 45.3 + 0.05*(130.5 + 0.05*(-570.5 +
        ' 0.05*1516.7)) = 50.59 s.
        TrunkT = Floor(T / 0.25)
        fract = T - (TrunkT * 0.25)

        If (T < -1.75) Or (T > 0.05) Then
            Valid = False
            DTSec = 0.0
        Else
            Valid = True
            Select Case TrunkT
                Case -7 '-1.75 <= T < -1.5
                    DTSec = 10.4 + fract * (-80.8 + fract * (413.9 + fract * (-572.3)))
                Case -6 ' -1.5 <= T < -1.25 
                    DTSec = 6.6 + fract * (46.3 + fract * (-358.4 + fract * 18.8))
                Case -5 ' -1.25 <= T < -1.0
                    DTSec = -3.9 + fract * (-10.8 + fract * (-166.2 + fract * 867.4))
                Case -4 ' -1.0 <= T < -0.75
                    DTSec = -2.6 + fract * (114.1 + fract * (327.5 + fract * (-1467.4)))
                Case -3 ' -0.75 <= T < -0.5 
                    DTSec = 24.2 + fract * (-6.3 + fract * (-8.2 + fract * 483.4))
                Case -2 ' -0.5 <= T < -0.25
                    DTSec = 29.3 + fract * (32.5 + fract * (-3.8 + fract * 550.7))
                Case -1 ' -0.25 <= T < 0.0 
                    DTSec = 45.3 + fract * (130.5 + fract * (-570.5 + fract * 1516.7))
                Case 0 ' 0.0 <= T < 0.05
                    ' The short final segment reuses the previous cubic, extended past its end by
                    ' shifting fract by 0.25.
                    fract = fract + 0.25
                    DTSec = 45.3 + fract * (130.5 + fract * (-570.5 + fract * 1516.7))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Greenwich mean sidereal time for an MJD in UT, returned as an angle in radians in [0, 2*PI),
    ''' the form the hour-angle sums add to the east longitude.
    ''' </summary>
    Private Function GMST(ByVal MJD As Double) As Double
        Dim MJD_Int As Double
        Dim GMST_Secs As Double
        Dim Tfract As Double
        Dim t As Double
        Dim cd_Hold As Double

        MJD_Int = Math.Floor(MJD)

        ' Seconds elapsed since 0h UT of that day.
        GMST_Secs = mcd_SecsPerDay * (MJD - MJD_Int)

        ' t counts whole days only, for the linear term, while Tfract keeps the fraction for the
        ' small T^2 and T^3 terms; the seconds elapsed in the day enter through the 1.0027379093
        ' sidereal rate.
        t = (MJD_Int - mcd_MJD_J2000) / mcd_100Years_J_b
        Tfract = (MJD - mcd_MJD_J2000) / mcd_100Years_J_b
        cd_Hold = 24110.54841 + (8640184.812866 * t) + (1.0027379093 * GMST_Secs) + (0.093104 - 0.0000062 * Tfract) * Tfract * Tfract
        ' Sidereal seconds wrapped to one day, then scaled to radians.
        Return 7.27220521664304E-05 * Modulo(cd_Hold, mcd_SecsPerDay)
    End Function
    Private Function RadToDeg(ByVal Radians As Double) As Double
        Return Radians * 180.0 / PI
    End Function
    ''' <summary>
    ''' Formats decimal hours as "HH:MM" after rounding to the nearest minute. E.g. 6.9999 h:
    ''' 60*6.9999 + 0.5 = 420.494, floor 420, /60 = 7, giving "07:00".
    ''' </summary>
    Private Function TimeString(ByVal d_Time As Double, ByVal Format As TimeFormat)
        Dim i_Hours As Integer
        Dim i_Minutes As Integer
        Dim d_Seconds As Double
        Dim d_PiEqHrs As Double
        Dim s_TimeStr As String

        Select Case Format
            Case TimeFormat.HHMM
                d_PiEqHrs = Floor(60.0 * d_Time + 0.5) / 60.0 + 0.00001 'Round to 1 minute
                Call DMS(d_PiEqHrs, i_Hours, i_Minutes, d_Seconds)
                ' mci_Degree is 10, so single-digit hours and minutes get a leading zero.
                If i_Hours < mci_Degree Then
                    s_TimeStr = "0" & i_Hours
                Else
                    s_TimeStr = i_Hours
                End If
                If i_Minutes < mci_Degree Then
                    s_TimeStr = s_TimeStr & ":0" & i_Minutes
                Else
                    s_TimeStr = s_TimeStr & ":" & i_Minutes
                End If
        End Select
        Return s_TimeStr

    End Function
    ''' <summary>
    ''' Formats an MJD through CalendarDate and a Date; HM and DMYHM first round to the nearest
    ''' minute.
    ''' </summary>
    Private Function DateString(ByVal d_MJD As Double, ByVal Format As DateFormat) As String
        Dim d_RoundJD As Double
        Dim CurrDate As aDateTime
        Dim UsedDate As Date
        Dim s_DateStr As String = ""
        Const ci_Precision As Double = 0.00001

        Select Case Format
            Case DateFormat.DMY
                ' JD = MJD + 2400000.5; there is no rounding here because the time part is not
                ' shown.
                CurrDate = CalendarDate(d_MJD + mcd_MJDModifier)
                s_DateStr = CurrDate.DateTimeMerged.ToString("dd MMM yyyy")

            Case DateFormat.HM
                'This is designed to return a time based on a MJD with a time element only
                d_RoundJD = Floor(1440.0 * d_MJD + 0.5) / 1440.0 + ci_Precision '1 min, i.e. 1/1440 of whole day
                ' The 0.00001 day (under a second) added after rounding keeps the floors in
                ' CalendarDate from dropping to the minute before. E.g. 51544.7499 rounds to
                ' 51544.75 and shows as 18:00.
                CurrDate = CalendarDate(d_RoundJD + mcd_MJDModifier)
                UsedDate = CurrDate.DateTimeMerged
                s_DateStr = UsedDate.ToString("HH:mm")

            Case DateFormat.DMYHM
                d_RoundJD = Floor(1440.0 * d_MJD + 0.5) / 1440.0 + ci_Precision '1 min, i.e. 1/1440 of whole day
                CurrDate = CalendarDate(d_RoundJD + mcd_MJDModifier)
                UsedDate = CurrDate.DateTimeMerged
                s_DateStr = UsedDate.ToString("dd MMM yyyy HH:mm")

        End Select
        Return s_DateStr
    End Function
    ''' <summary>
    ''' Finds rise and set within the 24 hours after MJD0h by sampling the altitude every hour and
    ''' fitting a parabola to each window of three samples. LT_Rise and LT_Set are hours after MJD0h
    ''' and are written only when found; rises, sets and above report what happened.
    ''' </summary>
    Private Sub p_FindEvents(ByVal AstralObject As AstralObjects, ByVal MJD0h As Double, ByVal LongitudeR As Double, ByVal LatitudeR As Double, _
                         ByRef LT_Rise As Double, ByRef LT_Set As Double, _
                         ByRef rises As Boolean, ByRef sets As Boolean, ByRef above As Boolean)
        Dim cos_Phi As Double
        Dim d_t As Double
        Dim d_y_minus As Double
        Dim d_y_Zero As Double
        Dim sin_Phi As Double
        Dim d_xe As Double
        Dim d_ye As Double
        Dim d_Root1 As Double
        Dim d_Root2 As Double
        Dim n_roots As Integer

        ' The cosine and sine of the latitude are reused for every sample.
        cos_Phi = Math.Cos(LatitudeR)
        sin_Phi = Math.Sin(LatitudeR)
        d_t = 1.0
        ' Each sample is sin(altitude) minus the sine of the event altitude, so a zero crossing is
        ' a rise or a set, and the sign says above or below.
        d_y_minus = p_SinOfAltitude(AstralObject, MJD0h, d_t - 1.0, LongitudeR, _
         cos_Phi, sin_Phi) - md_sinH0(AstralObject)
        ' above reports only whether the object is over the event altitude at MJD0h itself.
        above = (d_y_minus > 0.0)
        rises = False
        sets = False
        ' Windows are centred on hours 1, 3, ..., 23, each covering d_t - 1 to d_t + 1, so
        ' consecutive windows share an end sample.
        Do
            d_y_Zero = p_SinOfAltitude(AstralObject, MJD0h, d_t, LongitudeR, _
             cos_Phi, sin_Phi) - md_sinH0(AstralObject)
            Dim d_y_plus As Double = p_SinOfAltitude(AstralObject, MJD0h, d_t + 1.0, LongitudeR, _
             cos_Phi, sin_Phi) - md_sinH0(AstralObject)
            p_Quad(d_y_minus, d_y_Zero, d_y_plus, d_xe, d_ye, _
             d_Root1, d_Root2, n_roots)
            ' One crossing in the window: starting below (negative) means a rise, starting above
            ' means a set. The event time is the window centre plus the root, in hours.
            If n_roots = 1 Then
                If d_y_minus < 0.0 Then
                    LT_Rise = d_t + d_Root1
                    rises = True
                Else
                    LT_Set = d_t + d_Root1
                    sets = True
                End If
            End If
            ' Two crossings: if the parabola's extreme value is negative it dips below between
            ' them, so the later root is the rise; otherwise the earlier root is the rise and the
            ' later one the set.
            If n_roots = 2 Then
                If d_ye < 0.0 Then
                    LT_Rise = d_t + d_Root2
                    LT_Set = d_t + d_Root1
                Else
                    LT_Rise = d_t + d_Root1
                    LT_Set = d_t + d_Root2
                End If
                rises = True
                sets = True
            End If
            ' The right sample becomes the next window's left one, saving one position evaluation
            ' per window.
            d_y_minus = d_y_plus
            ' The search ends after the window centred on hour 23, or as soon as both a rise and a
            ' set have been found.
            d_t += 2.0
        Loop Until d_t >= 25.0 Or (rises And sets)
    End Sub
    ''' <summary>
    ''' Handles the four LunaPhase values; the abbreviations are two letters.
    ''' </summary>
    Private Function LunaPhaseString(ByVal Phase As LunaPhase, Optional ByVal Abbreviated As Boolean = False) As String

        Dim ls_Phase As String

        Select Case Phase
            Case LunaPhase.FirstQuarter
                If Abbreviated Then
                    ls_Phase = "FQ"
                Else
                    ls_Phase = "First Quarter"
                End If
            Case LunaPhase.FullMoon
                If Abbreviated Then
                    ls_Phase = "FM"
                Else
                    ls_Phase = "Full Moon"
                End If
            Case LunaPhase.LastQuarter
                If Abbreviated Then
                    ls_Phase = "LQ"
                Else
                    ls_Phase = "Last Quarter"
                End If
            Case LunaPhase.NewMoon
                If Abbreviated Then
                    ls_Phase = "NM"
                Else
                    ls_Phase = "New Moon"
                End If
        End Select

        Return ls_Phase

    End Function
    ''' <summary>
    ''' Pegasus method: a regula falsi that keeps a bracket [d_x0, d_x1] around a sign change and
    ''' shrinks it to Accuracy, with Root the end with the smaller |f|. If the bounds do not bracket
    ''' a sign change, Root is LowerBound and Success is False.
    ''' </summary>
    Private Sub Pegasus(ByVal f_PhaseFunc As dPhasesFunc, ByVal LowerBound As Double, ByVal UpperBound As Double, _
                        ByVal Accuracy As Double, ByRef Root As Double, ByRef Success As Boolean)
        Dim d_x0 As Double
        Dim d_f0 As Double
        Dim d_x1 As Double
        Dim d_f1 As Double
        Dim d_x2 As Double
        Dim d_f2 As Double
        Dim i As Integer

        d_x0 = LowerBound
        d_f0 = f_PhaseFunc(d_x0)

        d_x1 = UpperBound
        d_f1 = f_PhaseFunc(d_x1)
        d_x2 = 0.0
        d_f2 = 0.0
        i = 0
        Success = False
        Root = d_x0

        ' A product of exactly 0 also skips the search, so a root sitting on either bound returns
        ' Root = LowerBound with Success False.
        If d_f0 * d_f1 < 0 Then

            Do
                ' Secant step through the two bracket ends.
                d_x2 = d_x1 - (d_f1 / ((d_f1 - d_f0) / (d_x1 - d_x0)))
                d_f2 = f_PhaseFunc(d_x2)

                ' Sign change between the two newest points: the bracket becomes [d_x1, d_x2], a
                ' plain regula falsi move.
                If d_f2 * d_f1 <= 0 Then
                    d_x0 = d_x1
                    d_f0 = d_f1
                    d_x1 = d_x2
                    d_f1 = d_f2
                Else
                    ' No sign change: the stale end d_x0 stays and its value is scaled by f1/(f1 +
                    ' f2), which pulls the next secant toward it so that end does not stick.
                    d_f0 = (d_f0 * d_f1) / (d_f1 + d_f2)
                    d_x1 = d_x2
                    d_f1 = d_f2
                End If
                If Abs(d_f0) < Abs(d_f1) Then Root = d_x0 Else Root = d_x1
                ' Success needs the bracket to be no wider than Accuracy; after 30 passes the loop
                ' stops with the best end so far.
                Success = (Abs(d_x1 - d_x0) <= Accuracy)
                i += 1

            Loop Until (Success Or i >= 30)
        End If
    End Sub
    ''' <summary>
    ''' Equatorial position (of date) of the object at a UT MJD; the fits run in ephemeris time,
    ''' UT + Delta T.
    ''' </summary>
    Private Function p_EquPos(ByVal AstralObject As AstralObjects, ByVal d_MJD As Double) As Vec3D
        ' Julian centuries from the epoch, still in UT; e.g. MJD 51544.5 + 36525 gives T = 1.
        Dim d_T As Double = (d_MJD - mcd_MJD_J2000) / mcd_100Years_J_b
        Dim d_DeltaT As Double
        Dim b_Valid As Boolean

        Call ETminUT(d_T, d_DeltaT, b_Valid)
        ' Delta T seconds become centuries through / 86400 / 36525; e.g. 64 s adds about 2.03E-08.
        d_T += d_DeltaT / mcd_SecsPerDay / mcd_100Years_J_b
        If AstralObject = AstralObjects.Moon Then
            Return me_ChebMoonEqu.Value(d_T)
        Else
            Return me_ChebSunEqu.Value(d_T)
        End If
    End Function
    ''' <summary>
    ''' Sine of the object's altitude Hour hours after MJD0h (UT), from its hour angle (GMST plus
    ''' the east longitude less the right ascension) and declination.
    ''' </summary>
    Private Function p_SinOfAltitude(ByVal AstralObject As AstralObjects, ByVal MJD0h As Double, ByVal Hour As Double, _
                                     ByVal LongitudeR As Double, ByVal Cos_Phi As Double, ByVal Sin_Phi As Double) As Double
        ' Hour is counted from MJD0h, so Hour 24 is the next midnight.
        Dim d_MJD As Double = MJD0h + Hour / 24.0
        Dim v_Equ As Vec3D = p_EquPos(AstralObject, d_MJD)
        ' Hour angle in radians: sidereal angle plus east longitude minus right ascension.
        Dim d_Tau As Double = GMST(d_MJD) + LongitudeR - v_Equ(Vec3D.PolarIndex.phi)

        Return Sin_Phi * Sin(v_Equ(Vec3D.PolarIndex.theta)) + Cos_Phi * Cos(v_Equ(Vec3D.PolarIndex.theta)) * Cos(d_Tau)
    End Function
    ''' <summary>
    ''' Returns &lt;AOEData Object=...&gt; with one AOE element for each IntervalMinutes step from
    ''' DateFrom to DateTo inclusive (local times): Date and Time, Alt and Azi as AngleString shows
    ''' them, AltD and AziD in decimal degrees. Azimuth runs from north through east, 180 is due
    ''' south.
    ''' </summary>
    Private Function Positions(ByVal AstralObject As AstralObjects, ByVal DateFrom As Date, ByVal DateTo As Date, ByVal Location As CoOrd_LatLon, ByVal IntervalMinutes As Integer) As XmlDocument
        Dim d_MJD As Double
        Dim d_Tau As Double
        Dim d_Dec As Double
        Dim d_Alt As Double
        Dim d_Azi As Double
        ' Latitude in radians, fixed for the whole run.
        Dim d_Phi As Double = Location.Latitude.DegreesDec_R
        Dim v_Equ As Vec3D
        Dim dt_Date As Date = DateFrom
        Dim X_El As XmlElement
        Dim XDoc As New XmlDocument()

        ' The root element carries the object name from the enum's text, "Moon" or "Sun".
        XDoc.LoadXml("<AOEData />")
        X_El = XDoc.ChildNodes(0)
        X_El.SetAttribute("Object", AstralObject.ToString())

        ' IntervalMinutes must be positive for the date to pass DateTo; DateTo itself is included
        ' when it falls on a step.
        Do While dt_Date <= DateTo
            ' UTDeviation is hours ahead of UT.
            d_MJD = MJD(dt_Date.Year, dt_Date.Month, dt_Date.Day, dt_Date.Hour, dt_Date.Minute, dt_Date.Second) - Location.UTDeviation / 24.0
            v_Equ = p_EquPos(AstralObject, d_MJD)
            ' Declination in radians.
            d_Dec = v_Equ(Vec3D.PolarIndex.theta)
            d_Tau = GMST(d_MJD) + Location.Longitude.DegreesDec_R - v_Equ(Vec3D.PolarIndex.phi)
            ' Altitude from the sine formula, in degrees from -90 to 90.
            d_Alt = RadToDeg(Asin(Sin(d_Phi) * Sin(d_Dec) + Cos(d_Phi) * Cos(d_Dec) * Cos(d_Tau)))
            ' Azimuth is wrapped to [0, 2*PI) before conversion, so AziD runs from 0 to under 360.
            d_Azi = RadToDeg(Modulo(Atan2(-Cos(d_Dec) * Sin(d_Tau), Cos(d_Phi) * Sin(d_Dec) - Sin(d_Phi) * Cos(d_Dec) * Cos(d_Tau)), mcd_PI2))

            X_El = XDoc.CreateElement("AOE")
            X_El.SetAttribute("Date", dt_Date.ToString("dd MMM yyyy"))
            X_El.SetAttribute("Time", dt_Date.ToString("HH:mm"))
            ' DMM gives whole minutes with a leading "-" for negative altitudes, while Dd keeps
            ' all the digits.
            X_El.SetAttribute("Alt", AngleString(d_Alt, AngleFormat.DMM))
            X_El.SetAttribute("Azi", AngleString(d_Azi, AngleFormat.DMM))
            X_El.SetAttribute("AltD", AngleString(d_Alt, AngleFormat.Dd))
            X_El.SetAttribute("AziD", AngleString(d_Azi, AngleFormat.Dd))
            ' Each element is appended to the root as it is built, so the document order follows
            ' time.
            XDoc.ChildNodes(0).AppendChild(X_El)
            X_El = Nothing
            dt_Date = dt_Date.AddMinutes(IntervalMinutes)
        Loop

        Return XDoc
    End Function
    Private Sub p_Quad(ByVal y_minus As Double, ByVal y_0 As Double, _
         ByVal y_plus As Double, ByRef xe As Double, ByRef ye As Double, _
         ByRef root1 As Double, ByRef root2 As Double, ByRef n_root As Integer)
        ' Interpolating in the discrete function Y(X), where Y(-1) = y_minus,
        ' Y(0) = y_0 and Y(+1) = y_plus, this subroutine finds the extreme value
        ' (xe,ye) of the quadratic curve and its zero crossing points, if any.

        ' Output:
        '      n_root  : Number of valid roots (-1 <= x <= +1)
        '      root1   : The first root (if n_root = 1 or n_root = 2)
        '      root2   : The second root (if n_root = 2)
        '      xe      : The x value of extremum
        '      ye      : The value of extremum

        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim d As Double
        Dim dx As Double
        n_root = 0
        ' Fits Y(x) = a*x^2 + b*x + c through the three samples. E.g. y_minus = -1, y_0 = 0.5,
        ' y_plus = 1 gives a = -0.5, b = 1, c = 0.5, so xe = 1, ye = 1, d = 2, dx = 1.414, roots
        ' -0.414 and 2.414, and one root (-0.414) is counted.
        a = 0.5 * (y_plus + y_minus) - y_0
        b = 0.5 * (y_plus - y_minus)
        c = y_0
        xe = -b / (2.0 * a)
        ye = (a * xe + b) * xe + c
        d = b * b - 4.0 * a * c
        ' A negative discriminant means no real crossing: n_root stays 0 and the roots keep their
        ' earlier values.
        If d >= 0.0 Then
            dx = 0.5 * Math.Sqrt(d) / Math.Abs(a)
            root1 = xe - dx
            root2 = xe + dx
            If Math.Abs(root1) <= 1.0 Then n_root += 1
            If Math.Abs(root2) <= 1.0 Then n_root += 1
            ' When only root2 is in range it is moved into root1, so a single root is always in
            ' root1, where p_FindEvents reads it.
            If root1 < -1.0 Then root1 = root2
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Julian Day from a calendar date and time. E.g. 2000 Jan 1 12:00: year 1999, month 13, A = 2
    ''' - 19 + 4 = -13, B = 730134, C = 428, D = 730550.5, JD = 2451545.0.
    ''' </summary>
    Private Function JD(ByVal CYear As Integer, ByVal Month As Integer, ByVal Day As Integer, Optional ByVal Hour As Integer = 0, Optional ByVal Minute As Integer = 0, Optional ByVal Seconds As Double = 0.0) As Double
        'Returns the Julian Day corresponding to the given calendar date and time
        Dim A As Integer
        Dim B As Integer
        Dim C As Integer
        Dim D As Double

        ' The input has no year 0: year -1 becomes astronomical 0, and -2 becomes -1.
        If CYear < 0 Then CYear = CYear + 1
        ' January and February count as months 13 and 14 of the previous year, so each leap day
        ' falls at the end of the counted year.
        If Month <= 2 Then
            Month = Month + 12
            CYear = CYear - 1
        End If
        A = 0
        ' Dates from the calendar switch on get the Gregorian correction A; earlier ones keep A =
        ' 0, the Julian calendar.
        If (10000L * CYear + 100L * Month + Day) >= mcl_CalendarChange Then 'Use Gregorian calendar
            Dim c1 As Integer = Math.Floor(CYear / 100)
            A = CType(2 - c1 + Math.Floor(c1 / 4), Integer)
        End If
        ' Negative years use -floor(|365.25*Y - 0.75|) instead of floor(365.25*Y): Y = -1 gives
        ' -366, and Y = -4 gives -floor(1461.75) = -1461.
        If CYear < 0 Then
            B = CType(-1.0 * Math.Floor(Math.Abs(mcd_DaysPerYear_J * CYear - 0.75)), Integer)
        Else
            B = CType(Floor(mcd_DaysPerYear_J * CYear), Integer)
        End If
        ' Days before the start of the month, counted from March; the month here is at least 3,
        ' e.g. 13 gives floor(30.6001*14) = 428.
        C = CType(Floor((mcd_DaysPerMonth_J * (Month + 1))), Integer)
        ' Ddd turns the time into decimal hours, and /24 makes that a day fraction.
        D = A + B + C + Day + (Ddd(Hour, Minute, Seconds) / 24)
        JD = D + mcd_BCADCrossOver
    End Function
    ''' <summary>
    ''' Same date as JD but counted from MJD 0; e.g. 2000 Jan 1 12:00 gives 51544.5.
    ''' </summary>
    Private Function MJD(ByVal Year As Integer, ByVal Month As Integer, ByVal Day As Integer, Optional ByVal Hour As Integer = 0, Optional ByVal Minute As Integer = 0, Optional ByVal Seconds As Double = 0.0) As Double
        MJD = JD(Year, Month, Day, Hour, Minute, Seconds) - mcd_MJDModifier
    End Function
    ''' <summary>
    ''' The JD at 0h ends in .5, so JD + 1.5 is a whole number whose remainder modulo 7 is the
    ''' weekday. E.g. 2000 Jan 1: 2451544.5 + 1.5 = 2451546, remainder 6, a Saturday.
    ''' </summary>
    Private Function DayOfWeek(ByVal CYear As Integer, ByVal Month As Integer, ByVal Day As Integer) As Integer
        'Returns the day of the week
        'Sunday is 0, Monday is 1...
        Dim JD12 As Double
        Dim F As Double
        JD12 = JD(CYear, Month, Day, 0, 0, 0.0)
        F = (JD12 + 1.5) / 7
        DayOfWeek = Floor((F - Floor(F)) * 7 + 0.5)
    End Function
    ''' <summary>
    ''' The ecliptic position of date is rotated to the mean equator by Ecl2EquMatrix and then
    ''' corrected for nutation by NutMatrix, since Mat3D.Multiply applies its right operand first.
    ''' </summary>
    Private Function MoonEqu(ByVal T As Double) As Vec3D
        'Returns Equatorial Co-Ordinates of the Moon
        Return Vec3D.Multiply(Mat3D.Multiply(NutMatrix(T), Ecl2EquMatrix(T)), MoonPos(T))
    End Function
    ''' <summary>
    ''' Moon's ecliptic position for T in Julian centuries of ephemeris time. ILE_Pert is created
    ''' fresh on each call, and all terms must be added before lambda, beta and dist are read.
    ''' </summary>
    Private Function MoonPos(ByVal T As Double) As Vec3D
        Dim ILE As ILE_Pert

        ILE = New ILE_Pert(T)
        ' Arguments: the longitude, S, latitude-factor and md_sinPI coefficients, then the
        ' multiples of l, ls, F and D.
        ILE.AddSol(13.902, 14.06, -0.001, 0.2607, 0, 0, 0, 4)
        ILE.AddSol(0.403, -4.01, 0.394, 0.0023, 0, 0, 0, 3)
        ILE.AddSol(2369.912, 2373.36, 0.601, 28.2333, 0, 0, 0, 2)
        ILE.AddSol(-125.154, -112.79, -0.725, -0.9781, 0, 0, 0, 1)
        ILE.AddSol(1.979, 6.98, -0.445, 0.0433, 1, 0, 0, 4)
        ILE.AddSol(191.953, 192.72, 0.029, 3.0861, 1, 0, 0, 2)
        ILE.AddSol(-8.466, -13.51, 0.455, -0.1093, 1, 0, 0, 1)
        ILE.AddSol(22639.5, 22609.07, 0.079, 186.5398, 1, 0, 0, 0)
        ILE.AddSol(18.609, 3.59, -0.094, 0.0118, 1, 0, 0, -1)
        ILE.AddSol(-4586.465, -4578.13, -0.077, 34.3117, 1, 0, 0, -2)
        ILE.AddSol(3.215, 5.44, 0.192, -0.0386, 1, 0, 0, -3)
        ILE.AddSol(-38.428, -38.64, 0.001, 0.6008, 1, 0, 0, -4)
        ILE.AddSol(-0.393, -1.43, -0.092, 0.0086, 1, 0, 0, -6)
        ILE.AddSol(-0.289, -1.59, 0.123, -0.0053, 0, 1, 0, 4)
        ILE.AddSol(-24.42, -25.1, 0.04, -0.3, 0, 1, 0, 2)
        ILE.AddSol(18.023, 17.93, 0.007, 0.1494, 0, 1, 0, 1)
        ILE.AddSol(-668.146, -126.98, -1.302, -0.3997, 0, 1, 0, 0)
        ILE.AddSol(0.56, 0.32, -0.001, -0.0037, 0, 1, 0, -1)
        ILE.AddSol(-165.145, -165.06, 0.054, 1.9178, 0, 1, 0, -2)
        ILE.AddSol(-1.877, -6.46, -0.416, 0.0339, 0, 1, 0, -4)
        ILE.AddSol(0.213, 1.02, -0.074, 0.0054, 2, 0, 0, 4)
        ILE.AddSol(14.387, 14.78, -0.017, 0.2833, 2, 0, 0, 2)
        ILE.AddSol(-0.586, -1.2, 0.054, -0.01, 2, 0, 0, 1)
        ILE.AddSol(769.016, 767.96, 0.107, 10.1657, 2, 0, 0, 0)
        ILE.AddSol(1.75, 2.01, -0.018, 0.0155, 2, 0, 0, -1)
        ILE.AddSol(-211.656, -152.53, 5.679, -0.3039, 2, 0, 0, -2)
        ILE.AddSol(1.225, 0.91, -0.03, -0.0088, 2, 0, 0, -3)
        ILE.AddSol(-30.773, -34.07, -0.308, 0.3722, 2, 0, 0, -4)
        ILE.AddSol(-0.57, -1.4, -0.074, 0.0109, 2, 0, 0, -6)
        ILE.AddSol(-2.921, -11.75, 0.787, -0.0484, 1, 1, 0, 2)
        ILE.AddSol(1.267, 1.52, -0.022, 0.0164, 1, 1, 0, 1)
        ILE.AddSol(-109.673, -115.18, 0.461, -0.949, 1, 1, 0, 0)
        ILE.AddSol(-205.962, -182.36, 2.056, 1.4437, 1, 1, 0, -2)
        ILE.AddSol(0.233, 0.36, 0.012, -0.0025, 1, 1, 0, -3)
        ILE.AddSol(-4.391, -9.66, -0.471, 0.0673, 1, 1, 0, -4)
        ILE.AddSol(0.283, 1.53, -0.111, 0.006, 1, -1, 0, 4)
        ILE.AddSol(14.577, 31.7, -1.54, 0.2302, 1, -1, 0, 2)
        ILE.AddSol(147.687, 138.76, 0.679, 1.1528, 1, -1, 0, 0)
        ILE.AddSol(-1.089, 0.55, 0.021, 0, 1, -1, 0, -1)
        ILE.AddSol(28.475, 23.59, -0.443, -0.2257, 1, -1, 0, -2)
        ILE.AddSol(-0.276, -0.38, -0.006, -0.0036, 1, -1, 0, -3)
        ILE.AddSol(0.636, 2.27, 0.146, -0.0102, 1, -1, 0, -4)
        ILE.AddSol(-0.189, -1.68, 0.131, -0.0028, 0, 2, 0, 2)
        ILE.AddSol(-7.486, -0.66, -0.037, -0.0086, 0, 2, 0, 0)
        ILE.AddSol(-8.096, -16.35, -0.74, 0.0918, 0, 2, 0, -2)
        ILE.AddSol(-5.741, -0.04, 0, -0.0009, 0, 0, 2, 2)
        ILE.AddSol(0.255, 0, 0, 0, 0, 0, 2, 1)
        ILE.AddSol(-411.608, -0.2, 0, -0.0124, 0, 0, 2, 0)
        ILE.AddSol(0.584, 0.84, 0, 0.0071, 0, 0, 2, -1)
        ILE.AddSol(-55.173, -52.14, 0, -0.1052, 0, 0, 2, -2)
        ILE.AddSol(0.254, 0.25, 0, -0.0017, 0, 0, 2, -3)
        ILE.AddSol(0.025, -1.67, 0, 0.0031, 0, 0, 2, -4)
        ILE.AddSol(1.06, 2.96, -0.166, 0.0243, 3, 0, 0, 2)
        ILE.AddSol(36.124, 50.64, -1.3, 0.6215, 3, 0, 0, 0)
        ILE.AddSol(-13.193, -16.4, 0.258, -0.1187, 3, 0, 0, -2)
        ILE.AddSol(-1.187, -0.74, 0.042, 0.0074, 3, 0, 0, -4)
        ILE.AddSol(-0.293, -0.31, -0.002, 0.0046, 3, 0, 0, -6)
        ILE.AddSol(-0.29, -1.45, 0.116, -0.0051, 2, 1, 0, 2)
        ILE.AddSol(-7.649, -10.56, 0.259, -0.1038, 2, 1, 0, 0)
        ILE.AddSol(-8.627, -7.59, 0.078, -0.0192, 2, 1, 0, -2)
        ILE.AddSol(-2.74, -2.54, 0.022, 0.0324, 2, 1, 0, -4)
        ILE.AddSol(1.181, 3.32, -0.212, 0.0213, 2, -1, 0, 2)
        ILE.AddSol(9.703, 11.67, -0.151, 0.1268, 2, -1, 0, 0)
        ILE.AddSol(-0.352, -0.37, 0.001, -0.0028, 2, -1, 0, -1)
        ILE.AddSol(-2.494, -1.17, -0.003, -0.0017, 2, -1, 0, -2)
        ILE.AddSol(0.36, 0.2, -0.012, -0.0043, 2, -1, 0, -4)
        ILE.AddSol(-1.167, -1.25, 0.008, -0.0106, 1, 2, 0, 0)
        ILE.AddSol(-7.412, -6.12, 0.117, 0.0484, 1, 2, 0, -2)
        ILE.AddSol(-0.311, -0.65, -0.032, 0.0044, 1, 2, 0, -4)
        ILE.AddSol(0.757, 1.82, -0.105, 0.0112, 1, -2, 0, 2)
        ILE.AddSol(2.58, 2.32, 0.027, 0.0196, 1, -2, 0, 0)
        ILE.AddSol(2.533, 2.4, -0.014, -0.0212, 1, -2, 0, -2)
        ILE.AddSol(-0.344, -0.57, -0.025, 0.0036, 0, 3, 0, -2)
        ILE.AddSol(-0.992, -0.02, 0, 0, 1, 0, 2, 2)
        ILE.AddSol(-45.099, -0.02, 0, -0.001, 1, 0, 2, 0)
        ILE.AddSol(-0.179, -9.52, 0, -0.0833, 1, 0, 2, -2)
        ILE.AddSol(-0.301, -0.33, 0, 0.0014, 1, 0, 2, -4)
        ILE.AddSol(-6.382, -3.37, 0, -0.0481, 1, 0, -2, 2)
        ILE.AddSol(39.528, 85.13, 0, -0.7136, 1, 0, -2, 0)
        ILE.AddSol(9.366, 0.71, 0, -0.0112, 1, 0, -2, -2)
        ILE.AddSol(0.202, 0.02, 0, 0, 1, 0, -2, -4)
        ILE.AddSol(0.415, 0.1, 0, 0.0013, 0, 1, 2, 0)
        ILE.AddSol(-2.152, -2.26, 0, -0.0066, 0, 1, 2, -2)
        ILE.AddSol(-1.44, -1.3, 0, 0.0014, 0, 1, -2, 2)
        ILE.AddSol(0.384, -0.04, 0, 0, 0, 1, -2, -2)
        ILE.AddSol(1.938, 3.6, -0.145, 0.0401, 4, 0, 0, 0)
        ILE.AddSol(-0.952, -1.58, 0.052, -0.013, 4, 0, 0, -2)
        ILE.AddSol(-0.551, -0.94, 0.032, -0.0097, 3, 1, 0, 0)
        ILE.AddSol(-0.482, -0.57, 0.005, -0.0045, 3, 1, 0, -2)
        ILE.AddSol(0.681, 0.96, -0.026, 0.0115, 3, -1, 0, 0)
        ILE.AddSol(-0.297, -0.27, 0.002, -0.0009, 2, 2, 0, -2)
        ILE.AddSol(0.254, 0.21, -0.003, 0, 2, -2, 0, -2)
        ILE.AddSol(-0.25, -0.22, 0.004, 0.0014, 1, 3, 0, -2)

        ILE.AddSol(-3.996, 0, 0, 0.0004, 2, 0, 2, 0)
        ILE.AddSol(0.557, -0.75, 0, -0.009, 2, 0, 2, -2)
        ILE.AddSol(-0.459, -0.38, 0, -0.0053, 2, 0, -2, 2)
        ILE.AddSol(-1.298, 0.74, 0, 0.0004, 2, 0, -2, 0)
        ILE.AddSol(0.538, 1.14, 0, -0.0141, 2, 0, -2, -2)
        ILE.AddSol(0.263, 0.02, 0, 0, 1, 1, 2, 0)
        ILE.AddSol(0.426, 0.07, 0, -0.0006, 1, 1, -2, -2)
        ILE.AddSol(-0.304, 0.03, 0, 0.0003, 1, -1, 2, 0)
        ILE.AddSol(-0.372, -0.19, 0, -0.0027, 1, -1, -2, 2)
        ILE.AddSol(0.418, 0, 0, 0, 0, 0, 4, 0)
        ILE.AddSol(-0.33, -0.04, 0, 0, 3, 0, 2, 0)

        ' Sine terms for the N sum of the latitude; each uses r = 1, a single multiple of F.
        ILE.AddN(-526.069, 0, 0, 1, -2)
        ILE.AddN(-3.352, 0, 0, 1, -4)
        ILE.AddN(44.297, +1, 0, 1, -2)
        ILE.AddN(-6, 1, 0, 1, -4)
        ILE.AddN(20.599, -1, 0, 1, 0)
        ILE.AddN(-30.598, -1, 0, 1, -2)
        ILE.AddN(-24.649, -2, 0, 1, 0)
        ILE.AddN(-2, -2, 0, 1, -2)
        ILE.AddN(-22.571, 0, 1, 1, -2)
        ILE.AddN(10.985, 0, -1, 1, -2)

        ' Planetary terms come last, after all the solar series.
        ILE.Planetary(T)

        ' Ecliptic longitude, latitude and the distance from dist, turned into a Cartesian vector
        ' for the matrices in MoonEqu.
        Return New Vec3D(New PolarCoOrd(ILE.lambda, ILE.beta, ILE.dist))

    End Function
    ''' <summary>
    ''' Builds one AOEDate element for each local day from DateFrom to DateTo that has a rise or a
    ''' set; days with neither are left out.
    ''' </summary>
    Private Function RSTimes(ByVal AstralObject As AstralObjects, ByVal DateFrom As Date, ByVal DateTo As Date, ByVal Location As CoOrd_LatLon) As XmlDocument
        Dim d_i As Double
        Dim d_RTime As Double
        Dim d_STime As Double

        Dim b_above As Boolean
        Dim b_rises As Boolean
        Dim b_sets As Boolean

        ' Zone offset as a day fraction; e.g. UTDeviation 2 gives 0.0833.
        Dim d_TZ As Double = Location.UTDeviation / 24.0

        Dim d_MJD_Start As Double
        Dim d_MJD_End As Double

        Dim dt_Date As aDateTime
        Dim X_El As XmlElement
        Dim XDoc As New XmlDocument()

        XDoc.LoadXml("<AOEData />")
        X_El = XDoc.ChildNodes(0)

        Select Case AstralObject
            Case AstralObjects.Moon
                X_El.SetAttribute("Object", "Moon")
            Case AstralObjects.Sun
                X_El.SetAttribute("Object", "Sun")
        End Select
        X_El = Nothing

        ' Local midnight expressed in UT: e.g. 1 Mar 2020 is MJD 58909, so with UTDeviation 2 the
        ' day starts at 58908.9167.
        d_MJD_Start = MJD(DateFrom.Year, DateFrom.Month, DateFrom.Day, 0, 0, 0.0) - d_TZ
        d_MJD_End = MJD(DateTo.Year, DateTo.Month, DateTo.Day, 0, 0, 0.0) - d_TZ

        ' Steps one whole day at a time; both ends are local midnights, so the day of DateTo is
        ' included.
        For d_i = d_MJD_Start To d_MJD_End
            ' Rise and set come back as hours after local midnight, so they are already local
            ' clock times.
            Call p_FindEvents(AstralObject, d_i, Location.Longitude.DegreesDec_R, Location.Latitude.DegreesDec_R, d_RTime, d_STime, b_rises, b_sets, b_above)

            If b_rises Or b_sets Then
                ' Adding d_TZ back gives the local date of this day.
                dt_Date = CalendarDate(d_i + mcd_MJDModifier + d_TZ)
                X_El = XDoc.CreateElement("AOEDate")
                X_El.SetAttribute("Date", dt_Date.DateMerged())
                ' Only found events get attributes, so a day with one event carries just Rise or
                ' just Set.
                If b_rises Then
                    X_El.SetAttribute("Rise", TimeString(d_RTime, TimeFormat.HHMM))
                End If
                If b_sets Then
                    X_El.SetAttribute("Set", TimeString(d_STime, TimeFormat.HHMM))
                End If
                XDoc.ChildNodes(0).AppendChild(X_El)
                X_El = Nothing
            End If
        Next

        RSTimes = XDoc
        XDoc = Nothing

    End Function
    ''' <summary>
    ''' Same rotation chain as MoonEqu, applied to SunPos.
    ''' </summary>
    Private Function SunEqu(ByVal T As Double) As Vec3D
        'Returns Equatorial Co-Ordinates of the Sun
        Return Vec3D.Multiply(Mat3D.Multiply(NutMatrix(T), Ecl2EquMatrix(T)), SunPos(T))
    End Function
    ''' <summary>
    ''' Sun's ecliptic position for T in Julian centuries, built from mean anomalies plus
    ''' perturbation sums from four planets, the Moon and long-period terms. Longitude and latitude
    ''' come out in radians, and the radius as 1.0001398 plus millionths.
    ''' </summary>
    Private Function SunPos(ByVal T As Double) As Vec3D
        Dim d_lambda As Double
        Dim d_beta As Double
        Dim d_R As Double

        Dim dl As Object
        Dim dr As Object
        Dim db As Object

        Dim d_M2 As Double
        Dim d_M3 As Double
        Dim d_M4 As Double
        Dim d_M5 As Double
        Dim d_M6 As Double
        Dim d_D As Double
        Dim d_A As Double
        Dim d_U As Double

        Dim e_Ven As Pert
        Dim e_Mar As Pert
        Dim e_Jup As Pert
        Dim e_Sat As Pert

        'Mean anomalies of the planets and mean arguments of the lunar orbit
        d_M2 = mcd_PI2 * Frac(0.1387306 + 162.5485917 * T)
        ' Each is 2*PI times the fractional revolutions; M3 is the anomaly paired with each
        ' planet's below.
        d_M3 = mcd_PI2 * Frac(0.9931266 + 99.9973604 * T)
        d_M4 = mcd_PI2 * Frac(0.054325 + 53.1666028 * T)
        d_M5 = mcd_PI2 * Frac(0.055175 + 8.4293972 * T)
        d_M6 = mcd_PI2 * Frac(0.88165 + 3.3938722 * T)
        d_D = mcd_PI2 * Frac(0.8274 + 1236.8531 * T)
        d_A = mcd_PI2 * Frac(0.3749 + 1325.5524 * T)
        d_U = mcd_PI2 * Frac(0.2591 + 1342.2278 * T)

        'Perturbations by Venus
        e_Ven = New Pert(T, d_M3, 0, 7, d_M2, -6, 0)
        ' Argument order: multiples of M3 and of the planet's anomaly, the power of T, then the
        ' cosine and sine coefficients for longitude, radius and latitude. Each iT = 1 or 2 line
        ' follows the iT = 0 line with the same multiples, as Pert.Term requires.
        e_Ven.Term(1, 0, 0, -0.22, 6892.76, -16707.37, -0.54, 0, 0)
        e_Ven.Term(1, 0, 1, -0.06, -17.35, 42.04, -0.15, 0, 0)
        e_Ven.Term(1, 0, 2, -0.01, -0.05, 0.13, -0.02, 0, 0)
        e_Ven.Term(2, 0, 0, 0, 71.98, -139.57, 0, 0, 0)
        e_Ven.Term(2, 0, 1, 0, -0.36, 0.7, 0, 0, 0)
        e_Ven.Term(3, 0, 0, 0, 1.04, -1.75, 0, 0, 0)
        e_Ven.Term(0, -1, 0, 0.03, -0.07, -0.16, -0.07, 0.02, -0.02)
        e_Ven.Term(1, -1, 0, 2.35, -4.23, -4.75, -2.64, 0, 0)
        e_Ven.Term(1, -2, 0, -0.1, 0.06, 0.12, 0.2, 0.02, 0)
        e_Ven.Term(2, -1, 0, -0.06, -0.03, 0.2, -0.01, 0.01, -0.09)
        e_Ven.Term(2, -2, 0, -4.7, 2.9, 8.28, 13.42, 0.01, -0.01)
        e_Ven.Term(3, -2, 0, 1.8, -1.74, -1.44, -1.57, 0.04, -0.06)
        e_Ven.Term(3, -3, 0, -0.67, 0.03, 0.11, 2.43, 0.01, 0)
        e_Ven.Term(4, -2, 0, 0.03, -0.03, 0.1, 0.09, 0.01, -0.01)
        e_Ven.Term(4, -3, 0, 1.51, -0.4, -0.88, -3.36, 0.18, -0.1)
        e_Ven.Term(4, -4, 0, -0.19, -0.09, -0.38, 0.77, 0, 0)
        e_Ven.Term(5, -3, 0, 0.76, -0.68, 0.3, 0.37, 0.01, 0)
        e_Ven.Term(5, -4, 0, -0.14, -0.04, -0.11, 0.43, -0.03, 0)
        e_Ven.Term(5, -5, 0, -0.05, -0.07, -0.31, 0.21, 0, 0)
        e_Ven.Term(6, -4, 0, 0.15, -0.04, -0.06, -0.21, 0.01, 0)
        e_Ven.Term(6, -5, 0, -0.03, -0.03, -0.09, 0.09, -0.01, 0)
        e_Ven.Term(6, -6, 0, 0, -0.04, -0.18, 0.02, 0, 0)
        e_Ven.Term(7, -5, 0, -0.12, -0.03, -0.08, 0.31, -0.02, -0.01)
        ' dl, dr and db start from the Venus totals; each later planet adds its own.
        dl = e_Ven.Longitude
        dr = e_Ven.Radius
        db = e_Ven.Latitude

        'Perturbations by Mars
        e_Mar = New Pert(T, d_M3, 1, 5, d_M4, -8, -1)
        ' The range passed to Pert above (1 to 5 for M3, -8 to -1 for M4) covers every multiple
        ' these terms use.
        e_Mar.Term(1, -1, 0, -0.22, 0.17, -0.21, -0.27, 0, 0)
        e_Mar.Term(1, -2, 0, -1.66, 0.62, 0.16, 0.28, 0, 0)
        e_Mar.Term(2, -2, 0, 1.96, 0.57, -1.32, 4.55, 0, 0.01)
        e_Mar.Term(2, -3, 0, 0.4, 0.15, -0.17, 0.46, 0, 0)
        e_Mar.Term(2, -4, 0, 0.53, 0.26, 0.09, -0.22, 0, 0)
        e_Mar.Term(3, -3, 0, 0.05, 0.12, -0.35, 0.15, 0, 0)
        e_Mar.Term(3, -4, 0, -0.13, -0.48, 1.06, -0.29, 0.01, 0)
        e_Mar.Term(3, -5, 0, -0.04, -0.2, 0.2, -0.04, 0, 0)
        e_Mar.Term(4, -4, 0, 0, -0.03, 0.1, 0.04, 0, 0)
        e_Mar.Term(4, -5, 0, 0.05, -0.07, 0.2, 0.14, 0, 0)
        e_Mar.Term(4, -6, 0, -0.1, 0.11, -0.23, -0.22, 0, 0)
        e_Mar.Term(5, -7, 0, -0.05, 0, 0.01, -0.14, 0, 0)
        e_Mar.Term(5, -8, 0, 0.05, 0.01, -0.02, 0.1, 0, 0)
        dl = dl + e_Mar.Longitude
        dr = dr + e_Mar.Radius
        db = db + e_Mar.Latitude

        'Perturbations by Jupiter
        e_Jup = New Pert(T, d_M3, -1, 3, d_M5, -4, -1)
        ' These terms use M3 multiples -1 to 1 and M5 multiples -4 to -1, inside the range passed
        ' to Pert above.
        e_Jup.Term(-1, -1, 0, 0.01, 0.07, 0.18, -0.02, 0, -0.02)
        e_Jup.Term(0, -1, 0, -0.31, 2.58, 0.52, 0.34, 0.02, 0)
        e_Jup.Term(1, -1, 0, -7.21, -0.06, 0.13, -16.27, 0, -0.02)
        e_Jup.Term(1, -2, 0, -0.54, -1.52, 3.09, -1.12, 0.01, -0.17)
        e_Jup.Term(1, -3, 0, -0.03, -0.21, 0.38, -0.06, 0, -0.02)
        e_Jup.Term(2, -1, 0, -0.16, 0.05, -0.18, -0.31, 0.01, 0)
        e_Jup.Term(2, -2, 0, 0.14, -2.73, 9.23, 0.48, 0, 0)
        e_Jup.Term(2, -3, 0, 0.07, -0.55, 1.83, 0.25, 0.01, 0)
        e_Jup.Term(2, -4, 0, 0.02, -0.08, 0.25, 0.06, 0, 0)
        e_Jup.Term(3, -2, 0, 0.01, -0.07, 0.16, 0.04, 0, 0)
        e_Jup.Term(3, -3, 0, -0.16, -0.03, 0.08, -0.64, 0, 0)
        e_Jup.Term(3, -4, 0, -0.04, -0.01, 0.03, -0.17, 0, 0)
        dl = dl + e_Jup.Longitude
        dr = dr + e_Jup.Radius
        db = db + e_Jup.Latitude

        'Perturbations by Saturn
        e_Sat = New Pert(T, d_M3, 0, 2, d_M6, -2, -1)
        e_Sat.Term(0, -1, 0, 0, 0.32, 0.01, 0, 0, 0)
        e_Sat.Term(1, -1, 0, -0.08, -0.41, 0.97, -0.18, 0, -0.01)
        e_Sat.Term(1, -2, 0, 0.04, 0.1, -0.23, 0.1, 0, 0)
        e_Sat.Term(2, -2, 0, 0.04, 0.1, -0.35, 0.13, 0, 0)
        dl = dl + e_Sat.Longitude
        dr = dr + e_Sat.Radius
        db = db + e_Sat.Latitude

        'Difference of Earth-Moon barycentre and centre of the Earth
        dl += 6.45 * Sin(d_D) - 0.42 * Sin(d_D - d_A) + 0.18 * Sin(d_D + d_A) + 0.17 * Sin(d_D - d_M3) - 0.06 * Sin(d_D + d_M3)
        ' Same units as the planetary sums: arcseconds for dl and db, millionths for dr.
        dr += 30.76 * Cos(d_D) - 3.06 * Cos(d_D - d_A) + 0.85 * Cos(d_D + d_A) - 0.58 * Cos(d_D + d_M3) + 0.57 * Cos(d_D - d_M3)
        db += 0.576 * Sin(d_U)

        'Long-periodic perturbations
        dl += 6.4 * Sin(mcd_PI2 * (0.6983 + 0.0561 * T)) + 1.87 * Sin(mcd_PI2 * (0.5764 + 0.4174 * T)) + 0.27 * Sin(mcd_PI2 * (0.4189 + 0.3306 * T)) + 0.2 * Sin(mcd_PI2 * (0.3581 + 2.4814 * T))

        'Ecliptic coordinates
        d_lambda = mcd_PI2 * Frac(0.7859453 + d_M3 / mcd_PI2 + ((6191.2 + 1.1 * T) * T + dl) / 1296000.0)
        ' d_lambda above sums a constant, M3 in revolutions and the arcsecond terms divided by
        ' 1296000, the arcseconds in a full turn, before Frac wraps it to [0, 2*PI).
        d_R = 1.0001398 - 0.0000007 * T + dr * 0.000001
        d_beta = db / mcd_Arcs

        ' Ecliptic polar co-ordinates turned into Cartesian ones, for SunEqu to rotate.
        Return New Vec3D(New PolarCoOrd(d_lambda, d_beta, d_R))

    End Function

#Region "Useful Lunar Event Functions (outside Astral Twin-Box)..."
    ''' <summary>
    ''' Lunar rise and set times for each local day, through RSTimes.
    ''' </summary>
    Public Function LunaRSTimes(ByVal DateFrom As Date, ByVal DateTo As Date, ByVal Location As CoOrd_LatLon) As XmlDocument
        Return RSTimes(AstralObjects.Moon, DateFrom, DateTo, Location)
    End Function
    Public Function LunaPositions(ByVal DateFrom As Date, ByVal DateTo As Date, ByVal Location As CoOrd_LatLon, ByVal IntervalMinutes As Integer) As XmlDocument
        Return Positions(AstralObjects.Moon, DateFrom, DateTo, Location, IntervalMinutes)
    End Function
    ''' <summary>
    ''' The Moon's ecliptic longitude less the Sun's (less the Sun's aberration of 20.5"), less
    ''' mi_Phase quarters, wrapped to (-PI, PI]: it rises through 0 at the phase and drops by 2*PI
    ''' half a month later.
    ''' </summary>
    Private Function PhasesFunc(ByVal T As Double) As Double
        ' Uses the ecliptic series directly rather than the Chebyshev fits, so T here is ephemeris
        ' time in centuries.
        Dim v_Moon As Vec3D = MoonPos(T)
        Dim v_Sun As Vec3D = SunPos(T)
        Dim d_Elong As Double = v_Moon(Vec3D.PolarIndex.phi) - (v_Sun(Vec3D.PolarIndex.phi) - 20.496 / mcd_Arcs) - mi_Phase * PI / 2.0

        ' Wraps to (-PI, PI]: e.g. a difference of 3*PI/2 gives PI - Modulo(-PI/2, 2*PI) = PI -
        ' 3*PI/2 = -PI/2.
        Return PI - Modulo(PI - d_Elong, mcd_PI2)
    End Function
    ''' <summary>
    ''' Lists each new moon, first quarter, full moon and last quarter whose local time falls
    ''' between the start of DateFrom and the end of DateTo, as Phase elements with date, two-letter
    ''' name and time. Only Location.UTDeviation is read.
    ''' </summary>
    Public Function LunaPhases(ByVal DateFrom As Date, ByVal DateTo As Date, ByVal Location As CoOrd_LatLon) As XmlDocument
        Dim b_success As Boolean = False                           'Whether Pegasus found the phase
        Dim b_Valid As Boolean = False
        Dim d_DeltaT As Double '                                   'Value of current Delta T
        Dim d_LastPhiEst As Double '                               'Estimated date of last phase
        Dim d_NextPhiEst As Double '                               'Estimated date of next phase
        Dim d_OnTheDate As Double '                                'Date of phase in Julian centuries (without DeltaT Correction)
        Dim lo_NewM As LunaPhase
        Dim d_MJDStartDate As Double
        Dim d_MJDEndDate As Double
        Dim d_ActualDate As Double

        Dim X_El As XmlElement
        Dim XDoc As New XmlDocument()

        ' The range limits are local-time MJDs, compared below with the local phase times.
        d_MJDStartDate = MJD(DateFrom.Year, DateFrom.Month, DateFrom.Day, 0, 0, 0.0)
        ' The range ends at the end of the To day.
        d_MJDEndDate = MJD(DateTo.Year, DateTo.Month, DateTo.Day, 0, 0, 0.0) + 1.0

        'Pegasus doesn't seem to like to find the phase that straddles the immediate date BEFORE the 
        'DateFrom
        DateFrom = DateAdd(DateInterval.Month, -1, DateFrom)
        ' Search start one month before DateFrom, in Julian centuries; d_NextPhiEst ends the first
        ' one-week bracket.
        d_LastPhiEst = (MJD(DateFrom.Year, DateFrom.Month, DateFrom.Day, 0, 0, 0.0) - mcd_MJD_J2000) / mcd_100Years_J_b
        d_NextPhiEst = d_LastPhiEst + 0.0001916495550992471 '1 week in Julian Centuries
        d_OnTheDate = d_LastPhiEst
        XDoc.LoadXml("<MoonPhases />")

        ' One pass of the outer loop seeks the four phases in order, each search starting where
        ' the previous phase was found; it repeats until a phase falls after the range.
        Do
            lo_NewM = LunaPhase.NewMoon
            Do 'Next Phase
                ' Must be set before PhasesFunc is called below, because the function reads it.
                mi_Phase = lo_NewM
                Dim d_FX0 As Double = PhasesFunc(d_LastPhiEst)
                Dim d_FX1 As Double = PhasesFunc(d_NextPhiEst)

                ' Slides the one-week window forward until the function changes sign while rising;
                ' a fall between the ends is the wrap from PI to -PI, not the phase.
                Do While d_FX0 * d_FX1 > 0 Or d_FX1 < d_FX0
                    d_LastPhiEst = d_NextPhiEst
                    d_FX0 = d_FX1
                    d_NextPhiEst = d_NextPhiEst + 0.0001916495550992471
                    d_FX1 = PhasesFunc(d_NextPhiEst)
                Loop

                ' Refines the bracket; Accuracy is in the same century units as the bounds.
                Pegasus(AddressOf PhasesFunc, d_LastPhiEst, d_NextPhiEst, 9.506426344208685E-09, d_OnTheDate, b_success)

                'Based on phase's date, figure out what DeltaT we are at
                Call ETminUT(d_OnTheDate, d_DeltaT, b_Valid)

                ' Centuries back to MJD, less Delta T to go from ephemeris time to UT. E.g. 0.01
                ' gives 0.01 * 36525 + 51544.5 = 51909.75; Delta T = 67.32 s = 0.000779 d, so
                ' 51909.74922. Outside ETminUT's range Delta T is 0 and no correction is made.
                ' Then plus the GMT offset (hours ahead of UT), to local time as the range is.
                d_ActualDate = d_OnTheDate * mcd_100Years_J_b + mcd_MJD_J2000 - (d_DeltaT / mcd_SecsPerDay) + Location.UTDeviation / 24.0

                'Only add the phases to the XMLDoc if it is in the DateRange to display
                If d_ActualDate >= d_MJDStartDate And d_ActualDate < d_MJDEndDate Then
                    X_El = XDoc.CreateElement("Phase")
                    X_El.SetAttribute("Date", DateString(d_ActualDate, DateFormat.DMY))
                    X_El.SetAttribute("Name", LunaPhaseString(lo_NewM, True))
                    X_El.SetAttribute("Time", DateString(d_ActualDate, DateFormat.HM))
                    XDoc.ChildNodes(0).AppendChild(X_El)
                    X_El = Nothing
                End If

                ' The next phase search starts at this phase's time with a one-week first window.
                d_LastPhiEst = d_OnTheDate
                d_NextPhiEst = d_LastPhiEst + 0.0001916495550992471

                ' Moves to the next phase; after last quarter (3) the inner loop ends and the
                ' outer loop restarts at new moon.
                lo_NewM = CType(CInt(lo_NewM) + 1, LunaPhase)

            Loop While lo_NewM <= 3
        Loop Until d_ActualDate > d_MJDEndDate

        LunaPhases = XDoc
        XDoc = Nothing

    End Function
#End Region

#Region "Useful Solar Event Functions (outside Astral Twin-Box)..."
    ''' <summary>
    ''' Solar rise and set times for each local day, through RSTimes.
    ''' </summary>
    Public Function SunRSTimes(ByVal DateFrom As Date, ByVal DateTo As Date, ByVal Location As CoOrd_LatLon) As XmlDocument
        Return RSTimes(AstralObjects.Sun, DateFrom, DateTo, Location)
    End Function
    ''' <summary>
    ''' Solar positions at fixed steps, through Positions.
    ''' </summary>
    Public Function SunPositions(ByVal DateFrom As Date, ByVal DateTo As Date, ByVal Location As CoOrd_LatLon, ByVal IntervalMinutes As Integer) As XmlDocument
        Return Positions(AstralObjects.Sun, DateFrom, DateTo, Location, IntervalMinutes)
    End Function
#End Region

#Region "Embedded helper functions"
    ''' <summary>
    ''' Complex product (C1 + i*S1)(C2 + i*S2). The inputs are ByVal copies, so the same variables
    ''' may be passed as both input and output, as ILE_Pert.Term does.
    ''' </summary>
    Private Shared Sub AddThe(ByVal C1 As Double, ByVal S1 As Double, _
                              ByVal C2 As Double, ByVal S2 As Double, _
                              ByRef C As Double, ByRef S As Double)
        'C+IS is the product of C1+IS1 and C2+IS2
        C = C1 * C2 - S1 * S2
        S = S1 * C2 + C1 * S2
    End Sub
    Private Shared Function DegToRad(ByVal Degrees As Double) As Double
        Return Degrees * PI / 180
    End Function
    ''' <summary>
    ''' Fractional part in [0, 1), negatives included: Frac(-0.25) = 0.75.
    ''' </summary>
    Private Shared Function Frac(ByVal d As Double) As Double
        Return d - Math.Floor(d)
    End Function
    ''' <summary>
    ''' For positive d2 the result lies in [0, d2) whatever the sign of d1: Modulo(-1, 2*PI) = 2*PI
    ''' - 1.
    ''' </summary>
    Private Shared Function Modulo(ByVal d1 As Double, ByVal d2 As Double) As Double
        'Returns d1 Modulo d2
        Return d2 * Frac(d1 / d2)
    End Function
    ''' <summary>
    ''' Sine of an angle given in revolutions: Sine(0.25) = 1.
    ''' </summary>
    Private Shared Function Sine(ByVal d As Double) As Double
        Return Math.Sin(mcd_PI2 * Frac(d))
    End Function
    ''' <summary>
    ''' Rotates equatorial co-ordinates for nutation: to the ecliptic with the mean obliquity epS, a
    ''' longitude shift of dq, then back to the equator with obliquity epS + dE; the rightmost
    ''' rotation acts first.
    ''' </summary>
    Private Shared Function NutMatrix(ByVal T As Double) As Mat3D
        ' Nutation matrix

        Dim dp As Double
        Dim dq As Double
        Dim omega As Double
        Dim Ls As Double
        Dim L As Double
        Dim dE As Double
        Dim epS As Double

        ' Arguments in revolutions, converted to radians; dp is the one that all the main terms
        ' use.
        omega = mcd_PI2 * Frac(0.993133 + 99.997306 * T)
        L = mcd_PI2 * Frac(0.827362 + 1236.853087 * T)
        Ls = mcd_PI2 * Frac(0.259089 + 1342.227826 * T)

        dp = mcd_PI2 * Frac(0.347346 - 5.372447 * T)
        ' Nutation in longitude, summed in arcseconds and turned into radians.
        dq = (-17.2 * Math.Sin(dp) - 1.319 * Math.Sin(2.0 * (Ls - L + dp)) - _
              0.227 * Math.Sin(2.0 * (Ls + dp)) + 0.206 * Math.Sin(2.0 * dp) + _
              0.143 * Math.Sin(omega)) / mcd_Arcs
        ' Nutation in obliquity, in the same units.
        dE = (9.203 * Math.Cos(dp) + 0.574 * Math.Cos(2.0 * (Ls - L + dp)) + _
              0.098 * Math.Cos(2.0 * (Ls + dp)) - 0.09 * Math.Cos(2.0 * dp)) / mcd_Arcs
        ' Mean obliquity in radians, a linear function of T.
        epS = 0.4090928 - 0.00022696 * T

        Return Mat3D.Multiply(Mat3D.Multiply(Mat3D.R_X(-epS - dE), Mat3D.R_Z(-dq)), Mat3D.R_X(epS))

    End Function
    ''' <summary>
    ''' Ecliptic to equatorial, as the transpose (and so the inverse) of the rotation built below.
    ''' </summary>
    Private Shared Function Ecl2EquMatrix(ByVal T As Double) As Mat3D

        Return Mat3D.Transp(Equ2EclMatrix(T))

    End Function
    Private Shared Function Equ2EclMatrix(ByVal T As Double) As Mat3D
        'Start with obliquity of ecliptic of date

        Dim epsB As Double

        ' Obliquity in degrees from a polynomial in T, with arcseconds divided by 3600, then
        ' converted to radians; at T = 0 it is 23.43929111 degrees.
        epsB = (23.43929111 - (46.815 + (0.00059 - 0.001813 * T) * T) * T / 3600.0) * mcd_Rad 'Mean Ecliptic
        Equ2EclMatrix = Mat3D.R_X(epsB)

    End Function
#End Region


End Class
