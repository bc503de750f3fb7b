<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 002's Form1 on the area tables that 001 drew (stubs/jwcad/jwc_temp_002.txt: tables
''' A of 24.00 and B of 6.00), run in one folder as JW_CAD starts it.
''' </summary>
Public Class SumTests
    ' The program fixes its file paths at their first use, so every test of this run shares one folder.
    Private Shared ReadOnly Folder As String = MakeFolder()

    Private Shared Function MakeFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "jwwmensekisum-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Directory.SetCurrentDirectory(d)
        Return d
    End Function

    ''' <summary>Lays the folder anew with the shipped settings and the exchange file, the areas replaced as given.</summary>
    Private Shared Sub Start(a As String, b As String)
        For Each f As String In {"DATA.ini", "DATA3.ini"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(Folder, f), True)
        Next
        Dim l As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "jwc_temp_002.txt"))
        File.WriteAllText(Path.Combine(Folder, "jwc_temp.txt"), l.Replace("""24.00", """" & a).Replace("""6.00", """" & b))
    End Sub

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Starts Form1, chooses the rounding button and decimals, clicks OK and returns the texts written.</summary>
    Private Shared Function Sum(round As String, decimals As String) As String()
        Dim f As New WindowsAppJwwMensekiSum.Form1()
        f.Show()
        Ctl(Of RadioButton)(f, round).Checked = True
        Ctl(Of TextBox)(f, "TextBox1").Text = decimals
        Ctl(Of Button)(f, "Button1").PerformClick()
        Dim r As String() = File.ReadAllLines(Path.Combine(Folder, "jwc_temp.txt"))
        Assert.NotEqual("hq", r(0))
        Assert.Equal("#", r.Last())
        Return r.Where(Function(s) s.StartsWith("ch ")).Select(Function(s) s.Substring(s.IndexOf("""") + 1)).ToArray()
    End Function

    <Fact>
    Sub TwoTablesAreSummedWithTheirNames()
        Start("24.00", "6.00")
        Assert.Equal({"A", "24.00", "B", "6.00", "合計(㎡)", "30.00"}, Sum("RadioButton1", "2"))
    End Sub

    ''' <summary>Each row is rounded as chosen, and the total adds the rows as shown.</summary>
    <Fact>
    Sub RowsAreRoundedAsChosenAndTotalled()
        Start("24.35", "6.25")
        Dim t As String() = Sum("RadioButton2", "1")
        Assert.Equal({"A", "24.4"}, t.Take(2))
        Assert.Equal({"合計(㎡)", "30.7"}, t.Skip(Array.IndexOf(t, "合計(㎡)")).Take(2))
        Assert.Contains("6.3", t)
        Start("24.35", "6.25")
        t = Sum("RadioButton3", "1")
        Assert.Equal({"A", "24.3"}, t.Take(2))
        Assert.Equal({"合計(㎡)", "30.5"}, t.Skip(Array.IndexOf(t, "合計(㎡)")).Take(2))
        Assert.Contains("6.2", t)
    End Sub

    ''' <summary>A whole-number area has no dropped digits, so nothing is struck out or corrected.</summary>
    <Fact>
    Sub WholeNumberAreasGetNoMarks()
        Start("24", "6")
        Assert.Equal({"A", "24", "B", "6", "合計(㎡)", "30"}, Sum("RadioButton1", "0"))
        Assert.Equal(7, File.ReadAllLines(Path.Combine(Folder, "jwc_temp.txt")).Count(Function(s) Char.IsDigit(s(0))))
    End Sub

    ''' <summary>
    ''' A unit text right of an area is not taken for it: on a table's 合計 row, and in a table
    ''' without 合計 (as 001 draws one area without totals), where the area follows the "＝" text.
    ''' </summary>
    <Fact>
    Sub UnitTextsBesideTheAreasArePassedOver()
        Start("24.00", "6.00")
        Dim jwc As String = Path.Combine(Folder, "jwc_temp.txt")
        File.AppendAllLines(jwc, {"ch 6200 -1040.00003099442 1 0 ""㎡"})
        Assert.Equal({"A", "24.00", "B", "6.00", "合計(㎡)", "30.00"}, Sum("RadioButton1", "2"))
        Start("24.00", "6.00")
        File.WriteAllLines(jwc, File.ReadAllLines(jwc).TakeWhile(Function(s) Not s.StartsWith("ch")).Concat({
            "ch 1066.66669845581 -240.000007152557 1 0 ""計算式(m)", "ch 5000.00014901161 -240.000007152557 1 0 ""面積(㎡)",
            "ch 1066.66669845581 -506.66668176651 1 0 ""6.00 × 4.00 ＝", "ch 5400.00014901161 -506.66668176651 1 0 ""24.00",
            "ch 6000 -506.66668176651 1 0 ""㎡"}))
        Assert.Equal({"", "24.00", "合計(㎡)", "24.00"}, Sum("RadioButton1", "2"))
    End Sub

    ''' <summary>The rounding mode (DATA3.ini) and decimals (DATA.ini) are kept for the next start.</summary>
    <Fact>
    Sub SettingsAreKeptForTheNextStart()
        Start("24.00", "6.00")
        Sum("RadioButton3", "0")
        Dim f As New WindowsAppJwwMensekiSum.Form1()
        f.Show()
        Assert.True(Ctl(Of RadioButton)(f, "RadioButton3").Checked)
        Assert.Equal("0", Ctl(Of TextBox)(f, "TextBox1").Text)
        f.Close()
    End Sub
End Class
