' Builds the HTML shown by the form's sun and moon views and the settings those views need.
' p_DTPlot reads the date, offset, interval and location inputs and asks me_AstroTBox for moon and
' sun positions over one day. It copies those results into one parameter document, in the order
' moon then sun, and passes it to p_SetupGL and p_DTHTML_Build. p_RSTimes_Build lays out rise and
' set times as a grid of month columns and day rows, calling p_BuildRSTime for each object on each
' day and p_GetPhaseIMG on days that have a phase. p_LunaPhases_Build spreads phase dates across
' four columns. p_EnableDisableControls shows only the browser that belongs to the selected radio
' button.
Imports LB_BalloonHelp.clsBalloonHelp
Imports RN = RegNum.RegNumSupport
Imports System.Xml
Imports System.Data.OleDb

Imports AppFrame
Imports AstroTBox

Partial Public Class frmPTBox
    Inherits AppFrame.AF_TemplateForm

    ''' <summary>
    ''' Reads AltD and AziD from each element, so a missing or non-numeric attribute makes CDbl
    ''' throw. The result is True when the gap between the two adjusted altitudes lies inside the
    ''' closed band d_Diff ± d_Var.
    ''' </summary>
    Private Function p_AltIsClose(ByVal e_AOE1 As System.Xml.XmlElement, _
                                  ByVal e_AOE2 As System.Xml.XmlElement, _
                                  ByVal d_Diff As Double, _
                                  ByVal d_Var As Double) As Boolean

        '   Return True if Altitude within d_Diff +/- d_Var

        Dim d_Alt1, d_Alt2, d_AltDiff, d_Azi As Double

        d_Alt1 = CDbl(e_AOE1.GetAttribute("AltD"))
        d_Azi = CDbl(e_AOE1.GetAttribute("AziD"))

        d_Alt2 = CDbl(e_AOE2.GetAttribute("AltD"))

        ' A point whose azimuth is past 180 has its altitude mirrored to 180 - altitude, so points
        ' on either side of 180 are compared on one continuous scale.
        If d_Azi > 180 Then
            d_Alt1 = 180 - d_Alt1
        End If

        If CDbl(e_AOE2.GetAttribute("AziD")) > 180 Then
            d_Alt2 = 180 - d_Alt2
        End If

        Dim d_AltDiffMin, d_AltDiffMax As Double

        ' The signs of both arguments are dropped. When d_Var is larger than d_Diff the lower
        ' bound goes negative, so any gap up to the upper bound passes.
        d_AltDiffMin = Math.Abs(d_Diff) - Math.Abs(d_Var)
        d_AltDiffMax = Math.Abs(d_Diff) + Math.Abs(d_Var)

        d_AltDiff = Math.Abs(d_Alt2 - d_Alt1)

        ' Example: with d_Diff = 10 and d_Var = 2 the band is 8..12. Alt 30 at azimuth 90 against
        ' alt 40 at azimuth 200 becomes 30 against 140, a gap of 110, so the result is False.
        Return d_AltDiffMin <= d_AltDiff And d_AltDiff <= d_AltDiffMax

    End Function

    ''' <summary>
    ''' Appends the rise cell, then s_Phase as given, then the set cell to the caller's builder. A
    ''' moon row therefore gets three cells and any other row gets two.
    ''' </summary>
    Private Sub p_BuildRSTime(ByVal e_AOE As System.Xml.XmlElement, _
                          ByVal s_IMGRise As String, _
                          ByVal s_IMGSet As String, _
                          ByVal s_RiseColour As String, _
                          ByVal s_SetColour As String, _
                          ByVal s_Phase As String, _
                          ByRef s_HTML As System.Text.StringBuilder)

        Dim s_BGColour, s_Rise, s_Set As String
        Dim s_RiseStyle, s_SetStyle As String

        ' When no AOEDate matched the day, nothing is appended at all, so that object adds no
        ' cells to the row.
        If e_AOE IsNot Nothing Then
            ' The caller only passes a non-empty phase cell for the moon, so it doubles as the
            ' moon flag that picks silver over cyan.
            If s_Phase.Length > 0 Then
                s_BGColour = " BGCOLOR='SILVER'"
            Else
                s_BGColour = " BGCOLOR='CYAN'"
            End If

            ' An empty colour means no style attribute, which leaves the time in the default
            ' weight and colour.
            If s_RiseColour.Length = 0 Then
                s_RiseStyle = ""
            Else
                s_RiseStyle = " STYLE='FONT-WEIGHT:BOLD; COLOR:" & s_RiseColour & "'"
            End If

            If s_SetColour.Length = 0 Then
                s_SetStyle = ""
            Else
                s_SetStyle = " STYLE='FONT-WEIGHT:BOLD; COLOR:" & s_SetColour & "'"
            End If

            s_Rise = e_AOE.GetAttribute("Rise")
            s_Set = e_AOE.GetAttribute("Set")

            ' An empty Rise or Set attribute still gets a coloured blank cell, which keeps the
            ' columns aligned.
            If s_Rise.Length = 0 Then
                s_HTML.Append("<TD" & s_BGColour & ">&nbsp;</TD>")
            Else
                s_HTML.Append("<TD VALIGN='CENTER'" & s_BGColour & " " & s_RiseStyle & ">" & s_IMGRise & s_Rise & "</TD>")
            End If

            ' Appended between the rise and set cells, which is where the moon's phase column sits
            ' in the header rows.
            s_HTML.Append(s_Phase)

            If s_Set.Length = 0 Then
                s_HTML.Append("<TD" & s_BGColour & ">&nbsp;</TD>")
            Else
                s_HTML.Append("<TD VALIGN='CENTER'" & s_BGColour & " " & s_SetStyle & ">" & s_IMGSet & s_Set & "</TD>")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows one calendar day of positions. Only the date part of txtDateFrom is used, and the
    ''' method returns silently if any input is not numeric or not a date.
    ''' </summary>
    Private Sub p_DTPlot()

        '   Run only if all parameters input

        If Not (IsNumeric(txtGMTDeviation.Text) And _
                IsDate(txtDateFrom.Text) And _
                IsNumeric(txtDTInterval.Text)) Then Return

        Dim dt_From, dt_To As Date
        Dim e_Times2, e_Times1 As XmlDocument
        Dim e_Times As XmlElement
        Dim i_Interval As Integer
        Dim crs_Old As Cursor

        dt_From = Date.Parse(txtDateFrom.Text)

        ' The window runs from midnight to 23:59:59 on the same day, so txtDateTo plays no part
        ' here.
        dt_From = New Date(dt_From.Year, dt_From.Month, dt_From.Day, 0, 0, 0)
        dt_To = New Date(dt_From.Year, dt_From.Month, dt_From.Day, 23, 59, 59)

        ' IsNumeric accepts decimals, and CInt rounds them to even. For example, 2.5 becomes 2.
        i_Interval = CInt(txtDTInterval.Text)

        ' The old cursor is only restored at the end of the method.
        crs_Old = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        '   Setup Co-ordinates

        Dim o_Coord As New AstroTBox.AstroTBox.CoOrd_LatLon

        o_Coord.UTDeviation = CDbl(txtGMTDeviation.Text)
        o_Coord.Latitude.DegreesDec = llbLat.DegreesDec
        o_Coord.Longitude.DegreesDec = llbLon.DegreesDec

        '   Build dummy XML element to hold parameters

        Dim e_Params As New XmlDocument

        ' The root AOEs element carries the Forward and Bearing options. The position results
        ' become its children.
        e_Params.LoadXml("<AOEs Forward=""n"" Bearing=""0"" />")

        If chkForward.Checked Then
            AF_Utils.SetXMLAttribute(e_Params.ChildNodes(0), "Forward", "y")
        End If

        AF_Utils.SetXMLAttribute(e_Params.ChildNodes(0), "Bearing", txtBearing.Text)

        '   Find Luna positions if request has been made

        If chkDTMoon.Checked Then
            ' The moon is appended before the sun, so when both are requested the moon is child 0
            ' and the sun is child 1. When only the sun is requested, it becomes child 0.
            e_Times1 = me_AstroTBox.LunaPositions(dt_From, dt_To, o_Coord, i_Interval)
            ' The results belong to another XmlDocument, so they must be imported before
            ' AppendChild can accept them.
            e_Times = CType(e_Params.ImportNode(e_Times1.ChildNodes(0), True), XmlElement)
            e_Params.ChildNodes(0).AppendChild(e_Times)
        End If

        '   Find solar positions if request has been made

        If chkDTSun.Checked Then
            e_Times2 = me_AstroTBox.SunPositions(dt_From, dt_To, o_Coord, i_Interval)
            e_Times = CType(e_Params.ImportNode(e_Times2.ChildNodes(0), True), XmlElement)
            e_Params.ChildNodes(0).AppendChild(e_Times)
        End If

        ' The same document feeds both p_SetupGL and the HTML table.
        p_SetupGL(e_Params)
        Me.me_DTDoc.body.innerHTML = p_DTHTML_Build(e_Params)

        e_Times2 = Nothing
        e_Times1 = Nothing
        e_Times = Nothing
        e_Params = Nothing

        Me.Cursor = crs_Old

    End Sub

    Private Function p_DTHTML_Build(ByVal e_DTTimes As System.Xml.XmlDocument) As String

        ' With neither object requested, the function exits without assigning a value and so
        ' returns Nothing.
        If e_DTTimes.ChildNodes(0).ChildNodes.Count = 0 Then Exit Function

        Dim e_Luna, e_Sun As XmlElement
        Dim d_Alt As Double
        Dim s_BGCol As String
        Dim sb_HTML, sb_HTML1, sb_HTML2 As System.Text.StringBuilder
        Dim s_Luna As String
        Dim i_Luna, i_Sun As Integer
        Dim i_LunaCnt, i_SunCnt As Integer

        ' The first child fills the left three columns whatever object it is. The second child
        ' exists only when both boxes were ticked.
        e_Luna = e_DTTimes.ChildNodes(0).ChildNodes(0)
        e_Sun = Nothing

        If e_DTTimes.ChildNodes(0).ChildNodes.Count > 1 Then
            e_Sun = e_DTTimes.ChildNodes(0).ChildNodes(1)
        End If

        sb_HTML = New System.Text.StringBuilder("<TABLE CELLSPACING='0' CELLPADDING='4' ALIGN='CENTER' STYLE='FONT-FAMILY:Arial; FONT-SIZE:9pt'>")

        s_Luna = AF_Utils.GetXMLText(e_Luna, "Object", True, "", "")

        ' The left header is olive-green for the moon and yellow otherwise, which covers the
        ' sun-only case.
        If s_Luna = "Moon" Then
            s_BGCol = "BGCOLOR='#939463'"
        Else
            s_BGCol = "BGCOLOR='#FFFF00'"
        End If

        sb_HTML.Append("<TR><TD " & s_BGCol & " COLSPAN='3' ALIGN='CENTER'>" & s_Luna & "</TD>")

        If e_Sun IsNot Nothing Then
            s_Luna = AF_Utils.GetXMLText(e_Sun, "Object", True, "", "")
            sb_HTML.Append("<TD>&nbsp;</TD><TD BGCOLOR='#FFFF00' COLSPAN='3' ALIGN='CENTER'>" & s_Luna & "</TD>")
        End If

        sb_HTML.Append("</TR>")
        sb_HTML.Append("<TR><TD " & s_BGCol & " ALIGN='CENTER'>Time</TD><TD " & s_BGCol & " ALIGN='CENTER'>Altitude</TD><TD " & s_BGCol & " ALIGN='CENTER'>Azimuth</TD>")

        If e_Sun IsNot Nothing Then
            sb_HTML.Append("<TD STYLE='WIDTH:15px;'>&nbsp;</TD><TD BGCOLOR='#FFFF00' ALIGN='CENTER'>Time</TD><TD BGCOLOR='#FFFF00' ALIGN='CENTER'>Altitude</TD><TD BGCOLOR='#FFFF00' ALIGN='CENTER'>Azimuth</TD>")
        End If

        sb_HTML.Append("</TR>")

        '   The following StringBuilders are used to hold the most recent cell data for a row

        sb_HTML1 = New System.Text.StringBuilder("")
        sb_HTML2 = New System.Text.StringBuilder("")

        ' Each child element of an object is one time sample. A missing second object counts as
        ' zero samples.
        i_LunaCnt = e_Luna.ChildNodes.Count

        If e_Sun Is Nothing Then
            i_SunCnt = 0
        Else
            i_SunCnt = e_Sun.ChildNodes.Count
        End If

        i_Luna = 0
        i_Sun = 0

        ' Both lists are walked by the same index, so row i pairs sample i of each object by
        ' position, not by its Time value. The loop runs until the longer list ends. For example,
        ' 3 moon samples and 5 sun samples give 5 passes, and the last two have sun cells only.
        Do While i_Luna < i_LunaCnt Or i_Sun < i_SunCnt

            '   Add Luna time if it is above the horizon

            sb_HTML1.Length = 0

            If i_Luna < i_LunaCnt Then

                d_Alt = CDbl(AF_Utils.GetXMLText(e_Luna.ChildNodes(i_Luna), "AltD", True, "", ""))
                ' Samples at or below the horizon (AltD <= 0) add no cells, so they never produce
                ' a row on their own.
                If d_Alt > 0 Then
                    sb_HTML1.Append("<TD>" & AF_Utils.GetXMLText(e_Luna.ChildNodes(i_Luna), "Time", True, "", "") & "</TD>")
                    sb_HTML1.Append("<TD>" & AF_Utils.GetXMLText(e_Luna.ChildNodes(i_Luna), "Alt", True, "", "") & "</TD>")
                    sb_HTML1.Append("<TD>" & AF_Utils.GetXMLText(e_Luna.ChildNodes(i_Luna), "Azi", True, "", "") & "</TD>")
                Else
                End If
            End If

            '   Add Sun time if it is above the horizon

            sb_HTML2.Length = 0

            ' The count test also keeps e_Sun from being dereferenced when it is Nothing, because
            ' i_SunCnt is 0 then.
            If i_SunCnt > 0 AndAlso i_Sun < i_SunCnt Then

                d_Alt = CDbl(AF_Utils.GetXMLText(e_Sun.ChildNodes(i_Sun), "AltD", True, "", ""))
                If d_Alt > 0 Then
                    sb_HTML2.Append("<TD>" & AF_Utils.GetXMLText(e_Sun.ChildNodes(i_Sun), "Time", True, "", "") & "</TD>")
                    sb_HTML2.Append("<TD>" & AF_Utils.GetXMLText(e_Sun.ChildNodes(i_Sun), "Alt", True, "", "") & "</TD>")
                    sb_HTML2.Append("<TD>" & AF_Utils.GetXMLText(e_Sun.ChildNodes(i_Sun), "Azi", True, "", "") & "</TD>")
                Else
                End If
            End If

            ' A row is written only if at least one side is above the horizon. The missing side is
            ' padded with three empty cells plus the spacer so the columns stay aligned.
            If sb_HTML1.Length > 0 Or sb_HTML2.Length > 0 Then
                sb_HTML.Append("<TR>")

                If sb_HTML1.Length > 0 And sb_HTML2.Length > 0 Then
                    sb_HTML.Append(sb_HTML1.ToString & "<TD>&nbsp;</TD>" & sb_HTML2.ToString)
                ElseIf sb_HTML1.Length > 0 Then
                    sb_HTML.Append(sb_HTML1.ToString & "<TD>&nbsp;</TD><TD></TD><TD></TD><TD></TD>")
                ElseIf sb_HTML2.Length > 0 Then
                    sb_HTML.Append("<TD></TD><TD></TD><TD></TD><TD>&nbsp;</TD>" & sb_HTML2.ToString)
                End If

                sb_HTML.Append("</TR>")
            End If

            i_Luna += 1
            i_Sun += 1
        Loop

        sb_HTML.Append("</TABLE>")

        p_DTHTML_Build = sb_HTML.ToString

    End Function

    Private Sub p_EnableDisableControls()

        ' txtDateTo is disabled in the day-plot mode because that view only uses the start date.
        ' Each browser control is visible only when its own radio button is selected.
        txtDateTo.Enabled = Not rbDTPlot.Checked
        pbAstro.Visible = rbDTPlot.Checked
        wbLunaPhases.Visible = rbLunaPhases.Checked
        wbIsWithin.Visible = rbIsWithin.Checked
        wbDT.Visible = rbDTPlot.Checked
        wbRS.Visible = rbRiseSet.Checked
        wbRSWithin.Visible = rbRSWithin.Checked

    End Sub

    ''' <summary>
    ''' Lays phase dates into a table with columns New, First Quarter, Full and Last Quarter. Each
    ''' phase after the first is placed in the next column in order, whatever its Name says.
    ''' </summary>
    Private Function p_LunaPhases_Build(ByVal e_xmlPhases As System.Xml.XmlDocument) As String

        Dim e_Phase As XmlElement
        Dim i_i, i_Start, i_Col As Integer
        Dim s_Curr, s_Date As String
        Dim sb_HTML As System.Text.StringBuilder

        sb_HTML = New System.Text.StringBuilder("<TABLE WIDTH='55%' ALIGN='CENTER' STYLE='FONT-FAMILY:Arial; FONT-SIZE:9pt'>")

        ' i_Col is the column (1 to 4) that the next date will fill.
        i_Col = 1

        sb_HTML.Append("<TR BGCOLOR='SILVER'>" & _
                       "<TD STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>New Moon</TD>" & _
                       "<TD STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>First Quarter</TD>" & _
                       "<TD STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Full Moon</TD>" & _
                       "<TD STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Last Quarter</TD>" & _
                       "</TR>")

        '   Loop thru each phase and fill a table

        For Each e_Phase In e_xmlPhases.ChildNodes(0).ChildNodes

            If i_Col = 1 Then sb_HTML.Append("<TR>")

            s_Curr = e_Phase.GetAttribute("Name")
            s_Date = e_Phase.GetAttribute("Date")

            ' Indent to correct relative column

            If e_Phase Is e_xmlPhases.ChildNodes(0).ChildNodes(0) Then
                ' Only the first phase sets the starting column. An unrecognised name leaves
                ' i_Start at 0, so no padding is added.
                Select Case s_Curr
                    Case "NM"
                        i_Start = 1
                    Case "FQ"
                        i_Start = 2
                    Case "FM"
                        i_Start = 3
                    Case "LQ"
                        i_Start = 4
                End Select
                ' Example: a first phase of FM gives i_Start = 3, so two blank cells are added and
                ' the date lands in column 3.
                For i_i = 1 To i_Start - i_Col
                    sb_HTML.Append("<TD>&nbsp;</TD>")
                    i_Col += 1
                Next i_i

            End If

            sb_HTML.Append("<TD>" & s_Date & "</TD>")

            ' After column 4 the position wraps back to 1 and the row is closed.
            If i_Col = 4 Then
                i_Col = 1
            Else
                i_Col += 1
            End If

            If i_Col = 1 Then
                sb_HTML.Append("</TR>")
            End If
        Next e_Phase

        ' Closes a final row that ended before column 4. An empty phase list leaves only the
        ' header row.
        If i_Col <> 1 Then
            sb_HTML.Append("</TR>")
        End If

        sb_HTML.Append("</TABLE>")

        p_LunaPhases_Build = sb_HTML.ToString

    End Function

    Private Function p_GetPhaseIMG(ByVal s_Phase As String) As String

        ' Image files are looked for in the executable's directory, and the full local path is
        ' written into the SRC attribute.
        Dim s_Path As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        Dim s_HTML As String = ""

        ' Any code other than NM, FQ, FM or LQ returns an empty string, so no image is shown.
        Select Case s_Phase
            Case "NM"
                s_HTML = "<IMG SRC='" & s_Path & "\PC_LunaPhase_NM.gif' ALT='New Moon' />"

            Case "FQ"
                s_HTML = "<IMG SRC='" & s_Path & "\PC_LunaPhase_FQ.gif' ALT='First Quarter' />"

            Case "FM"
                s_HTML = "<IMG SRC='" & s_Path & "\PC_LunaPhase_FM.gif' ALT='Full Moon' />"

            Case "LQ"
                s_HTML = "<IMG SRC='" & s_Path & "\PC_LunaPhase_LQ.gif' ALT='Last Quarter' />"

        End Select

        p_GetPhaseIMG = s_HTML

    End Function

    ''' <summary>
    ''' Draws bands of month columns with up to 31 day rows each. Returns Nothing when the document
    ''' has no object elements.
    ''' </summary>
    Private Function p_RSTimes_Build(ByVal e_RSTimes As System.Xml.XmlDocument, ByVal e_LunaPhases As System.Xml.XmlDocument) As String

        '   Run only if some date has been found

        If e_RSTimes.ChildNodes(0).ChildNodes.Count = 0 Then Exit Function

        Dim e_Object1, e_Object2 As XmlElement
        Dim e_AOETime As XmlElement
        Dim e_Phase As XmlElement
        Dim i_MonthCol, i_Month As Integer
        Dim i_DaysInterval, i_Months, i_Days, i_DayStart, i_DayEnd As Integer
        Dim i_Rem, i_SkipWeeks, i_Days1, i_MCalc As Integer
        Dim i_Day As Integer
        Dim dt_1, dt_2 As Date
        Dim dt_Month, dt_Day As Date
        Dim s_ColStyle As String
        Dim sb_HTML As System.Text.StringBuilder
        Dim s_Type As String
        Dim s_Phase As String

        ' Object 1 sets the date range and whether there is a phase column. Object 2 is optional
        ' and always gets two cells, rise and set.
        e_Object1 = e_RSTimes.ChildNodes(0).ChildNodes(0)
        e_Object2 = Nothing

        If e_RSTimes.ChildNodes(0).ChildNodes.Count > 1 Then
            e_Object2 = e_RSTimes.ChildNodes(0).ChildNodes(1)
        End If

        ' The span runs from the first to the last AOEDate of object 1, so object 2 is assumed to
        ' cover the same days.
        dt_1 = CDate(AF_Utils.GetXMLText(e_Object1.ChildNodes(0), "Date", True, "", ""))
        dt_2 = CDate(AF_Utils.GetXMLText(e_Object1.LastChild, "Date", True, "", ""))

        i_Days = DateDiff(DateInterval.Day, dt_1, dt_2) + 1
        ' Counts calendar months touched. For example, 20 Jan to 5 Mar gives a DateDiff of 2, so 3
        ' months.
        i_Months = DateDiff(DateInterval.Month, dt_1, dt_2) + 1

        ' i_DaysInterval is the cell width of one month column: day, rise, set and spacer (4),
        ' plus two cells for a second object (6). i_SkipWeeks is the number of month columns per
        ' band: 6 for one object and 4 for two.
        If e_Object2 Is Nothing Then
            i_DaysInterval = 4
            i_SkipWeeks = 6
        Else
            i_DaysInterval = 6
            i_SkipWeeks = 4
        End If

        s_Type = AF_Utils.GetXMLText(e_Object1, "Object", True, "", "")
        ' A moon first object adds a phase cell between rise and set, so the width grows by one.
        If s_Type = "Moon" Then
            i_DaysInterval += 1
        End If

        '   The following capture the scenario when the span covers parts of two months
        '   day(s) on the left at the start date and on the right for the end date

        i_Rem = 0
        i_Days1 = 1

        ' This applies when the span covers parts of exactly two months with a gap of days between
        ' them. For example, 20 Jan to 10 Feb gives i_Rem = 9, and rows for days 11 to 19 are
        ' skipped because neither month has data on them.
        If i_Months = 2 And dt_1.Day > (dt_2.Day + 1) Then
            i_Rem = dt_1.Day - dt_2.Day - 1
            i_Days1 = dt_2.Day + 2
        End If

        sb_HTML = New System.Text.StringBuilder("<TABLE CELLSPACING='0' CELLPADDING='4' ALIGN='CENTER' STYLE='FONT-FAMILY:Arial; FONT-SIZE:9pt'>")

        i_MCalc = 1 : i_DayStart = dt_1.Day : i_DayEnd = dt_2.Day

        '   Loop thru the months

        If i_Months = 1 Then
            ' For a single month the rows start at dt_1 itself, not at day 1. For longer spans,
            ' i_Day maps directly to the day of the month.
            dt_Month = dt_1
        Else
            dt_Month = New Date(dt_1.Year, dt_1.Month, 1)
        End If

        ' i_MCalc is the 1-based index of the first month in the current band.
        While i_MCalc <= i_Months
            For i_Day = 1 To 31

                If i_Day = 1 Then

                    '   Put headers (Month, all days, all Objects) for each month column

                    If i_MCalc <> 1 Then
                        ' Every band after the first begins with three blank spacer rows.
                        sb_HTML.Append("<TR><TD>&nbsp;</TD></TR>" & _
                                       "<TR><TD>&nbsp;</TD></TR>" & _
                                       "<TR><TD>&nbsp;</TD></TR>")
                    End If

                    '   Setup Month Header displayed above the days

                    sb_HTML.Append("<TR>")

                    '   For each month column in the span

                    For i_MonthCol = 1 To System.Math.Min(i_SkipWeeks, (i_Months - i_MCalc + 1))
                        ' Month column i_MonthCol shows month (i_MCalc + i_MonthCol - 1) of the
                        ' span. It spans the full width so it sits above that month's day cells.
                        dt_Day = dt_Month.AddMonths(((i_MCalc + (i_MonthCol - 1)) - 1))
                        sb_HTML.Append("<TD BGCOLOR='OLIVE' ALIGN='CENTER' STYLE='FONT-WEIGHT:BOLD;' COLSPAN='" & i_DaysInterval & "'>" & dt_Day.ToString("MMM yyyy") & "</TD>")
                    Next i_MonthCol

                    sb_HTML.Append("</TR>")

                    '   Setup Type Header (Name) displayed above the days

                    sb_HTML.Append("<TR>")

                    '   For each month column in the span

                    For i_MonthCol = 1 To System.Math.Min(i_SkipWeeks, (i_Months - i_MCalc + 1))

                        If i_MonthCol = 1 Then
                            s_ColStyle = " BGCOLOR='OLIVE'"
                        Else
                            s_ColStyle = ""
                        End If

                        ' The leading blank cell sits above the day-number column, which is olive
                        ' only in the first month column.
                        sb_HTML.Append("<TD" & s_ColStyle & ">&nbsp;</TD>")

                        s_Type = AF_Utils.GetXMLText(e_Object1, "Object", True, "", "")

                        If s_Type = "Moon" Then
                            s_ColStyle = " BGCOLOR='SILVER' COLSPAN='3'"
                        Else
                            s_ColStyle = " BGCOLOR='CYAN' COLSPAN='2'"
                        End If

                        ' Spans 3 cells for the moon (rise, phase, set) or 2 otherwise, matching
                        ' the cells that p_BuildRSTime writes.
                        sb_HTML.Append("<TD" & s_ColStyle & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>" & s_Type & "</TD>")

                        If e_Object2 IsNot Nothing Then

                            '   2nd Object used

                            s_Type = AF_Utils.GetXMLText(e_Object2, "Object", True, "", "")

                            If s_Type = "Moon" Then
                                s_ColStyle = " BGCOLOR='SILVER'"
                            Else
                                s_ColStyle = " BGCOLOR='CYAN'"
                            End If

                            sb_HTML.Append("<TD" & s_ColStyle & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER' COLSPAN='2'>" & s_Type & "</TD>")

                        End If

                        sb_HTML.Append("<TD>&nbsp;</TD>")

                    Next i_MonthCol

                    sb_HTML.Append("</TR>")

                    '   Big Rise/Set for each Object

                    sb_HTML.Append("<TR>")

                    '   For each month column in the span

                    For i_MonthCol = 1 To System.Math.Min(i_SkipWeeks, (i_Months - i_MCalc + 1))

                        If i_MonthCol = 1 Then
                            s_ColStyle = " BGCOLOR='OLIVE'"
                        Else
                            s_ColStyle = ""
                        End If

                        sb_HTML.Append("<TD" & s_ColStyle & ">&nbsp;</TD>")

                        s_Type = AF_Utils.GetXMLText(e_Object1, "Object", True, "", "")

                        If s_Type = "Moon" Then
                            s_ColStyle = " BGCOLOR='SILVER'"
                        Else
                            s_ColStyle = " BGCOLOR='CYAN'"
                        End If

                        sb_HTML.Append("<TD" & s_ColStyle & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Rise</TD>")

                        ' This gap sits above the moon's phase cell.
                        If s_Type = "Moon" Then
                            sb_HTML.Append("<TD BGCOLOR='SILVER'>&nbsp;</TD>")
                        End If

                        sb_HTML.Append("<TD" & s_ColStyle & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Set</TD>")

                        If e_Object2 IsNot Nothing Then
                            s_Type = AF_Utils.GetXMLText(e_Object2, "Object", True, "", "")
                            If s_Type = "Moon" Then
                                s_ColStyle = " BGCOLOR='SILVER'"
                            Else
                                s_ColStyle = " BGCOLOR='CYAN'"
                            End If
                            sb_HTML.Append("<TD" & s_ColStyle & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Rise</TD>" & _
                                           "<TD" & s_ColStyle & " STYLE='FONT-WEIGHT:BOLD;' ALIGN='CENTER'>Set</TD>")
                        End If

                        sb_HTML.Append("<TD>&nbsp;</TD>")

                    Next i_MonthCol

                    sb_HTML.Append("</TR>")

                End If

                '   Start a row for a complete days times - rise and set times

                If i_Rem = 0 Or (i_Day <= i_DayEnd Or (i_Day >= i_DayStart)) Then

                    ' A row is written unless the day falls in the gap computed from i_Rem.
                    sb_HTML.Append("<TR>")

                    '   Loop thru each month column in the span

                    For i_MonthCol = 1 To System.Math.Min(i_SkipWeeks, (i_Months - i_MCalc + 1))

                        ' i_Month holds the column's month before the day offset is added. A day
                        ' that rolls past its month end can then be detected (for example Feb plus
                        ' 29 days gives 2 Mar).
                        dt_Day = dt_Month.AddMonths(((i_MCalc + (i_MonthCol - 1)) - 1))
                        i_Month = dt_Day.Month
                        dt_Day = dt_Day.AddDays(i_Day - 1)

                        ' And binds tighter than Or, so days before dt_1 are blanked only in the
                        ' first column of the first band. Days after dt_2 and days past the month
                        ' end are blanked in every column.
                        If i_MonthCol = 1 And i_MCalc = 1 And dt_Day < dt_1 Or dt_Day > dt_2 Or _
                            dt_Day.Month > i_Month Then
                            sb_HTML.Append("<TD COLSPAN='" & i_DaysInterval & "'>&nbsp;</TD>")
                        Else
                            sb_HTML.Append("<TD VALIGN='CENTER' BGCOLOR='OLIVE'>" & dt_Day.ToString("dd") & "</TD>")

                            ' Lookups compare the Date attribute with the culture's "dd MMM yyyy"
                            ' text, so the two must be formatted the same way.
                            e_AOETime = e_Object1.SelectSingleNode("AOEDate[@Date='" & dt_Day.ToString("dd MMM yyyy") & "']")

                            If AF_Utils.GetXMLText(e_Object1, "Object", True, "", "") = "Moon" Then
                                ' Phases are matched by date under the root of e_LunaPhases. Days
                                ' without a phase still get a blank silver cell so the moon's
                                ' three cells stay aligned.
                                e_Phase = e_LunaPhases.ChildNodes(0).SelectSingleNode("Phase[@Date='" & dt_Day.ToString("dd MMM yyyy") & "']")

                                If e_Phase Is Nothing Then
                                    p_BuildRSTime(e_AOETime, "", "", "", "", "<TD BGCOLOR='SILVER'>&nbsp;</TD>", sb_HTML)
                                Else
                                    s_Phase = p_GetPhaseIMG(e_Phase.GetAttribute("Name"))
                                    p_BuildRSTime(e_AOETime, "", "", "", "", "<TD BGCOLOR='SILVER'>" & s_Phase & "</TD>", sb_HTML)
                                End If
                            Else
                                p_BuildRSTime(e_AOETime, "", "", "", "", "", sb_HTML)
                            End If

                            '   Add in the second object

                            If e_Object2 IsNot Nothing Then
                                e_AOETime = e_Object2.SelectSingleNode("AOEDate[@Date='" & dt_Day.ToString("dd MMM yyyy") & "']")
                                ' Object 2 never gets a phase cell, even when it is the moon.
                                p_BuildRSTime(e_AOETime, "", "", "", "", "", sb_HTML)
                            End If

                            sb_HTML.Append("<TD STYLE='WIDTH:15px;'>&nbsp;</TD>")

                        End If

                    Next i_MonthCol

                    sb_HTML.Append("</TR>")

                End If
            Next i_Day

            ' Moves on by a full band. For example, 9 months with one object gives months 1 to 6,
            ' then 7 to 9, with a page break row between bands.
            i_MCalc += i_SkipWeeks
            If i_MCalc <= i_Months Then
                sb_HTML.Append("<TR style='page-break-before:always'><TD></TD></TR>")
            End If
        End While

        sb_HTML.Append("</TABLE>")

        p_RSTimes_Build = sb_HTML.ToString

    End Function

End Class
