' A user control that shows one picture and can load it from an image file (scaled to a chosen
' screen size) or from a Base64 string, turn it in quarter turns, show it enlarged in a dialog,
' and return it as Base64 bytes. Toolbar buttons drive rotation, magnify and refresh. In thumbnail
' mode the toolbar is hidden and a click raises Click with an ID taken from the Tag. me_Image
' holds the working picture and me_DataStream the encoded bytes behind it, and p_Draw renders
' me_Image at mi_RotationAngle into a picture box through PaintImage. me_ScreenSizes is shared and
' is filled in Load, so its sizes stay zero until a control has loaded.
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' LicenseManager.Validate in the constructor uses the provider named here and throws a
''' LicenseException when no valid licence is granted, so construction fails before
''' InitializeComponent runs.
''' </summary>
<LicenseProvider(GetType(PeldeRex.ConquestLicenseProvider))> _
Public Class DataImage

    Public Event RefreshEnded As RefreshEndedEventHandler
    Public Event RefreshInfo As RefreshInfoEventHandler
    Public Shadows Event Click As ClickEventHandler
    Public Event RefreshStarted As RefreshStartedEventHandler
    Public Shadows Event MouseDown As MouseDownEventHandler

    ''' <summary>
    ''' Indexed by DI_ScreenSizes values 1 to 4, which Load fills; entry 0 (DI_SS_NoneSelected) is
    ''' never written and stays 0 by 0. Being Shared, the table is common to all instances.
    ''' </summary>
    Friend Shared me_ScreenSizes(mci_NumScreenSizes - 1) As m_ScreenSize

    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
    Public Sub New()
        MyBase.New()

        ' The application number and check date are set on this instance before Validate receives
        ' it.
        With CType(Me, PeldeRex.RegInfo)
            .ApplicationNumber = System.Convert.ToUInt32(2)
            .CheckDate = Now
        End With
        Me.me_Licence = LicenseManager.Validate(GetType(DataImage), Me)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' me_Image may be decoded from this stream, and GDI+ needs that stream open for as long as the
    ''' image lives, so it is closed only after the image is disposed.
    ''' </summary>
    Private me_DataStream As System.IO.MemoryStream = Nothing
    Private me_Image As Image = Nothing

    ''' <summary>
    ''' Recorded on MouseDown because the Click event arguments carry no button; picDI_Click reports
    ''' this value.
    ''' </summary>
    Private mi_MouseButton As System.Windows.Forms.MouseButtons
    ''' <summary>
    ''' Degrees, in multiples of 90, kept between -180 and 180 by p_Draw.
    ''' </summary>
    Private mi_RotationAngle As Integer = 0
    Private mb_Thumbnail As Boolean = False
    ''' <summary>
    ''' Set once p_Draw has replaced a thumbnail's picture with its rendered, canvas-sized bitmap;
    ''' from then on that replacement is skipped.
    ''' </summary>
    Private mb_StoredTN As Boolean = False
    Private ms_Source As String
    ''' <summary>
    ''' True after a file load, so GetDataBytes re-encodes me_Image as JPEG. SetDataBytes sets it
    ''' False, so the bytes it was given are returned unchanged.
    ''' </summary>
    Private mb_WasRefreshed As Boolean = False
    Private mi_ScreenSize As DI_ScreenSizes = DI_ScreenSizes.DI_SS_NoneSelected
    Private mb_Emphasise As Boolean = False
    ''' <summary>
    ''' Values 1 to 4 index me_ScreenSizes. Medium is another name for DI_SS_800x600 (value 2).
    ''' </summary>
    Public Enum DI_ScreenSizes
        DI_SS_NoneSelected
        DI_SS_640x480
        DI_SS_800x600
        DI_SS_1024x768
        DI_SS_1280x1024
        Custom
        Medium = DI_SS_800x600
    End Enum
    Private Const mci_MinWidth As Integer = 154
    Private Const mci_MinHeight As Integer = 181
    ''' <summary>
    ''' Height of the toolbar strip above the picture; picture heights subtract it plus a 4 pixel
    ''' border.
    ''' </summary>
    Private Const mci_TNPad As Integer = 27
    Friend Const mci_NumScreenSizes As Integer = 5
    ''' <summary>
    ''' JPEG quality (0 to 100) passed to the encoder in GetDataBytes.
    ''' </summary>
    Private Const mci_Compression As Integer = 80
    ''' <summary>
    ''' Background colour saved while Emphasise paints the border blue, restored when emphasis is
    ''' turned off.
    ''' </summary>
    Private mb_BackColor As Color
    ''' <summary>
    ''' Without a toolbar the picture moves up to the top-left corner.
    ''' </summary>
    Private Sub DataImage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tbrDI.Visible = Not mb_Thumbnail
        If mb_Thumbnail Then
            picDI.Location = New Point(0, 0)
        End If
        me_ScreenSizes(DI_ScreenSizes.DI_SS_640x480).xRes = 640
        me_ScreenSizes(DI_ScreenSizes.DI_SS_640x480).yRes = 480
        me_ScreenSizes(DI_ScreenSizes.DI_SS_800x600).xRes = 800
        me_ScreenSizes(DI_ScreenSizes.DI_SS_800x600).yRes = 600
        me_ScreenSizes(DI_ScreenSizes.DI_SS_1024x768).xRes = 1024
        me_ScreenSizes(DI_ScreenSizes.DI_SS_1024x768).yRes = 768
        me_ScreenSizes(DI_ScreenSizes.DI_SS_1280x1024).xRes = 1280
        me_ScreenSizes(DI_ScreenSizes.DI_SS_1280x1024).yRes = 1024
    End Sub
    ''' <summary>
    ''' Enforces a minimum size and fits the panel and picture inside it. Example: with the toolbar
    ''' shown, resizing to 100 by 150 gives 154 by 181, and a picture of 150 by 150 (181 minus 27
    ''' minus 4). Without the toolbar, mci_MinWidth is also the minimum height, and only the 4 pixel
    ''' border is taken. Setting Me.Size here again leads to a Resize that computes the same sizes.
    ''' </summary>
    Private Sub DataImage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim i_TNPad, i_MinHeight, i_Width, i_Height As Integer
        If tbrDI.Visible Then
            i_MinHeight = mci_MinHeight
            i_TNPad = mci_TNPad
        Else
            i_MinHeight = mci_MinWidth
            i_TNPad = 0
        End If
        i_Width = Math.Max(mci_MinWidth, Me.Size.Width)
        i_Height = Math.Max(i_MinHeight, Me.Size.Height)
        pnlDI.Size = New System.Drawing.Size(i_Width, i_Height)
        picDI.Size = New System.Drawing.Size(i_Width - 4, i_Height - (i_TNPad + 4))
        Me.Size = New System.Drawing.Size(i_Width, i_Height)
    End Sub
    ''' <summary>
    ''' Only thumbnails raise Click. The ID is whatever the helper leaves in s_ID for the keyword
    ''' KEY in the control's Tag string.
    ''' </summary>
    Private Sub picDI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picDI.Click
        Dim s_ID As String
        Dim CE_DataImage As DIClickEventArgs

        If Not mb_Thumbnail Then Return
        Call AppFrame.AF_Utils.GetKeywordValue("KEY", CType(MyBase.Tag, String), s_ID)
        CE_DataImage = New DIClickEventArgs(s_ID, mi_MouseButton)
        RaiseEvent Click(Me, CE_DataImage)
        CE_DataImage = Nothing
    End Sub
    Private Sub picDI_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDI.MouseDown
        mi_MouseButton = e.Button
        RaiseEvent MouseDown(Me, e)
    End Sub
    ''' <summary>
    ''' Buttons are matched by their tooltip text, so a changed tooltip silently disables its
    ''' button.
    ''' </summary>
    Private Sub tbrDI_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbrDI.ButtonClick
        Select Case e.Button.ToolTipText
            Case "Rotate Left"
                Call p_Draw(-90, picDI)
            Case "Rotate Right"
                Call p_Draw(+90, picDI)
            Case "Magnify"
                Call p_Magnify()
            Case "Refresh"
                Call p_Refresh()
        End Select
    End Sub
    ''' <summary>
    ''' The image is disposed before the stream it may read from is closed. Rotation, screen size
    ''' and the refresh flags are left as they are.
    ''' </summary>
    Public Sub Clear()
        If Not me_Image Is Nothing Then
            me_Image.Dispose()
            me_Image = Nothing
        End If
        If Not me_DataStream Is Nothing Then
            me_DataStream.Close()
            me_DataStream = Nothing
        End If
        If Not picDI.Image Is Nothing Then
            picDI.Image.Dispose()
            picDI.Image = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string when there is no picture. After a file load, me_Image is encoded
    ''' again as JPEG into a new stream. Otherwise the bytes already held are returned: those given
    ''' to SetDataBytes, or a stored thumbnail's BMP.
    ''' </summary>
    Public Function GetDataBytes() As String
        Dim bta_Byte() As Byte
        Dim s_Base As String
        Dim i_IEBufferSize As Integer
        Dim oieCodec As System.Drawing.Imaging.ImageCodecInfo
        Dim oeParms As System.Drawing.Imaging.EncoderParameters

        If me_Image Is Nothing Then Return ""
        If mb_WasRefreshed Then
            ' Only an initial capacity: bytes per pixel times pixel count plus 10 percent. For
            ' example, 32 bits per pixel at 800 by 600 gives 4 times 480,000 times 1.1, or
            ' 2,112,000 bytes. The stream grows beyond it if needed.
            i_IEBufferSize = System.Drawing.Image.GetPixelFormatSize(me_Image.PixelFormat) / 8 * me_Image.Height * me_Image.Width * 1.1
            ' A stored thumbnail's image is still read from its stream, so that one stays open.
            If Not me_DataStream Is Nothing And Not mb_StoredTN Then
                me_DataStream.Close()
                me_DataStream = Nothing
            End If
            me_DataStream = New System.IO.MemoryStream(i_IEBufferSize)
            oieCodec = AppFrame.AF_Utils.GetEncoderInfo("image/jpeg")
            oeParms = New System.Drawing.Imaging.EncoderParameters(1)
            oeParms.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, CLng(mci_Compression))
            Try
                me_Image.Save(me_DataStream, oieCodec, oeParms)
            Catch
                Dim bmp As Bitmap = New Bitmap(me_Image.Width, me_Image.Height)
                Dim imgTemp As Image = bmp.Clone()
                Dim g As Graphics = Graphics.FromImage(imgTemp)

                g.DrawImage(me_Image, 0, 0, me_Image.Width, me_Image.Height)

                me_DataStream.Seek(0, SeekOrigin.Begin)
                imgTemp.Save(me_DataStream, oieCodec, oeParms)

                me_DataStream.Seek(0, SeekOrigin.Begin)

                g.Dispose()
                g = Nothing
                bmp.Dispose()
                bmp = Nothing
                imgTemp.Dispose()
                imgTemp = Nothing
            End Try
            oieCodec = Nothing
            oeParms = Nothing
        End If
        ' The whole stream is read into one array. An empty stream gives an empty array and so an
        ' empty string.
        me_DataStream.Seek(0, SeekOrigin.Begin)
        ReDim bta_Byte(me_DataStream.Length - 1)
        me_DataStream.Read(bta_Byte, 0, me_DataStream.Length)
        s_Base = System.Convert.ToBase64String(bta_Byte)
        bta_Byte = Nothing
        Return s_Base
    End Function
    ''' <summary>
    ''' Loads s_Path scaled to fit the given screen size.
    ''' </summary>
    Public Function RefreshImage(ByVal s_Path As String, _
        ByVal i_ScreenSize As DI_ScreenSizes, _
        Optional ByVal b_ReportError As Boolean = True) As Boolean

        Return p_RefreshImage(s_Path, i_ScreenSize, b_ReportError)
    End Function
    Public Function RefreshImage(ByVal s_Path As String, _
        Optional ByVal b_ReportError As Boolean = True) As Boolean

        ' A control that has never held a picture has no size yet, and takes Medium, the size
        ' dialog's default.
        If mi_ScreenSize = DI_ScreenSizes.DI_SS_NoneSelected Then Return p_RefreshImage(s_Path, DI_ScreenSizes.Medium, b_ReportError)
        Return p_RefreshImage(s_Path, mi_ScreenSize, b_ReportError)
    End Function
    ''' <summary>
    ''' Shows the size dialog modally and returns its ScreenSize. DoEvents then processes pending
    ''' window messages before the caller goes on.
    ''' </summary>
    Public Function SelectImageSize() As DI_ScreenSizes
        Dim frm_ImageSize As frmSelectMagnifierSize
        Dim obj_Size As Object

        frm_ImageSize = New frmSelectMagnifierSize
        frm_ImageSize.ShowDialog()
        obj_Size = frm_ImageSize.ScreenSize
        frm_ImageSize.Close()
        frm_ImageSize.Dispose()
        frm_ImageSize = Nothing
        Application.DoEvents()
        Return CType(obj_Size, DI_ScreenSizes)
    End Function
    ''' <summary>
    ''' Decodes the Base64 text into me_DataStream and reads the picture from it. Invalid Base64 or
    ''' undecodable data drops everything through Clear. Nothing is drawn here; the picture box
    ''' changes only on a later p_Draw, for example by setting RotationAngle.
    ''' </summary>
    Public Sub SetDataBytes(ByRef e_DataString As String)
        Dim bta_Byte() As Byte
        Dim bnw_DataWriter As System.IO.BinaryWriter

        Try
            If me_DataStream Is Nothing Then
                me_DataStream = New System.IO.MemoryStream
            Else
                ' Emptied, so a shorter picture does not keep the tail of a longer one.
                me_DataStream.SetLength(0)
            End If
            bta_Byte = System.Convert.FromBase64String(e_DataString)
            bnw_DataWriter = New System.IO.BinaryWriter(me_DataStream)
            bnw_DataWriter.Write(bta_Byte)
            ' Rewound so Image.FromStream reads from the first byte. The writer is not disposed,
            ' since disposing a BinaryWriter closes the stream the image still needs.
            bnw_DataWriter.Seek(0, SeekOrigin.Begin)
            If Not me_Image Is Nothing Then
                me_Image.Dispose()
                me_Image = Nothing
            End If
            me_Image = System.Drawing.Image.FromStream(me_DataStream)
            bnw_DataWriter = Nothing
            bta_Byte = Nothing
            ' Chooses the screen size that the magnifier and a size-less RefreshImage will use,
            ' from the decoded picture's dimensions.
            p_SetMagnifierSize()
        Catch ex As Exception
            Call Clear()
        End Try
        mb_WasRefreshed = False
    End Sub

