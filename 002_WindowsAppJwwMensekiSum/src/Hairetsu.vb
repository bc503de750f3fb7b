''' <summary>
''' Shares program-wide state as module-level globals: working file paths fixed against the current
''' directory, string arrays for file contents, text-style and rounding settings, and the summary
''' table geometry that TableMake writes into stTable. Any code can read or overwrite these, so
''' values such as bSitsu and the text sizes must be set before code that lays out the table runs.
''' </summary>
Module Hairetsu
    Public Structure Shukei
        Dim Midash As String
        Dim Menseki As String
        Dim pstnX As Double
        Dim pstnY As Double
    End Structure

    Public Structure Line
        Dim stPoint As Point
        Dim enPoint As Point
    End Structure
    Public Structure Point
        Dim ptX As Double
        Dim ptY As Double
    End Structure
    ''' <summary>
    ''' Rows and Columns are line segments, CntnsPst is indexed by row and then by column 0 or 1,
    ''' and BtmSumPst holds the two total-row text positions.
    ''' </summary>
    Public Structure Table
        Dim MidashPst As Point
        Dim Rows() As Line
        Dim Columns() As Line
        Dim TopMdsPst() As Point
        Dim CntnsPst(,) As Point
        Dim BtmSumPst() As Point
        Dim Pitch As Double
    End Structure
    Public Structure Vector
        Dim amtX As Double
        Dim amtY As Double
    End Structure
    ''' <summary>
    ''' Each path is built once, when the module is first used, so a later change of current
    ''' directory does not move it.
    ''' </summary>
    Public sFilePathJ As String = System.IO.Directory.GetCurrentDirectory() &
                          "\jwc_temp.txt"
    Public sFilePathD As String = System.IO.Directory.GetCurrentDirectory() &
                          "\DATA.ini"
    Public sFilePathD2 As String = System.IO.Directory.GetCurrentDirectory() &
                          "\DATA2.ini"
    Public sFilePathD3 As String = System.IO.Directory.GetCurrentDirectory() &
                          "\DATA3.ini"
    Public sArrayJ() As String '一時保存用配列
    Public sArrayD() As String '資料記載用配列1
    Public sArrayD2() As String '資料記載用配列2
    Public sArrayD3() As String '資料記載用配列3
    Public bSitsu As Boolean '室名有無
    Public iLnType As Integer '線種変更要否
    Public iTxtType As Integer '文字種変更要否
    Public siTxtTypeH As Single '文字種高さ
    Public siTxtTypeW As Single '文字種幅
    Public siTxtTypeD As Single '文字種傾き
    Public iScale As Double '文字スケール
    Public sTextH As Single '参照文字高さ
    Public sSitsuName As String '室名記載
    Public iDecimal As Integer '面積合算時小数点以下桁数　修正20190309
    Public siPtch As Single '文字ピッチ
    Public iTblNum As Integer '表はなし:0、表を作成する:1
    Public stTable As Table
    Public stShukei() As Shukei
    Public iRound As Integer '四捨五入or切り捨て:0、切り上げ:1
End Module
