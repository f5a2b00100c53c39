Imports System.Runtime.InteropServices

Namespace GDIFont
''' <summary>
''' The Win32 structures passed to the ANSI font calls of API. They are classes, so they go to the
''' Declares by reference and an empty one is Nothing; the nested parts are laid out inline.
''' </summary>
Public Class Structures

    ''' <summary>
    ''' The buffer counts its terminating zero, leaving room for a face name of 31 ANSI characters.
    ''' </summary>
    Public Const LF_FACESIZE As Int32 = 32
    Public Const LF_FULLFACESIZE As Int32 = 64

    ''' <summary>
    ''' Sequential ANSI layout makes this 60 bytes: five Int32 take 20, eight bytes bring it to 28,
    ''' then the face name is inline as 32 bytes. That puts lfCharSet at offset 23 and lfFaceName at
    ''' 28.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Class LOGFONT
        Public lfHeight As Int32
        Public lfWidth As Int32
        Public lfEscapement As Int32
        Public lfOrientation As Int32
        ''' <summary>
        ''' Weight runs from 0 to 1000, where 400 is normal and 700 is bold.
        ''' </summary>
        Public lfWeight As Int32
        Public lfItalic As Byte
        Public lfUnderline As Byte
        Public lfStrikeOut As Byte
        Public lfCharSet As Byte
        Public lfOutPrecision As Byte
        Public lfClipPrecision As Byte
        Public lfQuality As Byte
        Public lfPitchAndFamily As Byte
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=LF_FACESIZE)> _
        Public lfFaceName As String
    End Class

    ''' <summary>
    ''' elfFullName holds the full face name as ANSI bytes ending in a zero byte.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Class ENUMLOGFONTEX
        ''' <summary>
        ''' This is laid out inline, so elfFullName follows at byte 60 and the whole class marshals
        ''' as 124 bytes.
        ''' </summary>
        Public elfLogFont As LOGFONT
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=LF_FULLFACESIZE)> _
        Public elfFullName() As Byte
    End Class

    ''' <summary>
    ''' Eleven Int32 fill bytes 0 to 43 and nine bytes fill 44 to 52. That puts tmPitchAndFamily at
    ''' offset 51 and tmCharSet at 52.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Structure NEWTEXTMETRIC
        Public tmHeight As Int32
        Public tmAscent As Int32
        Public tmDescent As Int32
        Public tmInternalLeading As Int32
        Public tmExternalLeading As Int32
        Public tmAveCharWidth As Int32
        Public tmMaxCharWidth As Int32
        Public tmWeight As Int32
        Public tmOverhang As Int32
        Public tmDigitizedAspectX As Int32
        Public tmDigitizedAspectY As Int32
        Public tmFirstChar As Byte
        Public tmLastChar As Byte
        Public tmDefaultChar As Byte
        Public tmBreakChar As Byte
        Public tmItalic As Byte
        Public tmUnderlined As Byte
        Public tmStruckOut As Byte
        Public tmPitchAndFamily As Byte
        Public tmCharSet As Byte
        ''' <summary>
        ''' Sequential layout pads three bytes after tmCharSet, so ntmFlags starts at offset 56 and
        ''' the structure is 72 bytes.
        ''' </summary>
        Public ntmFlags As Int32
        Public ntmSizeEM As Int32
        Public ntmCellHeight As Int32
        Public ntmAvgWidth As Int32
    End Structure

    ''' <summary>
    ''' fsCsb(0) holds one bit per ANSI code page the font supports (bit 0 is 1252).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure FONTSIGNATURE
        ''' <summary>
        ''' This holds 128 bits of Unicode subsets; with fsCsb the signature is 24 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> _
        Public fsUsb() As Int32
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> _
        Public fsCsb() As Int32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure NEWTEXTMETRICEX
        Public ntmTm As NEWTEXTMETRIC
        ''' <summary>
        ''' This follows the 72-byte ntmTm, so fsCsb(0) lands at offset 72 + 16 = 88.
        ''' </summary>
        Public ntmFontSig As FONTSIGNATURE
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Class ENUMTEXTMETRIC
        Public etmNewTextMetricEx As NEWTEXTMETRICEX
    End Class

    ''' <summary>
    ''' lStructSize must hold Marshal.SizeOf of this class before the call. That size changes with
    ''' pointer width because of the IntPtr fields.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Class CHOOSEFONT
        Public lStructSize As Int32
        Public hwndOwner As IntPtr
        Public hDC As IntPtr
        ''' <summary>
        ''' This points to an unmanaged LOGFONT that the caller allocates, fills and reads back
        ''' after the dialog; the marshaler does not copy through it.
        ''' </summary>
        Public lpLogFont As IntPtr
        ''' <summary>
        ''' The size is in tenths of a point, so 120 is 12 pt.
        ''' </summary>
        Public iPointSize As Int32
        Public Flags As Int32
        Public rgbColors As Int32
        Public lCustData As IntPtr
        Public lpfnHook As IntPtr
        Public lpTemplateName As String
        Public hInstance As IntPtr
        Public lpszStyle As String
        Public nFontType As Int16
        Public wAlignment As Int16
        Public nSizeMin As Int32
        Public nSizeMax As Int32
    End Class

End Class
End Namespace
