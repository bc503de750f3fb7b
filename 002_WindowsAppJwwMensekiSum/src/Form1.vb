' Builds an area summary table inside a drawing's text file. On OK the dialog saves the rounding
' mode and decimal count. TextIn scans the drawing's lines for 計算式 labels with their area values
' and headings, ModelWork.TableMake is given the label count, and TextOut appends the table's
' lines, headings, rounded areas and total before writing the file back. All state passes through
' the Hairetsu module, so the order matters: TextIn must run first because it sets iScale, the
' text sizes, iTblNum and stShukei, and TextOut reads Hairetsu.stTable only after TableMake. Where
' rounding drops or changes digits, TextOut also strikes the dropped digits of each source area
' and writes the corrected digits beneath the changed ones.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports Microsoft.VisualBasic
Public Class Form1

    ''' <summary>
    ''' Selects how TextIn gets its scale and text sizes. When False, they come from the drawing
    ''' file's hs, hcw, hch and hcd lines through the layer group. When True, the scale is 1 and the
    ''' width and height are both 1.3 times Hairetsu.sTextH. The same flag is passed on to
    ''' ModelWork.TableMake.
    ''' </summary>
    Private _ACADflg As Boolean
    Public Property ACADflg() As Boolean
        Get
            Return _ACADflg
        End Get
        Set(ByVal value As Boolean)
            _ACADflg = value
        End Set
    End Property

    ''' <summary>
    ''' Last character of the last "lg" line. TextIn reads it as one hexadecimal digit that picks
    ''' one of the sixteen scales on the "hs" line.
    ''' </summary>
    Dim sLayerG As String
    Dim sLayerY As String
    ''' <summary>
    ''' A third of the chosen text height and width, set in TextIn. RatW times a fixed factor gives
    ''' every horizontal search tolerance in TextIn, and four RatH make the row pitch siPtch.
    ''' </summary>
    Dim RatH, RatW As Double

    ''' <summary>
    ''' Splits an "hs" line into its sixteen space-separated fields. The first search starts at
    ''' index 2 to pass over the two-letter tag. The line needs at least sixteen spaces after the
    ''' tag. Example: "hs 1 2 … 16" has its spaces at index 2 and then between the values, and
    ''' returns "1" through "15" plus " 16". The last field keeps its leading space, which Val
    ''' ignores.
    ''' </summary>
    Public Function LayerSep(sLayerScale As String) As String()
        Dim i As Integer
        Dim isprt(15) As Integer
        Dim sLayer(15) As String
        i = 0
        ' isprt(0) is the space that ends the tag. Each later index is searched from one past the
        ' previous space, so two adjacent spaces produce an empty field rather than being merged.
        isprt(i) = sLayerScale.IndexOf(" ", 2)
        For i = 1 To 15
            isprt(i) = sLayerScale.IndexOf(" ", isprt(i - 1) + 1)
        Next
        ' Field i is the text strictly between space i and space i + 1, so its length is the gap
        ' between them less one.
        For i = 0 To 14
            sLayer(i) = sLayerScale.Substring(isprt(i) + 1, isprt(i + 1) - isprt(i) - 1)
        Next
        i = 15
        sLayer(i) = sLayerScale.Substring(isprt(i))
        LayerSep = sLayer
    End Function

    ''' <summary>
    ''' Splits a text record of the form ch x y a b "text into five parts: x, y, the two numbers
    ''' after them, and the text without its opening quote. Only five spaces are searched, so spaces
    ''' inside the text stay in the last part. Example: ch 10 20 1 0 "A B finds spaces at 2, 5, 8,
    ''' 10 and 12 and returns "10", "20", "1", "0" and "A B". Callers compare parts 0 and 1 as
    ''' coordinates and test part 4 as content.
    ''' </summary>
    Public Function StrngSep(sTxtLine As String) As String()
        Dim i As Integer
        Dim isprt(4) As Integer
        Dim sTxtPrt(4) As String
        i = 0
        ' Starting at index 2 passes over the "ch" tag, so the first space found is the one that
        ' follows it.
        isprt(i) = sTxtLine.IndexOf(" ", 2)
        For i = 1 To 4
            isprt(i) = sTxtLine.IndexOf(" ", isprt(i - 1) + 1)
        Next
        For i = 0 To 3
            sTxtPrt(i) = sTxtLine.Substring(isprt(i) + 1, isprt(i + 1) - isprt(i) - 1)
        Next
        i = 4
        ' Skipping two characters past the fifth space drops both that space and the double quote
        ' that opens the text.
        sTxtPrt(i) = sTxtLine.Substring(isprt(i) + 2)
        StrngSep = sTxtPrt
    End Function

    ''' <summary>
    ''' Restores the dialog from two settings files. The first line of the sFilePathD3 file selects
    ''' the rounding mode. Elements 4 and 6 of the sFilePathD file give the title flag and the
    ''' decimal count. Both files are read in the system default encoding, the same one
    ''' Button1_Click uses to write them back.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Hairetsu.sArrayD3 = IO.File.ReadAllLines(Hairetsu.sFilePathD3, System.Text.Encoding.Default)
        ' Keeping exactly one element means an empty file still yields sArrayD3(0). That element
        ' is Nothing, which Visual Basic compares equal to "", so it falls to the first radio
        ' button. Any lines after the first are dropped and are not written back.
        ReDim Preserve Hairetsu.sArrayD3(0)
        If Hairetsu.sArrayD3(0) = "1" Then
            RadioButton1.Checked = True
        ElseIf Hairetsu.sArrayD3(0) = "2" Then
            RadioButton2.Checked = True
        ElseIf Hairetsu.sArrayD3(0) = "3" Then
            RadioButton3.Checked = True
        Else
            RadioButton1.Checked = True
        End If

        Hairetsu.sArrayD = IO.File.ReadAllLines(Hairetsu.sFilePathD, System.Text.Encoding.Default)
        ' Resizing to fourteen elements (0 to 13) guarantees that indexes 4, 6 and 13 exist
        ' whether the file is shorter or longer. Missing entries are Nothing and compare as empty
        ' strings. Lines past 13 are lost when Button1_Click saves the array.
        ReDim Preserve Hairetsu.sArrayD(13)
        TextBox1.Text = Hairetsu.sArrayD(6)
        ' Only the exact text Sitsumei:true turns the title on. The name box is then preset to a
        ' fixed default title, not to the name saved in element 13.
        If Hairetsu.sArrayD(4) = "Sitsumei:true" Then
            Hairetsu.bSitsu = True
            CheckBox5.Checked = True
            TextBox3.Text = "延床面積"
        Else
            Hairetsu.bSitsu = False
            CheckBox5.Checked = False
        End If
        ActiveControl = TextBox3
    End Sub

    ''' <summary>
    ''' Saves the settings, runs TextIn, TableMake and TextOut, and closes. Nothing is written and
    ''' the dialog stays open only when the title box is checked but the name is empty. The
    ''' drawing's text file is left as it is when TextIn found no area table.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The checked radio button is stored in the settings line for sFilePathD3 and in iRound,
        ' which TextOut reads. Mode 1 leaves rounding to Format, mode 2 rounds up with
        ' Math.Ceiling, and mode 3 rounds down with Math.Floor.
        If RadioButton1.Checked = True Then
            Hairetsu.sArrayD3(0) = "1"
            Hairetsu.iRound = 1
        ElseIf RadioButton2.Checked = True Then
            Hairetsu.sArrayD3(0) = "2"
            Hairetsu.iRound = 2
        ElseIf RadioButton3.Checked = True Then
            Hairetsu.sArrayD3(0) = "3"
            Hairetsu.iRound = 3
        Else
            Hairetsu.sArrayD3(0) = "1"
            Hairetsu.iRound = 1
        End If

        ' Val reads the leading number of the box, so non-numeric text gives 0 without any
        ' warning. A message is shown only for values above 6, values below 0 or an empty box. The
        ' range 0 to 6 matches the format patterns TextOut uses.
        Hairetsu.iDecimal = Val(TextBox1.Text)
        If Hairetsu.iDecimal > 6 Then
            MessageBox.Show("小数点以下の桁数を6とします。", "注意")
            Hairetsu.iDecimal = 6
        ElseIf Hairetsu.iDecimal < 0 Or TextBox1.Text = "" Then
            MessageBox.Show("小数点以下の桁数を0とします。", "注意")
            Hairetsu.iDecimal = 0
        End If
        ' The clamped count is saved as element 6, which Form1_Load puts back into the box on the
        ' next start.
        Hairetsu.sArrayD(6) = Hairetsu.iDecimal

        ' i becomes 1 in every case except a checked title box with an empty name. In that one
        ' case the files are left untouched and the dialog stays open with the name box focused.
        Dim i As Integer = 0
        If CheckBox5.Checked = True Then
            If TextBox3.Text = "" Then
                MessageBox.Show("名称欄が未記入です。", "注意")
                ActiveControl = TextBox3
            Else
                Hairetsu.bSitsu = True
                Hairetsu.sArrayD(4) = "Sitsumei:true"
                Hairetsu.sSitsuName = TextBox3.Text
                i = 1
            End If
        Else
            ' With the box unchecked, a name in the box still turns the title on.
            ' CheckBox5_CheckedChanged clears the box when it is unchecked, so this happens only
            ' when text is typed in afterwards.
            If TextBox3.Text = "" Then
                Hairetsu.bSitsu = False
                Hairetsu.sArrayD(4) = "Sitsumei:false"
                Hairetsu.sSitsuName = ""
                i = 1
            Else
                Hairetsu.bSitsu = True
                Hairetsu.sArrayD(4) = "Sitsumei:true"
                Hairetsu.sSitsuName = TextBox3.Text
                i = 1
            End If
        End If
        ' Element 13 receives the title name, or an empty string when the title is off. TextOut
        ' writes a title text only when this name is not empty.
        Hairetsu.sArrayD(13) = Hairetsu.sSitsuName

        If i = 1 Then
            ' The settings are written before the drawing's text file is processed. They are saved
            ' whether or not TextIn later finds any 計算式 label.
            System.IO.File.WriteAllLines(Hairetsu.sFilePathD, Hairetsu.sArrayD, System.Text.Encoding.Default)
            System.IO.File.WriteAllLines(Hairetsu.sFilePathD3, Hairetsu.sArrayD3, System.Text.Encoding.Default)

            ' TextIn must run first because it sets iScale, the text sizes, iTblNum and stShukei,
            ' all of which TableMake and TextOut read. TextOut then reads the table geometry from
            ' Hairetsu.stTable after TableMake has run.
            TextIn()
            ' With no 計算式 label, TableMake and TextOut are skipped and the drawing file keeps its
            ' content. The dialog still closes.
            If Hairetsu.iTblNum > 0 Then
                ModelWork.TableMake(Hairetsu.iTblNum, ACADflg)
                TextOut()
            End If
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads the drawing's text file into Hairetsu.sArrayJ and fills one Hairetsu.stShukei entry
    ''' for each text containing 計算式, holding its area value, the area's position and a heading.
    ''' iTblNum ends as the number of such labels. Scale and text size are settled first, because
    ''' every search tolerance below is a multiple of the text width or the row pitch, converted to
    ''' drawing units by dividing by iScale.
    ''' </summary>
    Sub TextIn()
        Dim i, j, t, k, m As Integer
        Dim sLine, s1 As String
        Dim sTxtWPrt(9) As String
        Dim sLyrScl As String
        Dim sCngScl As String
        Dim iCngScale(15) As Double
        Dim iPsnPrt(9) As Integer
        Dim sTxtDPrt(9) As String
        Dim sMdsPrt(4) As String
        Dim sTrg(4) As String
        Dim sBngPrt(4) As String
        Dim sCeieG(4) As String
        Dim sMenPrt(4) As String
        Dim sTxtHPrt(9) As String

        ' The whole file stays in sArrayJ. TextOut later edits this same array and writes it back
        ' to the same path.
        Hairetsu.sArrayJ = IO.File.ReadAllLines(Hairetsu.sFilePathJ, System.Text.Encoding.Default)

        Dim iY As Integer
        iY = UBound(Hairetsu.sArrayJ)
        ' Each setting takes only the last character of its line, and the last such line in the
        ' file wins. The "lc" and "cn" lines must end in a digit for CInt.
        For i = 0 To iY
            sLine = Hairetsu.sArrayJ(i)
            If Strings.Left(sLine, 2) = "lg" Then
                sLayerG = Strings.Right(sLine, 1)
            End If
            If Strings.Left(sLine, 2) = "ly" Then
                sLayerY = Strings.Right(sLine, 1)
            End If
            If Strings.Left(sLine, 2) = "lc" Then
                Hairetsu.iLnType = CInt(Strings.Right(sLine, 1))
            End If
            If Strings.Left(sLine, 2) = "cn" Then
                Hairetsu.iTxtType = CInt(Strings.Right(sLine, 1))
            End If
        Next i

        ' A text type runs from 1 to 10, and the last character of "cn10" is "0", so a 0 is read
        ' back as 10. TextOut writes the type out as "cn" followed by iTxtType, which closes this
        ' round trip.
        If Hairetsu.iTxtType = 0 Then
            Hairetsu.iTxtType = 10
        End If
        ' CShort(True) is -1, so iText is 1 in the fixed-size mode and 0 when the sizes come from
        ' the file.
        Dim iText As Short = -CShort(ACADflg)

        Dim iCngLayerG As Integer
        If iText = 0 Then
            iY = UBound(Hairetsu.sArrayJ)
            For i = 0 To iY
                sLine = Hairetsu.sArrayJ(i)
                If Strings.Left(sLine, 2) = "lg" Then
                    sLayerG = Strings.Right(sLine, 1)
                End If
            Next i
            ' The layer group character is read as one hexadecimal digit. Lowercase "a" to "f"
            ' give 10 to 15, and a decimal digit gives its own value through Val. An uppercase
            ' letter or any other text gives 0 through Val.
            If sLayerG = "a" Then
                iCngLayerG = 10
            ElseIf sLayerG = "b" Then
                iCngLayerG = 11
            ElseIf sLayerG = "c" Then
                iCngLayerG = 12
            ElseIf sLayerG = "d" Then
                iCngLayerG = 13
            ElseIf sLayerG = "e" Then
                iCngLayerG = 14
            ElseIf sLayerG = "f" Then
                iCngLayerG = 15
            Else
                iCngLayerG = Val(sLayerG)
            End If

            ' The last "hs" line supplies the sixteen per-group scales. With no such line, sLyrScl
            ' is Nothing and LayerSep throws NullReferenceException on IndexOf.
            For i = 0 To iY
                sLine = Hairetsu.sArrayJ(i)
                If Strings.Left(sLine, 2) = "hs" Then
                    sLyrScl = sLine
                End If
            Next i
            ' The sixteen scale values are stored in file order, so index iCngLayerG picks the
            ' scale of the current group.
            j = 0
            For Each s1 In LayerSep(sLyrScl)
                iCngScale(j) = Val(s1)
                j = j + 1
            Next
            ' iScale is the reciprocal of the group's scale, so dividing a text-based length by
            ' iScale multiplies it by the scale. Example: a scale of 100 gives iScale 0.01, and a
            ' tolerance of 39·RatW becomes 3900·RatW in drawing units.
            Hairetsu.iScale = 1 / iCngScale(iCngLayerG)

            ' Each "hcw", "hch" and "hcd" line lists one value for each of text types 1 to 10, and
            ' the last line of each kind wins. The tag is three letters, so the first space is
            ' searched from index 3. Fields are cut as in LayerSep, with ten fields instead of
            ' sixteen.
            For i = 0 To iY
                sLine = Hairetsu.sArrayJ(i)
                If Strings.Left(sLine, 3) = "hcw" Then
                    sCngScl = sLine
                    j = 0
                    ' The tenth field runs from the tenth space to the end of the line and keeps
                    ' that space in front.
                    iPsnPrt(j) = sCngScl.IndexOf(" ", 3)
                    For j = 1 To 9
                        iPsnPrt(j) = sCngScl.IndexOf(" ", iPsnPrt(j - 1) + 1)
                    Next
                    For j = 1 To 9
                        sTxtWPrt(j - 1) = sCngScl.Substring(iPsnPrt(j - 1) + 1, iPsnPrt(j) - iPsnPrt(j - 1) - 1)
                    Next
                    j = 10
                    sTxtWPrt(9) = sCngScl.Substring(iPsnPrt(j - 1))
                End If
            Next i
            ' Text heights for each type, cut the same way as the widths.
            For i = 0 To iY
                sLine = Hairetsu.sArrayJ(i)
                If Strings.Left(sLine, 3) = "hch" Then
                    sCngScl = sLine
                    j = 0
                    iPsnPrt(j) = sCngScl.IndexOf(" ", 3)
                    For j = 1 To 9
                        iPsnPrt(j) = sCngScl.IndexOf(" ", iPsnPrt(j - 1) + 1)
                    Next
                    For j = 1 To 9
                        sTxtHPrt(j - 1) = sCngScl.Substring(iPsnPrt(j - 1) + 1, iPsnPrt(j) - iPsnPrt(j - 1) - 1)
                    Next
                    j = 10
                    sTxtHPrt(9) = sCngScl.Substring(iPsnPrt(j - 1))
                End If
            Next i
            ' Per-type values added to the text width in TextOut to give the character pitch, cut
            ' the same way as the widths.
            For i = 0 To iY
                sLine = Hairetsu.sArrayJ(i)
                If Strings.Left(sLine, 3) = "hcd" Then
                    sCngScl = sLine
                    j = 0
                    iPsnPrt(j) = sCngScl.IndexOf(" ", 3)
                    For j = 1 To 9
                        iPsnPrt(j) = sCngScl.IndexOf(" ", iPsnPrt(j - 1) + 1)
                    Next
                    For j = 1 To 9
                        sTxtDPrt(j - 1) = sCngScl.Substring(iPsnPrt(j - 1) + 1, iPsnPrt(j) - iPsnPrt(j - 1) - 1)
                    Next
                    j = 10
                    sTxtDPrt(9) = sCngScl.Substring(iPsnPrt(j - 1))
                End If
            Next i

            ' iTxtType 1 to 10 selects field 0 to 9 of each list, so the width, height and pitch
            ' value of the text type in use are kept.
            If Hairetsu.iTxtType = 0 Then
                Hairetsu.siTxtTypeW = sTxtWPrt(0)
            Else
                Hairetsu.siTxtTypeW = sTxtWPrt(Hairetsu.iTxtType - 1)
            End If
            If Hairetsu.iTxtType = 0 Then
                Hairetsu.siTxtTypeH = sTxtHPrt(0)
            Else
                Hairetsu.siTxtTypeH = sTxtHPrt(Hairetsu.iTxtType - 1)
            End If
            If Hairetsu.iTxtType = 0 Then
                Hairetsu.siTxtTypeD = sTxtDPrt(0)
            Else
                Hairetsu.siTxtTypeD = sTxtDPrt(Hairetsu.iTxtType - 1)
            End If

        Else
            ' In the fixed-size mode no scale conversion applies, and both height and width are
            ' 1.3 times Hairetsu.sTextH. siTxtTypeD is not assigned in this branch and keeps
            ' whatever value it already had.
            Hairetsu.iScale = 1
            Hairetsu.siTxtTypeH = Hairetsu.sTextH * 1.3
            Hairetsu.siTxtTypeW = Hairetsu.sTextH * 1.3
        End If

        ' RatH and RatW are a third of the text height and width, and siPtch, four thirds of the
        ' height, is the row pitch. A text counts as one row above or below when its y differs by
        ' 0.9 to 1.1 pitches after the pitch is divided by iScale. Example: height 3 gives RatH 1
        ' and siPtch 4. At scale 100 one row is 400 drawing units, so y differences between 360
        ' and 440 qualify.
        RatH = Hairetsu.siTxtTypeH / 3
        RatW = Hairetsu.siTxtTypeW / 3

        Hairetsu.siPtch = (RatH * 4)

        ' sDimArray holds each text's content after the first double quote, used for keyword
        ' tests. sDimArrayBk holds the full line at the same index, used for StrngSep. Both are
        ' sized for every file line and trimmed to iCntr + 1 entries after the scan.
        Dim sDimArray(iY) As String
        Dim sDimArrayBk(iY) As String
        ' iCntr is the index of the last text collected, so -1 means no "ch" line was seen.
        Dim iCntr As Integer = -1
        Dim sBk As String
        Dim iContentCount As Integer

        For i = 0 To iY
            sLine = Hairetsu.sArrayJ(i)
            sBk = Chr(34)
            If Strings.Left(sLine, 2) = "ch" Then
                iCntr += 1
                ' Removing up to and including the first quote leaves the content. A line without
                ' a quote gives IndexOf -1, so nothing is removed and the whole line is tested.
                sDimArray(iCntr) = sLine.Remove(0, sLine.IndexOf(sBk) + 1)
                sDimArrayBk(iCntr) = sLine
            End If
        Next i
        ' stShukei is reallocated with 1001 empty entries (indexes 0 to 1000) on every run.
        ' Menseki and Midash therefore start as Nothing, which TextOut compares equal to "".
        ReDim Hairetsu.stShukei(1000)
        iContentCount = 0
        Hairetsu.iTblNum = 0
        ' With no "ch" lines, iTblNum stays 0 and stShukei is empty on return, and Button1_Click
        ' writes nothing.
        If iCntr = -1 Then
            MessageBox.Show("有効な文字データがありません。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ReDim Preserve sDimArray(iCntr)
        ReDim Preserve sDimArrayBk(iCntr)

        ' Each text containing 計算式 starts one table entry, and entries follow file order. The
        ' layout is chosen next. If another text containing 番号 lies on exactly the same y string
        ' within 39·RatW/iScale horizontally, the area comes from a 合計 row below. Otherwise it
        ' comes from a ＝ text one row away.
        For i = 0 To iCntr
            If Regex.IsMatch(sDimArray(i), "計算式") Then
                Hairetsu.iTblNum = Hairetsu.iTblNum + 1
                t = 0
                ' sTrg holds the label's x, y and content. Coordinate parts are compared as
                ' strings where tested for equality and converted to Double implicitly where
                ' subtracted.
                For Each s1 In StrngSep(sDimArrayBk(i))
                    sTrg(t) = s1
                    t = t + 1
                Next
                j = 0
                For k = 0 To iCntr
                    ' Not applies to the comparison k = i, so the label's own text is excluded
                    ' from the 番号 search.
                    If Not k = i And Regex.IsMatch(sDimArray(k), "番号") Then
                        t = 0
                        For Each s1 In StrngSep(sDimArrayBk(k))
                            sBngPrt(t) = s1
                            t = t + 1
                        Next
                        ' The y test is string equality, so "100" and "100.0" do not match even
                        ' though they are equal in value.
                        If sTrg(1) = sBngPrt(1) And Math.Abs(sTrg(0) - sBngPrt(0)) < 39 * RatW / Hairetsu.iScale Then
                            j = 1
                        End If
                    End If
                Next
                If j = 1 Then
                    ' iMtchRw holds the smallest row distance, in pitches, of any 合計 accepted so
                    ' far, starting at 100 rows. A 合計 is accepted only if it has a smaller y than
                    ' the label, lies within 48·RatW/iScale horizontally, and is nearer than the
                    ' current best.
                    Dim iMtchRw As Integer = 100
                    For k = 0 To iCntr
                        If Not k = i And Regex.IsMatch(sDimArray(k), "合計") Then
                            t = 0
                            For Each s1 In StrngSep(sDimArrayBk(k))
                                sCeieG(t) = s1
                                t = t + 1
                            Next
                            ' The distance is CInt of the absolute y difference divided by the
                            ' pitch in drawing units, and iMtchRw, an Integer, keeps it rounded.
                            ' Example: with a pitch of 400, a 合計 1210 below gives 3.025, stored as
                            ' 3. A later one 1300 below gives 3.25, which is not less than 3, so
                            ' it is skipped.
                            If Math.Abs(sCeieG(0) - sTrg(0)) < 48 * RatW / Hairetsu.iScale AndAlso
                            (sTrg(1) - sCeieG(1) > 0 And
                            CInt(Math.Abs(sTrg(1) - sCeieG(1))) / (Hairetsu.siPtch / Hairetsu.iScale) < iMtchRw) Then
                                iMtchRw = CInt(Math.Abs(sTrg(1) - sCeieG(1))) / (Hairetsu.siPtch / Hairetsu.iScale)
                                ' Each time a nearer 合計 is accepted, the area is searched again on
                                ' that row. A row with no numeric text leaves the area found on an
                                ' earlier row in place.
                                For m = 0 To iCntr
                                    If Not m = k Then
                                        t = 0
                                        For Each s1 In StrngSep(sDimArrayBk(m))
                                            sMenPrt(t) = s1
                                            t = t + 1
                                        Next
                                        ' The area is any other numeric text on exactly the same y
                                        ' string as the chosen "合計", to its right and within
                                        ' 100·RatW/iScale; the last such text in file order wins.
                                        ' A unit or other non-numeric text there is passed over.
                                        If sCeieG(1) = sMenPrt(1) And Math.Abs(sCeieG(0) - sMenPrt(0)) < 100 * RatW / Hairetsu.iScale And
                                           sMenPrt(0) - sCeieG(0) > 0 And IsNumeric(sMenPrt(4)) Then
                                            ' Menseki keeps the raw text exactly as written, and
                                            ' TextOut both parses it and inspects it digit by
                                            ' digit. pstnX and pstnY keep its position in drawing
                                            ' units for the strike lines and corrected digits.
                                            Hairetsu.stShukei(iContentCount).Menseki = sMenPrt(4)
                                            Hairetsu.stShukei(iContentCount).pstnX = sMenPrt(0)
                                            Hairetsu.stShukei(iContentCount).pstnY = sMenPrt(1)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' The heading is any text without 合計 or ＝ that lies exactly one pitch above
                    ' the label, within ten percent, and within 26·RatW/iScale horizontally. The
                    ' last such text in file order wins. The label itself has a zero y difference,
                    ' so it is never taken.
                    For k = 0 To iCntr
                        t = 0
                        For Each s1 In StrngSep(sDimArrayBk(k))
                            sMdsPrt(t) = s1
                            t = t + 1
                        Next
                        If (Math.Abs((sMdsPrt(1) - sTrg(1)) / (Hairetsu.siPtch / Hairetsu.iScale)) < 1.1 And
                            Math.Abs((sMdsPrt(1) - sTrg(1)) / (Hairetsu.siPtch / Hairetsu.iScale)) > 0.9) AndAlso
                           (sMdsPrt(1) - sTrg(1) > 0 And
                            Math.Abs(sTrg(0) - sMdsPrt(0)) < 26 * RatW / Hairetsu.iScale) AndAlso
                           (Not Regex.IsMatch(sMdsPrt(4), "合計") And
                            Not Regex.IsMatch(sMdsPrt(4), "＝")) Then
                            Hairetsu.stShukei(iContentCount).Midash = sMdsPrt(4)
                        End If
                    Next
                Else
                    ' Without a 番号 column, each other text containing ＝ that sits one row above or
                    ' below the label is taken as the label's formula line. The area and heading
                    ' are then searched relative to that text.
                    For k = 0 To iCntr
                        If Not k = i Then
                            If Regex.IsMatch(sDimArray(k), "＝") Then
                                t = 0
                                For Each s1 In StrngSep(sDimArrayBk(k))
                                    sCeieG(t) = s1
                                    t = t + 1
                                Next
                                ' The absolute difference is tested, so the ＝ text may sit either
                                ' above or below the label.
                                If Math.Abs((sCeieG(1) - sTrg(1)) / (Hairetsu.siPtch / Hairetsu.iScale)) < 1.1 _
                                    And Math.Abs((sCeieG(1) - sTrg(1)) / (Hairetsu.siPtch / Hairetsu.iScale)) > 0.9 Then
                                    For m = 0 To iCntr
                                        If Not m = k And Not m = i Then
                                            t = 0
                                            For Each s1 In StrngSep(sDimArrayBk(m))
                                                sMenPrt(t) = s1
                                                t = t + 1
                                            Next
                                            ' The area must lie on exactly the "＝" text's y
                                            ' string, right of both the label and the "＝", and
                                            ' within 80·RatW/iScale of the label. The comparisons
                                            ' with 1 to 9 are numeric, so a whole number 1 to 9
                                            ' such as "3" or "3.0" is skipped, while "0" or "10"
                                            ' is kept. A non-numeric text that passes the position
                                            ' tests, such as a unit, is passed over.
                                            If (sCeieG(1) = sMenPrt(1) And sMenPrt(0) - sTrg(0) > 0) AndAlso
                                               (Math.Abs(sTrg(0) - sMenPrt(0)) < 80 * RatW / Hairetsu.iScale And
                                               sMenPrt(0) - sCeieG(0) > 0) AndAlso IsNumeric(sMenPrt(4)) AndAlso
                                               (sMenPrt(4) <> 1 And sMenPrt(4) <> 2 And
                                               sMenPrt(4) <> 3 And sMenPrt(4) <> 4 And
                                               sMenPrt(4) <> 5 And sMenPrt(4) <> 6 And
                                               sMenPrt(4) <> 7 And sMenPrt(4) <> 8 And
                                               sMenPrt(4) <> 9) Then
                                                Hairetsu.stShukei(iContentCount).Menseki = sMenPrt(4)
                                                Hairetsu.stShukei(iContentCount).pstnX = sMenPrt(0)
                                                Hairetsu.stShukei(iContentCount).pstnY = sMenPrt(1)
                                            End If
                                        End If
                                    Next
                                    ' This uses the same heading rule as the 番号 layout, but the
                                    ' label and the ＝ text are excluded by index. It runs once for
                                    ' each qualifying ＝ text, so the last match across all of them
                                    ' wins.
                                    For m = 0 To iCntr
                                        If Not m = k And Not m = i Then
                                            t = 0
                                            For Each s1 In StrngSep(sDimArrayBk(m))
                                                sMdsPrt(t) = s1
                                                t = t + 1
                                            Next
                                            If (Math.Abs((sMdsPrt(1) - sTrg(1)) / (Hairetsu.siPtch / Hairetsu.iScale)) < 1.1 And
                                                Math.Abs((sMdsPrt(1) - sTrg(1)) / (Hairetsu.siPtch / Hairetsu.iScale)) > 0.9) AndAlso
                                               (sMdsPrt(1) - sTrg(1) > 0 And
                                                Math.Abs(sTrg(0) - sMdsPrt(0)) < 26 * RatW / Hairetsu.iScale) AndAlso
                                               (Not Regex.IsMatch(sMdsPrt(4), "合計") And
                                                Not Regex.IsMatch(sMdsPrt(4), "＝")) Then
                                                Hairetsu.stShukei(iContentCount).Midash = sMdsPrt(4)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                End If
                ' The count advances for every label even when no area or heading was found. Entry
                ' j therefore stays aligned with the j-th label, and TextOut reports the missing
                ' area.
                iContentCount = iContentCount + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites sArrayJ for saving. It drops the first line, updates the "cn" line and cuts
    ''' everything after the last "#" line. It then appends a line-type record, the table lines, the
    ''' title, headings and rounded areas for each entry, strike lines and corrected digits over the
    ''' source areas, the total, and a closing "#". Each append writes into the last slot and then
    ''' grows the array by one, so the array always ends with one empty slot for the next append.
    ''' </summary>
    Sub TextOut()
        Dim i As Integer
        Dim iY As Integer = UBound(Hairetsu.sArrayJ)
        Dim j As Integer
        Dim sStrOtpt As String
        Dim iF1 As Integer

        Dim iSum, iAdjust As Double
        Dim sSumChk, sSumAft, sSaru, sSumYon As String
        Dim iSumAft As Double
        Dim iChk, iChk2, iChk3, iChk4 As Integer
        Dim dRunWdth, dRunHght, dRunWdt2, dRunHgt2 As Double
        Dim iCmma As Double
        Dim siBoxTxtWidth As Single
        Dim sSporG, sSporY, sSporK, sSporS As String
        Dim iFgl, iKty, iKon As Integer

        ' Every line moves one place up and the ReDim removes the last slot, so the file's first
        ' line is not written back.
        For i = 0 To iY - 1
            Hairetsu.sArrayJ(i) = Hairetsu.sArrayJ(i + 1)
        Next i
        ReDim Preserve Hairetsu.sArrayJ(iY - 1)
        iY = UBound(Hairetsu.sArrayJ)

        ' The text type is written back as "cn" followed by the number, so type 10 becomes "cn10",
        ' which TextIn reads back through its 0-to-10 rule.
        For i = 0 To iY
            sStrOtpt = Hairetsu.sArrayJ(i)
            If Strings.Left(sStrOtpt, 2) = "cn" Then
                Hairetsu.sArrayJ(i) = "cn" & Hairetsu.iTxtType
            End If
        Next i

        iY = UBound(Hairetsu.sArrayJ)
        iF1 = 0
        ' Strings.Left(s, 2) equals "#" only when the line is exactly "#", because Left returns
        ' the whole string when it is shorter than two characters. The last such line is kept and
        ' everything after it is dropped. With no such line, iF1 is 0 and only the first remaining
        ' line survives.
        For i = 0 To iY
            sStrOtpt = Hairetsu.sArrayJ(i)
            If Strings.Left(sStrOtpt, 2) = "#" Then
                iF1 = i
            End If
        Next i
        ReDim Preserve Hairetsu.sArrayJ(iF1)

        iY = UBound(Hairetsu.sArrayJ)
        ' The kept "#" line is replaced by "lt1". The new empty slot after it becomes the target
        ' of the first append.
        Hairetsu.sArrayJ(iY) = "lt" & 1
        ReDim Preserve Hairetsu.sArrayJ(iY + 1)

        ' iAdjust stays 0. It is the x offset added to every table-based position written below.
        iAdjust = 0
        ' Each row segment from stTable becomes a four-number line record "x1 y1 x2 y2". Its
        ' coordinates are divided by iScale, the same conversion TextIn applies to its text-based
        ' tolerances.
        For i = 0 To UBound(Hairetsu.stTable.Rows)
            dRunWdth = Hairetsu.stTable.Rows(i).stPoint.ptX / Hairetsu.iScale + iAdjust
            dRunHght = Hairetsu.stTable.Rows(i).stPoint.ptY / Hairetsu.iScale

            dRunWdt2 = Hairetsu.stTable.Rows(i).enPoint.ptX / Hairetsu.iScale + iAdjust
            dRunHgt2 = Hairetsu.stTable.Rows(i).enPoint.ptY / Hairetsu.iScale

            iY = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
        Next

        ' Column segments are written the same way, after all the rows.
        For i = 0 To UBound(Hairetsu.stTable.Columns)
            dRunWdth = Hairetsu.stTable.Columns(i).stPoint.ptX / Hairetsu.iScale + iAdjust
            dRunHght = Hairetsu.stTable.Columns(i).stPoint.ptY / Hairetsu.iScale

            dRunWdt2 = Hairetsu.stTable.Columns(i).enPoint.ptX / Hairetsu.iScale + iAdjust
            dRunHgt2 = Hairetsu.stTable.Columns(i).enPoint.ptY / Hairetsu.iScale

            iY = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
        Next

        ' A title text is written only when Button1_Click set a name. It is placed at MidashPst.
        If Not Hairetsu.sSitsuName = "" Then
            sStrOtpt = Hairetsu.sSitsuName
            dRunWdth = Hairetsu.stTable.MidashPst.ptX / Hairetsu.iScale + iAdjust
            dRunHght = Hairetsu.stTable.MidashPst.ptY / Hairetsu.iScale
            iY = UBound(Hairetsu.sArrayJ)
            ' Text records use the form ch x y 1 0 followed by a quote and the text, the same
            ' layout StrngSep splits, so output texts can be read again on a later run.
            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
        End If

        ' iSum adds up the values as shown after rounding, so the total equals the sum of the
        ' printed areas, not the sum of the raw texts.
        iSum = 0
        For j = 0 To Hairetsu.iTblNum - 1
            sStrOtpt = Hairetsu.stShukei(j).Midash
            ' The heading goes into the first cell of row j. A Nothing heading concatenates as an
            ' empty string and gives a text record with no content.
            dRunWdth = Hairetsu.stTable.CntnsPst(j, 0).ptX / Hairetsu.iScale + iAdjust
            dRunHght = Hairetsu.stTable.CntnsPst(j, 0).ptY / Hairetsu.iScale
            iY = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

            sStrOtpt = Hairetsu.stShukei(j).Menseki
            ' An entry whose area was not found in TextIn gets only a message. It produces no
            ' area, strike line or correction, and adds nothing to iSum.
            If sStrOtpt = "" Then
                MessageBox.Show("面積表の文字種は統一する必要があります。", "通知", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                sSaru = ""
            Else
                ' Each value is rounded to iDecimal places. Mode 2 takes Math.Ceiling of the value
                ' times 10^d less a small margin, mode 3 takes Math.Floor plus the margin, and
                ' mode 1 keeps the value for Format to round. The margin absorbs binary error:
                ' 1.15 × 100 is 114.99999999999999, so Floor alone would give 1.14, while adding
                ' 0.0000001 gives 115 and 1.15.
                If Hairetsu.iDecimal = 0 Then
                    If Hairetsu.iRound = 2 Then
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) - 0.0000001)
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) + 0.0000001)
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    ' The patterns include thousands separators, so 1234.5 at one place becomes
                    ' "1,234.5". Double.Parse accepts the separator when the shown value is parsed
                    ' again below.
                    sStrOtpt = Format(iSumAft, "#,##0")
                ElseIf Hairetsu.iDecimal = 1 Then
                    If Hairetsu.iRound = 2 Then
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 10 - 0.0000001) / 10
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 10 + 0.0000001) / 10
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    sStrOtpt = Format(iSumAft, "#,##0.0")
                ElseIf Hairetsu.iDecimal = 2 Then
                    If Hairetsu.iRound = 2 Then
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 100 - 0.0000001) / 100
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 100 + 0.0000001) / 100
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    sStrOtpt = Format(iSumAft, "#,##0.00")
                ElseIf Hairetsu.iDecimal = 3 Then
                    If Hairetsu.iRound = 2 Then
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 1000 - 0.0000001) / 1000
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 1000 + 0.0000001) / 1000
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    sStrOtpt = Format(iSumAft, "#,##0.000")
                ElseIf Hairetsu.iDecimal = 4 Then
                    If Hairetsu.iRound = 2 Then
                        ' The margin is applied after scaling. In area units it is 10^-7, 10^-8
                        ' and 10^-9 for 0 to 2 places, and 10^-10 from three places on, because
                        ' the larger margins here grow with the multiplier.
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 10000 - 0.000001) / 10000
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 10000 + 0.000001) / 10000
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    sStrOtpt = Format(iSumAft, "#,##0.0000")
                ElseIf Hairetsu.iDecimal = 5 Then
                    If Hairetsu.iRound = 2 Then
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 100000 - 0.00001) / 100000
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 100000 + 0.00001) / 100000
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    sStrOtpt = Format(iSumAft, "#,##0.00000")
                ElseIf Hairetsu.iDecimal = 6 Then
                    If Hairetsu.iRound = 2 Then
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 1000000 - 0.0001) / 1000000
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 1000000 + 0.0001) / 1000000
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    sStrOtpt = Format(iSumAft, "#,##0.000000")
                Else
                    If Hairetsu.iRound = 2 Then
                        iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 1000000 - 0.0001) / 1000000
                    ElseIf Hairetsu.iRound = 3 Then
                        iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 1000000 + 0.0001) / 1000000
                    Else
                        iSumAft = Double.Parse(sStrOtpt)
                    End If
                    sStrOtpt = Format(iSumAft, "#,##0.000000")
                End If

                ' Here sSaru is the integer part of the shown value, and its length is the digit
                ' count, plus one for a minus sign. iKty adds one cell for the thousands separator
                ' at four to six digits. Example: "1,234.50" gives "1234", length 4, so iKty is 5.
                ' "12.50" gives length 2, so iKty is 2.
                sSaru = Math.Floor(Double.Parse(sStrOtpt)).ToString()
                If Val(sStrOtpt) < 0 Then
                    If sSaru.Length = 0 Then
                        iKty = 0
                    ElseIf sSaru.Length = 5 Then
                        iKty = 6
                    ElseIf sSaru.Length = 6 Then
                        iKty = 7
                    ElseIf sSaru.Length = 7 Then
                        iKty = 8
                    Else
                        iKty = sSaru.Length
                    End If
                Else
                    If sSaru.Length = 0 Then
                        iKty = 0
                    ElseIf sSaru.Length = 4 Then
                        iKty = 5
                    ElseIf sSaru.Length = 5 Then
                        iKty = 6
                    ElseIf sSaru.Length = 6 Then
                        iKty = 7
                    Else
                        iKty = sSaru.Length
                    End If
                End If
                ' The value is shifted right by (6 - iKty) digit cells. Each cell is half of
                ' siTxtTypeW plus siTxtTypeD, divided by iScale, so integer parts end at the same
                ' x and the points line up. Example: "1,234.50" moves 1 cell and "12.50" moves 4
                ' cells, which puts both points after cell 6.
                dRunWdth = Hairetsu.stTable.CntnsPst(j, 1).ptX / Hairetsu.iScale + iAdjust + (6 - iKty) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                dRunHght = Hairetsu.stTable.CntnsPst(j, 1).ptY / Hairetsu.iScale
                iY = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                ' Double.Parse takes the shown string, separators included, so the total uses the
                ' rounded value.
                iSum = iSum + Double.Parse(sStrOtpt)
                ' The last four digits of the shown value are picked from the right, skipping one
                ' decimal point. sSumChk is the last digit, and sSumAft, sSaru and sSumYon are the
                ' next three. Example: "12.35" gives 5, 3, 2 and 1. "13.0" gives 0, 3, 1 and an
                ' empty string, because the text is too short for a fourth digit.
                sSumChk = Strings.Right(sStrOtpt, 1)

                ' When the character before the last is the point, the second digit is taken one
                ' place further left, and a text of fewer than three characters yields none.
                If Strings.Left(Strings.Right(sStrOtpt, 2), 1) = "." Then
                    If sStrOtpt.Length >= 3 Then
                        sSumAft = Strings.Left(Strings.Right(sStrOtpt, 3), 1)
                    Else
                        sSumAft = ""
                    End If
                ElseIf sStrOtpt.Length >= 2 Then
                    sSumAft = Strings.Left(Strings.Right(sStrOtpt, 2), 1)
                Else
                    sSumAft = ""
                End If

                ' The third digit moves one place left when the point is among the last two or
                ' three characters.
                If Strings.Left(Strings.Right(sStrOtpt, 2), 1) = "." Or
            Strings.Left(Strings.Right(sStrOtpt, 3), 1) = "." Then
                    If sStrOtpt.Length >= 4 Then
                        sSaru = Strings.Left(Strings.Right(sStrOtpt, 4), 1)
                    Else
                        sSaru = ""
                    End If
                ElseIf sStrOtpt.Length >= 3 Then
                    sSaru = Strings.Left(Strings.Right(sStrOtpt, 3), 1)
                Else
                    sSaru = ""
                End If

                ' The fourth digit moves one place left when the point is among the last two,
                ' three or four characters.
                If Strings.Left(Strings.Right(sStrOtpt, 2), 1) = "." Or
            Strings.Left(Strings.Right(sStrOtpt, 3), 1) = "." Or
            Strings.Left(Strings.Right(sStrOtpt, 4), 1) = "." Then
                    If sStrOtpt.Length >= 5 Then
                        sSumYon = Strings.Left(Strings.Right(sStrOtpt, 5), 1)
                    Else
                        sSumYon = ""
                    End If
                ElseIf sStrOtpt.Length >= 4 Then
                    sSumYon = Strings.Left(Strings.Right(sStrOtpt, 4), 1)
                Else
                    sSumYon = ""
                End If

                ' From here the raw area text from the drawing is examined. iFgl is the index of
                ' its point, which equals the number of characters before it, and iKon is the
                ' number of digits after it. Example: "12.345" gives iFgl 2 and iKon 3.
                sStrOtpt = Hairetsu.stShukei(j).Menseki
                iFgl = sStrOtpt.IndexOf(".")
                ' Without a point, iFgl is -1 and iKon is 0: no digits were dropped, so nothing is
                ' struck out or corrected.
                iKon = sStrOtpt.Length - (sStrOtpt.IndexOf(".") + 1)
                If iFgl = -1 Then iKon = 0
                ' siBoxTxtWidth stays 0 and adds nothing to the cell indexes below.
                siBoxTxtWidth = 0
                ' When fewer places are kept than the raw text has, two short horizontal lines
                ' strike out the dropped digits. They sit about 0.43 and 0.62 of the text height
                ' above the raw text's y. They run from the cell of the first dropped digit, index
                ' iFgl + iDecimal + 1, to the end of the text, index iFgl + iKon + 1. Example:
                ' "12.345" at one place strikes cells 4 to 6, covering "45".
                If Hairetsu.iDecimal < iKon Then
                    ' iCmma is the width of the dropped digits after the first one, added to the
                    ' end point of each line.
                    iCmma = (iKon - Hairetsu.iDecimal - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                    dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2 / 2
                    dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 3 + Hairetsu.siTxtTypeH / Hairetsu.iScale / 10
                    dRunWdt2 = Hairetsu.stShukei(j).pstnX + ((iFgl + 1) + Hairetsu.iDecimal + 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 + iCmma - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2 / 2
                    dRunHgt2 = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 3 + Hairetsu.siTxtTypeH / Hairetsu.iScale / 10
                    iY = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                    ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                    ' The second line has the same x range, placed higher at two thirds of the
                    ' height less a twentieth.
                    dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2 / 2
                    dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 3 * 2 - Hairetsu.siTxtTypeH / Hairetsu.iScale / 20
                    dRunWdt2 = Hairetsu.stShukei(j).pstnX + ((iFgl + 1) + Hairetsu.iDecimal + 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 + iCmma - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2 / 2
                    dRunHgt2 = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 3 * 2 - Hairetsu.siTxtTypeH / Hairetsu.iScale / 20
                    iY = UBound(Hairetsu.sArrayJ)
                    Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                    ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                    ' For each place count, the raw digits at the positions of sSumChk, sSumAft,
                    ' sSaru and sSumYon are read into sSporG, sSporY, sSporK and sSporS.
                    ' Right(text, iKon - iDecimal) starts at the first dropped digit, so each
                    ' extra character counted back moves one position left, with one extra step
                    ' over the point. The iFgl tests leave a digit empty when the integer part is
                    ' too short to have it.
                    If Hairetsu.iDecimal = 0 Then
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) - 0.0000001)
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) + 0.0000001)
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0")
                        If Hairetsu.iDecimal < iKon Then
                            If iFgl > 0 Then
                                ' With no places kept, Right(text, iKon + 1) starts at the point,
                                ' so +2 reaches the units digit and +3 to +5 reach the tens,
                                ' hundreds and thousands. Example: "123.6" gives 3, 2, 1 and an
                                ' empty fourth digit.
                                sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 2), 1)
                            Else
                                sSporG = ""
                            End If
                            If iFgl > 1 Then
                                sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 3), 1)
                            Else
                                sSporY = ""
                            End If
                            If iFgl > 2 Then
                                sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 4), 1)
                            Else
                                sSporK = ""
                            End If
                            If iFgl > 3 Then
                                sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 5), 1)
                            Else
                                sSporS = ""
                            End If
                        End If
                    ElseIf Hairetsu.iDecimal = 1 Then
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 10 - 0.0000001) / 10
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 10 + 0.0000001) / 10
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0.0")
                        If Hairetsu.iDecimal < iKon Then
                            ' With one place kept, +1 is the kept decimal digit and +2 would be
                            ' the point, so units, tens and hundreds are at +3, +4 and +5.
                            ' Example: "12.96" gives 9, 2, 1 and an empty fourth digit.
                            sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 1), 1)
                            If iFgl > 0 Then
                                sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 3), 1)
                            Else
                                sSporY = ""
                            End If
                            If iFgl > 1 Then
                                sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 4), 1)
                            Else
                                sSporK = ""
                            End If
                            If iFgl > 2 Then
                                sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 5), 1)
                            Else
                                sSporS = ""
                            End If
                        End If
                    ElseIf Hairetsu.iDecimal = 2 Then
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 100 - 0.0000001) / 100
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 100 + 0.0000001) / 100
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0.00")
                        If Hairetsu.iDecimal < iKon Then
                            ' With two places kept, the two kept decimals are at +1 and +2, and
                            ' the units and tens follow past the point at +4 and +5.
                            sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 1), 1)
                            sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 2), 1)
                            If iFgl > 0 Then
                                sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 4), 1)
                            Else
                                sSporK = ""
                            End If
                            If iFgl > 1 Then
                                sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 5), 1)
                            Else
                                sSporS = ""
                            End If
                        End If
                    ElseIf Hairetsu.iDecimal = 3 Then
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 1000 - 0.0000001) / 1000
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 1000 + 0.0000001) / 1000
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0.000")
                        If Hairetsu.iDecimal < iKon Then
                            ' With three places kept, the three kept decimals are at +1 to +3, and
                            ' the units digit is at +5 past the point.
                            sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 1), 1)
                            sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 2), 1)
                            sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 3), 1)
                            If iFgl > 0 Then
                                sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 5), 1)
                            Else
                                sSporS = ""
                            End If
                        End If
                    ElseIf Hairetsu.iDecimal = 4 Then
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 10000 - 0.000001) / 10000
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 10000 + 0.000001) / 10000
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0.0000")
                        If Hairetsu.iDecimal < iKon Then
                            ' With four places kept, and likewise with five or six, all four
                            ' compared digits are decimals at +1 to +4, so no point lies between
                            ' them.
                            sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 1), 1)
                            sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 2), 1)
                            sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 3), 1)
                            sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 4), 1)
                        End If
                    ElseIf Hairetsu.iDecimal = 5 Then
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 100000 - 0.00001) / 100000
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 100000 + 0.00001) / 100000
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0.00000")
                        If Hairetsu.iDecimal < iKon Then
                            sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 1), 1)
                            sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 2), 1)
                            sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 3), 1)
                            sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 4), 1)
                        End If
                    ElseIf Hairetsu.iDecimal = 6 Then
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 1000000 - 0.0001) / 1000000
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 1000000 + 0.0001) / 1000000
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0.000000")
                        If Hairetsu.iDecimal < iKon Then
                            sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 1), 1)
                            sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 2), 1)
                            sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 3), 1)
                            sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - Hairetsu.iDecimal + 4), 1)
                        End If
                    Else
                        If Hairetsu.iRound = 2 Then
                            iSumAft = Math.Ceiling(Double.Parse(sStrOtpt) * 1000000 - 0.0001) / 1000000
                        ElseIf Hairetsu.iRound = 3 Then
                            iSumAft = Math.Floor(Double.Parse(sStrOtpt) * 1000000 + 0.0001) / 1000000
                        Else
                            iSumAft = Double.Parse(sStrOtpt)
                        End If
                        sStrOtpt = Format(iSumAft, "#,##0.000000")
                        If 6 < iKon Then
                            sSporG = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - 6 + 1), 1)
                            sSporY = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - 6 + 2), 1)
                            sSporK = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - 6 + 3), 1)
                            sSporS = Strings.Left(Strings.Right(Hairetsu.stShukei(j).Menseki, iKon - 6 + 4), 1)
                        End If
                    End If

                    ' Each difference is nonzero when rounding changed that digit, and an empty or
                    ' non-numeric character reads as 0 through Val. The branches count changes
                    ' from the rightmost digit and stop at the first unchanged one. Example:
                    ' "12.96" rounded up to one place gives "13.0", with differences -9, 1, 0 and
                    ' 0. The two-digit branch then writes 0 and 3 and slashes the 9 and the 2.
                    iChk = Val(sSumChk) - Val(sSporG)
                    iChk2 = Val(sSumAft) - Val(sSporY)
                    iChk3 = Val(sSaru) - Val(sSporK)
                    iChk4 = Val(sSumYon) - Val(sSporS)
                    ' And binds tighter than Or, so this condition means four changed digits, or
                    ' three changed digits with no fourth raw digit to compare. Both cases show
                    ' the three-digit message and still write three corrections.
                    If (iChk <> 0) And (iChk2 <> 0) And (iChk3 <> 0) And (iChk4 <> 0) Or
                        (iChk <> 0) And (iChk2 <> 0) And (iChk3 <> 0) And (sSporS = "") Then

                        MessageBox.Show("集計対象の合計値を繰り上げ修正できるのは３桁までです。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Corrected digits are written at y less 1.25 text heights, each in the
                        ' cell of the raw digit it replaces. With no places kept these are cells
                        ' iFgl - 1, iFgl - 2 and iFgl - 3. Each slash runs from the top-left of
                        ' its cell, at y plus one text height, to its right edge less half of
                        ' siTxtTypeD at y. The tens and hundreds slashes are skipped when that raw
                        ' digit is empty or a minus sign.
                        If Hairetsu.iDecimal = 0 Then
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            ' Slash over the raw units digit, cell iFgl - 1.
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            If Not sSporY = "" And Not sSporY = "-" Then
                                dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                                dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                                dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                                dRunHgt2 = Hairetsu.stShukei(j).pstnY
                                iY = UBound(Hairetsu.sArrayJ)
                                Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            End If

                            If Not sSporK = "" And Not sSporK = "-" Then
                                dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                                dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                                dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                                dRunHgt2 = Hairetsu.stShukei(j).pstnY
                                iY = UBound(Hairetsu.sArrayJ)
                                Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            End If

                        ElseIf Hairetsu.iDecimal = 1 Then
                            ' With one place kept, the first correction is the decimal digit at
                            ' cell iFgl + 1. The next two skip the point to cells iFgl - 1 and
                            ' iFgl - 2, and the slashes use the same three cells.
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            If Not sSporK = "" And Not sSporK = "-" Then
                                dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                                dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                                dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                                dRunHgt2 = Hairetsu.stShukei(j).pstnY
                                iY = UBound(Hairetsu.sArrayJ)
                                Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            End If

                        ElseIf Hairetsu.iDecimal = 2 Then
                            ' With two places kept, the corrections sit at cells iFgl + 2 and iFgl
                            ' + 1 and then skip the point to iFgl - 1. All three slashes are drawn
                            ' without a check on the raw digit.
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        Else
                            ' From three places on, the three corrected digits are all decimals,
                            ' at cells iFgl + iDecimal, one less and two less, with no point
                            ' between them.
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        End If
                    ElseIf (iChk <> 0) And (iChk2 <> 0) And (iChk3 <> 0) Then
                        ' Three changed digits without the four-digit condition use the same cells
                        ' and slashes as the branch above, without the message.
                        If Hairetsu.iDecimal = 0 Then
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            If Not sSporY = "" And Not sSporY = "-" Then
                                dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                                dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                                dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                                dRunHgt2 = Hairetsu.stShukei(j).pstnY
                                iY = UBound(Hairetsu.sArrayJ)
                                Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            End If
                            If Not sSporK = "" And Not sSporK = "-" Then
                                dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                                dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                                dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                                dRunHgt2 = Hairetsu.stShukei(j).pstnY
                                iY = UBound(Hairetsu.sArrayJ)
                                Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            End If
                        ElseIf Hairetsu.iDecimal = 1 Then
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            If Not sSporK = "" And Not sSporK = "-" Then
                                dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                                dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                                dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                                dRunHgt2 = Hairetsu.stShukei(j).pstnY
                                iY = UBound(Hairetsu.sArrayJ)
                                Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            End If
                        ElseIf Hairetsu.iDecimal = 2 Then
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        Else
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSaru
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        End If
                    ElseIf (iChk <> 0) And (iChk2 <> 0) Then
                        ' Two changed digits write only the last two corrections and their
                        ' slashes, at the same cells as in the three-digit case.
                        If Hairetsu.iDecimal = 0 Then
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            If Not sSporY = "" And Not sSporY = "-" Then
                                dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                                dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                                dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                                dRunHgt2 = Hairetsu.stShukei(j).pstnY
                                iY = UBound(Hairetsu.sArrayJ)
                                Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                                ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            End If
                        ElseIf Hairetsu.iDecimal = 1 Then
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)

                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        Else
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumAft
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        End If
                    ElseIf iChk <> 0 Then
                        ' Only the last shown digit changed. Example: "12.34" rounded up to one
                        ' place gives "12.4", so a 4 is written under the 3 at cell iFgl + 1 and
                        ' that 3 is slashed.
                        If Hairetsu.iDecimal = 0 Then
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1 - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        Else
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 - 1 + siBoxTxtWidth) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY - Hairetsu.siTxtTypeH / Hairetsu.iScale * (5 / 4)
                            sStrOtpt = sSumChk
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                            dRunWdth = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
                            dRunHght = Hairetsu.stShukei(j).pstnY + Hairetsu.siTxtTypeH / Hairetsu.iScale
                            dRunWdt2 = Hairetsu.stShukei(j).pstnX + (iFgl + Hairetsu.iDecimal + 1 + siBoxTxtWidth - 1 + 1) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2 - Hairetsu.siTxtTypeD / Hairetsu.iScale / 2
                            dRunHgt2 = Hairetsu.stShukei(j).pstnY
                            iY = UBound(Hairetsu.sArrayJ)
                            Hairetsu.sArrayJ(iY) = dRunWdth & " " & dRunHght & " " & dRunWdt2 & " " & dRunHgt2
                            ReDim Preserve Hairetsu.sArrayJ(iY + 1)
                        End If
                    End If
                End If
            End If
        Next j

        ' The total label and value go into the two bottom cells of the table.
        sStrOtpt = "合計(㎡)"
        dRunWdth = Hairetsu.stTable.BtmSumPst(0).ptX / Hairetsu.iScale + iAdjust
        dRunHght = Hairetsu.stTable.BtmSumPst(0).ptY / Hairetsu.iScale
        iY = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
        ReDim Preserve Hairetsu.sArrayJ(iY + 1)

        ' The digit count used for alignment comes from the integer part of the sum before it is
        ' rounded.
        sSaru = Math.Floor(iSum).ToString()
        ' The total is rounded with the same margins as the rows, and in mode 1 it is left to
        ' Format. The margin matters even though iSum already adds rounded values: 1.1 + 2.2 is
        ' 3.3000000000000003. In mode 2 with one place, Ceiling alone would give 3.4, but
        ' subtracting the margin first keeps 3.3.
        If Hairetsu.iDecimal = 0 Then
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum - 0.0000001)
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum + 0.0000001)
            End If
            sStrOtpt = Format(iSum, "#,##0")
        ElseIf Hairetsu.iDecimal = 1 Then
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum * 10 - 0.0000001) / 10
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum * 10 + 0.0000001) / 10
            End If
            sStrOtpt = Format(iSum, "#,##0.0")
        ElseIf Hairetsu.iDecimal = 2 Then
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum * 100 - 0.0000001) / 100
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum * 100 + 0.0000001) / 100
            End If
            sStrOtpt = Format(iSum, "#,##0.00")
        ElseIf Hairetsu.iDecimal = 3 Then
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum * 1000 - 0.0000001) / 1000
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum * 1000 + 0.0000001) / 1000
            End If
            sStrOtpt = Format(iSum, "#,##0.000")
        ElseIf Hairetsu.iDecimal = 4 Then
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum * 10000 - 0.000001) / 10000
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum * 10000 + 0.000001) / 10000
            End If
            sStrOtpt = Format(iSum, "#,##0.0000")
        ElseIf Hairetsu.iDecimal = 5 Then
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum * 100000 - 0.00001) / 100000
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum * 100000 + 0.00001) / 100000
            End If
            sStrOtpt = Format(iSum, "#,##0.00000")
        ElseIf Hairetsu.iDecimal = 6 Then
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum * 1000000 - 0.0001) / 1000000
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum * 1000000 + 0.0001) / 1000000
            End If
            sStrOtpt = Format(iSum, "#,##0.000000")
        Else
            If Hairetsu.iRound = 2 Then
                iSum = Math.Ceiling(iSum * 1000000 - 0.0001) / 1000000
            ElseIf Hairetsu.iRound = 3 Then
                iSum = Math.Floor(iSum * 1000000 + 0.0001) / 1000000
            End If
            sStrOtpt = Format(iSum, "#,##0.000000")
        End If
        ' Same separator adjustment as for each row value, including the extra character for a
        ' minus sign.
        If Val(sStrOtpt) < 0 Then
            If sSaru.Length = 0 Then
                iKty = 0
            ElseIf sSaru.Length = 5 Then
                iKty = 6
            ElseIf sSaru.Length = 6 Then
                iKty = 7
            ElseIf sSaru.Length = 7 Then
                iKty = 8
            Else
                iKty = sSaru.Length
            End If
        Else
            If sSaru.Length = 0 Then
                iKty = 0
            ElseIf sSaru.Length = 4 Then
                iKty = 5
            ElseIf sSaru.Length = 5 Then
                iKty = 6
            ElseIf sSaru.Length = 6 Then
                iKty = 7
            Else
                iKty = sSaru.Length
            End If
        End If

        ' The total is right-aligned like the row values, so its point lines up with theirs in the
        ' second bottom cell.
        dRunWdth = Hairetsu.stTable.BtmSumPst(1).ptX / Hairetsu.iScale + iAdjust + (6 - iKty) * (Hairetsu.siTxtTypeW + Hairetsu.siTxtTypeD) / Hairetsu.iScale / 2
        dRunHght = Hairetsu.stTable.BtmSumPst(1).ptY / Hairetsu.iScale
        iY = UBound(Hairetsu.sArrayJ)
        Hairetsu.sArrayJ(iY) = "ch " & dRunWdth & " " & dRunHght & " " & 1 & " " & 0 & " " & Chr(34) & sStrOtpt
        ReDim Preserve Hairetsu.sArrayJ(iY + 1)

        iY = UBound(Hairetsu.sArrayJ)
        ' The empty slot left by the last append receives the closing "#". The file therefore ends
        ' with the marker that this method searches for on the next run.
        Hairetsu.sArrayJ(iY) = "#"

        ' The file is overwritten in the system default encoding, the same one TextIn used to read
        ' it.
        System.IO.File.WriteAllLines(Hairetsu.sFilePathJ, Hairetsu.sArrayJ, System.Text.Encoding.Default)
    End Sub

    ''' <summary>
    ''' Closes without saving the settings or changing the drawing's text file.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub

    ''' <summary>
    ''' Unchecking the title box clears the name, so Button1_Click sees an empty name and turns the
    ''' title off. Checking the box leaves the name for the user to fill in.
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked = False Then
            TextBox3.Text = ""
        End If
    End Sub
End Class
