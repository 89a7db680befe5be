Imports System.Xml
Imports mshtml
Imports System.Drawing.Printing
Imports AppFrame.AF_Utils
Imports Microsoft.Win32

Partial Public Class frmPTBox
    Inherits AppFrame.AF_TemplateForm


#Region " Methods - Print "

    ''' <summary>
    ''' Only the DOF tab is printed by this form. Every other tab prints through its web browser
    ''' control, which handles Ctrl+P itself once it has focus, so Focus() must come before
    ''' SendKeys.
    ''' </summary>
    Private Sub p_Print()

        'Depending on which tab is selected
        'we have two ways of doing this...
        If tcMain.SelectedTab Is tpDOFCalc Then
            'Code exists in this project for printing.
            p_PrintDOF()
        Else
            'If we have the Luna phases tab selected then
            'we can use the template control.
            If rbLunaPhases.Checked Then
                'Control must have focus.
                wbLunaPhases.Focus()
            End If

            If rbIsWithin.Checked Then
                'Control must have focus.
                wbIsWithin.Focus()
            End If

            If rbDTPlot.Checked Then
                'Control must have focus.
                wbDT.Focus()
            End If

            If rbRiseSet.Checked Then
                'Control must have focus.
                wbRS.Focus()
            End If

            If rbRSWithin.Checked Then
                'Send to Webbrowser for now 12/02
                'Control must have focus.
                wbRSWithin.Focus()
            End If

            'Send keys to form that will invoke the print
            'method of the active control.
            SendKeys.Send("^p")
        End If


    End Sub

#End Region

#Region " Methods - Angle of view calculation/display "


    ''' <summary>
    ''' Angle of view is 2·atan(d / 2f) in degrees, rounded to one place, for the film's height,
    ''' width and diagonal. For 36 × 24 mm film and a 50 mm lens this gives vertical 27.0,
    ''' horizontal 39.6 and diagonal 46.8.
    ''' </summary>
    Private Function p_AOVCalc(ByVal i_FocalLength As Integer, _
                                ByVal n_FilmWidth As Single, _
                                ByVal n_FilmHeight As Single)

        'calculate angle of view
        Dim n_DiagAOV, n_HorizAOV, n_VertAOV As Single
        n_VertAOV = Math.Round(2 * Math.Atan(n_FilmHeight / (2 * i_FocalLength)) * 180 / Math.PI, 1)
        n_HorizAOV = Math.Round(2 * Math.Atan(n_FilmWidth / (2 * i_FocalLength)) * 180 / Math.PI, 1)
        n_DiagAOV = Math.Round(2 * Math.Atan(Math.Sqrt(Math.Pow(n_FilmWidth, 2) + Math.Pow(n_FilmHeight, 2)) / (2 * i_FocalLength)) * 180 / Math.PI, 1)
        'show it
        lblFL.Text = i_FocalLength & "mm"
        lbl_AOV_V.Text = n_VertAOV
        lbl_AOV_H.Text = n_HorizAOV
        lbl_AOV_D.Text = n_DiagAOV

    End Function

#End Region

