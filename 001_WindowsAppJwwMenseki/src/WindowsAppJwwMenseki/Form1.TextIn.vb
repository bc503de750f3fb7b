' Reads the text file at Hairetsu.sFilePathJ, turns its point records into a closed chain of
' edges, and stores in shared Hairetsu fields the enclosed area, the first three edge lengths, a
' shape code, a drawing scale and text sizes. TextIn is the only method; ACADflg decides whether
' edges come from the file's hn, hp, lg, hs, cn and hc* records or from iLinePre as it already
' stands. Zero-length edges are dropped into Hairetsu.iLine before ModelWork.AreaCal is called,
' and the shape test then depends on both the area and the edge lengths. With fewer than three
' points, the form is purged and closed instead.
Imports System.Drawing.Drawing2D
Imports System.Text
Namespace WindowsAppJwwMenseki
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Edges as parsed, zero-length ones included; when ACADflg is True it must already hold the
    ''' edges before TextIn runs.
    ''' </summary>
    Dim iLinePre() As Hairetsu.Line
    ''' <summary>
    ''' Start point from the hn record, kept only when Hairetsu.iReadNum is -1.
    ''' </summary>
    Dim frstPnt(1) As Double
    ''' <summary>
    ''' Numbers from the last hn record; indexes 1 and 2 are used as its X and Y.
    ''' </summary>
    Dim dub(4) As Double
    ''' <summary>
    ''' Y offset read from the fourth line of the sFilePathD3 file and subtracted from returnPnt's
    ''' Y.
    ''' </summary>
    Dim AddOffset As Integer
    Sub TextIn()
        Dim strArr(9), strArrP(9), strArrD(9) As String
        Dim s, s1, s2, s4 As String
        Dim i, ii, iii, j, ij, kk As Integer
        Dim LayPos As Integer
        Dim dLen As Double

        Dim index(9) As Integer
        ' One value per layer index 0 to 15, filled from the hs record.
        Dim Scale(15) As Double '1:25

        '１行目の「jw_win」座標を読み込む
        If ACADflg = False Then
            Hairetsu.sArrayJ = System.IO.File.ReadAllLines(Hairetsu.sFilePathJ, System.Text.Encoding.Default)
            ij = UBound(Hairetsu.sArrayJ)
            Dim iRiCnt As Integer = 0
            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                ' Each hn line overwrites dub and returnPnt, so if there are several, the last one
                ' wins.
                If Strings.Left(s, 2) = "hn" Then
                    j = 0
                    For Each tempStr As String In OrgnBrk(s)
                        dub(j) = Val(tempStr)
                        j += 1
                    Next
                    ' TextOut writes the table's start into indexes 1 to 3 on every run.
                    Hairetsu.sArrayD3 = System.IO.File.ReadAllLines(Hairetsu.sFilePathD3, System.Text.Encoding.Default)
                    ' Keeps indexes 0 to 3 available for the reads below even if the file is
                    ' shorter; any lines past the fourth are dropped.
                    ReDim Preserve Hairetsu.sArrayD3(3)
                    ' With -1, returnPnt is reset to the origin and the hn point is remembered;
                    ' otherwise returnPnt is the hn point relative to the stored start, e.g. hn X
                    ' 500 against a stored 200 gives 300, and Y also subtracts AddOffset.
                    If Hairetsu.iReadNum = -1 Then
                        Hairetsu.returnPnt(0) = 0
                        Hairetsu.returnPnt(1) = 0
                        frstPnt(0) = dub(1)
                        frstPnt(1) = dub(2)
                    Else
                        AddOffset = CInt(Val(Hairetsu.sArrayD3(3)))
                        Hairetsu.returnPnt(0) = dub(1) - Val(Hairetsu.sArrayD3(1))
                        Hairetsu.returnPnt(1) = dub(2) - Val(Hairetsu.sArrayD3(2)) - AddOffset
                    End If
                End If
            Next
            'hpの座標をカウントする
            iRiCnt = 0
            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                If Strings.Left(s, 2) = "hp" Then
                    iRiCnt += 1
                End If
            Next
            ' iRiCnt becomes the highest point index, so three hp lines give 2, which passes the
            ' check below.
            iRiCnt -= 1

            If iRiCnt < 2 Then
                MessageBox.Show("求積範囲が入力されていません。" + vbNewLine +
                           "3点以上クリックして下さい。", "注意")
                Purge()
                Me.Close()
                Exit Sub
            End If

            ' One slot per point, since each point opens one edge.
            ReDim Hairetsu.iLine(iRiCnt)
            ReDim iLinePre(iRiCnt)
            '処理開始
            'な何列目の行の文字列を切り出した後、座標を抽出しiLinePre(i)に格納
            Dim LineCnt As Integer
            LineCnt = 0
            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                If Strings.Left(s, 3) = "hp1" Then
                    LineCnt = ii
                    Exit For
                End If
            Next

            '座標をハンドリング正奇数
            For ii = 0 To iRiCnt
                s = Hairetsu.sArrayJ(LineCnt + ii)
                '点座標の数値の先頭を探す
                kk = InStrRev(s, "   ") + 3
                LayPos = InStrRev(s, " ")
                '点座標の数値を取得
                s1 = Mid(s, kk, LayPos - kk)
                s4 = Mid(s, LayPos)
                ' Each point starts its own edge and ends the previous one, and point 0 also ends
                ' the last edge, closing the shape: points A, B, C give edges A→B, B→C, C→A.
                If ii = 0 Then
                    iLinePre(0).stPoint.ptX = Val(s1)
                    iLinePre(0).stPoint.ptY = Val(s4)
                    iLinePre(iRiCnt).enPoint.ptX = Val(s1)
                    iLinePre(iRiCnt).enPoint.ptY = Val(s4)
                Else
                    iLinePre(ii).stPoint.ptX = Val(s1)
                    iLinePre(ii).stPoint.ptY = Val(s4)
                    iLinePre(ii - 1).enPoint.ptX = Val(s1)
                    iLinePre(ii - 1).enPoint.ptY = Val(s4)
                End If
            Next

            '求積用にiLinePre(i)をiLine(i)に詰め直す
            ii = UBound(iLinePre)
            iii = 0   '詰める場所
            For i = 0 To ii
                Dim sx, sy, ex, ey As Double
                sx = iLinePre(i).stPoint.ptX
                sy = iLinePre(i).stPoint.ptY
                ex = iLinePre(i).enPoint.ptX
                ey = iLinePre(i).enPoint.ptY
                ' An edge shorter than 0.0001 in both X and Y counts as a repeated point and is
                ' skipped; iii counts the kept edges.
                If (Math.Abs(sx - ex) < 0.0001) And (Math.Abs(sy - ey) < 0.0001) Then
                Else
                    Hairetsu.iLine(iii).stPoint.ptX = iLinePre(i).stPoint.ptX
                    Hairetsu.iLine(iii).stPoint.ptY = iLinePre(i).stPoint.ptY
                    Hairetsu.iLine(iii).enPoint.ptX = iLinePre(i).enPoint.ptX
                    Hairetsu.iLine(iii).enPoint.ptY = iLinePre(i).enPoint.ptY
                    iii += 1
                End If
            Next
            ' Trims the array to the edges actually kept.
            ReDim Preserve Hairetsu.iLine(iii - 1)
        Else    'If ACADflg = False Then
            ' The same compaction, applied to edges placed in iLinePre before this call.
            ii = UBound(iLinePre)
            ReDim Hairetsu.iLine(ii)
            iii = 0
            For i = 0 To ii
                Dim sx, sy, ex, ey As Double
                sx = iLinePre(i).stPoint.ptX
                sy = iLinePre(i).stPoint.ptY
                ex = iLinePre(i).enPoint.ptX
                ey = iLinePre(i).enPoint.ptY
                If (Math.Abs(sx - ex) < 0.0001) And (Math.Abs(sy - ey) < 0.0001) Then
                Else
                    Hairetsu.iLine(iii).stPoint.ptX = iLinePre(i).stPoint.ptX
                    Hairetsu.iLine(iii).stPoint.ptY = iLinePre(i).stPoint.ptY
                    Hairetsu.iLine(iii).enPoint.ptX = iLinePre(i).enPoint.ptX
                    Hairetsu.iLine(iii).enPoint.ptY = iLinePre(i).enPoint.ptY
                    iii += 1
                End If
            Next
            ReDim Preserve Hairetsu.iLine(iii - 1)
        End If  'なぜか2つあるので、最初の2点同じなので排除
        '面積の計算
        Hairetsu.dArea = Math.Abs(ModelWork.AreaCal()) / 1000000.0

        '各辺の長さをそれぞれ計算

        For i = 0 To UBound(Hairetsu.iLine)
            Dim dx, dy, sx, sy, ex, ey As Double
            sx = Hairetsu.iLine(i).stPoint.ptX
            sy = Hairetsu.iLine(i).stPoint.ptY
            ex = Hairetsu.iLine(i).enPoint.ptX
            ey = Hairetsu.iLine(i).enPoint.ptY
            dx = ex - sx
            dy = ey - sy
            dLen = Math.Sqrt(Math.Pow(dx, 2) + Math.Pow(dy, 2))
            ' Math.Round without a mode rounds halves to even, so 2500.5 becomes 2500.
            dLen = Math.Round(dLen, 0)
            ' Only the first three edges are stored; a fourth edge's length is discarded.
            If i = 0 Then
                Hairetsu.dLen1 = dLen
            ElseIf i = 1 Then
                Hairetsu.dLen2 = dLen
            ElseIf i = 2 Then
                Hairetsu.dLen3 = dLen
            End If

        Next i
        '形式の判定
        If UBound(Hairetsu.iLine) = 2 Then
            Hairetsu.ShpNum = SHAPE.SANKAKU
        ElseIf UBound(Hairetsu.iLine) = 3 Then
            If (Math.Abs(Hairetsu.dLen1 / 1000 * Hairetsu.dLen2 / 1000 - Hairetsu.dArea) < 1) And (Math.Abs(Hairetsu.dLen1 - Hairetsu.dLen3) < 1) Then
                Hairetsu.ShpNum = SHAPE.SIKAKU
            Else
                Hairetsu.ShpNum = SHAPE.DAIKEI
            End If
        Else
            ' Any other edge count gets code 3 directly.
            Hairetsu.ShpNum = 3
        End If
        If ACADflg = False Then
            'ファイルのと縮尺を求める
            'レイヤを求める
            'レイヤセパレート
            ij = UBound(Hairetsu.sArrayJ)
            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                ' The last lg line decides; its final character is read as a hex digit, so a to f
                ' map to 10 to 15.
                If Strings.Left(s, 2) = "lg" Then
                    s2 = Strings.Right(s, 1)
                End If
            Next

            If s2 = "a" Then
                LayPos = 10
            ElseIf s2 = "b" Then
                LayPos = 11
            ElseIf s2 = "c" Then
                LayPos = 12
            ElseIf s2 = "d" Then
                LayPos = 13
            ElseIf s2 = "e" Then
                LayPos = 14
            ElseIf s2 = "f" Then
                LayPos = 15
            Else
                LayPos = CInt(Val(s2))
            End If

            Dim s3 As String
            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                If Strings.Left(s, 2) = "hs" Then
                    s3 = s
                End If
            Next
            i = 0
            ' Splits the last hs line; the value at position LayPos becomes the divisor, e.g.
            ' LayPos 11 with Scale(11) of 50 gives iScale 0.02.
            For Each Pos As Object In ModelWork.LayerSep(s3)
                Scale(i) = Val(Pos)
                i += 1
            Next
            Hairetsu.iScale = 1 / (Scale(LayPos))
            'ファイルのと縮尺を求める文字列の切り出し
            '文字の種別
            '文字幅
            '文字高さ
            '傾き

            'ファイルのと縮尺を求める
            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                If Strings.Left(s, 2) = "cn" Then
                    ' The last cn line wins, and its final character becomes the text type.
                    Hairetsu.iTxtType = CInt(Strings.Right(s, 1))
                End If
            Next
            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                If Strings.Left(s, 3) = "hcw" Then
                    ' The line is cut at the first ten spaces after its three-letter tag: fields 0
                    ' to 8 lie between successive spaces, and field 9 runs from the tenth space to
                    ' the end. The line therefore needs ten values. hch and hcd lines below are
                    ' cut the same way.
                    index(0) = s.IndexOf(" ", 3) '開始位置を計算
                    For i = 1 To 9
                        index(i) = s.IndexOf(" ", index(i - 1) + 1)
                    Next i
                    For i = 1 To 9
                        strArr(i - 1) = s.Substring(index(i - 1) + 1, index(i) - index(i - 1) - 1) '分割（追加）
                    Next i
                    i = 10
                    strArr(9) = s.Substring(index(i - 1)) '最後の配列要素を追加
                End If
            Next

            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                If Strings.Left(s, 3) = "hch" Then
                    index(0) = s.IndexOf(" ", 3) '開始位置を計算
                    For i = 1 To 9
                        index(i) = s.IndexOf(" ", index(i - 1) + 1)
                    Next i
                    For i = 1 To 9
                        strArrP(i - 1) = s.Substring(index(i - 1) + 1, index(i) - index(i - 1) - 1) '分割（追加）
                    Next i
                    i = 10
                    strArrP(9) = s.Substring(index(i - 1)) '最後の配列要素を追加
                End If
            Next

            For ii = 0 To ij
                s = Hairetsu.sArrayJ(ii)
                If Strings.Left(s, 3) = "hcd" Then
                    index(0) = s.IndexOf(" ", 3) '開始位置を計算
                    For i = 1 To 9
                        index(i) = s.IndexOf(" ", index(i - 1) + 1)
                    Next i
                    For i = 1 To 9
                        strArrD(i - 1) = s.Substring(index(i - 1) + 1, index(i) - index(i - 1) - 1) '分割（追加）
                    Next i
                    i = 10
                    strArrD(9) = s.Substring(index(i - 1)) '最後の配列要素を追加
                End If
            Next
            '文字列の切り出しここまで
            If Hairetsu.iCngTxtType = 0 Then
                If Hairetsu.iTxtType = 0 Then
                    Hairetsu.siTxtTypeW = CSng(strArr(0))
                Else
                    Hairetsu.siTxtTypeW = CSng(strArr(Hairetsu.iTxtType - 1))
                End If
            Else
                Hairetsu.siTxtTypeW = CSng(strArr(Hairetsu.iCngTxtType - 1))
            End If

            If Hairetsu.iCngTxtType = 0 Then
                If Hairetsu.iTxtType = 0 Then
                    Hairetsu.siTxtTypeH = CSng(strArrP(0))
                Else
                    Hairetsu.siTxtTypeH = CSng(strArrP(Hairetsu.iTxtType - 1))
                End If
            Else
                Hairetsu.siTxtTypeH = CSng(strArrP(Hairetsu.iCngTxtType - 1))
            End If
            If Hairetsu.iCngTxtType = 0 Then
                If Hairetsu.iTxtType = 0 Then
                    Hairetsu.siTxtTypeD = CSng(strArrD(0))
                Else
                    Hairetsu.siTxtTypeD = CSng(strArrD(Hairetsu.iTxtType - 1))
                End If
            Else
                Hairetsu.siTxtTypeD = CSng(strArrD(Hairetsu.iCngTxtType - 1))
            End If
        Else
            ' Without a file, scale is fixed at 1 and width and height are both 1.3 times sTextH;
            ' siTxtTypeD is left unchanged.
            Hairetsu.iScale = 1
            Hairetsu.siTxtTypeH = CSng(Hairetsu.sTextH * 1.3)
            Hairetsu.siTxtTypeW = CSng(Hairetsu.sTextH * 1.3)
        End If
    End Sub

End Class
End Namespace
