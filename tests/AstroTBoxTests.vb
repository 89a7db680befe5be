Imports AstroTBox.AstroTBox

' Sun and moon of AstroTBox for London (51.5074 N, 0.1278 W) in 2024, against published
' almanac times.
Public Class AstroTBoxTests

   ' AstroTBox also asks that the process be started by PhotoCat's own assembly. Under the test
   ' host there is none, so the constructor shows its refusal and calls Application.Exit (which has
   ' no message loop to end here); f_New runs with that box closed as a user would close it.
   Friend Shared Function PastItsRefusal(Of T)(ByVal f_New As Func(Of T)) As T
      Using l_Timer As New Timer With {.Interval = 100}
         AddHandler l_Timer.Tick, Sub()
                                     For Each l_Form As Form In Application.OpenForms
                                        If l_Form.Text = "AstroTBox Licencing" Then l_Form.Close() : Exit For
                                     Next
                                  End Sub
         l_Timer.Start()
         Return f_New()
      End Using
   End Function

   Private Function NewAstroTBox() As AstroTBox.AstroTBox
      Licences.Grant(GetType(AstroTBox.AstroTBox))
      NewAstroTBox = PastItsRefusal(Function() New AstroTBox.AstroTBox)
      ' Takes the quit message that Application.Exit posted.
      Application.DoEvents()
   End Function

   Private Function London(ByVal UTDeviation As Double) As CoOrd_LatLon
      Dim l_Place As New CoOrd_LatLon
      l_Place.Latitude.DegreesDec = 51.5074
      l_Place.Longitude.DegreesDec = -0.1278
      l_Place.UTDeviation = UTDeviation
      Return l_Place
   End Function

   Private Function Minutes(ByVal HHmm As String) As Integer
      Return CInt(HHmm.Substring(0, 2)) * 60 + CInt(HHmm.Substring(3, 2))
   End Function

   <Fact>
   Public Sub SunriseAndSunsetOnTheSolsticeAreTheAlmanacTimes()
      ' London, 21 June 2024 (BST): sunrise 04:43, sunset 21:21.
      Dim l_Day = NewAstroTBox().SunRSTimes(#6/21/2024#, #6/21/2024#, London(1)).DocumentElement.SelectSingleNode("AOEDate")
      Assert.Equal(#6/21/2024#.ToString("dd MMM yyyy"), l_Day.Attributes("Date").Value)
      Assert.InRange(Minutes(l_Day.Attributes("Rise").Value), Minutes("04:43") - 2, Minutes("04:43") + 2)
      Assert.InRange(Minutes(l_Day.Attributes("Set").Value), Minutes("21:21") - 2, Minutes("21:21") + 2)
   End Sub

   <Fact>
   Public Sub MoonPhasesOfAMonthAreThePublishedTimes()
      ' April 2024 (UT): last quarter 2 Apr 03:15, new moon 8 Apr 18:21, first quarter 15 Apr
      ' 19:13, full moon 23 Apr 23:49.
      Dim l_Expected() As String = {"LQ 2024-04-02 03:15", "NM 2024-04-08 18:21", "FQ 2024-04-15 19:13", "FM 2024-04-23 23:49"}
      Dim l_Phases = NewAstroTBox().LunaPhases(#4/1/2024#, #4/30/2024#, London(0)).DocumentElement.SelectNodes("Phase")
      Assert.Equal(l_Expected.Length, l_Phases.Count)
      For i = 0 To l_Expected.Length - 1
         Dim l_Published = Date.Parse(l_Expected(i).Substring(3))
         Dim l_Phase = CType(l_Phases(i), XmlElement)
         Assert.Equal(l_Expected(i).Substring(0, 2), l_Phase.GetAttribute("Name"))
         Assert.Equal(l_Published.ToString("dd MMM yyyy"), l_Phase.GetAttribute("Date"))
         Assert.InRange(Minutes(l_Phase.GetAttribute("Time")) - Minutes(l_Published.ToString("HH:mm")), -3, 3)
      Next
   End Sub

   <Fact>
   Public Sub AMoonPhaseOnTheLastDayOfTheRangeIsListed()
      ' Full moon 25 Jan 2024 17:54 UT.
      Dim l_Last = CType(NewAstroTBox().LunaPhases(#1/18/2024#, #1/25/2024#, London(0)).DocumentElement.LastChild, XmlElement)
      Assert.Equal({"FM", #1/25/2024#.ToString("dd MMM yyyy")}, {l_Last.GetAttribute("Name"), l_Last.GetAttribute("Date")})
   End Sub

   <Fact>
   Public Sub MoonPhasesAreListedAndRangedInLocalTime()
      ' The full moon of 25 Jan 2024 17:54 UT is 26 Jan 03:54 at GMT+10.
      Dim l_Phases = NewAstroTBox().LunaPhases(#1/26/2024#, #1/27/2024#, London(10)).DocumentElement.SelectNodes("Phase")
      Assert.Equal(1, l_Phases.Count)
      Dim l_Phase = CType(l_Phases(0), XmlElement)
      Assert.Equal(#1/26/2024#.ToString("dd MMM yyyy"), l_Phase.GetAttribute("Date"))
      Assert.InRange(Minutes(l_Phase.GetAttribute("Time")), Minutes("03:54") - 3, Minutes("03:54") + 3)
   End Sub

   <Fact>
   Public Sub MoonriseAndMoonsetAreWhereTheMoonCrossesTheHorizon()
      ' At rise and set the moon's centre stands at +8' (geocentric), rising in the east and
      ' setting in the west.
      Dim l_Box = NewAstroTBox()
      Dim l_Day = l_Box.LunaRSTimes(#4/23/2024#, #4/23/2024#, London(1)).DocumentElement.SelectSingleNode("AOEDate")
      For Each l_Event In {"Rise", "Set"}
         Dim l_Time = #4/23/2024#.AddMinutes(Minutes(l_Day.Attributes(l_Event).Value))
         Dim l_Samples = l_Box.LunaPositions(l_Time, l_Time, London(1), 1).DocumentElement.SelectNodes("AOE")
         Assert.Equal(1, l_Samples.Count)
         Dim l_Sample = CType(l_Samples(0), XmlElement)
         Assert.InRange(CDbl(l_Sample.GetAttribute("AltD")), 8 / 60 - 0.4, 8 / 60 + 0.4)
         Assert.Equal(l_Event = "Rise", CDbl(l_Sample.GetAttribute("AziD")) < 180)
      Next
   End Sub

   <Fact>
   Public Sub TheSunStandsHighestAtLocalNoonDueSouth()
      ' Local noon in London on 21 June 2024 is 13:02 BST; the sun then stands 90 - 51.51 + 23.44
      ' degrees high.
      Dim l_Samples = NewAstroTBox().SunPositions(#6/21/2024#, #6/21/2024 11:59:59 PM#, London(1), 5).DocumentElement.SelectNodes("AOE")
      Assert.Equal(24 * 12, l_Samples.Count)
      Dim l_Highest = CType(l_Samples(0), XmlElement)
      For Each l_Sample As XmlElement In l_Samples
         If CDbl(l_Sample.GetAttribute("AltD")) > CDbl(l_Highest.GetAttribute("AltD")) Then l_Highest = l_Sample
      Next
      Assert.InRange(Minutes(l_Highest.GetAttribute("Time")), Minutes("13:02") - 5, Minutes("13:02") + 5)
      Assert.InRange(CDbl(l_Highest.GetAttribute("AziD")), 177.0, 183.0)
      Assert.InRange(CDbl(l_Highest.GetAttribute("AltD")), 61.8, 62.0)
   End Sub

   <Fact>
   Public Sub LatLonBoxKeepsAWestLongitudeUnderOneDegreeNegative()
      Licences.Grant(GetType(AstroTBox.AstroTBox))
      Dim l_Box As New AstroTBox.LatLonBox
      l_Box.Dimension = LLTypeEnum.LL_Longitude
      l_Box.DegreesDec_R = -0.1275 * Math.PI / 180
      Assert.Equal(-0.1275, l_Box.DegreesDec, 6)
   End Sub

End Class
