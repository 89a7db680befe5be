Option Strict Off
Option Explicit On

''' <summary>
''' Win32 message, style, notification and structure definitions shared by the grid's list view
''' subclass.
''' </summary>
Module SubClassing
    'Messages
    Friend Const WM_NOTIFY As Int64 = &H4EL

    Friend Const WM_LBUTTONDOWN As Integer = &H201
    Friend Const WM_LBUTTONUP As Integer = &H202

    Friend Const WM_RBUTTONDOWN As Integer = &H204
    Friend Const WM_RBUTTONUP As Integer = &H205

    Friend Const WM_HSCROLL As Integer = &H114
    Friend Const WM_VSCROLL As Integer = &H115

    'Styles
    Friend Const GWL_STYLE As Integer = (-16)

    'Style constants
    Friend Const WS_HSCROLL As Integer = &H100000
    Friend Const WS_VSCROLL As Integer = &H200000

    'Header Constants
    Friend Const HDN_FIRST As Integer = (0 - 300)
    ''' <summary>
    ''' HDN_FIRST is -300, so this works out to -326. The header sends it when the user starts
    ''' dragging a column divider.
    ''' </summary>
    Friend Const HDN_BEGINTRACK As Integer = (HDN_FIRST - 26)

    'ListView Constants
    Friend Const LVIR_LABEL As Integer = 2
    Friend Const LVM_FIRST As Integer = &H1000
    ''' <summary>
    ''' List view messages are offsets from LVM_FIRST. For example, LVM_SUBITEMHITTEST is &amp;H1000
    ''' + 57 = &amp;H1039.
    ''' </summary>
    Friend Const LVM_HITTEST As Integer = (LVM_FIRST + 18)
    Friend Const LVM_GETSUBITEMRECT As Integer = (LVM_FIRST + 56)
    Friend Const LVM_SUBITEMHITTEST As Integer = (LVM_FIRST + 57)
    Friend Const LVM_SCROLL As Integer = (LVM_FIRST + 20)
    Friend Const LVM_GETHEADER As Integer = (LVM_FIRST + 31)
    Friend Const LVM_GETCOUNTPERPAGE As Integer = (LVM_FIRST + 40)

    'Notifications
    Friend Const NM_FIRST As Integer = 0
    ''' <summary>
    ''' Notification codes are negative offsets from NM_FIRST, so NM_RCLICK is -5 and NM_CUSTOMDRAW
    ''' is -12.
    ''' </summary>
    Friend Const NM_RCLICK As Integer = NM_FIRST - 5
    Friend Const NM_CUSTOMDRAW As Integer = NM_FIRST - 12
    Friend Const CDDS_PREPAINT As Integer = &H1
    Friend Const CDDS_POSTPAINT As Integer = &H2
    Friend Const CDDS_PREERASE As Integer = &H3
    Friend Const CDDS_POSTERASE As Integer = &H4
    Friend Const CDRF_NOTIFYITEMDRAW As Integer = &H20
    Friend Const CDRF_NOTIFYSUBITEMDRAW As Integer = &H20
    Friend Const CDDS_ITEM As Integer = &H10000
    Friend Const CDDS_SUBITEM As Integer = &H20000
    ''' <summary>
    ''' Item draw stages combine the item flag with a paint stage. CDDS_ITEMPREPAINT is &amp;H10000
    ''' Or &amp;H1 = &amp;H10001.
    ''' </summary>
    Friend Const CDDS_ITEMPREPAINT As Integer = (CDDS_ITEM Or CDDS_PREPAINT)
    Friend Const CDDS_ITEMPOSTPAINT As Integer = (CDDS_ITEM Or CDDS_POSTPAINT)
    Friend Const CDRF_NEWFONT As Integer = &H2
    Friend Const LVHT_NOWHERE As Int64 = &H1L
    Friend Const LVHT_ONITEMICON As Int64 = &H2L
    Friend Const LVHT_ONITEMLABEL As Int64 = &H4L
    Friend Const LVHT_ONITEMSTATEICON As Int64 = &H8L
    ''' <summary>
    ''' This is &amp;H2 Or &amp;H4 Or &amp;H8 = &amp;HE, so a test against it matches a hit on the
    ''' icon, the label or the state icon.
    ''' </summary>
    Friend Const LVHT_ONITEM As Int64 = (LVHT_ONITEMICON Or LVHT_ONITEMLABEL Or LVHT_ONITEMSTATEICON)

    'Types
    Friend Structure LVHITTESTINFO
        ''' <summary>
        ''' This structure is passed by reference to SendMessage, so its field order and sizes must
        ''' match the native layout.
        ''' </summary>
        Dim pt As POINTAPI
        Dim flags As Integer
        Dim iItem As Integer
        Dim iSubItem As Integer
    End Structure

    ''' <summary>
    ''' GetLParam reads this structure straight from message memory, so its fields must keep the
    ''' native order.
    ''' </summary>
    Friend Structure NMCUSTOMDRAW
        Dim hdr As NMHDR
        Dim dwDrawStage As Integer
        Dim hdc As Integer
        Dim rc As RECT
        Dim dwItemSpec As Integer
        Dim uItemState As Integer
        Dim lItemlParam As Integer
    End Structure

    Friend Structure NMHDR
        Dim hWndFrom As Integer
        Dim idfrom As Integer
        Dim code As Integer
    End Structure

    ''' <summary>
    ''' It begins with NMCUSTOMDRAW, so its leading fields line up with the common custom draw
    ''' header.
    ''' </summary>
    Friend Structure NMLVCUSTOMDRAW
        Dim nmcd As NMCUSTOMDRAW
        Dim clrText As Integer
        Dim clrTextBk As Integer
        Dim iSubItem As Integer
        Dim dwItemType As Integer
        Dim clrFace As Integer
        Dim iIConEffect As Integer
        Dim iIconPhase As Integer
        Dim iParId As Integer
        Dim iStateId As Integer
        Dim rcText As RECT
        Dim uAlign As Integer
    End Structure

    Friend Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Friend Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    'Because of the different way VB.NET handles lParams, we must use a custom structure to
    ' correctly retreive the mouse X and Y coords. This handles it by separating the HiWord
    ' and LoWord into two separate fields. This structure will be populated by passing the
    ' starting address of the structure as the address of the point value (see GetlParamPoint
    ' Function) This allows the structure to slope across the memory and capture the correct
    ' values in the x and y fields.
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Explicit)> _
    Friend Structure lParamPoint
        ' The x value occupies Byte0 and Byte1 of the 4 byte variable
        <System.Runtime.InteropServices.FieldOffsetAttribute(0)> Dim x As Short

        ' The y value occupies Byte2 and Byte3 of the 4 byte variable
        <System.Runtime.InteropServices.FieldOffsetAttribute(2)> Dim y As Short

        ' The point variable occupies Bytes 0 thru 3 of the 4 byte variable
        <System.Runtime.InteropServices.FieldOffsetAttribute(0)> Dim point As Integer
    End Structure

    Friend Declare Function GetWindowLong Lib "user32" (ByVal hwnd As IntPtr, _
                                                        ByVal nIndex As Integer) As Integer


    Friend Declare Function SendMessage Lib "user32" Alias "SendMessage" _
        (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
         ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' Same entry point as SendMessage, but it returns the result as an Integer instead of an
    ''' IntPtr.
    ''' </summary>
    Friend Declare Function SendMessageI Lib "user32" Alias "SendMessage" _
       (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Passing the structure ByRef hands the control its address, so the hit test can write iItem
    ''' and iSubItem back into the caller's variable.
    ''' </summary>
    Friend Declare Function SendMessage Lib "user32" Alias "SendMessage" _
        (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
         ByVal wParam As Integer, ByRef lParam As LVHITTESTINFO) As IntPtr

    Friend Declare Function SendMessage Lib "user32" Alias "SendMessage" _
            (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
             ByVal wParam As Integer, ByRef lParam As RECT) As IntPtr

    Friend Declare Function SetBkColor Lib "GDI32" _
                    (ByVal hdc As Integer, _
                     ByVal crColor As Integer) As Integer

    Friend Declare Function SetTextColor Lib "GDI32" _
                    (ByVal hdc As Integer, _
                     ByVal crColor As Integer) As Integer

    ''' <summary>
    ''' With GWL_STYLE the value passed replaces the whole window style, so it must carry every bit
    ''' that is to stay set.
    ''' </summary>
    Friend Declare Function SetWindowLong Lib "user32" _
                    (ByVal hwnd As IntPtr, _
                     ByVal nIndex As Integer, _
                     ByVal nVal As Integer) As Integer
    Friend Declare Function GetSystemMetrics Lib "USER32" ( _
          ByVal nIndex As Integer) As Integer


    ''' <summary>
    ''' GetSystemMetrics index for the width of the arrow on a horizontal scroll bar.
    ''' </summary>
    Friend Const SM_CXHSCROLL As Integer = 21


End Module
