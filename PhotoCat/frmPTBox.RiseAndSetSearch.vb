' Builds two HTML search reports for the form from the astronomy toolbox's XML output and writes
' them into embedded HTML documents. The rise-and-set report gets Moon and Sun rise/set times and
' Moon phases for the From–To range. It tests each day with p_RSIsClose and lays the matching days
' out month by month, four months to a band. The altitude report samples Sun positions at a fixed
' step, fetches the Moon's position at each sample time and keeps those samples that p_AltIsClose
' accepts, two months to a band. Both builders return without output when an input box fails its
' numeric or date check, and show a wait cursor while they work.
Imports System.Xml
Imports System.Text

Imports AstroTBox.AstroTBox

Partial Public Class frmPTBox
    Inherits AppFrame.AF_TemplateForm

#Region " Private Members"
#End Region

#Region " Private Functions"
#Region " Moon Sun Functions"
  ''' <summary>
  ''' Reports whether a Moon rise or set falls within i_TimeInterval minutes of a Sun rise or set.
  ''' Returns 0 for a match on t_Date and -99 when either record for t_Date is missing. When there
  ''' is no same-day match and b_OnlySelf is False, it tries the previous day (giving -1) and then
  ''' the next day (giving 1); if neither matches it returns -98. The ByRef colour arguments are
  ''' filled only for a same-day match with b_OnlySelf False.
  ''' </summary>
  Private Function p_RSIsClose(ByVal t_Date As Date, ByVal e_MoonData As XmlElement, _
                               ByVal e_SunData As XmlElement, ByVal b_OnlySelf As Boolean, _
                               ByVal i_TimeInterval As Integer, _
                               Optional ByRef s_MoonC1 As String = "", _
                               Optional ByRef s_MoonC2 As String = "", _
                               Optional ByRef s_SunC1 As String = "", _
                               Optional ByRef s_SunC2 As String = "") As Integer
    Dim e_Moon As XmlElement
    Dim e_Sun As XmlElement
    Dim i_ReturnValue As Integer = -99
    Dim s_Val As String
    Dim tR1 As Date
    Dim tS1 As Date
    Dim tR2 As Date
    Dim tS2 As Date
    Dim dT As Date

    ' The lookup is an exact string match on the Date attribute, so this 'dd MMM yyyy' form must
    ' match how the records write it; the callers use the same form.
    e_Moon = e_MoonData.SelectSingleNode("AOEDate[@Date='" & t_Date.ToString("dd MMM yyyy") & "']")
    e_Sun = e_SunData.SelectSingleNode("AOEDate[@Date='" & t_Date.ToString("dd MMM yyyy") & "']")
    ' Without both records nothing is compared, and the neighbouring days are not tried either.
    If e_Moon Is Nothing Or e_Sun Is Nothing Then
      Return i_ReturnValue
    End If

    'Moon Rise Set Times
    s_Val = e_Moon.GetAttribute("Rise")
    If (s_Val.Length > 0) Then
      ' Times are 'HH:mm' text split by position, so hours and minutes must stay two digits.
      ' '24:00' cannot be built as a Date hour, so it is pinned to 23:59:59 on the same day.
      If s_Val = "24:00" Then
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, 23, 59, 59)
        tR1 = dT
      Else
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, CInt(s_Val.Substring(0, 2)), CInt(s_Val.Substring(3, 2)), 0)
        tR1 = dT
      End If
    End If
    s_Val = e_Moon.GetAttribute("Set")
    If (s_Val.Length > 0) Then
      If s_Val = "24:00" Then
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, 23, 59, 59)
        tS1 = dT
      Else
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, CInt(s_Val.Substring(0, 2)), CInt(s_Val.Substring(3, 2)), 0)
        tS1 = dT
      End If
    End If

    'Sun Rise Set Times
    s_Val = e_Sun.GetAttribute("Rise")
    If (s_Val.Length > 0) Then
      If s_Val = "24:00" Then
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, 23, 59, 59)
        tR2 = dT
      Else
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, CInt(s_Val.Substring(0, 2)), CInt(s_Val.Substring(3, 2)), 0)
        tR2 = dT
      End If
    End If
    s_Val = e_Sun.GetAttribute("Set")
    If (s_Val.Length > 0) Then
      If s_Val = "24:00" Then
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, 23, 59, 59)
        tS2 = dT
      Else
        dT = New Date(t_Date.Year, t_Date.Month, t_Date.Day, CInt(s_Val.Substring(0, 2)), CInt(s_Val.Substring(3, 2)), 0)
        tS2 = dT
      End If
    End If

    'Results
    If Math.Abs(DateDiff(DateInterval.Minute, tR1, tR2)) <= i_TimeInterval Or _
       Math.Abs(DateDiff(DateInterval.Minute, tR1, tS2)) <= i_TimeInterval Or _
       Math.Abs(DateDiff(DateInterval.Minute, tS1, tR2)) <= i_TimeInterval Or _
       Math.Abs(DateDiff(DateInterval.Minute, tS1, tS2)) <= i_TimeInterval _
      Then
      ' Any of the four Moon–Sun pairings within the limit counts as a match. For example, Moon
      ' rise 06:10 and Sun rise 06:20 with a limit of 15 give a DateDiff of 10, so the day
      ' matches.
      i_ReturnValue = 0

      s_MoonC1 = ""
      s_MoonC2 = ""
      s_SunC1 = ""
      s_SunC2 = ""
      ' The colours pair each Moon time with the Sun time it is close to. Moon rise gets RED; Moon
      ' set gets RED, or YELLOW when Moon rise is already RED, so the two pairs can be told apart.
      If Not b_OnlySelf Then
        If Math.Abs(DateDiff(DateInterval.Minute, tR1, tR2)) <= i_TimeInterval _
          Or Math.Abs(DateDiff(DateInterval.Minute, tR1, tS2)) <= i_TimeInterval _
            Then
          s_MoonC1 = "RED"
        End If
        If Math.Abs(DateDiff(DateInterval.Minute, tS1, tR2)) <= i_TimeInterval _
          Or Math.Abs(DateDiff(DateInterval.Minute, tS1, tS2)) <= i_TimeInterval _
            Then
          If s_MoonC1 = "RED" Then
            s_MoonC2 = "YELLOW"
          Else
            s_MoonC2 = "RED"
          End If
        End If
        If Math.Abs(DateDiff(DateInterval.Minute, tR1, tR2)) <= i_TimeInterval Then
          s_SunC1 = "RED"
        End If
        ' A Sun time close to the Moon set takes the Moon set's colour, overriding a RED from the
        ' Moon rise. For example, Moon rise near Sun set and Moon set near Sun rise give Moon
        ' RED/YELLOW and Sun YELLOW/RED.
        If Math.Abs(DateDiff(DateInterval.Minute, tS1, tR2)) <= i_TimeInterval Then
          s_SunC1 = s_MoonC2
        End If
        If Math.Abs(DateDiff(DateInterval.Minute, tR1, tS2)) <= i_TimeInterval Then
          s_SunC2 = "RED"
        End If
        If Math.Abs(DateDiff(DateInterval.Minute, tS1, tS2)) <= i_TimeInterval Then
          s_SunC2 = s_MoonC2
        End If
      End If
    End If

    ' The neighbour checks pass b_OnlySelf True, so they neither recurse nor touch the colour
    ' arguments. A previous-day match gives 0-1 = -1; no match gives -99-1 = -100, which triggers
    ' the next-day check.
    If i_ReturnValue <> 0 And Not b_OnlySelf Then
      i_ReturnValue = p_RSIsClose(DateAdd(DateInterval.Day, -1, t_Date), _
                                  e_MoonData, e_SunData, True, i_TimeInterval) - 1
    End If
    ' Reached only when the previous day failed. A next-day match gives 0+1 = 1; otherwise the
    ' result is -99+1 = -98.
    If i_ReturnValue < -1 And Not b_OnlySelf Then
      i_ReturnValue = p_RSIsClose(DateAdd(DateInterval.Day, 1, t_Date), _
                                  e_MoonData, e_SunData, True, i_TimeInterval) + 1
    End If

    tR1 = CDate(Nothing)
    tR2 = CDate(Nothing)
    tS1 = CDate(Nothing)
    tS2 = CDate(Nothing)

    Return i_ReturnValue
  End Function

  ''' <summary>
  ''' Lays months side by side in bands of up to four, each month taking seven cells to match its
  ''' header columns. One table row is written per day number that has a hit in at least one month
  ''' of the band. The limit in minutes comes from txtRSWithin.
  ''' </summary>
  Private Sub p_RSWithin()
    If Not IsNumeric(txtGMTDeviation.Text) Then
      Return
    End If
    If Not IsDate(txtDateFrom.Text) Then
      Return
    End If
    If Not IsDate(txtDateTo.Text) Then
      Return
    End If
    If Not IsNumeric(txtRSWithin.Text) Then
      Return
    End If

    Dim dF As Date = Date.Parse(txtDateFrom.Text)
    Dim dT As Date = Date.Parse(txtDateTo.Text)

    Dim oCursor As Cursor
    oCursor = Me.Cursor
    Me.Cursor = Cursors.WaitCursor

    Dim e_Moon As XmlElement
    Dim e_Sun As XmlElement
    Dim e_Phase As XmlElement

    Dim c1 As CoOrd_LatLon
    Dim xD_Moon_RS As XmlDocument
    Dim xD_Moon_Phases As XmlDocument
    Dim xD_Sun_RS As XmlDocument
    Dim i_Indx As Integer
    Dim i_Col As Integer
    Dim i_Cols As Integer
    Dim i_Month As Integer
    Dim i_ColLimit As Integer
    Dim sb_Results As New StringBuilder("<TABLE CELLSPACING='0' CELLPADDING='4' ALIGN='CENTER' STYLE='FONT-FAMILY:Arial; FONT-SIZE:9pt'>")
    Dim i_Day As Integer
    Dim s_BGCol As String
    Dim i_ReturnValue As Integer
    Dim i_RCRT As Integer
    Dim i_RCRTLimit As Integer
    Dim i_Months As Integer
    Dim s_MoonC1 As String
    Dim s_MoonC2 As String
    Dim s_SunC1 As String
    Dim s_SunC2 As String
    Dim s_IMG As String
    Dim dLRCRT As Date

    Dim _dTZ As Date

    c1 = New CoOrd_LatLon
    c1.UTDeviation = CDbl(txtGMTDeviation.Text)
    c1.Latitude.DegreesDec = llbLat.DegreesDec
    c1.Longitude.DegreesDec = llbLon.DegreesDec

    ' All three documents cover the whole range and are later queried through their first child by
    ' 'dd MMM yyyy' date keys.
    xD_Moon_RS = me_AstroTBox.LunaRSTimes(dF, dT, c1)
    xD_Sun_RS = me_AstroTBox.SunRSTimes(dF, dT, c1)
    xD_Moon_Phases = me_AstroTBox.LunaPhases(dF, dT, c1)

    e_Moon = xD_Moon_RS.ChildNodes(0)
    e_Sun = xD_Sun_RS.ChildNodes(0)

    ' DateDiff counts month boundaries, so 15 Mar to 10 May gives 2 + 1 = 3 months.
    i_Months = DateDiff(DateInterval.Month, dF, dT) + 1
    i_ColLimit = 7
    i_Cols = 4
    i_RCRT = 1
    i_RCRTLimit = CInt(txtRSWithin.Text)

    ' A single-month range counts days from dF itself, so 15 Mar to 20 Mar runs 15..20 Mar. Longer
    ' ranges start at the 1st of the From month, so the day index equals the day of month and
    ' dates before dF are filtered out below.
    If i_Months = 1 Then
      _dTZ = dF
    Else
      _dTZ = New Date(dF.Year, dF.Month, 1)
    End If

    ' i_RCRT is the 1-based number of the first month in the current band; it advances by i_Cols
    ' after all 31 day rows.
    While i_RCRT <= i_Months
      For i_Day = 1 To 31
        ' Band headers are written before day 1: month titles, then Moon/Sun group titles, then
        ' Rise/Set labels. Every band after the first is preceded by three blank rows.
        If i_Day = 1 Then
          If i_RCRT <> 1 Then
            sb_Results.Append("<TR><TD>&nbsp;</TD></TR><TR><TD>&nbsp;</TD></TR><TR><TD>&nbsp;</TD></TR>")
          End If

          sb_Results.Append("<TR>")
          ' Math.Min limits the last band to the months that remain; for example, 6 months give
          ' bands of 4 and 2.
          For i_Col = 1 To Math.Min(i_Cols, i_Months - i_RCRT + 1)
            dLRCRT = _dTZ.AddMonths(i_RCRT + (i_Col - 1) - 1)
            sb_Results.Append("<TD BGCOLOR='OLIVE' ALIGN='CENTER' STYLE='FONT-WEIGHT:BOLD;' COLSPAN='" & i_ColLimit & "'>" & dLRCRT.ToString("MMM yyyy") & "</TD>")
          Next
          sb_Results.Append("</TR>")

          sb_Results.Append("<TR>")
          For i_Col = 1 To Math.Min(i_Cols, i_Months - i_RCRT + 1)
            If i_Col = 1 Then s_BGCol = " BGCOLOR='OLIVE'" Else s_BGCol = ""
            sb_Results.Append("<TD" & s_BGCol & ">&nbsp;</TD>")
            s_BGCol = " BGCOLOR='SILVER' COLSPAN='3'" : sb_Results.Append("<TD" & s_BGCol & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Moon</TD>")
            s_BGCol = " BGCOLOR='CYAN'" : sb_Results.Append("<TD" & s_BGCol & " ALIGN='CENTER' STYLE='FONT-WEIGHT:BOLD;' COLSPAN='2'>Sun</TD>")
            sb_Results.Append("<TD>&nbsp;</TD>")
          Next
          sb_Results.Append("</TR>")

          sb_Results.Append("<TR>")
          For i_Col = 1 To Math.Min(i_Cols, i_Months - i_RCRT + 1)
            If i_Col = 1 Then s_BGCol = " BGCOLOR='OLIVE'" Else s_BGCol = ""

            sb_Results.Append("<TD" & s_BGCol & ">&nbsp;</TD>")
            s_BGCol = " BGCOLOR='SILVER'" : sb_Results.Append("<TD" & s_BGCol & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Rise</TD>")
            sb_Results.Append("<TD BGCOLOR='SILVER'>&nbsp;</TD>")
            sb_Results.Append("<TD" & s_BGCol & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Set</TD>")
            s_BGCol = " BGCOLOR='CYAN'" : sb_Results.Append("<TD" & s_BGCol & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Rise</TD><TD" & s_BGCol & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Set</TD>")
            sb_Results.Append("<TD>&nbsp;</TD>")
          Next
          sb_Results.Append("</TR>")
        End If

        i_Col = 1
        ' A day's row is opened only once a column has a hit, so a day number with no hit in any
        ' month of the band produces no row.
        Dim b_RowOpen As Boolean = False

        While i_Col <= Math.Min(i_Cols, i_Months - i_RCRT + 1)
          dLRCRT = _dTZ.AddMonths(i_RCRT + (i_Col - 1) - 1)
          ' i_Month holds the column's month before the days are added. Day 31 of a 30-day month
          ' therefore rolls into the next month and is rejected by the check below.
          i_Month = dLRCRT.Month : dLRCRT = dLRCRT.AddDays(i_Day - 1)
          If dLRCRT >= dF And _
             dLRCRT <= dT And _
             i_Month = dLRCRT.Month _
            Then
            s_MoonC1 = ""
            s_MoonC2 = ""
            s_SunC1 = ""
            s_SunC2 = ""
            e_Moon = xD_Moon_RS.ChildNodes(0).SelectSingleNode("AOEDate[@Date='" & dLRCRT.ToString("dd MMM yyyy") & "']")
            e_Sun = xD_Sun_RS.ChildNodes(0).SelectSingleNode("AOEDate[@Date='" & dLRCRT.ToString("dd MMM yyyy") & "']")

            ' With b_OnlySelf False the colour strings come back filled and neighbouring days are
            ' tried. Results -1 and 1 (a hit the day before or after) are shown; -98 and -99 are
            ' not.
            i_ReturnValue = p_RSIsClose(dLRCRT, xD_Moon_RS.ChildNodes(0), xD_Sun_RS.ChildNodes(0), False, i_RCRTLimit, s_MoonC1, s_MoonC2, s_SunC1, s_SunC2)
            If i_ReturnValue >= -1 Then
              If Not b_RowOpen Then
                sb_Results.Append("<TR>")
                b_RowOpen = True
                ' When the row opens late, each earlier column is padded with one blank seven-wide
                ' cell so the days stay under their month headings.
                For i_Indx = 1 To i_Col - 1
                  sb_Results.Append("<TD COLSPAN='" & i_ColLimit & "'>&nbsp;</TD>")
                Next
              End If
              ' Same-day hits are shown in bold white and neighbour-day hits in plain text.
              If i_ReturnValue = 0 Then
                sb_Results.Append("<TD VALIGN='CENTER' BGCOLOR='OLIVE' STYLE='COLOR:WHITE; FONT-WEIGHT:BOLD;'>" & dLRCRT.ToString("dd") & "</TD>")
              Else
                sb_Results.Append("<TD VALIGN='CENTER' BGCOLOR='OLIVE'>" & dLRCRT.ToString("dd") & "</TD>")
              End If

              'Phase Image
              s_IMG = "<TD BGCOLOR='SILVER'>&nbsp;</TD>"
              ' The phase cell stays blank unless a Phase record exists for this exact date.
              e_Phase = xD_Moon_Phases.ChildNodes(0).SelectSingleNode("Phase[@Date='" & dLRCRT.ToString("dd MMM yyyy") & "']")
              If Not e_Phase Is Nothing Then
                s_IMG = "<TD BGCOLOR='SILVER'>" & p_GetPhaseIMG(e_Phase.GetAttribute("Name")) & "</TD>"
              End If

              'Logic for Time Inclusion
              p_BuildRSTime(e_Moon, "", "", s_MoonC1, s_MoonC2, s_IMG, sb_Results)
              ' The Moon's call gets the phase cell and the Sun's call an empty string, so only
              ' the Moon group carries it, matching the three-column Moon header.
              p_BuildRSTime(e_Sun, "", "", s_SunC1, s_SunC2, "", sb_Results)

              sb_Results.Append("<TD STYLE='WIDTH:15px;'>&nbsp;</TD>")
            Else
              ' Once a row is open, every later column needs a blank cell to keep the seven-cell
              ' alignment.
              If b_RowOpen Then
                sb_Results.Append("<TD COLSPAN='" & i_ColLimit & "'>&nbsp;</TD>")
              End If
            End If
          Else
            If b_RowOpen Then
              sb_Results.Append("<TD COLSPAN='" & i_ColLimit & "'>&nbsp;</TD>")
            End If
          End If

          i_Col += 1
        End While

        If b_RowOpen Then
          sb_Results.Append("</TR>")
        End If
      Next
      i_RCRT += i_Cols
      ' A page-break row between bands starts each later band on a new printed page.
      If i_RCRT <= i_Months Then
        sb_Results.Append("<TR style='page-break-before:always'><TD></TD></TR>")
      End If
    End While

    sb_Results.Append("</TABLE>")
    ' Setting innerHTML replaces any earlier report in me_RSWithinDoc.
    me_RSWithinDoc.body.innerHTML = sb_Results.ToString

    Me.Cursor = oCursor
  End Sub

  ''' <summary>
  ''' Samples the Sun every txtIWInterval minutes across the range and compares each sample with the
  ''' Moon's position at the same moment through p_AltIsClose. txtIsWithin and txtIWPlusMinus serve
  ''' as its limits. The matches are tabulated by month, two months per band, into me_AstroDoc.
  ''' </summary>
  Private Sub p_IsWithin()
    If Not IsNumeric(txtGMTDeviation.Text) Then
      Return
    End If
    If Not IsDate(txtDateFrom.Text) Then
      Return
    End If
    If Not IsDate(txtDateTo.Text) Then
      Return
    End If
    If Not IsNumeric(txtIsWithin.Text) Then
      Return
    End If
    If Not IsNumeric(txtIWPlusMinus.Text) Then
      Return
    End If
    If Not IsNumeric(txtIWInterval.Text) Then
      Return
    End If

    Dim dF As Date = Date.Parse(txtDateFrom.Text)
    Dim dT As Date = Date.Parse(txtDateTo.Text)
    ' The positions run to the end of the To day, as the day plot's do.
    dT = New Date(dT.Year, dT.Month, dT.Day, 23, 59, 59)
    Dim i_MinutesNext As Integer = CInt(txtIWInterval.Text)

    Dim oCursor As Cursor
    oCursor = Me.Cursor
    Me.Cursor = Cursors.WaitCursor

    Dim c1 As CoOrd_LatLon
    Dim e_SunRec As XmlElement
    Dim e_MoonRec As XmlElement
    Dim e_AOERoot As XmlElement
    Dim xD_Sun As XmlDocument
    Dim xD_Moon As XmlDocument
    Dim xD_Phase As XmlDocument
    Dim xD_AOEResults As XmlDocument
    Dim i_Indx As Integer
    Dim i_SCHIteration As Integer
    Dim i_Rows As Integer
    Dim i_Cols As Integer
    Dim i_Col As Integer
    Dim i_ColLimit As Integer
    Dim s_HeaderBG As String
    Dim sb_Results As New StringBuilder("<TABLE CELLSPACING='0' CELLPADDING='4' ALIGN='CENTER' STYLE='FONT-FAMILY:Arial; FONT-SIZE:9pt'>")
    Dim d_Month As Date
    Dim s_IMG As String
    Dim s_Date As String
    Dim e_Phase As XmlElement
    Dim dSC As Double
    Dim d_Date As Date
    Dim _dTZ As Date
    Dim s_Time As String

    c1 = New CoOrd_LatLon
    c1.UTDeviation = CDbl(txtGMTDeviation.Text)
    c1.Latitude.DegreesDec = llbLat.DegreesDec
    c1.Longitude.DegreesDec = llbLon.DegreesDec

    xD_Sun = me_AstroTBox.SunPositions(dF, dT, c1, CInt(txtIWInterval.Text))
    xD_Phase = me_AstroTBox.LunaPhases(dF, dT, c1)

    ' i_Rows is the month count; for example, 20 Jan to 5 Mar gives 2 + 1 = 3.
    i_Rows = DateDiff(DateInterval.Month, dF, dT) + 1
    i_ColLimit = 7
    i_Cols = 2

    ' Matches are collected in this separate document first so the table stage can select them
    ' month by month.
    xD_AOEResults = New XmlDocument
    xD_AOEResults.LoadXml("<AOEData />")

    'Structure Moon Data
    For Each e_SunRec In xD_Sun.ChildNodes(0).ChildNodes
      dSC = CDbl(e_SunRec.GetAttribute("AltD"))

      ' Samples with AltD below -100 are passed over without a Moon lookup.
      If dSC >= -100 Then
        d_Date = Date.Parse(e_SunRec.GetAttribute("Date"))
        s_Time = e_SunRec.GetAttribute("Time")
        ' Uses the same '24:00' handling as p_RSIsClose: such a sample is placed at 23:59:59,
        ' because a Date cannot hold hour 24.
        If s_Time = "24:00" Then
          _dTZ = New Date(d_Date.Year, d_Date.Month, d_Date.Day, 23, 59, 59)
        Else
          _dTZ = New Date(d_Date.Year, d_Date.Month, d_Date.Day, CInt(s_Time.Substring(0, 2)), CInt(s_Time.Substring(3, 2)), 0)
        End If
        ' A request from _dTZ to _dTZ gives the Moon at the sample time as the first record of the
        ' returned document.
        xD_Moon = me_AstroTBox.LunaPositions(_dTZ, _dTZ, c1, 1)

        If p_AltIsClose(e_SunRec, xD_Moon.ChildNodes(0).ChildNodes(0), CDbl(txtIsWithin.Text), CDbl(txtIWPlusMinus.Text)) Then
          ' The matching Sun record is copied into the results document and gains the Moon's
          ' altitude and azimuth as Alt2/AltD2/Azi2/AziD2. It is also tagged with its 'MMM yyyy'
          ' month, which the table stage selects on.
          e_AOERoot = xD_AOEResults.ImportNode(e_SunRec, True)
          e_AOERoot.SetAttribute("Alt2", AppFrame.AF_Utils.GetXMLText(xD_Moon.ChildNodes(0).ChildNodes(0), "Alt", True, "", ""))
          e_AOERoot.SetAttribute("AltD2", AppFrame.AF_Utils.GetXMLText(xD_Moon.ChildNodes(0).ChildNodes(0), "AltD", True, "", ""))
          e_AOERoot.SetAttribute("Azi2", AppFrame.AF_Utils.GetXMLText(xD_Moon.ChildNodes(0).ChildNodes(0), "Azi", True, "", ""))
          e_AOERoot.SetAttribute("AziD2", AppFrame.AF_Utils.GetXMLText(xD_Moon.ChildNodes(0).ChildNodes(0), "AziD", True, "", ""))
          e_AOERoot.SetAttribute("Month", _dTZ.ToString("MMM yyyy"))
          xD_AOEResults.ChildNodes(0).AppendChild(e_AOERoot)
          e_AOERoot = Nothing
        End If

        xD_Moon = Nothing
      End If
    Next

    'Create Tables
    Dim b_RowBuilt As Boolean
    ' i_CRT is the 1-based number of the first month in the band; xnl_Days holds one node list per
    ' band column.
    Dim i_CRT As Integer = 1
    Dim xnl_Days(i_Cols - 1) As XmlNodeList

    While i_CRT <= i_Rows
      If i_CRT <> 1 Then
        sb_Results.Append("<TR><TD>&nbsp;</TD></TR><TR><TD>&nbsp;</TD></TR><TR><TD>&nbsp;</TD></TR>")
      End If

      sb_Results.Append("<TR>")
      For i_Col = 1 To Math.Min(i_Cols, i_Rows - i_CRT + 1)
        d_Month = dF.AddMonths(i_CRT + (i_Col - 1) - 1)
        sb_Results.Append("<TD BGCOLOR='OLIVE' ALIGN='CENTER' STYLE='FONT-WEIGHT:BOLD;' COLSPAN='" & i_ColLimit & "'>" & d_Month.ToString("MMM yyyy") & "</TD>")
      Next
      sb_Results.Append("</TR>")

      sb_Results.Append("<TR>")
      For i_Col = 1 To Math.Min(i_Cols, i_Rows - i_CRT + 1)
        s_HeaderBG = " BGCOLOR='OLIVE'" : sb_Results.Append("<TD" & s_HeaderBG & ">&nbsp;</TD>")
        s_HeaderBG = " BGCOLOR='SILVER' COLSPAN='3'" : sb_Results.Append("<TD" & s_HeaderBG & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Moon</TD>")
        s_HeaderBG = " BGCOLOR='CYAN'" : sb_Results.Append("<TD" & s_HeaderBG & " ALIGN='CENTER' STYLE='FONT-WEIGHT:BOLD;' COLSPAN='2'>Sun</TD>")
        ' The spacer cell goes only between month columns, never after the last one.
        If i_Col <> Math.Min(i_Cols, i_Rows - i_CRT + 1) Then sb_Results.Append("<TD>&nbsp;</TD>")
      Next
      sb_Results.Append("</TR>")

      sb_Results.Append("<TR>")
      For i_Col = 1 To Math.Min(i_Cols, i_Rows - i_CRT + 1)
        s_HeaderBG = " BGCOLOR='OLIVE'" : sb_Results.Append("<TD" & s_HeaderBG & ">&nbsp;</TD>")
        s_HeaderBG = " BGCOLOR='SILVER'" : sb_Results.Append("<TD" & s_HeaderBG & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Altitude</TD>")
        sb_Results.Append("<TD BGCOLOR='SILVER'>&nbsp;</TD>")
        sb_Results.Append("<TD" & s_HeaderBG & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Azimuth</TD>")
        s_HeaderBG = " BGCOLOR='CYAN'" : sb_Results.Append("<TD" & s_HeaderBG & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Altitude</TD><TD" & s_HeaderBG & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Azimuth</TD>")
        If i_Col <> Math.Min(i_Cols, i_Rows - i_CRT + 1) Then sb_Results.Append("<TD>&nbsp;</TD>")
      Next
      sb_Results.Append("</TR>")

      ' Lists are fetched for both columns, even in a final one-month band. The month after the
      ' range has no records, so that column's cells come out blank.
      For i_Indx = 0 To i_Cols - 1
        d_Month = dF.AddMonths(i_CRT - 1 + i_Indx)
        xnl_Days(i_Indx) = xD_AOEResults.ChildNodes(0).SelectNodes("AOE[@Month='" & d_Month.ToString("MMM yyyy") & "']")
      Next
      i_SCHIteration = 0

      ' Row k writes the k-th match of each month side by side, or a blank seven-wide cell where a
      ' month has run out. At least one row is written per band.
      Do
        b_RowBuilt = False : i_SCHIteration += 1
        sb_Results.Append("<TR>")
        For i_Indx = 0 To i_Cols - 1
          If i_SCHIteration <= xnl_Days(i_Indx).Count Then
            e_MoonRec = xnl_Days(i_Indx).Item(i_SCHIteration - 1)
            s_Date = e_MoonRec.GetAttribute("Date") : sb_Results.Append("<TD BGCOLOR='OLIVE'>" & s_Date & " " & e_MoonRec.GetAttribute("Time") & "</TD>")
            ' The phase lookup reuses the record's own Date text as its key.
            s_IMG = "<TD>&nbsp;</TD>" : e_Phase = xD_Phase.ChildNodes(0).SelectSingleNode("Phase[@Date='" & s_Date & "']")
            If Not e_Phase Is Nothing Then
              s_IMG = "<TD>" & p_GetPhaseIMG(e_Phase.GetAttribute("Name")) & "</TD>"
            End If
            ' The Moon columns come from the Alt2/Azi2 attributes added above, with the phase
            ' image between them; the Sun columns use the record's own Alt and Azi.
            sb_Results.Append("<TD>" & e_MoonRec.GetAttribute("Alt2") & "</TD>" & s_IMG & "<TD>" & e_MoonRec.GetAttribute("Azi2") & "</TD>")
            sb_Results.Append("<TD>" & e_MoonRec.GetAttribute("Alt") & "</TD><TD>" & e_MoonRec.GetAttribute("Azi") & "</TD>")
            If i_Indx <> i_Cols - 1 Then sb_Results.Append("<TD>&nbsp;</TD>")
          Else
            sb_Results.Append("<TD COLSPAN='" & i_ColLimit & "'>&nbsp;</TD>")
          End If
          ' The loop continues while some month still has records after this row. For example,
          ' counts 3 and 1 stop after the third row, since 3 < 3 and 3 < 1 are both false.
          b_RowBuilt = b_RowBuilt Or i_SCHIteration < xnl_Days(i_Indx).Count
        Next
        sb_Results.Append("</TR>")
      Loop While b_RowBuilt
      i_CRT += i_Cols
    End While

    sb_Results.Append("</TABLE>")
    ' Setting innerHTML replaces any earlier report in me_AstroDoc.
    me_AstroDoc.body.innerHTML = sb_Results.ToString

    Me.Cursor = oCursor
  End Sub
#End Region
#End Region
End Class
