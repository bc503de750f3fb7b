' Holds the program's shared state as module-level globals that forms and routines read and write
' directly: file paths, the string arrays read from those files, option flags, measurement values
' and drawing settings. The geometry structures describe points, segments and a table layout.
' ModelWork.TableMake fills stTable and AreaCal reads iLine, and their contents persist between
' calls.
Imports System.IO
Imports System.Math

Namespace WindowsAppJwwMenseki
Module Hairetsu
    ''' <summary>
    ''' Each path is built once, from the working directory that is current when the module is first
    ''' used, so a later change of directory does not move it.
    ''' </summary>
    Public sFilePathI As String = Directory.GetCurrentDirectory() & "\Initialize.ini"
    Public sFilePathF As String = Directory.GetCurrentDirectory() & "\Frequency.ini"
    Public sFilePathL As String = Directory.GetCurrentDirectory() & "\LicenseKey.ini"
    Public sFilePathJ As String = Directory.GetCurrentDirectory() & "\jwc_temp.txt"
    Public sFilePathD As String = Directory.GetCurrentDirectory() & "\DATA.ini"
    Public sFilePathD2 As String = Directory.GetCurrentDirectory() & "\DATA2.ini"
    Public sFilePathD3 As String = Directory.GetCurrentDirectory() & "\DATA3.ini"

    Public bSunpou As Boolean
    Public bTasuki As Boolean
    Public bGaikei As Boolean
    Public bJhousu As Boolean
    Public bSitsu As Boolean
    Public bRuikei As Boolean
    Public bKyuHyou As Boolean
    Public bPolyExcel As Boolean
    Public returnPnt(2) As Double
    Public P_id As Integer = Process.GetCurrentProcess().Id

    ''' <summary>
    ''' The values 1 to 3 match the codes Form9 reads from the first line of DATA3.ini.
    ''' </summary>
    Enum ROUND
        SHISYAGONYU = 1
        KIRIAGE
        KIRISUTE
    End Enum

    Enum SHAPE
        SANKAKU = 0
        SIKAKU
        DAIKEI
    End Enum

    Public Structure Point
        Dim ptX As Double
        Dim ptY As Double
    End Structure

    Public Structure Line
        Dim stPoint As Point
        Dim enPoint As Point
    End Structure

    Public Structure Vector
        Dim amtX As Double
        Dim amtY As Double
    End Structure

    ''' <summary>
    ''' Coordinates are relative to the table's top-left corner, with y growing more negative
    ''' downward; TableMake sizes and fills these arrays except BtmSum2Pst.
    ''' </summary>
    Public Structure Table
        Dim MidashPst As Point
        Dim Rows() As Line
        Dim Columns() As Line
        Dim TopMdsPst() As Point
        Dim CntnsPst(,) As Point
        Dim BtmSum1Pst() As Point
        Dim BtmSum2Pst() As Point
        Dim Pitch As Double
    End Structure

    Public sArrayJ() As String
    Public sArrayD() As String
    Public sArrayD2() As String
    Public sArrayD3() As String
    Public sArrayL() As String
    Public sArrayF() As String
    Public sArrayI() As String

    Public iTxtType As Integer
    Public iCngTxtType As Integer
    Public sSitsuName As String
    Public iDecimal As Integer
    Public dLen1 As Double
    Public dLen2 As Double
    Public dLen3 As Double
    Public dArea As Double
    Public dAreaCon As Double
    Public iReadNum As Integer
    Public iRepeat As Integer
    Public dAreaSum As Double
    Public iLine() As Line
    Public stLine() As Line
    Public FileName As String
    Public ShpNum As Integer
    Public siTxtTypeH As Single
    Public siTxtTypeW As Single
    Public siTxtTypeD As Single
    Public stTable As Table
    Public TtlNum As Integer
    Public iScale As Double
    Public RuikeiSqr As String
    Public FrstNum As Integer
    Public bMinus As Boolean
    Public strA As String
    Public strB As String
    Public sTextH As Single
    ''' <summary>
    ''' Holds a ROUND value set by Form9.
    ''' </summary>
    Public iRound As Integer
    Public LastPnt As Double
End Module
End Namespace