#Region "Public Events"
    ''' <summary>
    ''' Carries the load request and the loaded file's facts: pixel width and height, XRes and YRes
    ''' from the image's resolution (not the screen), and the file length in bytes. p_RefreshImage
    ''' sets Cancel when a load fails, so RefreshEnded handlers can tell.
    ''' </summary>
    Public Class RefreshEventArgs
        Inherits System.EventArgs

        Public Source As String
        Public ImageSize As DI_ScreenSizes
        Public Width As Integer
        Public Height As Integer
        Public XRes As Integer
        Public YRes As Integer
        Public Size As Integer
        Public Cancel As Boolean

        Public Sub New(ByVal Source As String, ByVal ImageSize As DI_ScreenSizes, ByVal Width As Integer, ByVal Height As Integer, ByVal XRes As Integer, ByVal YRes As Integer, ByVal Size As Integer)
            Me.Source = Source
            Me.ImageSize = ImageSize
            Me.Width = Width
            Me.Height = Height
            Me.XRes = XRes
            Me.YRes = YRes
            Me.Size = Size
            Me.Cancel = False
        End Sub
    End Class
    ''' <summary>
    ''' ID comes from the Tag's KEY value and Button from the last MouseDown on the picture.
    ''' </summary>
    Public Class DIClickEventArgs
        Inherits EventArgs

        Public ID As String
        Public Button As MouseButtons

        Public Sub New(ByVal ID As String, ByVal Button As MouseButtons)
            Me.ID = ID
            Me.Button = Button
        End Sub
    End Class
