''' <summary>
''' Drives the viewer through its exit, version and help menu items and checks what the user is
''' shown and what is written to disk. The closing test answers No to the unsaved-favourites
''' question and expects the window to stay open, then quits and finds the width, checkbox and combo
''' values in settings.config. The help test points MONO_HELP_VIEWER at a shell script that records
''' its arguments.
''' </summary>
Public Class CloseTests
    <Fact>
    Public Sub ClosingAsksForUnsavedFavouritesThenWritesTheWindowToSettings()
        Start()
        Ui(Sub()
               Main.Width = 950
               Main.CheckBox1.Checked = False
               Main.ComboBox1.SelectedIndex = 0
               flagBookMarkChange = True
           End Sub)
        Idle()
        Dim asked As List(Of String) = AnswerAll(Sub() Main.終了XToolStripMenuItem.PerformClick(), DialogResult.No)
        Assert.Contains("保存されていません", asked.Single())
        Assert.True(Ui(Function() Main.Visible))

        Quit()
        Assert.False(Ui(Function() Application.OpenForms.OfType(Of Form1).Any()))
        Dim saved As String = File.ReadAllText(Path.Combine(StartDir, "settings.config"))
        Assert.Contains("<intForm1Width>950</intForm1Width>", saved)
        Assert.Contains("<flagForm1CheckBox1>false</flagForm1CheckBox1>", saved)
        Assert.Contains("<intForm1ComboBox1>0</intForm1ComboBox1>", saved)
        ' The next close will write CheckBox1 back as true, undoing the false this test saved.
        Start()
        Ui(Sub() Main.CheckBox1.Checked = True)
    End Sub

    <Fact>
    Public Sub VersionShowsTheVersionDialogAndHelpReachesTheViewer()
        Start()
        Later(Sub() Main.バージョン情報ZToolStripMenuItem.PerformClick())
        Assert.True(WaitFor(Function() TypeOf ModalForm() Is Form4))
        Assert.Contains("1.0.0.0", Ui(Function() CType(ModalForm(), Form4).Label1.Text))
        Ui(Sub() CType(ModalForm(), Form4).Button1.PerformClick())
        Assert.True(WaitFor(Function() ModalForm() Is Nothing))

        Dim shown As String = Path.Combine(Path.GetTempPath(), "helpviewer" & Guid.NewGuid().ToString("N"))
        Dim viewer As String = shown & ".sh"
        ' echo adds a newline, which the final Trim removes. The redirect creates the file before
        ' echo writes to it, so the wait also checks the contents.
        File.WriteAllText(viewer, "#!/bin/sh" & vbLf & "echo ""$@"" > " & shown & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & viewer).WaitForExit()
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
        Ui(Sub() Main.ヘルプYToolStripMenuItem.PerformClick())
        Assert.True(WaitFor(Function() File.Exists(shown) AndAlso File.ReadAllText(shown).Contains("help.chm")))
        Assert.Equal(Path.Combine(StartDir, "help.chm"), File.ReadAllText(shown).Trim())
    End Sub
End Class
