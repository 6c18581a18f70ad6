' Gathers Win32 list view, header and image list constants, the SendMessage and ImageList_DrawEx
' declarations, and the structures they marshal. The SendMessage overloads differ only in how
' lParam is passed, so a caller chooses between a plain value and a structure passed by reference.
' The State property of ExpListItem uses the LVITEM form.
Option Explicit On
Option Compare Binary
Option Strict On

Imports System.Runtime.InteropServices

Module ListViewAPI
  ' Window messages
  Friend Const LVM_FIRST As Integer = &H1000
  ''' <summary>
  ''' List view messages are counted from LVM_FIRST, as in the Windows headers.
  ''' </summary>
  Friend Const LVM_SETITEMSTATE As Integer = LVM_FIRST + 43
  Friend Const LVM_SETBKIMAGE As Integer = LVM_FIRST + 68
  Friend Const LVM_SETTEXTBKCOLOR As Integer = LVM_FIRST + 38
  Friend Const LVM_ENABLEGROUPVIEW As Integer = LVM_FIRST + 157
  Friend Const LVM_INSERTGROUP As Integer = LVM_FIRST + 145
  Friend Const LVM_REMOVEALLGROUPS As Integer = LVM_FIRST + 160
  Friend Const LVM_SETITEM As Integer = LVM_FIRST + 6
  Friend Const LVM_SETSELECTEDCOLUMN As Integer = LVM_FIRST + 140
  Friend Const LVM_GETHEADER As Integer = LVM_FIRST + 31
  Friend Const LVM_SETCOLUMN As Integer = LVM_FIRST + 26
  Friend Const LVM_SETEXTENDEDLISTVIEWSTYLE As Integer = LVM_FIRST + 54

  Friend Const WM_PAINT As Integer = &HF
  Friend Const WM_NOTIFY As Integer = &H4E
  Friend Const WM_USER As Integer = &H400
  Friend Const OCM_BASE As Integer = &H2000
  ''' <summary>
  ''' This is WM_NOTIFY reflected back to the control that sent it, which is how a control receives
  ''' its own notifications such as NM_CUSTOMDRAW.
  ''' </summary>
  Friend Const OCM_NOTIFY As Integer = OCM_BASE + WM_NOTIFY

  ' Notification messages
  Friend Const NM_CUSTOMDRAW As Integer = -12

  ' Return values
  Friend Const CDRF_DODEFAULT As Integer = &H0

  ' Group values
  Friend Const LVGS_NORMAL As Integer = &H0
  ''' <summary>
  ''' The LVGF flags mark which fields of a group structure are valid.
  ''' </summary>
  Friend Const LVGF_GROUPID As Integer = &H10
  Friend Const LVGF_HEADER As Integer = &H1
  Friend Const LVGF_STATE As Integer = &H4

  ' Item values
  Friend Const LVIF_GROUPID As Integer = &H100
  ''' <summary>
  ''' LVIF_STATE makes the control read the state and stateMask fields of LVITEM, and only bits set
  ''' in stateMask change.
  ''' </summary>
  Friend Const LVIF_STATE As Integer = &H8
  Friend Const LVIS_SELECTED As Integer = &H2
  Friend Const LVIS_FOCUSED As Integer = &H1
  Friend Const LVIS_CUT As Integer = &H4

  ' Background Image values
  Friend Const LVBKIF_SOURCE_NONE As Integer = &H0
  ''' <summary>
  ''' Source and style flags for the ulFlags field of LVBKIMAGE.
  ''' </summary>
  Friend Const LVBKIF_SOURCE_URL As Integer = &H2
  Friend Const LVBKIF_STYLE_TILE As Integer = &H10
  Friend Const LVBKIF_STYLE_NORMAL As Integer = &H0

  ' Header values
  Friend Const HDM_SETIMAGELIST As Integer = 4616

  ' Column values
  Friend Const LVCF_FMT As Integer = &H1
  ''' <summary>
  ''' Mask and format flags for the mask and fmt fields of LVCOLUMN.
  ''' </summary>
  Friend Const LVCF_IMAGE As Integer = &H10
  Friend Const LVCFMT_IMAGE As Integer = &H800
  Friend Const LVCF_BITMAP_ON_RIGHT As Integer = &H1000
  Friend Const LVCF_STRING As Integer = &H4000

  ' Listview extended styles 
  Friend Const LVS_EX_LABELTIP As Integer = &H4000

  ' ImageList style flags
  Friend Const ILD_NORMAL As Integer = &H0
  ''' <summary>
  ''' Drawing style flags for the fStyle argument of ImageList_DrawEx.
  ''' </summary>
  Friend Const ILD_TRANSPARENT As Integer = &H1
  Friend Const ILD_BLEND25 As Integer = &H2
  Friend Const ILD_SELECTED As Integer = &H4
  Friend Const ILD_MASK As Integer = &H10
  Friend Const ILD_IMAGE As Integer = &H20

  ''' <summary>
  ''' Passed as a color argument of ImageList_DrawEx to draw with no background or blend color.
  ''' </summary>
  Friend Const CLR_NONE As Integer = -1