#End Region

#Region " Public properties "
    ''' <summary>
    ''' Acts only on thumbnails. Turning it on shrinks picture and panel by 4 and offsets the panel
    ''' by 2, so a 2 pixel blue border of the control's own background shows. Turning it off grows
    ''' them back. Setting the current value again does nothing, which keeps each shrink paired with
    ''' one grow.
    ''' </summary>
    <Browsable(False)> Public Property Emphasise() As Boolean
        Get
            Return mb_Emphasise
        End Get
        Set(ByVal Value As Boolean)
            If mb_Emphasise <> Value Then
                mb_Emphasise = Value
                If mb_Thumbnail Then
                    If mb_Emphasise Then
                        mb_BackColor = MyBase.BackColor
                        picDI.Size = New Size(picDI.Width - 4, picDI.Height - 4)
                        pnlDI.Size = New Size(pnlDI.Width - 4, pnlDI.Height - 4)
                        pnlDI.Location = New Point(2, 2)
                        MyBase.BackColor = System.Drawing.Color.Blue
                    Else
                        picDI.Size = New Size(picDI.Width + 4, picDI.Height + 4)
                        pnlDI.Size = New Size(pnlDI.Width + 4, pnlDI.Height + 4)
                        pnlDI.Location = New Point(0, 0)
                        MyBase.BackColor = mb_BackColor
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The picture is turned by the difference from the current angle, and p_Draw wraps the result.
    ''' For example, setting 270 from 0 draws with +270, which p_Draw stores as -90. A value that is
    ''' not a multiple of 90 draws nothing, but the magnifier size is still recalculated.
    ''' </summary>
    <Browsable(False)> Public Property RotationAngle() As Integer
        Get
            Return mi_RotationAngle
        End Get
        Set(ByVal Value As Integer)
            Dim i_Angle As Integer

            If Value Mod 90 = 0 Then
                i_Angle = Value - mi_RotationAngle
                Call p_Draw(i_Angle, picDI)
            End If
            p_SetMagnifierSize()
        End Set
    End Property
    ''' <summary>
    ''' Path that the toolbar Refresh reloads from, unless a RefreshInfo handler supplies another.
    ''' </summary>
    <Browsable(False)> Public Property Source() As String
        Get
            Source = ms_Source
        End Get
        Set(ByVal Value As String)
            ms_Source = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the displayed rendering (canvas-sized and rotated), not the working picture held in
    ''' me_Image.
    ''' </summary>
    <Browsable(False)> ReadOnly Property Image() As Image
        Get
            Return picDI.Image
        End Get
    End Property
    ''' <summary>
    ''' The non-thumbnail height subtracts 31, which is mci_TNPad plus the 4 pixel border, matching
    ''' Resize.
    ''' </summary>
    Public Property Thumbnail() As Boolean
        Get
            Return mb_Thumbnail
        End Get
        Set(ByVal Value As Boolean)
            mb_Thumbnail = Value
            tbrDI.Visible = Not mb_Thumbnail
            If mb_Thumbnail Then
                picDI.Size = New Size(Me.Width - 4, Me.Height - 4)
                picDI.Location = New Point(0, 0)
            Else
                picDI.Size = New Size(Me.Width - 4, Me.Height - 31)
                picDI.Location = New Point(0, mci_TNPad)
            End If
        End Set
    End Property
