Imports System.Drawing
Imports System.IO
Imports System.Reflection

' The catalogue's image control and the search's thumbnail viewer, on shown forms.
Public Class DataImageTests

   ''' <summary>
   ''' Grants the licence before the control is built, then puts the control on a new, shown form so
   ''' that it has a live window to draw into. Every test disposes the whole form through FindForm
   ''' in its Finally block, which also disposes the control.
   ''' </summary>
   Private Function NewImage() As DataImage.DataImage
      Licences.Grant(GetType(DataImage.DataImage))
      Dim l_Form As New Form
      Dim l_DI As New DataImage.DataImage
      l_Form.Controls.Add(l_DI)
      l_Form.Show()
      Return l_DI
   End Function

   ' An 800x600 JPEG at 200 dpi, red on the left half and blue on the right.
   Private Function MakeJpeg() As String
      ' Every call writes to the same temp path, so each call overwrites the file left by the
      ' previous one.
      Dim l_File = Path.Combine(Path.GetTempPath(), "PhotoCatDataImage.jpg")
      Using l_Bmp As New Bitmap(800, 600)
         Using l_G = Graphics.FromImage(l_Bmp)
            ' The left 400 columns are red and the right 400 are blue, so the rotation test can
            ' tell which half ends up on top.
            l_G.FillRectangle(Brushes.Red, 0, 0, 400, 600)
            l_G.FillRectangle(Brushes.Blue, 400, 0, 400, 600)
         End Using
         l_Bmp.Save(l_File, Imaging.ImageFormat.Jpeg)
      End Using
      ' The JFIF header's density: units dots per inch, 200 by 200.
      Dim l_Bytes = File.ReadAllBytes(l_File)
      ' Offsets of the JFIF APP0 segment at the start of the saved file: byte 13 is the units (1
      ' means dots per inch), and bytes 15 and 17 are the low bytes of the big-endian X and Y
      ' densities. The high bytes at 14 and 16 are left as saved, so the refresh test's expected
      ' 200 by 200 depends on them being zero.
      l_Bytes(13) = 1 : l_Bytes(15) = 200 : l_Bytes(17) = 200
      File.WriteAllBytes(l_File, l_Bytes)
      Return l_File
   End Function

   ''' <summary>
   ''' Encodes an unfilled bitmap of the given size as base64 JPEG text, the form that SetDataBytes
   ''' takes and GetDataBytes returns.
   ''' </summary>
   Private Function Jpeg(ByVal Width As Integer, ByVal Height As Integer) As String
      Using l_Bmp As New Bitmap(Width, Height), l_Stream As New MemoryStream
         l_Bmp.Save(l_Stream, Imaging.ImageFormat.Jpeg)
         Return Convert.ToBase64String(l_Stream.ToArray)
      End Using
   End Function

   ''' <summary>
   ''' Searches the control's whole child tree for tbrDI and uses the first match, so it throws if
   ''' the toolbar is missing.
   ''' </summary>
   Private Sub Press(ByVal DI As DataImage.DataImage, ByVal ToolTip As String)
      PressTool(CType(DI.Controls.Find("tbrDI", True)(0), ToolBar), ToolTip)
   End Sub

   ' Runs Body; when it opens a modal window, hands that window to Answer (which closes it).
   Private Sub WithModal(ByVal Answer As Action(Of Form), ByVal Body As Action)
      ' A WinForms timer ticks on the UI thread, and a dialog opened inside Body runs its own
      ' message loop, so ticks still arrive while Body is blocked in it. The timer stops before
      ' Answer runs, so the dialog is answered once. If no modal window ever opens, the timer is
      ' simply disposed after Body returns.
      Dim l_Timer As New Timer
      l_Timer.Interval = 200
      AddHandler l_Timer.Tick, Sub()
                                  For Each l_Form As Form In Application.OpenForms
                                     If l_Form.Modal Then
                                        l_Timer.Stop()
                                        Answer(l_Form)
                                        Exit For
                                     End If
                                  Next
                               End Sub
      l_Timer.Start()
      Try
         Body()
      Finally
         l_Timer.Dispose()
      End Try
   End Sub

   Private Sub Click(ByVal Control As Control, ByVal Button As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
      ' OnClick receives only EventArgs.Empty, so the button and the point that the viewer reports
      ' must come from the MouseEventArgs passed to OnMouseDown first (one click, no wheel delta).
      GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {New MouseEventArgs(Button, 1, X, Y, 0)})
      GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {EventArgs.Empty})
   End Sub

   <Fact>
   Public Sub RefreshImageReportsTheImageAndGivesItsThumbnail()
      Dim l_DI = NewImage()
      Dim l_File = MakeJpeg()
      Dim l_Started As Boolean = False
      Dim l_Ended As DataImage.DataImage.RefreshEventArgs = Nothing
      AddHandler l_DI.RefreshStarted, Sub(Sender, e) l_Started = True
      AddHandler l_DI.RefreshEnded, Sub(Sender, e) l_Ended = e
      Try
         ' The 800x600 source has the same 4:3 shape as the chosen 640x480 screen, so its
         ' thumbnail is expected at exactly 640x480.
         Assert.True(l_DI.RefreshImage(l_File, DataImage.DataImage.DI_ScreenSizes.DI_SS_640x480, True))
         Assert.True(l_Started)
         Assert.False(l_Ended.Cancel)
         ' Width, height and resolution come from the source file (800x600, and 200 dpi from the
         ' patched header), and Size is the file's length in bytes, not the thumbnail's.
         Assert.Equal({800, 600, 200, 200, CInt(New FileInfo(l_File).Length)}, {l_Ended.Width, l_Ended.Height, l_Ended.XRes, l_Ended.YRes, l_Ended.Size})
         Using l_Thumbnail = Image.FromStream(New MemoryStream(Convert.FromBase64String(l_DI.GetDataBytes())))
            Assert.Equal(New Size(640, 480), l_Thumbnail.Size)
         End Using
      Finally
         l_DI.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub RotationIsKeptThroughGetAndSetDataBytes()
      Dim l_DI = NewImage()
      Dim l_Copy = NewImage()
      Try
         ' The 640x480 thumbnail turned right becomes 480x640.
         l_DI.RefreshImage(MakeJpeg(), DataImage.DataImage.DI_ScreenSizes.DI_SS_640x480, True)
         Press(l_DI, "Rotate Right")
         Assert.Equal(90, l_DI.RotationAngle)
         ' As the catalogue stores and loads a record: the thumbnail and the angle.
         Dim l_Thumbnail = l_DI.GetDataBytes()
         l_Copy.SetDataBytes(l_Thumbnail)
         l_Copy.RotationAngle = l_DI.RotationAngle
         Assert.Equal(l_Thumbnail, l_Copy.GetDataBytes())
         ' Turned right, the red left half is on top.
         Dim l_Shown = CType(l_Copy.Image, Bitmap)
         ' For a 480x640 shown image the samples fall at (240, 160) and (240, 480), well away from
         ' the colour boundary. The bounds of 200 and 50 leave room for JPEG colour error.
         Dim l_Top = l_Shown.GetPixel(l_Shown.Width \ 2, l_Shown.Height \ 4)
         Dim l_Bottom = l_Shown.GetPixel(l_Shown.Width \ 2, l_Shown.Height * 3 \ 4)
         Assert.True(l_Top.R > 200 And l_Top.B < 50 And l_Bottom.B > 200 And l_Bottom.R < 50)
      Finally
         l_DI.FindForm().Dispose()
         l_Copy.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub AShorterThumbnailReplacesALongerOneWhole()
      Dim l_DI = NewImage()
      ' The base64 text of an 8x8 image is shorter than that of the 300x200 image set first.
      ' Equality shows that nothing from the longer buffer remains after the shorter one replaces
      ' it.
      Dim l_Small = Jpeg(8, 8)
      Try
         l_DI.SetDataBytes(Jpeg(300, 200))
         l_DI.SetDataBytes(l_Small)
         Assert.Equal(l_Small, l_DI.GetDataBytes())
      Finally
         l_DI.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub ADrawnThumbnailGivesTheBytesItIsDrawnFrom()
      Dim l_DI = NewImage()
      Try
         ' As the thumbnail viewer shows a record: the data, then the angle, which draws it.
         l_DI.Thumbnail = True
         ' Thumbnail mode is set before the data, and the angle assignment that follows is what
         ' draws the image.
         l_DI.SetDataBytes(Jpeg(120, 90))
         l_DI.RotationAngle = 0
         Using l_Stored = Image.FromStream(New MemoryStream(Convert.FromBase64String(l_DI.GetDataBytes())))
            ' The decoded stored bytes must have the size of the drawn image, so GetDataBytes
            ' returns the image the display was drawn from.
            Assert.Equal(l_DI.Image.Size, l_Stored.Size)
         End Using
      Finally
         l_DI.FindForm().Dispose()
      End Try
   End Sub

   ' As the catalogue loads a typed path: a control that has never held a picture still loads it.
   <Fact>
   Public Sub APathAloneLoadsOnANewControl()
      Dim l_DI = NewImage()
      Try
         ' This overload takes only the path and the flag, with no screen size.
         Assert.True(l_DI.RefreshImage(MakeJpeg(), False))
      Finally
         l_DI.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub MissingFileIsReportedNotThrown()
      Dim l_DI = NewImage()
      Dim l_Report As String = Nothing
      Dim l_Started As Boolean = False
      AddHandler l_DI.RefreshStarted, Sub(Sender, e) l_Started = True
      Try
         ' The window caught here is a message box, and its caption is read before it is closed.
         ' RefreshImage returns only after the box closes, so the False assertion in Body runs
         ' after Answer.
         WithModal(Sub(Box)
                      l_Report = Box.Text
                      Box.Close()
                   End Sub,
                   Sub() Assert.False(l_DI.RefreshImage(Path.Combine(Path.GetTempPath(), "PhotoCatNoSuch.jpg"), True)))
         Assert.Equal("Refresh Image", l_Report)
         ' The missing file is reported without RefreshStarted being raised.
         Assert.False(l_Started)
      Finally
         l_DI.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub MagnifyShowsTheTurnedImageInAWindowOfItsSize()
      Dim l_DI = NewImage()
      Dim l_Window As Size
      Dim l_Shown As Image = Nothing
      Try
         l_DI.RefreshImage(MakeJpeg(), DataImage.DataImage.DI_ScreenSizes.DI_SS_640x480, True)
         ' Rotate Left turns the 640x480 thumbnail into 480x640. Fitting a height of 640 into 480
         ' scales it by 0.75, giving the 360x480 window that is asserted.
         Press(l_DI, "Rotate Left")
         WithModal(Sub(Window)
                      l_Window = Window.Size
                      ' picMagnify is looked for among the window's direct controls only.
                      l_Shown = CType(Window.Controls.Find("picMagnify", False)(0), PictureBox).Image
                      Window.Close()
                   End Sub,
                   Sub() Press(l_DI, "Magnify"))
         ' The turned 640x480 picture is scaled to fit the chosen 640x480 screen.
         Assert.Equal(New Size(360, 480), l_Window)
         Assert.NotNull(l_Shown)
      Finally
         l_DI.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub SelectImageSizeGivesTheChosenSizeAndNoneWhenCancelled()
      Dim l_DI = NewImage()
      Dim l_Size As DataImage.DataImage.DI_ScreenSizes
      Try
         WithModal(Sub(Dialog)
                      ' AcceptButton and CancelButton are cast to Button, so the dialog must set
                      ' both for the test to run.
                      CType(Dialog.Controls.Find("rb1024x768", False)(0), RadioButton).Checked = True
                      CType(Dialog.AcceptButton, Button).PerformClick()
                   End Sub,
                   Sub() l_Size = l_DI.SelectImageSize())
         Assert.Equal(DataImage.DataImage.DI_ScreenSizes.DI_SS_1024x768, l_Size)
         WithModal(Sub(Dialog) CType(Dialog.CancelButton, Button).PerformClick(),
                   Sub() l_Size = l_DI.SelectImageSize())
         Assert.Equal(DataImage.DataImage.DI_ScreenSizes.DI_SS_NoneSelected, l_Size)
      Finally
         l_DI.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub ThumbnailsCanBeSelectedClickedRepositionedAndRemoved()
      ' Only the DataImage licence is granted before the viewer is built.
      Licences.Grant(GetType(DataImage.DataImage))
      Dim l_Form As New Form
      Dim l_Viewer As New DataImage.ThumbnailViewer
      Dim l_Clicked As DataImage.ThumbnailViewer.TNVClickEventArgs = Nothing
      l_Viewer.Size = New Size(528, 392)
      ' Each thumbnail is shown in a 150-pixel square: Image(3), made from a 120x90 JPEG, is
      ' expected at 150x150.
      l_Viewer.ThumbnailSize = 150
      l_Form.Controls.Add(l_Viewer)
      l_Form.Show()
      AddHandler l_Viewer.ThumbnailClicked, Sub(Sender, e) l_Clicked = e
      Try
         For Each l_Key In {"11", "12", "13", "14"}
            ' A record without a thumbnail shows none.
            l_Viewer.AddThumbnail(l_Key, If(l_Key = "13", "", Jpeg(120, 90)), 0)
         Next
         Assert.Equal(4, l_Viewer.ImageCount)
         Assert.Null(l_Viewer.Image(2))
         Assert.Equal(New Size(150, 150), l_Viewer.Image(3).Size)

         l_Viewer.SelectedIndex = 1
         Assert.Equal(1, l_Viewer.SelectedIndex)
         ' The fourth child control is taken to be the thumbnail at index 3; the clicked event
         ' confirms this with index 3 and key "14".
         Dim l_Fourth = l_Viewer.Controls(3)
         Click(l_Fourth.Controls.Find("picDI", True)(0), MouseButtons.Right, 10, 20)
         Assert.Equal({"3", "14", "Right"}, {CStr(l_Clicked.Index), l_Clicked.Key, l_Clicked.Button.ToString})
         ' The point is reported in the viewer's client coordinates. It is the thumbnail's origin
         ' plus the (10, 20) click offset, plus a further 2 pixels each way.
         Assert.Equal(l_Viewer.PointToClient(l_Fourth.PointToScreen(Point.Empty)) + New Size(12, 22), New Point(l_Clicked.X, l_Clicked.Y))
         ' The right-click moves the selection from 1 to the clicked thumbnail, 3.
         Assert.Equal(3, l_Viewer.SelectedIndex)

         ' Moved up one, the selected thumbnail stays selected; removed, nothing is.
         l_Viewer.Reposition(3, -1)
         ' The order 11, 12, 13, 14 becomes 11, 12, 14, 13, so the selection follows key 14 to
         ' index 2 and the image-less key 13 now sits at index 3.
         Assert.Equal(2, l_Viewer.SelectedIndex)
         Assert.Null(l_Viewer.Image(3))
         ' Removing index 2 (key 14, the selected one) leaves 11, 12, 13, so the selection is
         ' cleared and Image(2) is key 13's empty picture.
         l_Viewer.RemoveThumbnail(2)
         Assert.Equal(3, l_Viewer.ImageCount)
         Assert.Equal(-1, l_Viewer.SelectedIndex)
         Assert.Null(l_Viewer.Image(2))
      Finally
         l_Form.Dispose()
      End Try
   End Sub

End Class