#Region "API Declarations"
  ' Send messages to a ListView
  Friend Declare Auto Function SendMessage Lib "User32.dll" Alias "SendMessage" _
    (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, _
     ByVal lParam As Integer) As IntPtr

  Friend Declare Auto Function SendMessage Lib "User32.dll" Alias "SendMessage" _
    (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, _
     ByVal lParam As IntPtr) As IntPtr

  ''' <summary>
  ''' Declare Auto binds to the Unicode or ANSI export to suit the platform. A ByRef structure
  ''' overload passes a pointer to a marshalled copy and copies any changes back.
  ''' </summary>
  Friend Declare Auto Function SendMessage Lib "User32.dll" Alias "SendMessage" _
     (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, _
      ByRef lParam As LVCOLUMN) As IntPtr

  ''' <summary>
  ''' Sequential layout keeps the fields in native order so the structure can be passed by
  ''' reference.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential, Pack:=8, CharSet:=CharSet.Auto)> _
  Friend Structure LVCOLUMN
    Public mask As Integer
    Public fmt As Integer
    Public cx As Integer
    Public pszText As IntPtr
    Public cchTextMax As Integer
    Public iSubItem As Integer
    Public iImage As Integer
    Public iOrder As Integer
  End Structure

  Friend Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessage" _
    (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, _
     ByRef lParam As LVBKIMAGE) As Boolean

  Friend Structure LVITEM
    Friend mask As Integer
    Friend iItem As Integer
    Friend iSubItem As Integer
    Friend state As Integer
    Friend stateMask As Integer
    ''' <summary>
    ''' Marshalled as a pointer to a UTF-16 string; the field order must match the native LVITEM
    ''' exactly.
    ''' </summary>
    <MarshalAs(UnmanagedType.LPWStr)> Friend pszText As String
    Friend cchTextMax As Integer
    Friend iImage As Integer
    Friend lParam As IntPtr
    Friend iIndent As Integer
    Friend iGroupId As Integer
    Friend cColumns As Integer
    Friend puColumns As Integer
  End Structure

  Friend Structure LVBKIMAGE
    Friend ulFlags As Integer
    Friend hbm As IntPtr
    Friend pszImage As String
    Friend cchImageMax As Integer
    Friend xOffsetPercent As Integer
    Friend yOffsetPercent As Integer
  End Structure

  ''' <summary>
  ''' Returns True when the control accepted the message, and ExpListItem.State relies on that
  ''' result.
  ''' </summary>
  Friend Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessage" _
    (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, _
     ByRef lParam As LVITEM) As Boolean

  ' Create the image drawing function
  Friend Declare Function ImageList_DrawEx Lib "comctl32" (ByVal hIml As IntPtr, ByVal i As Integer, _
    ByVal hdcDst As IntPtr, ByVal x As Integer, ByVal y As Integer, _
    ByVal dx As Integer, ByVal dy As Integer, ByVal rgbBk As Integer, _
    ByVal rgbFg As Integer, ByVal fStyle As Integer) As Integer
#End Region

End Module
