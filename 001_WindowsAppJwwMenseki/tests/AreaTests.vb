''' <summary>The dialog starts behind the trial check, and 決定 writes the area back.</summary>
Public Class AreaTests

    <Fact>
    Sub RectangleAreaIsWrittenBackWithoutTheFirstLine()
        Start("0 0", "6000 0", "6000 4000", "0 4000")
        Decide(Open())
        Assert.NotEqual("hq", Result()(0))
        Assert.Contains("24.00㎡", Texts())
        Assert.Contains("6.00 × 4.00 ＝", Texts())
        Assert.Equal("#", Result().Last())
    End Sub

    ''' <summary>
    ''' A triangle is computed from its rounded base and height, with or without 寸法記入; another
    ''' quadrilateral is split into two numbered triangles on its diagonal with a 合計 row. (Five
    ''' or more sides show a message first: checked by running the program.)
    ''' </summary>
    <Fact>
    Sub TriangleAndOtherQuadrilateral()
        Start("0 0", "6000 0", "0 3000")
        Decide(Open())
        Assert.Contains("6.71 × 2.68 / 2 ＝", Texts())
        Assert.Contains("8.99㎡", Texts())
        Start("0 0", "6000 0", "0 3000")
        Dim f As Form = Open()
        Ctl(Of CheckBox)(f, "CheckBox1").Checked = False
        Decide(f)
        Assert.Contains("6.71 × 2.68 / 2 ＝", Texts())
        Assert.Contains("8.99㎡", Texts())
        Start("0 0", "6000 0", "5000 3000", "1000 3000")
        Decide(Open())
        Assert.Contains("5.83 × 3.09 / 2 ＝", Texts())
        Assert.Contains("5.83 × 2.06 / 2 ＝", Texts())
        Assert.Contains("合計", Texts())
        Assert.Contains("15.01㎡", Texts())
    End Sub

    <Fact>
    Sub DiagonalsAddTwoLines()
        Start("0 0", "6000 0", "6000 4000", "0 4000")
        Decide(Open(), "CheckBox2")
        Dim lines = Result().Where(Function(s) Char.IsDigit(s(0)) Or s(0) = "-"c).ToArray()
        Assert.Contains("0 0 6000 4000", lines)
        Assert.Contains("6000 0 0 4000", lines)
    End Sub

    <Fact>
    Sub SettingsAreSavedAndRestoredAtTheNextStart()
        Start("0 0", "6000 0", "6000 4000", "0 4000")
        Dim f As Form = Open()
        Ctl(Of TextBox)(f, "TextBox1").Text = "3"
        Ctl(Of CheckBox)(f, "CheckBox1").Checked = False
        Decide(f, "CheckBox4")
        Assert.Contains("24.000㎡", Texts())
        f = Open()
        Assert.Equal("3", Ctl(Of TextBox)(f, "TextBox1").Text)
        Assert.False(Ctl(Of CheckBox)(f, "CheckBox1").Checked)
        Assert.True(Ctl(Of CheckBox)(f, "CheckBox4").Checked)
        f.Close()
    End Sub
End Class
