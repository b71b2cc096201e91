''' <summary>
''' Starts the viewer as on a new machine and checks what the first start creates, then sets a
''' width, quits and starts again without fresh, so the saved width must come back.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstStartCreatesSettingsAndFavouritesAndSecondStartReadsThem()
        Start(fresh:=True)
        Assert.Contains(Messages, Function(m) m.Contains("settings.config"))
        Assert.Contains(Messages, Function(m) m.Contains("TreeView.xml"))
        Assert.True(File.Exists(Path.Combine(StartDir, "settings.config")))
        Assert.Equal("お気に入り(TreeView.xml)", Ui(Function() Main.TreeView1.Nodes(0).Text))
        Assert.Equal(StartDir, Ui(Function() Main.DirListBox1.Path))

        ' The width of 900 survives only if Quit saves the settings and the second start reads the
        ' settings.config that the first start wrote.
        Ui(Sub() Main.Width = 900)
        Quit()
        Start()
        Assert.DoesNotContain(Messages, Function(m) m.Contains("見つからない"))
        Assert.Equal(900, Ui(Function() Main.Width))
    End Sub
End Class
