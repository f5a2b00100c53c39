' Declares the Win32 font and common-dialog functions and constants that the GDIFont code calls,
' all as shared members of API. LocaleFonts.ReEnumLocaleFonts shows the order of calls: get the
' desktop window, take its device context with GetDC, and run EnumFontFamiliesEx with an
' EnumFontFamExProcCallback delegate that receives each font. It then returns the context with
' ReleaseDC. Handles are passed as Int32, and every function that takes text is bound to its ANSI
' entry point.
Namespace GDIFont
Public Class API

    ''' <summary>
    ''' Signature of the per-font callback; enumeration continues while it returns nonzero, and
    ''' lParam is the value the caller passed to EnumFontFamiliesEx. The LocaleFonts callback always
    ''' returns at least 1.
    ''' </summary>
    Public Delegate Function EnumFontFamExProcCallback _
           (ByVal lpelfe As Structures.ENUMLOGFONTEX, _
         ByVal lpntme As Structures.ENUMTEXTMETRIC, _
         ByVal FontType As UInt32, _
         ByVal lParam As IntPtr _
         ) As Int32

    Public Const STAMP_DESIGNVECTOR As Int32 = &H8007664

    'lfCharSet Constants
    Public Const DEFAULT_CHARSET As Byte = 1
    Public Const EASTEUROPE_CHARSET As Byte = 238

    'lfPitchandFamily constants
    Public Const DEFAULT_PITCH As Int32 = 0
    ''' <summary>
    ''' Values of the low two bits of lfPitchAndFamily; LocaleFonts tests bit 0, so a value of 49
    ''' (binary 110001) counts as fixed pitch.
    ''' </summary>
    Public Const FIXED_PITCH As Int32 = 1
    Public Const VARIABLE_PITCH As Int32 = 2

    'ChooseFont Flags constants
    Public Const CF_ANSIONLY As Int32 = &H400
    ''' <summary>
    ''' Flags are combined with Or; CF_BOTH equals CF_SCREENFONTS Or CF_PRINTERFONTS (1 Or 2 = 3).
    ''' Some names share a value, such as CF_LOCALE and CF_ENABLETEMPLATE at &amp;H10, so a combined
    ''' mask cannot tell those apart.
    ''' </summary>
    Public Const CF_BOTH As Int32 = &H3
    Public Const CF_EFFECTS As Int32 = &H100
    Public Const CF_ENABLEHOOK As Int32 = &H8
    Public Const CF_ENABLETEMPLATE As Int32 = &H10
    Public Const CF_ENABLETEMPLATEHANDLE As Int32 = &H20
    Public Const CF_FIXEDPITCHONLY As Int32 = &H4000
    Public Const CF_FORCEFONTEXIST As Int32 = &H10000
    Public Const CF_INITTOLOGFONTSTRUCT As Int32 = &H40
    Public Const CF_LIMITSIZE As Int32 = &H2000
    Public Const CF_LOCALE As Int32 = &H10
    Public Const CF_NOFACESEL As Int32 = &H80000
    Public Const CF_NOOEMFONTS As Int32 = &H800
    Public Const CF_NOSCRIPTSEL As Int32 = &H800000
    Public Const CF_NOSIMULATIONS As Int32 = &H1000
    Public Const CF_NOSTYLESEL As Int32 = &H100000
    Public Const CF_NOVECTORFONTS As Int32 = &H800
    Public Const CF_NOVERTFONTS As Int32 = &H1000000
    Public Const CF_PRINTERFONTS As Int32 = &H2
    Public Const CF_SCALABLEONLY As Int32 = &H20000
    Public Const CF_SCREENFONTS As Int32 = &H1
    Public Const CF_SCRIPTSONLY As Int32 = CF_ANSIONLY
    Public Const CF_SELECTSCRIPT As Int32 = &H400000
    Public Const CF_SHOWHELP As Int32 = &H4
    Public Const CF_SHOWHELPBUTTON As Int32 = &H1
    Public Const CF_TTONLY As Int32 = &H40000
    Public Const CF_USESTYLE As Int32 = &H80
    Public Const CF_WYSIWYG As Int32 = &H8000

    'CommDialog Constants
    Public Const CDERR_DIALOGFAILURE As Int32 = &HFFFF
    ''' <summary>
    ''' Codes returned by CommDlgExtendedError when ChooseFontAPI returns 0.
    ''' </summary>
    Public Const CDERR_FINDRESFAILURE As Int32 = 6
    Public Const CDERR_GENERALCODES As Int32 = &H0
    Public Const CDERR_INITIALIZATION As Int32 = 2
    Public Const CDERR_LOADRESFAILURE As Int32 = 7
    Public Const CDERR_LOADSTRFAILURE As Int32 = 5
    Public Const CDERR_LOCKRESFAILURE As Int32 = 8
    Public Const CDERR_MEMALLOCFAILURE As Int32 = 9
    Public Const CDERR_MEMLOCKFAILURE As Int32 = 10
    Public Const CDERR_NOHINSTANCE As Int32 = 4
    Public Const CDERR_NOHOOK As Int32 = 11
    Public Const CDERR_NOTEMPLATE As Int32 = 3
    Public Const CDERR_REGISTERMSGFAIL As Int32 = 12
    Public Const CDERR_STRUCTSIZE As Int32 = &H1

    'Choose Font Error Constants
    Public Const CFERR_MAXLESSTHANMIN As Int32 = &H2002
    Public Const CFERR_NOFONTS As Int32 = &H2001

    'Lf retrieval functions and retrieval flags
    Declare Function GetDC Lib "user32" (ByVal hWnd As Int32) As Int32
    ''' <summary>
    ''' Each GetDC must be paired with ReleaseDC on the same window; ReEnumLocaleFonts does this in
    ''' a Finally block, so a failed enumeration still releases the context.
    ''' </summary>
    Declare Function ReleaseDC Lib "user32.dll" _
            (ByVal hwnd As Int32, ByVal hdc As Int32) As Int32
    Declare Function GetDesktopWindow Lib "user32.dll" () As Int32
    ''' <summary>
    ''' LocaleFonts passes the CodePages index of the current code page as lParam, and the callback
    ''' uses it as the bit number to test in the font's code-page signature.
    ''' </summary>
    Declare Function EnumFontFamiliesEx Lib "gdi32.dll" Alias "EnumFontFamiliesExA" ( _
          ByVal hDc As Int32, _
          ByVal lpLogFont As Structures.LOGFONT, _
          ByVal lpEnumFontFamExProc As EnumFontFamExProcCallback, _
          ByVal lParam As IntPtr, _
          ByVal dwFlags As Int32 _
        ) As Int32

    Declare Function CreateFontIndirect Lib "gdi32.dll" Alias "CreateFontIndirectA" ( _
          ByVal lpLogFont As Structures.LOGFONT _
        ) As Int32

    Declare Function CreateFont Lib "gdi32.dll" Alias "CreateFontA" ( _
      ByVal iHeight As Int32, _
      ByVal iWidth As Int32, _
      ByVal iEscapement As Int32, _
      ByVal iOrientation As Int32, _
      ByVal iWeight As Int32, _
      ByVal fdwItalic As UInt32, _
      ByVal fdwUnderline As UInt32, _
      ByVal fdwStrikeOut As UInt32, _
      ByVal fdwCharSet As UInt32, _
      ByVal fdwOutputPrecision As UInt32, _
      ByVal fdwClipPrecision As UInt32, _
      ByVal fdwQuolity As UInt32, _
      ByVal fdwPitchAndFamily As UInt32, _
      ByVal lpszFaceName As String _
      ) As Int32

    'CommonDialog functions and types
    Declare Function ChooseFontAPI Lib "comdlg32.dll" Alias "ChooseFontA" (ByVal pChoosefont As Structures.CHOOSEFONT) As Int32
    Declare Function CommDlgExtendedError Lib "comdlg32.dll" () As Int32

End Class
End Namespace
