' Gathers the Win32, WGL, OpenGL and GLU entry points the program calls, declared with Integer
' handles, along with the constants they take and a few helpers. SetupPixelFormat fills a
' PIXELFORMATDESCRIPTOR and applies it to a device context from GetDC. Under WGL this must come
' before wglCreateContext and wglMakeCurrent, after which gl and glu calls draw into that context
' and SwapBuffers presents a double-buffered frame. polarView multiplies a viewing transform onto
' the current matrix, while Vector, RotateX and RotateY compute rotated points in managed code
' only. Option Strict Off lets Integer results such as Marshal.SizeOf narrow into Short fields
' without a cast.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Class valtetiaOpenGL
    '---------------------------------------------------------------------------
    ' All the following definitions for the PIXELFORMATDESCRIPTOR data structure
    ' are exact one-to-one copys except the byte datatype.  In C/C++ you usually
    ' work with unsigned char, but here you'll see most of them as just byte in
    ' vb.
    '---------------------------------------------------------------------------

    Public Enum PixelTypes
        PFD_TYPE_RGBA = 0
        PFD_TYPE_COLORINDEX = 1
    End Enum

    Public Enum LayerTypes
        PFD_MAIN_PLANE = 0
        PFD_OVERLAY_PLANE = 1
        PFD_UNDERLAY_PLANE = -1
    End Enum

    ''' <summary>
    ''' Each value is a distinct bit, so flags are combined with Or into dwFlags; for example
    ''' DRAW_TO_WINDOW 4, DRAW_TO_BITMAP 8 and SUPPORT_OPENGL 32 give 44.
    ''' </summary>
    Public Enum PFD_Flags
        PFD_DOUBLEBUFFER = 1
        PFD_STEREO = 2
        PFD_DRAW_TO_WINDOW = 4
        PFD_DRAW_TO_BITMAP = 8
        PFD_SUPPORT_GDI = 16
        PFD_SUPPORT_OPENGL = 32
        PFD_GENERIC_FORMAT = 64
        PFD_NEED_PALETTE = 128
        PFD_NEED_SYSTEM_PALETTE = 256
        PFD_SWAP_EXCHANGE = 512
        PFD_SWAP_COPY = 1024
        PFD_SWAP_LAYER_BUFFERS = 2048
        PFD_GENERIC_ACCELERATED = 4096
        PFD_SUPPORT_DIRECTDRAW = 8192
    End Enum

    '---------------------------------------------------------------------------
    Private Const BLACK_INDEX As Integer = 0
    Private Const RED_INDEX As Integer = 13
    Private Const GREEN_INDEX As Integer = 14
    Private Const BLUE_INDEX As Integer = 16
    Private Const WHITE_INDEX As Integer = 19

    '---------------------------------------------------------------------------
    'OpenGL Symbolic Constants
    '---------------------------------------------------------------------------


    Public Const GL_DEPTH_TEST As Integer = &HB71

    ''' <summary>
    ''' Passed ByRef to gdi32, so field order and widths must match the Win32 layout exactly: 2+2+4
    ''' bytes, then 20 single bytes, then three 4-byte masks, which Marshal.SizeOf reports as 40.
    ''' </summary>
    Public Structure PIXELFORMATDESCRIPTOR

        Dim nSize As Short
        Dim nVersion As Short
        Dim dwFlags As Integer
        Dim iPixelType As Byte
        Dim cColorBits As Byte

        Dim cRedBits As Byte
        Dim cRedShift As Byte
        Dim cGreenBits As Byte
        Dim cGreenShift As Byte
        Dim cBlueBits As Byte
        Dim cBlueShift As Byte
        Dim cAlphaBits As Byte
        Dim cAlphaShift As Byte
        Dim cAccumBits As Byte
        Dim cAccumRedBits As Byte
        Dim cAccumGreenBits As Byte
        Dim cAccumBlueBits As Byte
        Dim cAccumAlphaBits As Byte
        Dim cDepthBits As Byte
        Dim cStencilBits As Byte
        Dim cAuxBuffers As Byte
        Dim iLayerType As Byte
        Dim bReserved As Byte
        Dim dwLayerMask As Integer
        Dim dwVisibleMask As Integer
        Dim dwDamageMask As Integer

    End Structure

    ''' <summary>
    ''' Arguments for glMatrixMode, selecting which matrix the following glLoadIdentity,
    ''' glTranslated, glRotated, glOrtho or gluPerspective calls change.
    ''' </summary>
    Public Const GL_MODELVIEW As Integer = &H1700
    Public Const GL_PROJECTION As Integer = &H1701
    Private Const GL_TEXTURE As Integer = &H1702

    Public Const GL_TRUE As Integer = 1
    Public Const GL_FALSE As Integer = 0

    Public Const GL_NONE As Integer = 0

    Public Const GL_FRONT_LEFT As Integer = &H400
    Public Const GL_FRONT_RIGHT As Integer = &H401
    Public Const GL_BACK_LEFT As Integer = &H402
    Public Const GL_BACK_RIGHT As Integer = &H403
    Public Const GL_FRONT As Integer = &H404

    ''' <summary>
    ''' Parameter names for glMaterialfv and glLightfv; each one decides how many Single values
    ''' OpenGL reads from the params array.
    ''' </summary>
    Public Const GL_EMISSION As Integer = &H1600
    Public Const GL_SHININESS As Integer = &H1601
    Public Const GL_AMBIENT_AND_DIFFUSE As Integer = &H1602
    Public Const GL_COLOR_INDEXES As Integer = &H1603

    Public Const GL_AMBIENT As Integer = &H1200
    Public Const GL_DIFFUSE As Integer = &H1201
    Public Const GL_SPECULAR As Integer = &H1202
    Public Const GL_POSITION As Integer = &H1203
    Public Const GL_SPOT_DIRECTION As Integer = &H1204
    Public Const GL_SPOT_EXPONENT As Integer = &H1205
    Public Const GL_SPOT_CUTOFF As Integer = &H1206
    Public Const GL_CONSTANT_ATTENUATION As Integer = &H1207
    Public Const GL_LINEAR_ATTENUATION As Integer = &H1208
    Public Const GL_QUADRATIC_ATTENUATION As Integer = &H1209

    ''' <summary>
    ''' The light names are consecutive, so GL_LIGHT0 + i selects light i for i from 0 to 7.
    ''' </summary>
    Public Const GL_LIGHT0 As Integer = &H4000
    Public Const GL_LIGHT1 As Integer = &H4001
    Public Const GL_LIGHT2 As Integer = &H4002
    Public Const GL_LIGHT3 As Integer = &H4003
    Public Const GL_LIGHT4 As Integer = &H4004
    Public Const GL_LIGHT5 As Integer = &H4005
    Public Const GL_LIGHT6 As Integer = &H4006
    Public Const GL_LIGHT7 As Integer = &H4007

    Public Const GL_LIGHTING As Integer = &HB50

    ''' <summary>
    ''' Mode for glNewList: GL_COMPILE records the following commands into the list without drawing
    ''' them.
    ''' </summary>
    Public Const GL_COMPILE As Integer = &H1300
    Private Const GL_COMPILE_AND_EXECUTE As Integer = &H1301

    ''' <summary>
    ''' Plane name for glClipPlane and glEnable; further planes follow as GL_CLIP_PLANE0 + i.
    ''' </summary>
    Public Const GL_CLIP_PLANE0 As Integer = &H3000

    'glBegin Arguments
    Public Const GL_POINTS As Integer = &H0
    Public Const GL_LINES As Integer = &H1
    'glBegin Arguments

    'glShadeModel Arguments
    Public Const GL_FLAT As Integer = &H1D00
    Public Const GL_SMOOTH As Integer = &H1D01

    'GLU Quadric Drawstyle
    Public Const GLU_SMOOTH As Integer = 100000
    ''' <summary>
    ''' GLU_SMOOTH above is a normals mode for gluQuadricNormals, while these values are draw styles
    ''' for gluQuadricDrawStyle.
    ''' </summary>
    Public Const GLU_POINT As Integer = 100010
    Public Const GLU_LINE As Integer = 100011
    Public Const GLU_FILL As Integer = 100012
    Private Const GLU_SILHOUETTE As Integer = 100013
    'GLU Quadric Drawstyle


    Class Vector
        ''' <summary>
        ''' New Double(2) creates three elements, indexes 0 to 2, backing X, Y and Z, and each
        ''' starts at 0.0.
        ''' </summary>
        Private md_Vector As Double() = New Double(2) {}
        Public Property X() As Double
            Get
                Return md_Vector(0)
            End Get

            Set(ByVal Value As Double)
                md_Vector(0) = Value
            End Set
        End Property
        Public Property Y() As Double
            Get
                Return md_Vector(1)
            End Get
            Set(ByVal Value As Double)
                md_Vector(1) = Value
            End Set
        End Property
        Public Property Z() As Double
            Get
                Return md_Vector(2)
            End Get
            Set(ByVal Value As Double)
                md_Vector(2) = Value
            End Set
        End Property
        ''' <summary>
        ''' Default property, so v(0) is the same as v.X; an index outside 0 to 2 throws
        ''' IndexOutOfRangeException from the array.
        ''' </summary>
        Default Public Property Value(ByVal Index As Integer) As Double
            Get
                Return md_Vector(Index)
            End Get

            Set(ByVal Value As Double)
                md_Vector(Index) = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Each bit is a distinct power of two and they are Or-ed into masks;
    ''' glClear(GL_COLOR_BUFFER_BIT Or GL_DEPTH_BUFFER_BIT) passes &amp;H4100.
    ''' </summary>
    Private Const GL_CURRENT_BIT As Integer = &H1
    Private Const GL_POINT_BIT As Integer = &H2
    Private Const GL_LINE_BIT As Integer = &H4
    Private Const GL_POLYGON_BIT As Integer = &H8
    Private Const GL_POLYGON_STIPPLE_BIT As Integer = &H10
    Private Const GL_PIXEL_MODE_BIT As Integer = &H20
    Private Const GL_LIGHTING_BIT As Integer = &H40
    Private Const GL_FOG_BIT As Integer = &H80
    Public Const GL_DEPTH_BUFFER_BIT As Integer = &H100
    Private Const GL_ACCUM_BUFFER_BIT As Integer = &H200
    Private Const GL_STENCIL_BUFFER_BIT As Integer = &H400
    Private Const GL_VIEWPORT_BIT As Integer = &H800
    Private Const GL_TRANSFORM_BIT As Integer = &H1000
    Private Const GL_ENABLE_BIT As Integer = &H2000
    Public Const GL_COLOR_BUFFER_BIT As Integer = &H4000
    Private Const GL_HINT_BIT As Integer = &H8000
    Private Const GL_EVAL_BIT As Integer = &H10000
    Private Const GL_LIST_BIT As Integer = &H20000
    Private Const GL_TEXTURE_BIT As Integer = &H40000
    Private Const GL_SCISSOR_BIT As Integer = &H80000
    Private Const GL_ALL_ATTRIB_BITS As Integer = &HFFFFF
    '--------------------------------------------------------------------------
    ' Win32 Declarations
    '--------------------------------------------------------------------------

    Declare Function GetLastError Lib "kernel32.dll" () As Integer
    ''' <summary>
    ''' Returns the one-based index of the device's supported format closest to the descriptor, or 0
    ''' if none fits; ByRef hands the structure to gdi32 as a pointer.
    ''' </summary>
    Declare Function ChoosePixelFormat Lib "gdi32.dll" (ByVal hDC As Integer, ByRef ppfd As PIXELFORMATDESCRIPTOR) As Integer
    Declare Function SetPixelFormat Lib "gdi32.dll" (ByVal hDC As Integer, ByVal pixelformat As Integer, ByRef ppfd As PIXELFORMATDESCRIPTOR) As Boolean
    Declare Auto Function SwapBuffers Lib "gdi32.dll" (ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' Each device context obtained with GetDC is to be released with ReleaseDC on the same window
    ''' handle.
    ''' </summary>
    Declare Function GetDC Lib "user32.dll" (ByVal hWnd As Integer) As Integer
    Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As Integer, ByVal hDC As Integer) As Integer

    '--------------------------------------------------------------------------
    ' OpenGL Declarations for Win32
    '--------------------------------------------------------------------------

    Declare Function wglCreateContext Lib "opengl32.dll" (ByVal hDC As Integer) As Integer
    Declare Function wglDeleteContext Lib "opengl32.dll" (ByVal hGLRC As Integer) As Boolean
    ''' <summary>
    ''' Binds a rendering context to the calling thread, and every later gl and glu call on that
    ''' thread goes to it; passing 0 as hglrc unbinds it.
    ''' </summary>
    Declare Function wglMakeCurrent Lib "opengl32.dll" (ByVal hDC As Integer, ByVal hglrc As Integer) As Integer

    Declare Sub glBegin Lib "opengl32.dll" (ByVal mode As Integer)
    Declare Sub glCallList Lib "opengl32.dll" (ByVal list As Integer)
    Declare Sub glClear Lib "opengl32.dll" (ByVal mask As Integer)
    Declare Sub glClearColor Lib "opengl32.dll" (ByVal red As Single, ByVal green As Single, ByVal blue As Single, ByVal alpha As Single)
    Declare Sub glClearIndex Lib "opengl32.dll" (ByVal c As Single)
    Declare Sub glClearDepth Lib "opengl32.dll" (ByVal depth As Double)
    ''' <summary>
    ''' OpenGL reads the plane equation as four doubles a, b, c, d starting at the address passed
    ''' ByRef.
    ''' </summary>
    Declare Sub glClipPlane Lib "opengl32.dll" (ByVal plane As Integer, ByRef equation As Double)
    Declare Sub glColor3f Lib "opengl32.dll" (ByVal red As Single, ByVal green As Single, ByVal blue As Single)
    Declare Sub glEnable Lib "opengl32.dll" (ByVal capability As Integer)
    Declare Sub glEnd Lib "opengl32.dll" ()
    Declare Sub glEndList Lib "opengl32.dll" ()
    Declare Sub glFlush Lib "opengl32.dll" ()
    Declare Sub glIndexi Lib "opengl32.dll" (ByVal c As Integer)
    ''' <summary>
    ''' The array is marshalled as a pointer to its first element, so it must hold as many values as
    ''' pname needs, such as four for GL_POSITION or GL_DIFFUSE and one for GL_SPOT_CUTOFF.
    ''' </summary>
    Declare Sub glLightfv Lib "opengl32.dll" (ByVal light As Integer, ByVal pname As Integer, ByVal params() As Single)
    Declare Sub glLoadIdentity Lib "opengl32.dll" ()
    Declare Sub glMaterialfv Lib "opengl32.dll" (ByVal face As Integer, ByVal pname As Integer, ByVal params() As Single)
    Declare Sub glMatrixMode Lib "opengl32.dll" (ByVal mode As Integer)

    ''' <summary>
    ''' Commands issued between glNewList and glEndList are stored under the list number and
    ''' replayed later by glCallList.
    ''' </summary>
    Declare Sub glNewList Lib "opengl32.dll" (ByVal list As Integer, ByVal mode As Integer)

    Declare Sub glOrtho Lib "opengl32.dll" (ByVal left As Double, ByVal right As Double, ByVal bottom As Double, ByVal top As Double, ByVal zNear As Double, ByVal zFar As Double)

    ''' <summary>
    ''' Push and pop must balance on each matrix stack, or later transforms build on a stale matrix.
    ''' </summary>
    Declare Sub glPopMatrix Lib "opengl32.dll" ()
    Declare Sub glPushMatrix Lib "opengl32.dll" ()
    ''' <summary>
    ''' The angle is in degrees, turning counterclockwise about the axis (x, y, z) when seen looking
    ''' back toward the origin from the axis tip.
    ''' </summary>
    Declare Sub glRotated Lib "opengl32.dll" (ByVal angle As Double, ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Declare Sub glShadeModel Lib "opengl32.dll" (ByVal mode As Integer)
    Declare Sub glTranslated Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Declare Sub glVertex3d Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double)


    '--------------------------------------------------------------------------
    ' Glu32 Declarations for Win32
    '--------------------------------------------------------------------------

    Declare Sub gluCylinder Lib "glu32.dll" (ByVal qobj As Integer, ByVal baseRadius As Double, ByVal topRadius As Double, ByVal height As Double, ByVal slices As Integer, ByVal stacks As Integer)
    Declare Sub gluDeleteQuadric Lib "glu32.dll" (ByVal state As Integer)
    Declare Sub gluDisk Lib "glu32.dll" (ByVal qobj As Integer, ByVal innerRadius As Double, ByVal outerRadius As Double, ByVal slices As Integer, ByVal loops As Integer)
    Declare Sub gluLookAt Lib "glu32.dll" (ByVal eyeX As Double, ByVal eyeY As Double, ByVal eyeZ As Double, ByVal centreX As Double, ByVal centreY As Double, ByVal centreZ As Double, ByVal upX As Double, ByVal upY As Double, ByVal upZ As Double)
    ''' <summary>
    ''' The returned quadric handle is passed to the gluQuadric and drawing calls and freed with
    ''' gluDeleteQuadric; 0 means none was created.
    ''' </summary>
    Declare Function gluNewQuadric Lib "glu32.dll" () As Integer
    Declare Sub gluPerspective Lib "glu32.dll" (ByVal fovy As Double, ByVal aspect As Double, ByVal zNear As Double, ByVal zFar As Double)
    Declare Sub gluQuadricDrawStyle Lib "glu32.dll" (ByVal qobj As Integer, ByVal drawStyle As Integer)
    Declare Sub gluQuadricNormals Lib "glu32.dll" (ByVal qobj As Integer, ByVal normals As Integer)
    Declare Sub gluQuadricTexture Lib "glu32.dll" (ByVal qobj As Integer, ByVal textureCoords As Boolean)
    Declare Sub gluSphere Lib "glu32.dll" (ByVal qobj As Integer, ByVal radius As Double, ByVal slices As Integer, ByVal stacks As Integer)
    '--------------------------------------------------------------------------



    Shared Sub PrintText()
    End Sub

    ''' <summary>
    ''' Fills pfd1 in place, so the caller sees the descriptor that was sent. It then asks gdi32 for
    ''' the closest matching format and applies it to hDC, returning True only when both steps
    ''' succeed.
    ''' </summary>
    Shared Function SetupPixelFormat(ByVal hDC As Integer, ByRef pfd1 As PIXELFORMATDESCRIPTOR) As Boolean

        'set up the pixel format for RGBA rendering to a window or bitmap
        'no stencil buffer
        'no accumulation buffer
        'no special options
        pfd1.nSize = Marshal.SizeOf(pfd1) 'size of this pfd
        pfd1.nVersion = 1                                'PCDescriptor version number
        ' Combines to 4 Or 32 Or 8 = 44. No PFD_DOUBLEBUFFER bit is requested.
        pfd1.dwFlags = PFD_Flags.PFD_DRAW_TO_WINDOW Or PFD_Flags.PFD_SUPPORT_OPENGL Or PFD_Flags.PFD_DRAW_TO_BITMAP
        '  'Required flags
        pfd1.iPixelType = PixelTypes.PFD_TYPE_COLORINDEX    'color index mode
        pfd1.cColorBits = 8                                           '8 bits of each (R,G,B,A)
        ' Depth bits are needed for GL_DEPTH_TEST to have a z-buffer to compare against.
        pfd1.cDepthBits = 16                                          '16 bits of depth in z-buffer
        pfd1.cAccumBits = 0                                           'No accumulation buffer
        pfd1.cStencilBits = 0                                         'No stencil buffer


        'all the rest are pfd1.reserverd in OpenGL 1.1

        pfd1.iPixelType = PixelTypes.PFD_TYPE_RGBA                      ' RGBA color mode 
        ' These assignments replace the colour-index and 8-bit values set just above, so only RGBA
        ' with 24 colour bits reaches ChoosePixelFormat.
        pfd1.cColorBits = 24

        ' the following not set in MFC sample code
        pfd1.cRedBits = 0
        pfd1.cRedShift = 0
        pfd1.cGreenBits = 0
        pfd1.cGreenShift = 0
        pfd1.cBlueBits = 0
        pfd1.cBlueShift = 0
        pfd1.cAlphaBits = 0
        pfd1.cAlphaShift = 0

        pfd1.cAccumBits = 0
        pfd1.cAccumRedBits = 0
        pfd1.cAccumGreenBits = 0
        pfd1.cAccumBlueBits = 0
        pfd1.cAccumAlphaBits = 0
        pfd1.cDepthBits = 16
        pfd1.cStencilBits = 0
        pfd1.cAuxBuffers = 0
        ' 0 is PFD_MAIN_PLANE.
        pfd1.iLayerType = 0
        pfd1.bReserved = 0
        pfd1.dwLayerMask = 0
        pfd1.dwVisibleMask = 0
        pfd1.dwDamageMask = 0

        'choose a pixel format that best matches that described in pfd1
        Dim err As Integer

        Dim iPixelFormat As Integer
        ' The chosen format may differ from the request; for example, 24 colour bits can come back
        ' as a 32-bit format.
        iPixelFormat = ChoosePixelFormat(hDC, pfd1)
        iPixelFormat = ChoosePixelFormat(hDC, pfd1)

        ' A zero index names no format, so SetPixelFormat is not attempted.
        If iPixelFormat = 0 Then
            Return False
        End If

        'set the pixel format of the device context
        If (SetPixelFormat(hDC, iPixelFormat, pfd1) = False) Then

            err = GetLastError ' "This function returns the calling thread's last-error code value. 
            '                     The last-error code is maintained on a per-thread basis. Use this 
            '                     function to obtain the last error code."
            '                     In Visual Basic you would check for a result of 127
            '                     "The procedure entry point SetPixelFormat could not be 
            '                         located in the dynamic link library GDI32."
            Return False
        Else
            ' hDC now has its pixel format and can be passed to wglCreateContext.
            Return True
        End If

    End Function


    ''' <summary>
    ''' Each call multiplies onto the current matrix, so the caller resets it with glLoadIdentity or
    ''' brackets the call with glPushMatrix and glPopMatrix. Because OpenGL applies the last call to
    ''' vertices first, the scene turns by longitude about Z, tilts by latitude about X, twists
    ''' about Z and is then pushed radius units down -Z. With radius 10 and all angles 0, the view
    ''' sits 10 units out on +Z, facing the origin.
    ''' </summary>
    Shared Sub polarView(ByVal radius As Double, ByVal twist As Double, ByVal latitude As Double, ByVal longitude As Double)
        glTranslated(0.0, 0.0, -radius)
        glRotated(-twist, 0.0, 0.0, 1.0)
        glRotated(-latitude, 1.0, 0.0, 0.0)
        glRotated(longitude, 0.0, 0.0, 1.0)
    End Sub

    ''' <summary>
    ''' Returns a new vector: v turned by angle degrees about the X axis, from Y towards Z. The
    ''' eye (0, 0, 5) turned by 90 gives (0, -5, 0), so a view from it looks straight up.
    ''' </summary>
    Shared Function RotateX(ByVal angle As Double, ByVal v As Vector) As Vector
        ' Math.Cos and Math.Sin take radians; for example, 90 degrees becomes PI/2, about 1.5708.
        Dim ld_Rad As Double = angle * Math.PI / 180
        RotateX = New Vector
        ' A turn about the X axis leaves X unchanged; the input vector itself is never modified.
        RotateX.X = v.X
        ' The same sense as glRotated(angle, 1, 0, 0). Results carry rounding residue: (0, 1, 0)
        ' turned by 180 gives Z = Sin(PI), about 1.2E-16, not exactly 0.
        RotateX.Y = v.Y * Math.Cos(ld_Rad) - v.Z * Math.Sin(ld_Rad)
        RotateX.Z = v.Y * Math.Sin(ld_Rad) + v.Z * Math.Cos(ld_Rad)
    End Function

    ''' <summary>
    ''' Returns a new vector: v turned by angle degrees about the Y axis, from X towards Z, which
    ''' is clockwise on the compass of the sky plot (east +X, south +Z). The eye (0, 0, 5) south of
    ''' the centre turned by 90 gives (-5, 0, 0), west, so a view from it faces bearing 90.
    ''' </summary>
    Shared Function RotateY(ByVal angle As Double, ByVal v As Vector) As Vector
        Dim ld_Rad As Double = angle * Math.PI / 180
        RotateY = New Vector
        ' This is the opposite sense to glRotated about +Y, so the matching OpenGL call is
        ' glRotated(-angle, 0, 1, 0). For example, (5, 0, 0) turned by 180 gives X = -5 and Z
        ' about 6.1E-16.
        RotateY.X = v.X * Math.Cos(ld_Rad) - v.Z * Math.Sin(ld_Rad)
        RotateY.Y = v.Y
        RotateY.Z = v.X * Math.Sin(ld_Rad) + v.Z * Math.Cos(ld_Rad)
    End Function


End Class