#End Region
#Region "Public Shared methods"

    ''' <summary>
    ''' Draws the source scaled to fit the canvas with its aspect kept and centred. It is rotated by
    ''' passing DrawImage three points: where the source's upper-left, upper-right and lower-left
    ''' corners land. For a quarter turn the source sides are swapped before fitting. Example: a 150
    ''' by 150 canvas with a 300 by 200 source at 90 degrees gives ratio 0.5 and 100 by 150 on
    ''' screen. Corners land at (125,0), (125,150) and (25,0). The caller owns the new e_Image.
    ''' </summary>
    Public Shared Sub PaintImage(ByVal i_RotationAngle As Single, ByVal i_CanvasWidth As Integer, ByVal i_CanvasHeight As Integer, ByRef e_SourceImage As Image, ByVal e_FillColour As Color, ByRef e_Image As Image)
        Dim f_Angle As Single
        Dim srcImage As Bitmap
        Dim destGraphics As Graphics
        Dim i_NewWidth, i_NewHeight As Integer
        Dim pnta_NewImage As Point()
        Dim f_PartWidth, f_PartHeight, f_PartRatio As Single
        Dim f_PartX1, f_PartY1, f_PartX2, f_PartY2 As Single
        Dim f_PartX As Single
        Dim f_PartY As Single

        If System.Math.Abs(i_RotationAngle) = 90.0F Then
            f_PartWidth = i_CanvasWidth / e_SourceImage.Height
            f_PartHeight = i_CanvasHeight / e_SourceImage.Width
            f_PartRatio = System.Math.Min(f_PartWidth, f_PartHeight)
            i_NewWidth = e_SourceImage.Height * f_PartRatio
            i_NewHeight = e_SourceImage.Width * f_PartRatio
        Else
            f_PartWidth = i_CanvasWidth / e_SourceImage.Width
            f_PartHeight = i_CanvasHeight / e_SourceImage.Height
            f_PartRatio = System.Math.Min(f_PartWidth, f_PartHeight)
            i_NewWidth = e_SourceImage.Width * f_PartRatio
            i_NewHeight = e_SourceImage.Height * f_PartRatio
        End If


        ' Each case puts the first point at the corner where the source's upper-left ends up after
        ' the turn, inset by half the unused space.
        Select Case i_RotationAngle
            Case 0.0F
                f_PartX = (i_CanvasWidth - i_NewWidth) \ 2
                f_PartY = (i_CanvasHeight - i_NewHeight) \ 2
            Case -90.0F
                f_PartX = (i_CanvasWidth - i_NewWidth) \ 2
                f_PartY = i_CanvasHeight - (i_CanvasHeight - i_NewHeight) \ 2
            Case 90.0F
                f_PartX = i_CanvasWidth - (i_CanvasWidth - i_NewWidth) \ 2
                f_PartY = (i_CanvasHeight - i_NewHeight) \ 2
            Case 180.0F, -180.0F
                f_PartX = i_CanvasWidth - (i_CanvasWidth - i_NewWidth) \ 2
                f_PartY = i_CanvasHeight - (i_CanvasHeight - i_NewHeight) \ 2
        End Select

        ' Degrees to radians: 57.29577951308232 is the number of degrees in one radian. Sine and
        ' cosine of multiples of 90 come out near 0 or plus or minus 1, and CInt rounds the points
        ' to whole pixels.
        f_Angle = i_RotationAngle / 57.29577951308232
        f_PartX1 = CSng(f_PartX + i_NewWidth * System.Math.Cos(f_Angle))
        f_PartY1 = CSng(f_PartY + i_NewHeight * System.Math.Sin(f_Angle))
        f_PartX2 = CSng(f_PartX - i_NewWidth * System.Math.Sin(f_Angle))
        f_PartY2 = CSng(f_PartY + i_NewHeight * System.Math.Cos(f_Angle))
        ReDim pnta_NewImage(2)
        pnta_NewImage(0) = New Point(CInt(f_PartX), CInt(f_PartY))
        pnta_NewImage(1) = New Point(CInt(f_PartX1), CInt(f_PartY1))
        pnta_NewImage(2) = New Point(CInt(f_PartX2), CInt(f_PartY2))

        ' A blank bitmap of canvas size is cloned, cleared to the fill colour and drawn on. The
        ' original blank bitmap is then disposed.
        srcImage = New Bitmap(i_CanvasWidth, i_CanvasHeight)
        e_Image = CType(srcImage.Clone(), Image)
        destGraphics = System.Drawing.Graphics.FromImage(e_Image)
        destGraphics.Clear(e_FillColour)
        destGraphics.DrawImage(e_SourceImage, pnta_NewImage)
        srcImage.Dispose()
        destGraphics.Dispose()
    End Sub
#End Region
#Region " Private Methods"

    ''' <summary>
    ''' Adds the turn and wraps the result into -180 to 180: 180 plus 90 gives 270, stored as -90,
    ''' and -180 minus 90 gives -270, stored as 90. It then renders me_Image at that angle into the
    ''' canvas. With no picture it returns before changing the angle.
    ''' </summary>
    Private Sub p_Draw(ByVal i_RAngle As Integer, ByRef e_Canvas As PictureBox)
        Dim img As Image

        If me_Image Is Nothing Then Return
        mi_RotationAngle = mi_RotationAngle + i_RAngle
        If mi_RotationAngle < -180 Then
            mi_RotationAngle = 360 + mi_RotationAngle
        ElseIf mi_RotationAngle > 180 Then
            mi_RotationAngle = mi_RotationAngle - 360
        End If
        img = Nothing
        PaintImage(mi_RotationAngle, e_Canvas.Width, e_Canvas.Height, me_Image, e_Canvas.BackColor, img)
        ' For a thumbnail, the first drawing replaces me_Image with the canvas-sized rendering,
        ' saved as BMP into a new stream.
        If mb_Thumbnail And Not mb_StoredTN Then 'Store the rotated thumbnail (discard original image)
            Dim i_IEBufferSize As Integer

            i_IEBufferSize = System.Drawing.Image.GetPixelFormatSize(img.PixelFormat) / 8 * img.Height * img.Width * 1.1
            If Not me_DataStream Is Nothing Then
                me_DataStream.Close()
            End If
            me_DataStream = Nothing
            me_DataStream = New System.IO.MemoryStream(i_IEBufferSize)
            img.Save(me_DataStream, System.Drawing.Imaging.ImageFormat.Bmp)
            me_Image.Dispose()
            me_Image = Nothing
            ' Kept open, as in SetDataBytes, since the image is read from it. Unless a file load
            ' re-encodes, these are the bytes GetDataBytes hands back.
            me_Image = System.Drawing.Image.FromStream(me_DataStream)
            mb_StoredTN = True
        End If
        If Not e_Canvas.Image Is Nothing Then
            e_Canvas.Image.Dispose()
            e_Canvas.Image = Nothing
        End If
        ' The canvas takes ownership of the new rendering; the one it showed before was disposed
        ' just above.
        e_Canvas.Image = img
        img = Nothing
    End Sub
    ''' <summary>
    ''' Sizes the dialog to show the picture within the current screen size, without enlarging a
    ''' picture that already fits. Example at 800 by 600 with a 1000 by 500 picture turned 90
    ''' degrees: bounds become 600 by 800, the ratio is min(0.6, 1.6) = 0.6, giving 600 by 300, then
    ''' swapped to a 300 by 600 dialog.
    ''' </summary>
    Private Sub p_Magnify()
        Dim l_Height, l_Width, l_Width1, l_Height1 As Integer
        Dim l_XRatio, l_YRatio, l_ImageRatio As Single
        Dim picMagnify As DI_Expand

        If me_Image Is Nothing Then Return
        l_Width1 = me_ScreenSizes(mi_ScreenSize).xRes
        l_Height1 = me_ScreenSizes(mi_ScreenSize).yRes
        ' For a quarter turn the bounds are swapped to test and scale the picture, and the result is
        ' swapped back for the dialog size.
        If Math.Abs(mi_RotationAngle \ 90) = 1 Then
            l_Height = l_Height1
            l_Height1 = l_Width1
            l_Width1 = l_Height
        End If
        If me_Image.Width <= l_Width1 And me_Image.Height <= l_Height1 Then
            l_Width = me_Image.Width
            l_Height = me_Image.Height
        Else
            l_XRatio = l_Width1 / me_Image.Width
            l_YRatio = l_Height1 / me_Image.Height
            l_ImageRatio = System.Math.Min(l_XRatio, l_YRatio)
            l_Width = me_Image.Width * l_ImageRatio
            l_Height = me_Image.Height * l_ImageRatio
        End If
        If Math.Abs(mi_RotationAngle \ 90) = 1 Then
            l_Height1 = l_Height
            l_Height = l_Width
            l_Width = l_Height1
        End If
        picMagnify = New DI_Expand
        picMagnify.Size = New Size(l_Width, l_Height)
        ' A zero turn keeps the angle and renders the picture into the dialog's picture box at its
        ' size.
        Call p_Draw(0, picMagnify.picMagnify)
        picMagnify.ShowDialog(CType(Me, Control))
        picMagnify.Dispose()
        picMagnify = Nothing
    End Sub
    ''' <summary>
    ''' RefreshInfo lets a handler supply a source and a size first. An empty source keeps
    ''' ms_Source. An unset size opens the size dialog, and a dialog result of DI_SS_NoneSelected
    ''' loads nothing. Exceptions are shown in a message box.
    ''' </summary>
    Private Sub p_Refresh()
        Dim eva_Event As RefreshEventArgs, obj_Size As Object

        eva_Event = New RefreshEventArgs("", DI_ScreenSizes.DI_SS_NoneSelected, 0, 0, 0, 0, 0)
        RaiseEvent RefreshInfo(Me, eva_Event)
        obj_Size = eva_Event.ImageSize
        If eva_Event.Source <> "" Then
            ms_Source = eva_Event.Source
        End If
        eva_Event = Nothing
        If ms_Source <> "" Then
            If p_ImageExists(ms_Source) Then
                Try
                    If obj_Size = DI_ScreenSizes.DI_SS_NoneSelected Then
                        obj_Size = SelectImageSize()
                    End If
                    If obj_Size <> DI_ScreenSizes.DI_SS_NoneSelected Then
                        Call p_RefreshImage(ms_Source, CType(obj_Size, DI_ScreenSizes), True)
                    End If
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' A missing file is reported by p_ImageExists and returns False before any event. Otherwise
    ''' RefreshStarted is raised, the file is loaded and scaled, drawn upright, and RefreshEnded is
    ''' raised on success and failure alike.
    ''' </summary>
    Private Function p_RefreshImage(ByVal s_Path As String, ByVal i_ScreenSize As DI_ScreenSizes, Optional ByVal b_ReportError As Boolean = True) As Boolean
        Dim bRC As Boolean
        Dim isi_ScreenSize As RefreshEventArgs
        Dim img As Image
        Dim bmp As Bitmap
        Dim imageGraph As Graphics
        Dim i_Width, i_Height As Integer
        Dim f_XRatio, f_YRatio, f_ImageRatio As Single
        Dim ioi_Info As System.IO.FileInfo
        Dim ex As Exception
        Dim s_Msg As String

        If Not p_ImageExists(s_Path) Then
            Return False
        End If

        bRC = True
        isi_ScreenSize = New RefreshEventArgs(s_Path, i_ScreenSize, 0, 0, 0, 0, 0)
        Try
            RaiseEvent RefreshStarted(Me, isi_ScreenSize)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            img = System.Drawing.Image.FromFile(s_Path)
            isi_ScreenSize.Width = img.Width
            isi_ScreenSize.Height = img.Height
            isi_ScreenSize.XRes = CInt(img.HorizontalResolution)
            isi_ScreenSize.YRes = CInt(img.VerticalResolution)
            ioi_Info = New System.IO.FileInfo(s_Path)
            isi_ScreenSize.Size = ioi_Info.Length
            ioi_Info = Nothing
            ms_Source = s_Path
            mi_ScreenSize = i_ScreenSize
            ' Landscape pictures are fitted to xRes by yRes; portrait or square ones to the
            ' swapped bounds, so the long side gets xRes either way. Example at 1024 by 768 for a
            ' 2000 by 3000 photo: ratios 1024/3000 = 0.341 and 768/2000 = 0.384, so 0.341 gives
            ' about 683 by 1024. A picture below both bounds keeps ratio 1.
            If img.Width > img.Height Then
                If img.Width < me_ScreenSizes(mi_ScreenSize).xRes And img.Height < me_ScreenSizes(mi_ScreenSize).yRes Then
                    f_XRatio = 1
                    f_YRatio = 1
                Else
                    f_XRatio = me_ScreenSizes(mi_ScreenSize).xRes / img.Width
                    f_YRatio = me_ScreenSizes(mi_ScreenSize).yRes / img.Height
                End If
            Else
                If img.Width < me_ScreenSizes(mi_ScreenSize).yRes And img.Height < me_ScreenSizes(mi_ScreenSize).xRes Then
                    f_XRatio = 1
                    f_YRatio = 1
                Else
                    f_XRatio = me_ScreenSizes(mi_ScreenSize).xRes / img.Height
                    f_YRatio = me_ScreenSizes(mi_ScreenSize).yRes / img.Width
                End If
            End If
            f_ImageRatio = System.Math.Min(f_XRatio, f_YRatio)
            i_Width = img.Width * f_ImageRatio
            i_Height = img.Height * f_ImageRatio
            bmp = New Bitmap(i_Width, i_Height)
            If Not me_Image Is Nothing Then
                me_Image.Dispose()
                me_Image = Nothing
            End If
            ' The file image is drawn scaled onto a clone of a blank bitmap of the fitted size. It
            ' is then disposed, which releases the lock Image.FromFile holds on the file.
            me_Image = CType(bmp.Clone(), Image)
            imageGraph = Graphics.FromImage(me_Image)
            imageGraph.DrawImage(img, 0, 0, i_Width, i_Height)
            imageGraph.Dispose()
            bmp.Dispose()
            img.Dispose()
            img = Nothing
            ' A new picture starts upright. mb_WasRefreshed is set only after drawing succeeds, so
            ' GetDataBytes re-encodes it.
            mi_RotationAngle = 0
            Call p_Draw(0, picDI)
            mb_WasRefreshed = True
        Catch ex
            bRC = False
            If b_ReportError Then
                s_Msg = "Can not read image file:" & vbCr & vbCr & s_Path
                System.Windows.Forms.MessageBox.Show(s_Msg, "Loading Image", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            End If
            isi_ScreenSize.Cancel = True
        End Try
        ' Cursor reset and RefreshEnded run after both the success and the failure path.
        System.Windows.Forms.Cursor.Current = Cursors.Default
        RaiseEvent RefreshEnded(Me, isi_ScreenSize)
        isi_ScreenSize = Nothing

        Return bRC

    End Function
    ''' <summary>
    ''' Picks the first table entry whose bounds hold the picture laid landscape, long side against
    ''' xRes. A quarter turn swaps the sides, but the long/short ordering then cancels that swap.
    ''' Example: 900 by 700 fails 640 by 480 and 800 by 600 and fits 1024 by 768, giving index 3.
    ''' Anything beyond 1280 by 1024 gets the last index.
    ''' </summary>
    Private Sub p_SetMagnifierSize()
        Dim i_Width, i_Height, i_Temp, i_Cnt As Integer

        If me_Image Is Nothing Then Return
        i_Width = me_Image.Width
        i_Height = me_Image.Height
        If Math.Abs(mi_RotationAngle \ 90) = 1 Then
            i_Temp = i_Height
            i_Height = i_Width
            i_Width = i_Temp
        End If
        If i_Height > i_Width Then
            i_Temp = i_Height
            i_Height = i_Width
            i_Width = i_Temp
        End If
        mi_ScreenSize = -1
        For i_Cnt = 0 To me_ScreenSizes.Length - 1
            If i_Width <= me_ScreenSizes(i_Cnt).xRes And i_Height <= me_ScreenSizes(i_Cnt).yRes Then
                mi_ScreenSize = i_Cnt
                Exit For
            End If
        Next i_Cnt
        If mi_ScreenSize = -1 Then
            mi_ScreenSize = me_ScreenSizes.Length - 1
        End If
    End Sub
    ''' <summary>
    ''' Shows its own warning when the file is absent, so callers only act on the False result.
    ''' </summary>
    Private Function p_ImageExists(ByVal s_ImagePath As String) As Boolean
        Dim s_Msg As String

        p_ImageExists = True
        If Not System.IO.File.Exists(s_ImagePath) Then
            s_Msg = "The image file:" & vbCr & vbCr & s_ImagePath & vbCr & vbCr & "can not be found."
            System.Windows.Forms.MessageBox.Show(s_Msg, "Refresh Image", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            p_ImageExists = False
        End If
    End Function
#End Region

#Region "Private structures"

    ''' <summary>
    ''' One table entry: width and height in pixels.
    ''' </summary>
    Friend Structure m_ScreenSize
        Dim xRes As Integer
        Dim yRes As Integer
    End Structure

#End Region
#Region "Public Delegates"
    ''' <summary>
    ''' Every handler receives the sender typed as DataImage rather than Object.
    ''' </summary>
    Public Delegate Sub ClickEventHandler(ByVal sender As DataImage, ByVal e As DIClickEventArgs)
    Public Delegate Sub MouseDownEventHandler(ByVal sender As DataImage, ByVal e As MouseEventArgs)
    Public Delegate Sub RefreshEndedEventHandler(ByVal sender As DataImage, ByVal e As RefreshEventArgs)
    Public Delegate Sub RefreshInfoEventHandler(ByVal sender As DataImage, ByVal e As RefreshEventArgs)
    Public Delegate Sub RefreshStartedEventHandler(ByVal sender As DataImage, ByVal e As RefreshEventArgs)
#End Region

End Class
