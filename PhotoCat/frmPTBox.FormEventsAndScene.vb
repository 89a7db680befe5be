' Implements the event handlers and OpenGL drawing for a form that combines a depth-of-field
' calculator with astronomy tools. Button handlers check the date, GMT offset and
' latitude/longitude inputs, save them under a LocalMachine registry key, and send each checked
' astronomy calculation to a private builder or to AstroTBox. The resulting HTML goes into the
' body of a WebBrowser document captured at load. The sky view renders into a bitmap owned by the
' picture box. p_SetupGL obtains a rendering context, p_InitializeGL sets the camera and builds
' the display lists, and p_DrawScene reads those lists by their fixed numbers 1 to 4.
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Win32

Imports AppFrame
Imports AppFrame.valtetiaOpenGL
Imports AstroTBox

Partial Public Class frmPTBox
	Inherits AF_TemplateForm

#Region "Events"

	Private Sub btnDOFCalc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDOFCalc.Click

		p_DoCalcs()

	End Sub 'btnDOFCalc_Click

	''' <summary>
	''' Reloads both lists from the built-in XML and saves them before rebuilding the table, so the
	''' next load's recall returns the defaults. The table is rebuilt before p_DoCalcs so the
	''' calculations fill rows that already exist.
	''' </summary>
	Private Sub btnUseDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUseDefaults.Click

		me_fStops.LoadXml(mcs_fStops)
		p_Remember_fStops()

		me_FocusDistances.LoadXml(mcs_FocusDistances)
		p_Remember_FDs()

		p_BuildDOFTable()
		p_DoCalcs()

	End Sub

	Private Sub btnCalc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCalc.Click


		' Only valid dates and a numeric GMT offset overwrite the stored values, so a bad entry
		' keeps the last good one. Latitude and longitude are always written.
		Dim loReg As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\ATB\LastUsed")
		If IsDate(txtDateFrom.Text) Then
			loReg.SetValue("DateFrom", txtDateFrom.Text)
		End If
		If IsDate(txtDateTo.Text) Then
			loReg.SetValue("DateTo", txtDateTo.Text)
		End If
		loReg.SetValue("Latitude", llbLat.DegreesDec)
		loReg.SetValue("Longitude", llbLon.DegreesDec)
		If IsNumeric(txtGMTDeviation.Text) Then
			loReg.SetValue("GMT", txtGMTDeviation.Text)
		End If
		loReg.Close()
		loReg = Nothing

		' The same notify object is reused at the end with the "Done" text, so the controller gets
		' the wait message and the completion message from one instance.
		Dim loNotify As AF_Notify = New AF_Notify(Me, Me)
		loNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
		loNotify.Params = "<Data Text=""Calculating. Please wait ..."" Interval=""0"" Beep=""N"" />"
		Controller.Notify(loNotify)

		' Each radio button is tested on its own, and every checked mode runs in this order. Lunar
		' phases use only the UT offset of the coordinates, not latitude or longitude.
		If rbLunaPhases.Checked AndAlso (IsNumeric(txtGMTDeviation.Text) And IsDate(txtDateFrom.Text) And IsDate(txtDateTo.Text)) Then

			Dim loCoOrds As AstroTBox.AstroTBox.CoOrd_LatLon = New AstroTBox.AstroTBox.CoOrd_LatLon()
			loCoOrds.UTDeviation = CDbl(txtGMTDeviation.Text)
			Dim lxml_Data As XmlDocument = me_AstroTBox.LunaPhases(CDate(txtDateFrom.Text), CDate(txtDateTo.Text), loCoOrds)
			me_LPDoc.body.innerHTML = p_LunaPhases_Build(lxml_Data)
		End If

		If rbRiseSet.Checked AndAlso (IsNumeric(txtGMTDeviation.Text) And IsDate(txtDateFrom.Text) And IsDate(txtDateTo.Text)) Then

			Dim loCurrentCursor As System.Windows.Forms.Cursor = Cursor
			Cursor = System.Windows.Forms.Cursors.WaitCursor

			' Some set-up
			Dim loCoOrds As AstroTBox.AstroTBox.CoOrd_LatLon = New AstroTBox.AstroTBox.CoOrd_LatLon()
			loCoOrds.UTDeviation = CDbl(txtGMTDeviation.Text)
			loCoOrds.Latitude.DegreesDec = llbLat.DegreesDec
			loCoOrds.Longitude.DegreesDec = llbLon.DegreesDec

			' Results are gathered under one <AOEs> root. Each result's root is imported with its
			' subtree because the nodes belong to another XmlDocument and cannot be appended
			' across documents. The moon phase document goes to p_RSTimes_Build separately from
			' this root.
			Dim lxml_AOEs As XmlDocument = New XmlDocument()
			lxml_AOEs.LoadXml("<AOEs />")
			Dim lxml_MoonData As XmlDocument = Nothing
			Dim lxmlNew_AOE As XmlNode
			Dim lxml_Data As XmlDocument

			If chkRSMoon.Checked Then
				' Calculate the lunar phases
				lxml_MoonData = me_AstroTBox.LunaPhases(CDate(txtDateFrom.Text), CDate(txtDateTo.Text), loCoOrds)
				lxml_Data = me_AstroTBox.LunaRSTimes(CDate(txtDateFrom.Text), CDate(txtDateTo.Text), loCoOrds)
				lxmlNew_AOE = lxml_AOEs.ImportNode(lxml_Data.ChildNodes(0), True)
				lxml_AOEs.ChildNodes(0).AppendChild(lxmlNew_AOE)
			End If

			If chkRSSun.Checked Then
				lxml_Data = me_AstroTBox.SunRSTimes(CDate(txtDateFrom.Text), CDate(txtDateTo.Text), loCoOrds)
				lxmlNew_AOE = lxml_AOEs.ImportNode(lxml_Data.ChildNodes(0), True)
				lxml_AOEs.ChildNodes(0).AppendChild(lxmlNew_AOE)
			End If

			me_RSDoc.body.innerHTML = p_RSTimes_Build(lxml_AOEs, lxml_MoonData)

			Cursor = loCurrentCursor
		End If

		If rbRSWithin.Checked Then
			p_RSWithin()
		End If

		If rbIsWithin.Checked Then
			p_IsWithin()
		End If

		If rbDTPlot.Checked Then
			p_DTPlot()
		End If

		loNotify.Params = "<Data Text=""Done"" Interval=""2"" Beep=""Y"" />"
		Controller.Notify(loNotify)
		loNotify = Nothing

	End Sub 'btnCalc_Click

	Private Sub btnCoOrds_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCoOrds.Click

		' The coordinates dialog is created once and reused on later clicks. frmPTBox_Closing
		' disposes it.
		If me_CoOrds Is Nothing Then me_CoOrds = New frmCoOrdinates()
		If me_CoOrds.ShowDialog(Me) = DialogResult.OK Then
			Dim lxml_Data As XmlDocument = New XmlDocument()
			lxml_Data.LoadXml(me_CoOrds.Data)
			' The dialog's Data is read as XML whose first child's first child holds LAT, LON and
			' GMT. A missing GMT becomes "0"; LAT and LON get an empty default before the CDbl
			' conversion.
			llbLat.DegreesDec = CDbl(AppFrame.AF_Utils.GetXMLText(lxml_Data.ChildNodes(0).ChildNodes(0), "LAT", True, "", ""))
			llbLon.DegreesDec = CDbl(AppFrame.AF_Utils.GetXMLText(lxml_Data.ChildNodes(0).ChildNodes(0), "LON", True, "", ""))
			txtGMTDeviation.Text = AppFrame.AF_Utils.GetXMLText(lxml_Data.ChildNodes(0).ChildNodes(0), "GMT", True, "0", "")
		End If

	End Sub 'btnCoOrds_Click

	Private Sub frmPTBox_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing

		If me_CoOrds IsNot Nothing Then
			me_CoOrds.Close()
			me_CoOrds.Dispose()
			me_CoOrds = Nothing
		End If

	End Sub 'frmPTBox_Closing

	Private Sub frmPTBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus

		Dim loNotify As AF_Notify
		Dim lsOn As String
		' Tells the controller on every focus whether the registered features are on, sent as PPOn
		' "yes" or "no".
		If gb_IsRegistered Then
			lsOn = "yes"
		Else
			lsOn = "no"
		End If
		loNotify = New AF_Notify(Me, Me)
		loNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_FormActivated
		loNotify.Params = "<Data PPOn=""" & lsOn & """ />"
		Me.Controller.Notify(loNotify)

		loNotify = Nothing

	End Sub

	Private Sub frmPTBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

		' The controller answers the size request by filling pObject, which is cast to a Size.
		Dim loNotify As AF_Notify = New AF_Notify(Me, Me)
		loNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_GetWindowSize
		Me.Controller.Notify(loNotify)
		Me.Size = CType(loNotify.pObject, Size)
		loNotify = Nothing

		' The focus distances and f-stops are recalled before the table is built, so the table
		' uses the saved lists.
		p_Recall_FDs()
		p_Recall_fStops()

		' Each browser is navigated to about:blank before its Document is captured below. The
		' astronomy result browsers take the position of wbIsWithin so they share one area of the
		' form.
		wbPhotoTBox.Navigate("about:blank") : wbPhotoTBox.Size = New Size(952, 296)
		wbIsWithin.Navigate("about:blank") : wbIsWithin.Size = New Size(960, 448)
		wbLunaPhases.Navigate("about:blank") : wbLunaPhases.Size = New Size(960, 448)
		wbLunaPhases.Location = New Point(wbIsWithin.Left, wbIsWithin.Top)
		wbRS.Navigate("about:blank") : wbRS.Size = New Size(960, 448)
		wbRS.Location = New Point(wbIsWithin.Left, wbIsWithin.Top)
		wbRSWithin.Navigate("about:blank") : wbRSWithin.Size = New Size(960, 448)
		wbRSWithin.Location = New Point(wbIsWithin.Left, wbIsWithin.Top)
		wbDT.Navigate("about:blank") : wbDT.Size = New Size(512, 448)
		wbDT.Location = New Point(wbIsWithin.Left, wbIsWithin.Top)
		' The result documents are the browsers' own; the depth-of-field table is built and
		' calculated for the recalled lists.
		me_DOFDoc = wbPhotoTBox.Document : me_AstroDoc = wbIsWithin.Document : me_LPDoc = wbLunaPhases.Document
		me_RSDoc = wbRS.Document : me_RSWithinDoc = wbRSWithin.Document : me_DTDoc = wbDT.Document
		p_BuildDOFTable()
		p_DoCalcs()
		btnOK.Visible = False

		' Without registration these inputs and the add/remove menu items stay disabled.
		chkDTMoon.Enabled = gb_IsRegistered
		chkDTSun.Enabled = gb_IsRegistered
		chkRSMoon.Enabled = gb_IsRegistered
		chkRSSun.Enabled = gb_IsRegistered
		txtRSWithin.Enabled = gb_IsRegistered
		txtIsWithin.Enabled = gb_IsRegistered
		txtIWInterval.Enabled = gb_IsRegistered
		txtIWPlusMinus.Enabled = gb_IsRegistered
		txtDTInterval.Enabled = gb_IsRegistered
		mnuRC_FD_Add.Enabled = gb_IsRegistered
		mnuRC_FD_Remove.Enabled = gb_IsRegistered
		mnuRC_fS_Add.Enabled = gb_IsRegistered
		mnuRC_fS_Remove.Enabled = gb_IsRegistered

		' With no data this only makes sure a bitmap exists and goes through context setup. No
		' scene is drawn and the timer is not started.
		p_SetupGL(Nothing)

		' Missing registry values fall back to today's date in "dd MMM yyyy" form and to "0" for
		' GMT, latitude and longitude.
		Dim loReg As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\ATB\LastUsed")
		txtDateFrom.Text = loReg.GetValue("DateFrom", Now.ToString("dd MMM yyyy"))
		txtDateTo.Text = loReg.GetValue("DateTo", Now.ToString("dd MMM yyyy"))
		txtGMTDeviation.Text = loReg.GetValue("GMT", "0")
		llbLat.DegreesDec = loReg.GetValue("Latitude", "0")
		llbLon.DegreesDec = loReg.GetValue("Longitude", "0")
		loReg.Close()
		loReg = Nothing

	End Sub 'frmPTBox_Load

#End Region 'Events

#Region "Methods"

	Private Sub p_CreateObjects()

		' Deletes any earlier quadric so each call keeps exactly one, then recompiles lists 1 to
		' 4. Calling glNewList with an existing number replaces that list.
		If me_quadObj <> 0 Then gluDeleteQuadric(me_quadObj)

		me_quadObj = gluNewQuadric()
		gluQuadricNormals(me_quadObj, GLU_SMOOTH)

		' List 1 is the larger sphere (radius 0.2) used for the sun and stars. List 2 is the
		' smaller one (0.15) used for the moon and the bearing marker.
		glNewList(1, GL_COMPILE)
		gluQuadricDrawStyle(me_quadObj, GLU_FILL)
		gluSphere(me_quadObj, 0.2, 20, 20)
		glEndList()

		glNewList(2, GL_COMPILE)
		gluQuadricDrawStyle(me_quadObj, GLU_FILL)
		gluSphere(me_quadObj, 0.15, 20, 20)
		glEndList()

		glNewList(3, GL_COMPILE) ' The Focal Point
		gluQuadricDrawStyle(me_quadObj, GLU_FILL)
		gluDisk(me_quadObj, 0, 4, 50, 10)
		glEndList()

		glNewList(4, GL_COMPILE) ' The Compass Line
		gluQuadricDrawStyle(me_quadObj, GLU_LINE)
		' Inner and outer radius are both 4 and the style is GLU_LINE, so this draws a circle of
		' radius 4 in the disk's own XY plane.
		gluDisk(me_quadObj, 4, 4, 50, 10)
		glEndList()

	End Sub

	Private Sub p_DrawScene(ByVal e_xmlData As XmlDocument)

		Dim lxml_Object As XmlElement
		Dim lxml_Node As XmlElement
		Dim lda_PlaneEquation(3) As Double
		Dim lda_AziD As Double
		Dim lda_AltD As Double
		Dim lda_Radius As Double
		Dim lx As Double
		Dim ly As Double
		Dim lz As Double
		Dim li_Bearing As Integer
		Dim li_ClockwiseStart As Integer
		Dim li_ClockwiseEnd As Integer
		Dim li_AziD As Integer
		Dim ls_Forward As String
		Dim ls_Object As String

		' An empty root means nothing to draw, and the previous image is left as it was.
		If e_xmlData.ChildNodes(0).ChildNodes.Count = 0 Then Exit Sub

		' The plane (0, 1, 0, 0) keeps only points with non-negative Y, judged in the eye space of
		' the modelview current at this call. Bodies are placed with non-negative Y, so this trims
		' geometry below the ground plane.
		lda_PlaneEquation(0) = 0
		lda_PlaneEquation(1) = 1
		lda_PlaneEquation(2) = 0
		lda_PlaneEquation(3) = 0
		glClear(GL_COLOR_BUFFER_BIT Or GL_DEPTH_BUFFER_BIT)
		glClipPlane(GL_CLIP_PLANE0, lda_PlaneEquation(0))
		glEnable(GL_CLIP_PLANE0)

		' Draw the Camera Location
		glColor3f(1, 0, 0)
		glPushMatrix()
		glBegin(GL_LINES)
		glVertex3d(0, 0.02, -4)
		glVertex3d(0, 0.02, 4)
		glEnd()
		' Turning the ring 90 degrees about Y moves it from the XY plane into the YZ plane,
		' matching the red line along Z.
		glRotated(90, 0, 1, 0)
		glCallList(4)
		glPopMatrix()

		' Draw the Compass Line
		glColor3f(0, 1, 0)
		glPushMatrix()
		glCallList(4)
		glBegin(GL_LINES)
		glVertex3d(-4, 0.02, 0)
		glVertex3d(4, 0.02, 0)
		glEnd()
		glPopMatrix()

		' Draw the Focal Point
		glColor3f(79 / 255, 122 / 255, 75 / 255)
		glPushMatrix()
		' Rotating the disk 90 degrees about X lays it flat in the XZ ground plane. The 0.01 lift
		' keeps it just above that plane.
		glTranslated(0, 0.01, 0)
		glRotated(90, 1, 0, 0)
		glCallList(3)
		glPopMatrix()

		' Get the location from which to view the scene
		lda_Radius = 4
		' A missing Bearing gives -1. The visible half-sky is then 269 to 449, but the later check
		' forces Forward to "n", so every body above the horizon is drawn.
		ls_Forward = AppFrame.AF_Utils.GetXMLText(e_xmlData.ChildNodes(0), "Forward", True, "n", "")
		li_Bearing = AppFrame.AF_Utils.GetXMLText(e_xmlData.ChildNodes(0), "Bearing", True, -1, "")
		' The visible window is the 180 degrees centred on the bearing. For bearing 45, the start
		' is -45 + 360 = 315 and the end is 495.
		li_ClockwiseStart = li_Bearing - 90
		If li_ClockwiseStart < 0 Then li_ClockwiseStart += 360
		li_ClockwiseEnd = li_ClockwiseStart + 180
		If li_Bearing = -1 Then
			ls_Forward = "n"
		End If

		' First process the things
		lxml_Object = e_xmlData.ChildNodes(0).ChildNodes(0)
		ls_Object = AppFrame.AF_Utils.GetXMLText(lxml_Object, "Object", True, "", "")
		If ls_Object = "Moon" Then
			glColor3f(147 / 255, 148 / 255, 99 / 255)
		Else
			glColor3f(1, 1, 0)
		End If
		For Each lxml_Node In lxml_Object.ChildNodes
			lda_AltD = CDbl(lxml_Node.GetAttribute("AltD"))
			' Bodies at or below the horizon (AltD <= 0) are skipped.
			If lda_AltD > 0 Then
				li_AziD = lxml_Node.GetAttribute("AziD")
				' Converts the azimuth into the scene's angle around Y: 90 stays 90, and 270 gives
				' -90, which becomes 270.
				lda_AziD = 180 - li_AziD
				If lda_AziD < 0 Then lda_AziD += 360
				' The azimuth is shifted by 360 so it can be compared with a window that wraps
				' past 360. With bearing 45, AziD 10 becomes 370 and is drawn; AziD 200 becomes
				' 560 and is outside 315 to 495.
				If li_AziD < li_ClockwiseStart Then li_AziD += 360
				If ls_Forward = "n" Or (li_AziD >= li_ClockwiseStart And li_AziD <= li_ClockwiseEnd) Then
					' Altitude becomes the angle from the vertical on a sphere of radius 4. AltD
					' 30 gives 60 degrees, so y = 4 cos 60 = 2 and the horizontal distance is
					' about 3.46.
					lda_AltD = (90 - lda_AltD) * Math.PI / 180
					lda_AziD = lda_AziD * Math.PI / 180
					lx = lda_Radius * Math.Sin(lda_AltD) * Math.Sin(lda_AziD)
					ly = lda_Radius * Math.Cos(lda_AltD)
					lz = lda_Radius * Math.Sin(lda_AltD) * Math.Cos(lda_AziD)
					glPushMatrix()
					glTranslated(lx, ly, lz)
					If ls_Object = "Moon" Then
						glCallList(2)
					Else
						glCallList(1)
					End If
					glPopMatrix()
				End If
			End If
		Next

		' A small sphere in the moon colour sits on the horizon 30 degrees past the bearing. For
		' bearing 90, the angle is 180 - 120 = 60.
		glColor3f(147 / 255, 148 / 255, 99 / 255)
		lda_AltD = 0
		lda_AziD = 180 - (li_Bearing + 30)
		If lda_AziD < 0 Then lda_AziD += 360
		lda_AltD = (90 - lda_AltD) * Math.PI / 180
		lda_AziD = lda_AziD * Math.PI / 180
		lx = lda_Radius * Math.Sin(lda_AltD) * Math.Sin(lda_AziD)
		ly = lda_Radius * Math.Cos(lda_AltD)
		lz = lda_Radius * Math.Sin(lda_AltD) * Math.Cos(lda_AziD)
		glPushMatrix()
		glTranslated(lx, ly, lz)
		glCallList(2)
		glPopMatrix()

		' A second child of the root, when present, holds the stars, which are drawn in yellow
		' with list 1 and the same window test.
		If e_xmlData.ChildNodes(0).ChildNodes.Count > 1 Then
			' Second process the stars
			lxml_Object = e_xmlData.ChildNodes(0).ChildNodes(1)
			glColor3f(1, 1, 0)
			For Each lxml_Node In lxml_Object.ChildNodes
				lda_AltD = CDbl(lxml_Node.GetAttribute("AltD"))
				If lda_AltD > 0 Then
					li_AziD = lxml_Node.GetAttribute("AziD")
					lda_AziD = 180 - li_AziD
					If lda_AziD < 0 Then lda_AziD += 360
					If li_AziD < li_ClockwiseStart Then li_AziD += 360
					If ls_Forward = "n" Or (li_AziD >= li_ClockwiseStart And li_AziD <= li_ClockwiseEnd) Then
						lda_AltD = (90 - lda_AltD) * Math.PI / 180
						lda_AziD = lda_AziD * Math.PI / 180
						lx = lda_Radius * Math.Sin(lda_AltD) * Math.Sin(lda_AziD)
						ly = lda_Radius * Math.Cos(lda_AltD)
						lz = lda_Radius * Math.Sin(lda_AltD) * Math.Cos(lda_AziD)
						glPushMatrix()
						glTranslated(lx, ly, lz)
						glCallList(1)
						glPopMatrix()
					End If
				End If
			Next
		End If

		glFlush()

	End Sub

	Private Sub p_InitializeGL(ByVal width As Integer, ByVal height As Integer)

		Dim lx As Double
		Dim ly As Double
		Dim liUpWhere As Integer
		Dim li_NewBearing As Integer
		Dim lo_Eyeball As Vector
		Dim lo_Focal As Vector
		Dim lo_Flip As Vector

		' Setup stuff
		glClearDepth(1.0)             ' Set background depth to farthest

		Dim LightAmbient() As Single = {1, 1, 1, 1}
		Dim lists() As Single = {100}
		Dim LightPosition() As Single = {1, 1, 5, 0}
		glClearColor(0, 0, 0, 0)
		glShadeModel(GL_SMOOTH)
		glEnable(GL_DEPTH_TEST)
		glClearColor(1, 1, 1, 0)
		glMatrixMode(GL_PROJECTION)
		glLoadIdentity()
		glOrtho(-5, 5, 5, -5, -5, 10)
		glMatrixMode(GL_MODELVIEW)
		glLoadIdentity()
		lx = 5

		' Get items from screen
		Try
			' Bearings are clamped to 0 through 360. Non-numeric text becomes 10 and the corrected
			' value is written back to the box.
			li_NewBearing = CInt(Me.txtBearing.Text)
			If li_NewBearing < 0 Then
				li_NewBearing = 0
			ElseIf li_NewBearing > 360 Then
				li_NewBearing = 360
			End If
		Catch
			li_NewBearing = 10
		End Try
		txtBearing.Text = li_NewBearing
		' Horizontal gives an up angle of 0 and vertical gives 90. Offset reads the box, clamps it
		' to 0 through 90, and uses 30 when the text is not numeric.
		If rbDTHorizontal.Checked Then
			liUpWhere = 0
		ElseIf rbDTVertical.Checked Then
			liUpWhere = 90
		ElseIf rbDTOffset.Checked Then
			Try
				liUpWhere = CInt(Me.txtOffset.Text)
				If liUpWhere < 0 Then
					liUpWhere = 0
				ElseIf liUpWhere > 90 Then
					liUpWhere = 90
				End If
			Catch
				liUpWhere = 30
			End Try
			txtOffset.Text = liUpWhere
		End If

		' Set the current global settings from those items
		mi_Up = liUpWhere
		mi_Clockwise = li_NewBearing
		ly = mi_Up
		' The eye starts at (0, 0, 5) and the up vector at (0, 5, 0). Both pass through the same
		' RotateX and then RotateY calls so they turn together, and gluLookAt aims the eye at the
		' origin.
		lo_Eyeball = New Vector
		lo_Eyeball.X = 0
		lo_Eyeball.Y = 0
		lo_Eyeball.Z = 5
		lo_Eyeball = RotateX(ly, lo_Eyeball)
		ly = mi_Clockwise
		lo_Eyeball = RotateY(ly, lo_Eyeball)
		ly = mi_Up
		lo_Flip = New Vector
		lo_Flip.X = 0
		lo_Flip.Y = 5
		lo_Flip.Z = 0
		lo_Focal = RotateX(ly, lo_Flip)
		ly = mi_Clockwise
		lo_Focal = RotateY(ly, lo_Focal)
		mi_ZEye = lo_Eyeball.Z
		gluLookAt(lo_Eyeball.X, lo_Eyeball.Y, lo_Eyeball.Z, 0, 0, 0, lo_Focal.X, lo_Focal.Y, lo_Focal.Z)

		' The display lists are rebuilt after the camera is set, on every initialisation.
		p_CreateObjects()

	End Sub

	Private Sub p_SetupGL(ByVal e_xmlData As XmlDocument)

		Dim loGraphics As Graphics
		Dim loHDC As IntPtr
		Dim li_HDC As Int32
		Dim li_Test As Int32

		' The picture box gets a 24-bit bitmap of its own size the first time, and the GL context
		' is made on that bitmap's device context.
		If pbAstro.Image Is Nothing Then pbAstro.Image = New Bitmap(pbAstro.Width, pbAstro.Height, Imaging.PixelFormat.Format24bppRgb)

		' With no context held, a new one is created and made current, the scene is drawn if data
		' was given, and the context is then deleted and its handle zeroed. The next call repeats
		' this path.
		If mi_hRC = 0 Then
			loGraphics = Graphics.FromImage(pbAstro.Image)
			loHDC = loGraphics.GetHdc()
			li_HDC = loHDC.ToInt32()
			If SetupPixelFormat(li_HDC, pfd1) Then
				' Create RC. Get us ready to draw
				mi_hRC = wglCreateContext(li_HDC)
				' If either context step fails, the device context is released and the sub returns
				' without drawing.
				If mi_hRC = 0 Then
					loGraphics.ReleaseHdc(loHDC) : loGraphics.Dispose()
					Exit Sub
				End If
				li_Test = wglMakeCurrent(li_HDC, mi_hRC)
				If li_Test = 0 Then
					loGraphics.ReleaseHdc(loHDC) : loGraphics.Dispose()
					Exit Sub
				End If

				If Not e_xmlData Is Nothing Then
					p_InitializeGL(pbAstro.Width, pbAstro.Height)
					p_DrawScene(e_xmlData)
					' A 100 ms timer starts after each successful draw.
					tmrAstro.Interval = 100
					tmrAstro.Enabled = True
				End If

			End If
			If mi_hRC <> 0 Then
				wglDeleteContext(mi_hRC)
				mi_hRC = 0
			End If
			loGraphics.ReleaseHdc(loHDC) : loGraphics.Dispose()
		Else
			' With a context already held, the scene is drawn directly with it.
			If Not e_xmlData Is Nothing Then
				p_InitializeGL(pbAstro.Width, pbAstro.Height)
				p_DrawScene(e_xmlData)
				tmrAstro.Interval = 100
				tmrAstro.Enabled = True
			End If

		End If

	End Sub

#End Region 'Methods

End Class
