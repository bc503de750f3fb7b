''' <summary>Running totals (面積累計) over several starts, cleared by 累積消去, closed by a totals row.</summary>
Public Class TotalsTests

    ''' <summary>One start of the program on an outline with totals on, Form2 answered as given.</summary>
    Private Shared Sub Area(reply As String, ParamArray pts As String())
        Outline(pts)
        Dim f As Form = Open()
        Answer(reply)
        Decide(f, "CheckBox6")
    End Sub

    ''' <summary>The texts written back from the first one given on.</summary>
    Private Shared Function Row(first As String, count As Integer) As String()
        Dim t As String() = Texts()
        Return t.Skip(Array.IndexOf(t, first)).Take(count).ToArray()
    End Function

    Private Shared Function Totals() As String()
        Return File.ReadAllLines(Path.Combine(Folder, "DATA2.ini"))
    End Function

    <Fact>
    Sub TwoAreasInARowAreNumberedOnAndSummed()
        Start()
        Area("Button1", "0 0", "6000 0", "6000 4000", "0 4000")
        Assert.Equal({"番号", "計算式(m)", "面積(㎡)", "1", "6.00 × 4.00 ＝", "24.00"}, Row("番号", 6))
        Dim f As Form = Open()
        Assert.True(Ctl(Of Label)(f, "Label7").Visible)
        f.Close()
        Area("Button1", "0 0", "3000 0", "3000 2000", "0 2000")
        Assert.Equal({"3.00 × 2.00 ＝", "6.00"}, Row("3.00 × 2.00 ＝", 2))
        Assert.Equal(2, Texts().Count(Function(s) s = "2"))    ' in the outline and in the table
        Assert.Equal(12, Totals().Length)
        Assert.Equal(30.0, Val(Totals()(11)))
    End Sub

    <Fact>
    Sub ClearingTheTotalsNumbersFromTheStartAgain()
        Start()
        Area("Button1", "0 0", "6000 0", "6000 4000", "0 4000")
        Dim f As Form = Open()
        Ctl(Of Button)(f, "Button3").PerformClick()
        Assert.Empty(Totals())
        Assert.False(Ctl(Of Label)(f, "Label7").Visible)
        Answer("Button1")
        Decide(f, "CheckBox6")
        Assert.Contains("番号", Texts())
        Assert.Equal(6, Totals().Length)
        Assert.Equal(6.0 * 4.0, Val(Totals()(5)))
    End Sub

    ''' <summary>打ち切り writes the totals row (TextOut(1)) and clears the totals.</summary>
    <Fact>
    Sub StoppingWritesTheTotalsRow()
        Start()
        Area("Button1", "0 0", "6000 0", "6000 4000", "0 4000")
        Area("Button3", "0 0", "3000 0", "3000 2000", "0 2000")
        Assert.Equal({"合計", "30.00"}, Row("合計", 2))
        Assert.Empty(Totals())
    End Sub
End Class
