<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's Form1 the way JW_CAD starts it: in one folder with its settings files and
''' jwc_temp.txt. The program fixes its file paths at their first use, so every test of this run
''' shares one folder, laid anew by Start.
''' </summary>
Module Jw
    Public ReadOnly Folder As String = MakeFolder()

    Private Function MakeFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "jwwmenseki-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Directory.SetCurrentDirectory(d)
        Return d
    End Function

    ''' <summary>Lays the folder anew: the shipped settings files and an outline of hp points.</summary>
    Sub Start(ParamArray pts As String())
        For Each f As String In Directory.GetFiles(Folder)
            File.Delete(f)
        Next
        For Each f As String In {"DATA.ini", "DATA2.ini", "DATA3.ini"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(Folder, f))
        Next
        Outline(pts)
    End Sub

    ''' <summary>Writes jwc_temp.txt as JW_CAD does for the clicked points, scale 1:100.</summary>
    Sub Outline(ParamArray pts As String())
        Dim l As New List(Of String) From {"hq", "hk 0", "hs" & String.Concat(Enumerable.Repeat(" 100", 16)),
            "hcw 2 2.5 3 4 5 6 7 8 9 10", "hch 2 2.5 3 4 5 6 7 8 9 10", "hcd 0 0 0.5 0.5 0.5 0.5 1 1 1 1", "hn 0 0 0 0"}
        For i As Integer = 0 To pts.Length - 1
            l.Add("hp" & (i + 1) & "   " & pts(i))
        Next
        l.AddRange({"lg0", "ly0", "lc1", "lt1", "cn1"})
        File.WriteAllLines(Path.Combine(Folder, "jwc_temp.txt"), l)
    End Sub

    ''' <summary>Starts Form1 (its Load) and hands it back open.</summary>
    Function Open() As Form
        Dim f As Form = New WindowsAppJwwMenseki.Form1()
        f.Show()
        Return f
    End Function

    Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Clicks 決定 on the open form, after setting the checkboxes named.</summary>
    Sub Decide(f As Form, ParamArray checks As String())
        For Each c As String In checks
            Ctl(Of CheckBox)(f, c).Checked = True
        Next
        Ctl(Of Button)(f, "Button1").PerformClick()
    End Sub

    ''' <summary>Answers the next Form2 with the button named (Button1 継続, Button3 打ち切り) from a timer on the form's own thread.</summary>
    Sub Answer(button As String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.OfType(Of WindowsAppJwwMenseki.Form2)().FirstOrDefault(Function(x) x.Visible)
                               If f IsNot Nothing Then
                                   t.Stop()
                                   Ctl(Of Button)(f, button).PerformClick()
                               End If
                           End Sub
        t.Start()
    End Sub

    ''' <summary>The exchange file as the program left it.</summary>
    Function Result() As String()
        Return File.ReadAllLines(Path.Combine(Folder, "jwc_temp.txt"))
    End Function

    ''' <summary>The texts written back ('ch x y dx dy "text'), text only.</summary>
    Function Texts() As String()
        Return Result().Where(Function(s) s.StartsWith("ch ")).Select(Function(s) s.Substring(s.IndexOf("""") + 1)).ToArray()
    End Function
End Module