#Region " Methods - DOF calculation/display "

    ''' <summary>
    ''' The layout must match the IDs the Show methods look up: one label column, two field-of-view
    ''' columns, one magnification column, then a near/far pair for each f-stop. Rebuild it whenever
    ''' the f-stop or focus-distance list changes, or lookups by ID find no cell.
    ''' </summary>
    Private Sub p_BuildDOFTable()

        'build firstcolumn (f-stops) & Html <TABLE>
        'initialise htmlstring
        Dim s_Html As String = ""
        'create table and cell for f-stops
        s_Html += "<TABLE STYLE='FONT-FAMILY:Arial; FONT-SIZE:8pt' CELLSPACING='0' CELLPADDING='2' BORDER='1'>"
        s_Html += "<TR BGCOLOR='SILVER'><TD>f-Stop</TD>"
        s_Html += "<TD COLSPAN='2' ALIGN='CENTER'>Field Of View</TD><TD ALIGN='CENTER'>Magnification</TD>"
        Dim i_Row, i_Col As Integer

        'build fStop header cells
        For i_Col = 0 To me_fStops.ChildNodes(0).ChildNodes.Count - 1
            s_Html += "<TD COLSPAN='2' ALIGN='CENTER' ID='txtfS" & i_Col & "'>" & me_fStops.ChildNodes(0).ChildNodes(i_Col).InnerText & "</TD>"
        Next
        s_Html += "</TR><TR><TD NOWRAP BGCOLOR='SILVER'>Hyperfocal Distance</TD><TD COLSPAN='2'>&nbsp;</TD><TD>&nbsp;</TD>"
        'build HF cells
        For i_Col = 0 To me_fStops.ChildNodes(0).ChildNodes.Count - 1
            s_Html += "<TD NOWRAP COLSPAN='2' ID='txtHF" & i_Col & "' ></TD>"
        Next
        s_Html += "</TR><TR BGCOLOR='SILVER'><TD NOWRAP>focus distance<BR>(metres)</TD>"
        s_Html += "<TD NOWRAP VALIGN='TOP'>vertical</TD><TD NOWRAP VALIGN='TOP'>horizontal</TD><TD>&nbsp;</TD>"
        'build A/R header cells
        For i_Col = 0 To me_fStops.ChildNodes(0).ChildNodes.Count - 1
            s_Html += "<TD NOWRAP VALIGN='TOP'>near limit</TD><TD NOWRAP VALIGN='TOP'>far limit</TD>"
        Next
        s_Html += "</TR>"

        'build cells for distances
        For i_Row = 0 To me_FocusDistances.ChildNodes(0).ChildNodes.Count
            ' The loop runs one past the last focus distance to add the hyperfocal row. This
            ' matches the extra FD element that p_DOFCalc appends last.
            If i_Row < me_FocusDistances.ChildNodes(0).ChildNodes.Count Then
                s_Html += "<TR><TD BGCOLOR='SILVER' ID='txtFD" & i_Row & "'>" & me_FocusDistances.ChildNodes(0).ChildNodes(i_Row).InnerText & "</TD>"
            Else
                s_Html += "<TR><TD BGCOLOR='SILVER'>Hyperfocal DOF</TD>"
            End If
            'build a/r cells
            s_Html += "<TD ID='txtFOVv" & i_Row & "'>&nbsp;</TD><TD ID='txtFOVh" & i_Row & "'>&nbsp;</TD>"
            'Add cell for magnification.
            s_Html += "<TD ID='txtMag" & i_Row & "'>&nbsp;</TD>"
            For i_Col = 0 To me_fStops.ChildNodes(0).ChildNodes.Count - 1
                'build DOF cells
                s_Html += "<TD NOWRAP VALIGN='TOP' ID='txtNL" & i_Row & "_" & i_Col & "'></TD>"
                s_Html += "<TD NOWRAP VALIGN='TOP' ID='txtFL" & i_Row & "_" & i_Col & "'></TD>"
            Next
        Next

        'close off html
        s_Html += "</TR></TABLE>"

        'Add html to html viewer
        me_DOFDoc.body.innerHTML = s_Html
        ' Removes the document's default body margin so the table sits at the edge.
        me_DOFDoc.body.style.margin = 0

    End Sub

    ''' <summary>
    ''' p_SetCofC must run first, because the hyperfocal and depth-of-field calculations read
    ''' mn_CofC. The focal length text is converted implicitly to Integer, so a fractional entry is
    ''' rounded to whole millimetres and non-numeric text throws.
    ''' </summary>
    Private Sub p_DoCalcs()

        Me.Cursor = Cursors.WaitCursor

        'get the focal length, and the CofC with regard to format and user input
        p_SetCofC()
        'do calculations every time. These are quick enough.
        p_HFDShow(p_HFDCalc(txtFLength.Text, mn_CofC, me_fStops)) 'build Hyper focal distance list
        p_DOFShow(p_DOFCalc(txtFLength.Text, mn_CofC, me_FocusDistances, me_fStops)) 'build depth-of-field list
        ' Film dimension index 0 is passed as width and index 1 as height.
        p_FOVShow(p_FOVCalc(txtFLength.Text, me_FocusDistances, mn_FilmDimensions(0, mi_FFIndex), mn_FilmDimensions(1, mi_FFIndex))) 'build angle-of-view list
        p_AOVCalc(txtFLength.Text, mn_FilmDimensions(0, mi_FFIndex), mn_FilmDimensions(1, mi_FFIndex)) 'populate aov labels
        p_MagShow(p_MagCalc(txtFLength.Text, me_FocusDistances))
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Distances are stored in metres and worked in millimetres. Hyperfocal H = f² / (c·N); near =
    ''' H·s / (H + (s − f)); far = H·s / (H − (s − f)). For example, with f = 50, c = 0.03 and N =
    ''' 8, H ≈ 10416.7 mm; focused at 3 m, the limits are 2.338 m and 4.185 m.
    ''' </summary>
    Private Function p_DOFCalc(ByVal i_FocalLength As Integer, ByVal n_CofC As Single, ByVal e_FDs As XmlDocument, ByVal e_fStops As XmlDocument) As XmlDocument

        'Builds the nearest/furthest limits for each fstop for the fd list (passed in parameter)

        Dim e_DOFs As New XmlDocument
        e_DOFs.LoadXml("<DOFs />")
        Dim e_DOF As XmlElement
        Dim e_FD As XmlElement
        Dim i_Iterator, i_Iterator2 As Integer
        Dim n_FD, n_HFD, n_NL, n_FL As Single
        n_NL = 0
        n_FL = 0
        n_FD = 0
        n_HFD = 0
        Dim s_FL As String
        'calculate/show depth of field boundaries
        For i_Iterator = 0 To e_FDs.ChildNodes(0).ChildNodes.Count - 1

            n_FD = e_FDs.ChildNodes(0).ChildNodes(i_Iterator).InnerText * 1000
            e_FD = e_DOFs.CreateElement("FD")
            SetXMLAttribute(e_FD, "Distance", n_FD)

            For i_Iterator2 = 0 To e_fStops.ChildNodes(0).ChildNodes.Count - 1

                n_HFD = (i_FocalLength * i_FocalLength) / (n_CofC * e_fStops.ChildNodes(0).ChildNodes(i_Iterator2).InnerText)

                'nearest/furthest depth limits
                n_NL = (n_HFD * n_FD) / (n_HFD + (n_FD - i_FocalLength))
                n_FL = (n_HFD * n_FD) / (n_HFD - (n_FD - i_FocalLength))
                ' Once s − f exceeds H, the far denominator turns negative, meaning the far limit
                ' lies beyond infinity.
                If n_FL < 0 Then
                    s_FL = "inf"
                Else
                    s_FL = Math.Round(n_FL) / 1000
                End If
                e_DOF = e_DOFs.CreateElement("DOF")
                SetXMLAttribute(e_DOF, "fS", e_fStops.ChildNodes(0).ChildNodes(i_Iterator2).InnerText)
                SetXMLAttribute(e_DOF, "NL", Math.Round(n_NL) / 1000)
                SetXMLAttribute(e_DOF, "FL", s_FL)
                e_FD.AppendChild(e_DOF)
                e_DOF = Nothing

            Next

            e_DOFs.ChildNodes(0).AppendChild(e_FD)
            e_FD = Nothing

        Next

        ' This extra row is for focusing at the hyperfocal distance itself. Near = H² / (2H − f),
        ' just over H/2 (5.221 m in the example above), and far is always infinity. Its DOF
        ' elements carry no fS attribute.
        e_FD = e_DOFs.CreateElement("FD")
        SetXMLAttribute(e_FD, "Distance", "Hyperfocal DOF")

        For i_Iterator2 = 0 To e_fStops.ChildNodes(0).ChildNodes.Count - 1

            n_HFD = (i_FocalLength * i_FocalLength) / (n_CofC * e_fStops.ChildNodes(0).ChildNodes(i_Iterator2).InnerText)

            'calculate near limit of hyperfocal DOF
            n_NL = (n_HFD * n_HFD) / (n_HFD + (n_HFD - i_FocalLength))

            e_DOF = e_DOFs.CreateElement("DOF")
            SetXMLAttribute(e_DOF, "NL", Math.Round(n_NL) / 1000)
            SetXMLAttribute(e_DOF, "FL", "inf")
            e_FD.AppendChild(e_DOF)
            e_DOF = Nothing

        Next

        e_DOFs.ChildNodes(0).AppendChild(e_FD)
        e_FD = Nothing

        p_DOFCalc = e_DOFs

        e_DOFs = Nothing

    End Function

    Private Sub p_DOFShow(ByVal e_DOFs As XmlDocument)

        'show the depth-of-field list

        Dim i_Row As Integer
        Dim i_Col As Integer
        ' Row and column indexes come from element position, so the element order here must match
        ' the table built by p_BuildDOFTable.
        For i_Row = 0 To e_DOFs.ChildNodes(0).ChildNodes.Count - 1

            For i_Col = 0 To e_DOFs.ChildNodes(0).ChildNodes(i_Row).ChildNodes.Count - 1

                'display depth-of-field boundaries
                me_DOFDoc.all.item("txtNL" & i_Row & "_" & i_Col).innerhtml = GetXMLText(e_DOFs.ChildNodes(0).ChildNodes(i_Row).ChildNodes(i_Col), "NL", True, "", "")
                me_DOFDoc.all.item("txtFL" & i_Row & "_" & i_Col).innerhtml = GetXMLText(e_DOFs.ChildNodes(0).ChildNodes(i_Row).ChildNodes(i_Col), "FL", True, "", "")

            Next

        Next

    End Sub

#End Region

    ''' <summary>
    ''' n_FOVdepth is the magnification m = f / (s − f). Dividing the film size by it gives the
    ''' field covered at the focus distance in millimetres, shown in metres to three places. For 36
    ''' × 24 mm film and a 50 mm lens at 3 m, m ≈ 0.01695 and the field is 2.124 m × 1.416 m. Each
    ''' focus distance must exceed the focal length, or the result is infinite or negative.
    ''' </summary>
    Private Function p_FOVCalc(ByVal i_FocalLength As Integer, ByVal e_FDs As XmlDocument, ByVal n_FilmWidth As Single, ByVal n_FilmHeight As Single) As XmlDocument

        'Builds the field of view for each focus distance in the fd list (passed in parameter)

        Dim e_FOVs As New XmlDocument
        e_FOVs.LoadXml("<FOVs />")
        Dim e_FD, e_FOV As XmlElement
        'calculate field of view
        Dim i_Iterator As Integer
        Dim n_FD, n_FOVdepth, n_VertFOV, n_HorizFOV As Single
        n_FOVdepth = i_FocalLength
        For i_Iterator = 0 To e_FDs.ChildNodes(0).ChildNodes.Count - 1

            n_FD = e_FDs.ChildNodes(0).ChildNodes(i_Iterator).InnerText * 1000
            n_FOVdepth = i_FocalLength / (n_FD - i_FocalLength)
            'calculate FOV
            n_HorizFOV = n_FilmWidth / n_FOVdepth
            n_VertFOV = n_FilmHeight / n_FOVdepth

            'add the fd element
            e_FD = e_FOVs.CreateElement("FD")
            SetXMLAttribute(e_FD, "Distance", n_FD)

            'add the fov element
            e_FOV = e_FOVs.CreateElement("FOV")
            SetXMLAttribute(e_FOV, "V", Math.Round(n_VertFOV / 1000, 3))
            SetXMLAttribute(e_FOV, "H", Math.Round(n_HorizFOV / 1000, 3))
            e_FD.AppendChild(e_FOV)
            e_FOV = Nothing

            'add the fd to the fovs
            e_FOVs.ChildNodes(0).AppendChild(e_FD)
            'clear out the e_FD so that we don't get 
            'weird duplication
            e_FD = Nothing

        Next

        p_FOVCalc = e_FOVs

        'clean up
        e_FOVs = Nothing

    End Function

    Private Sub p_FOVShow(ByVal e_FOVs As XmlDocument)

        Dim i_Iterator As Integer
        For i_Iterator = 0 To e_FOVs.ChildNodes(0).ChildNodes.Count - 1

            'Display a/r
            me_DOFDoc.all.item("txtFOVv" & i_Iterator).innerhtml = GetXMLText(e_FOVs.ChildNodes(0).ChildNodes(i_Iterator).ChildNodes(0), "V", True, "", "")
            me_DOFDoc.all.item("txtFOVh" & i_Iterator).innerhtml = GetXMLText(e_FOVs.ChildNodes(0).ChildNodes(i_Iterator).ChildNodes(0), "H", True, "", "")

        Next

    End Sub

    ''' <summary>
    ''' Each full stop multiplies the f-number by √2, so the log base √2 of an f-number counts
    ''' stops. For example, f/2.8 plus 2 stops gives 2.971 + 2 = 4.971, and √2^4.971 ≈ 5.6. Going
    ''' from f/4 to f/8 gives 6 − 4 = 2 stops. Zero or negative f-numbers have no logarithm.
    ''' </summary>
    Private Sub p_fSDiff()

        'given the two input values, determine the difference in value and
        'display


        'do it...
        If rbfS_Plus.Checked Then

            'ok, we're given fStop 1 and the number of stops, we want fStop 2
            If IsNumeric(txtfS_1.Text) AndAlso IsNumeric(txtStops.Text) Then

                Dim n_fStop1, n_stops, n_fStop2 As Double

                'convert fstop value 1 > stop value
                n_fStop1 = CSng(txtfS_1.Text)
                'get stop value
                n_stops = Math.Log(n_fStop1, Math.Sqrt(2)) + CDbl(txtStops.Text)
                'convert stop value to fstop value 2...
                n_fStop2 = (Math.Sqrt(2) ^ n_stops)
                txtfS_2.Text = Math.Round(n_fStop2, mi_RoundingPlaces)

            End If

        Else 'this is reverse

            'ok, we're given fStop 1 and fstop2, get stops
            If IsNumeric(txtfS_1.Text) AndAlso IsNumeric(txtfS_2.Text) Then

                Dim n_fStop1, n_stops, n_fStop2 As Double

                'convert fstop value 1 > stop value
                n_fStop1 = CSng(txtfS_1.Text)

                n_stops = Math.Log(n_fStop1, Math.Sqrt(2))
                'get fstop 2...
                n_fStop2 = CSng(txtfS_2.Text)

                'show the difference in stops
                txtStops.Text = Math.Log(n_fStop2, Math.Sqrt(2)) - n_stops

            End If

        End If


    End Sub

    ''' <summary>
    ''' The hyperfocal distance f² / (c·N) is worked in millimetres and stored in metres to the
    ''' nearest millimetre; 50 mm, c = 0.03 and f/8 give 10.417.
    ''' </summary>
    Private Function p_HFDCalc(ByVal i_FocalLength As Integer, ByVal n_CofC As Single, ByVal e_fStops As XmlDocument) As XmlDocument

        'given the fstops passed in the XmlDocument,
        'build the hyperfocal distance list

        Dim e_HFDs As New XmlDocument
        e_HFDs.LoadXml("<HFDs />")
        Dim e_HFD As XmlElement
        Dim i_Iterator As Integer
        Dim n_fStop, n_HFD As Single
        For i_Iterator = 0 To e_fStops.ChildNodes(0).ChildNodes.Count - 1

            'calculate hyper-focal distance
            n_fStop = CSng(e_fStops.ChildNodes(0).ChildNodes(i_Iterator).InnerText)
            n_HFD = (i_FocalLength ^ 2) / (n_CofC * n_fStop)

            'write to screen
            e_HFD = e_HFDs.CreateElement("HFD")
            e_HFD.InnerText = Math.Round(n_HFD) / 1000
            e_HFDs.ChildNodes(0).AppendChild(e_HFD)

        Next

        e_HFD = Nothing
        p_HFDCalc = e_HFDs

        e_HFDs = Nothing

    End Function

    Private Sub p_HFDShow(ByVal e_HFDs As XmlDocument)

        'show the hyperfocal distance list

        Dim i_HFDEnumerator As Integer
        For i_HFDEnumerator = 0 To e_HFDs.ChildNodes(0).ChildNodes.Count - 1
            ' Cells txtHF0 onward exist only for as many f-stops as the table was built with.
            me_DOFDoc.all.item("txtHF" & i_HFDEnumerator).innerhtml = e_HFDs.ChildNodes(0).ChildNodes(i_HFDEnumerator).InnerText
        Next

    End Sub

    ''' <summary>
    ''' Uses the same m = f / (s − f) as p_FOVCalc; 50 mm focused at 3 m gives 0.017.
    ''' </summary>
    Private Function p_MagCalc(ByVal i_FocalLength As Integer, ByVal e_FDs As XmlDocument) As XmlDocument

        'Determine the magnification at the various focus distances supplied

        Dim e_Mags As New XmlDocument
        e_Mags.LoadXml("<Mags />")
        Dim e_Mag As XmlElement
        Dim e_FD As XmlElement
        Dim i_Iterator As Integer
        Dim n_FD, n_Mag As Single
        n_Mag = i_FocalLength
        For i_Iterator = 0 To e_FDs.ChildNodes(0).ChildNodes.Count - 1

            n_FD = e_FDs.ChildNodes(0).ChildNodes(i_Iterator).InnerText * 1000
            n_Mag = i_FocalLength / (n_FD - i_FocalLength)

            'add the fd element
            e_FD = e_Mags.CreateElement("FD")
            SetXMLAttribute(e_FD, "Distance", n_FD)

            'add the mag element
            e_Mag = e_Mags.CreateElement("Mag")
            SetXMLAttribute(e_Mag, "M", Math.Round(n_Mag, 3))
            e_FD.AppendChild(e_Mag)
            e_Mag = Nothing

            'add the fd to the mags
            e_Mags.ChildNodes(0).AppendChild(e_FD)
            'clear out the e_FD so that we don't get 
            'weird duplication
            e_FD = Nothing

        Next

        p_MagCalc = e_Mags

        e_Mags = Nothing

    End Function

    Private Sub p_MagShow(ByVal e_Mags As XmlDocument)

        Dim i_Iterator As Integer
        For i_Iterator = 0 To e_Mags.ChildNodes(0).ChildNodes.Count - 1

            'Display mag
            me_DOFDoc.all.item("txtMag" & i_Iterator).innerhtml = GetXMLText(e_Mags.ChildNodes(0).ChildNodes(i_Iterator).ChildNodes(0), "M", True, "", "")

        Next

    End Sub

#Region " Methods - Print "

    Private Sub p_PrintDOF()

        'This whole method should print the table which displays the 
        'depth of field information...
        'Prior to use of the AF_Template form being devised, the priting
        'mechanism was to draw the printout. The AF_Template simplifies 
        'the mechanism, but more complex text may be harder to handle (tables)
        'in this case...

        'Building the printout must incorporate margins, which we are 
        'reticent to place on the template (because the user can always set
        'this up in printer properties), but for this project we will implement
        'a pagesettings dialog.

        'NOTE: from testing it appears specifying two page settings dialogs then
        'displaying then does not, of itself, establish a link between the two...
        'As printdocument object being passed to the preview contains the same
        'information as the printdocument object in the pagesettings object. 

        'Set up the printdocument object for the preview...
        me_DOFPrintDoc = New Drawing.Printing.PrintDocument

        'Associate the printpreview dialog component.
        ppdPreview.Document = me_DOFPrintDoc

        'Set up margins in inches.. 
        'To do this we set the pagesettings object to the default..
        'as we will use this information to compose the output...
        'use a local default ratio here, as this is the system which freaks the printpreview control up
        Dim n_Inch As Int32 = 10000 / 254
        ' Page settings are created once and kept, so margins or paper chosen later carry into the
        ' next preview. Each new PrintDocument is given those settings below, because the preview
        ' reads only its own document.
        If me_PageSettings Is Nothing Then
            me_PageSettings = New Drawing.Printing.PageSettings
            ' Margins are in hundredths of an inch. 10000 / 254 = 39.37, stored as 39, so each
            ' margin is about 1 cm.
            me_PageSettings.Margins = New Drawing.Printing.Margins(n_Inch, n_Inch, n_Inch, n_Inch)
        End If

        'Next, update our printdocumentobject with that information.
        'the printpreview component works with the printdocument object...
        me_DOFPrintDoc.DefaultPageSettings.Margins = me_PageSettings.Margins
        me_DOFPrintDoc.DefaultPageSettings.Landscape = me_PageSettings.Landscape
        me_DOFPrintDoc.DefaultPageSettings.PaperSize = me_PageSettings.PaperSize
        me_DOFPrintDoc.DefaultPageSettings.PaperSource = me_PageSettings.PaperSource
        Debug.WriteLine("Print page width: " & me_DOFPrintDoc.DefaultPageSettings.Bounds.Width)
        Dim n_printpageWidth, n_printpageheight As Integer
        ' The printable area is the page bounds less the margins, e.g. 850 − 39 − 39 = 772 for a
        ' portrait Letter width. It is only logged here.
        n_printpageWidth = me_DOFPrintDoc.DefaultPageSettings.Bounds.Width - me_DOFPrintDoc.DefaultPageSettings.Margins.Left - me_DOFPrintDoc.DefaultPageSettings.Margins.Right
        n_printpageheight = me_DOFPrintDoc.DefaultPageSettings.Bounds.Height - me_DOFPrintDoc.DefaultPageSettings.Margins.Top - me_DOFPrintDoc.DefaultPageSettings.Margins.Bottom
        Debug.WriteLine("Print area width: " & n_printpageWidth)
        Debug.WriteLine("Print area height: " & n_printpageheight)

        ppdPreview.StartPosition = Windows.Forms.FormStartPosition.CenterParent
        ppdPreview.Size = New Drawing.Size(Me.Width, 600)
        ppdPreview.Location = New Point(Me.Left + 10, Me.Top + 10)

        'Again, here we pass the form being printed in the 
        'printpreview object so that we get its application icon on the 
        'preview rather than the default I am used to seeing.
        'As I am showing it from the parent form I shoudl perhaps allow it to show
        'a modal - the tab order does not return rightly though!
        ppdPreview.ShowDialog(Me)

    End Sub

#End Region

#Region " Methods - Set Focus Distances and fstops"

    ''' <summary>
    ''' Each list is stored as one comma-joined string, and an empty or absent value falls back to
    ''' the default list. Each part is loaded as text without checking, so a non-numeric entry fails
    ''' only when the calculations convert it.
    ''' </summary>
    Private Sub p_Recall_FDs()


        Dim e_REGDir As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\PTB")
        Dim s_Val As String

        s_Val = CType(e_REGDir.GetValue("FocusDistances", ""), String)
        e_REGDir.Close()
        e_REGDir = Nothing

        If s_Val.Length = 0 Then

            'nothing saved, use default
            me_FocusDistances.LoadXml(mcs_FocusDistances)

        Else

            'load the string from the saved value
            me_FocusDistances.LoadXml("<FDs />")


            ' Entries must not themselves contain commas; a decimal comma would split one value
            ' into two.
            Dim s_Vals() As String = s_Val.Split(",")
            Dim e_FD As System.Xml.XmlElement
            Dim i_Idx As Integer

            For i_Idx = 0 To s_Vals.Length - 1

                e_FD = me_FocusDistances.CreateElement("FD")
                e_FD.InnerText = s_Vals(i_Idx)
                me_FocusDistances.ChildNodes(0).AppendChild(e_FD)
                e_FD = Nothing

            Next

        End If

    End Sub

    ''' <summary>
    ''' Uses the same scheme as p_Recall_FDs, for the f-stop list.
    ''' </summary>
    Private Sub p_Recall_fStops()

        Dim e_REGDir As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\PTB")
        Dim s_Val As String

        s_Val = CType(e_REGDir.GetValue("fStops", ""), String)
        e_REGDir.Close()

        e_REGDir = Nothing

        If s_Val.Length = 0 Then

            'nothing saved, use default
            me_fStops.LoadXml(mcs_fStops)

        Else

            'load the string from the saved value
            me_fStops.LoadXml("<fStops />")

            Dim s_Vals() As String = s_Val.Split(",")
            Dim e_FD As System.Xml.XmlElement
            Dim i_Idx As Integer

            For i_Idx = 0 To s_Vals.Length - 1

                e_FD = me_fStops.CreateElement("fS")
                e_FD.InnerText = s_Vals(i_Idx)
                me_fStops.ChildNodes(0).AppendChild(e_FD)
                e_FD = Nothing

            Next

        End If

    End Sub

    ''' <summary>
    ''' Empty entries at the start are dropped, because no separator is added while the string is
    ''' still empty. An all-empty list is saved as an empty string and so recalls the defaults.
    ''' </summary>
    Private Sub p_Remember_FDs()

        Dim s_Val As String = ""
        Dim i_Idx As Integer

        For i_Idx = 0 To me_FocusDistances.ChildNodes(0).ChildNodes.Count - 1

            If s_Val.Length = 0 Then
                s_Val = me_FocusDistances.ChildNodes(0).ChildNodes(i_Idx).InnerText
            Else
                s_Val += "," & me_FocusDistances.ChildNodes(0).ChildNodes(i_Idx).InnerText
            End If

        Next

        Dim e_REGDir As Microsoft.Win32.RegistryKey
        e_REGDir = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\PTB")
        e_REGDir.SetValue("FocusDistances", s_Val)
        e_REGDir.Close()
        e_REGDir = Nothing

    End Sub

    ''' <summary>
    ''' Uses the same format as p_Remember_FDs and is read back by p_Recall_fStops.
    ''' </summary>
    Private Sub p_Remember_fStops()

        Dim s_Val As String = ""
        Dim i_Idx As Integer

        For i_Idx = 0 To me_fStops.ChildNodes(0).ChildNodes.Count - 1

            If s_Val.Length = 0 Then
                s_Val = me_fStops.ChildNodes(0).ChildNodes(i_Idx).InnerText
            Else
                s_Val += "," & me_fStops.ChildNodes(0).ChildNodes(i_Idx).InnerText
            End If

        Next

        Dim e_REGDir As Microsoft.Win32.RegistryKey
        e_REGDir = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\PTB")
        e_REGDir.SetValue("fStops", s_Val)
        e_REGDir.Close()
        e_REGDir = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' The reference CofC is scaled by format: dividing by (reference / film dimension) multiplies
    ''' it by film dimension / reference, so a larger format gets a proportionally larger CofC. The
    ''' diagonal option pairs the film diagonal with mcd_8x10Diagmm; otherwise the shorter film side
    ''' pairs with mcd_8inmm.
    ''' </summary>
    Private Sub p_SetCofC()

        'get the focal length, and the CofC with regard to format and user input
        'set the value for the circle of confusion

        'factor to shift printer max resolution to desired CofC max resolution
        Dim n_printresfactor As Double
        'magnetise format side...
        If rbCofCDiagonal.Checked Then
            n_printresfactor = Math.Sqrt((mn_FilmDimensions(0, mi_FFIndex) ^ 2) + (mn_FilmDimensions(1, mi_FFIndex) ^ 2)) 'Pythagoras's theorem
        Else
            n_printresfactor = Math.Min(mn_FilmDimensions(0, mi_FFIndex), mn_FilmDimensions(1, mi_FFIndex))
        End If

        'ok, does the user want to use their own value..
        If rbCofCCustom.Checked Then
            'validate user's text box entry
            If Not IsNumeric(txtCofCCustom.Text) Then
                'couldn't find one? Use default CofC
                txtCofCCustom.Text = mcd_CofC / (mcd_8inmm / n_printresfactor)
            End If
            'populate CofC with the underlying textbox value
            mn_CofC = txtCofCCustom.Text
        Else
            'no? then we want to use the standard format printer intput
            'if the user wants to set a custom val they can do that in properties
            If rbCofCDiagonal.Checked Then
                'convert the default diagonal val from plottig to display res
                'set CoC 
                mn_CofC = mcd_CofC / (mcd_8x10Diagmm / n_printresfactor)
            Else
                'convert the default standard val from plottig to display res
                'set CoC 
                mn_CofC = mcd_CofC / (mcd_8inmm / n_printresfactor)
            End If

        End If

    End Sub

End Class
