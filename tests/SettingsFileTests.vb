''' <summary>
''' Edits the saved settings.config between runs to check how the viewer treats its settings file at
''' start. Values out of range are pulled back into range, and a colour that cannot be read is reset
''' with a message. A file that fails to load is replaced by a complete new one.
''' </summary>
Public Class SettingsFileTests
    Private ReadOnly config As String = Path.Combine(StartDir, "settings.config")

    ''' <summary>Closes the viewer, changes its saved settings.config and starts it again.</summary>
    Private Sub RestartWith(ByVal ParamArray changes As String())
        Start()
        Quit()
        Dim text As String = File.ReadAllText(config)
        ' changes holds name and value pairs; each pair replaces the text between <name> and the
        ' next '<', so <zoomAmount>old< becomes <zoomAmount>1.11<, and an odd count would read
        ' past the end.
        For i As Integer = 0 To changes.Length - 1 Step 2
            text = System.Text.RegularExpressions.Regex.Replace(text, "<" & changes(i) & ">[^<]*<", "<" & changes(i) & ">" & changes(i + 1) & "<")
        Next
        File.WriteAllText(config, text)
        Start()
    End Sub

    <Fact>
    Public Sub OutOfRangeValuesAreCorrectedAtStart()
        RestartWith("intThumbnailWidth", "1000", "intThumbnailHeight", "5", "intThumbnailLeftPadding", "-4",
                    "intTimer2and3Interval", "5", "intTimeToLongPush", "9000", "intForm1Timer2Interval", "100",
                    "zoomAmount", "1.11", "intForm1Width", "100")
        ' Each value is clamped into its range: 1000 becomes 255, 5 becomes 20, -4 becomes 0, 5
        ' becomes 30, 9000 becomes 5000, 100 becomes 200, and a window width of 100 becomes 350;
        ' zoomAmount 1.11 becomes 1.1.
        Assert.Equal({255, 20, 0, 30, 5000, 200, 350}, Ui(Function() {appSettings.intThumbnailWidth, appSettings.intThumbnailHeight, appSettings.intThumbnailLeftPadding,
                                                                      appSettings.intTimer2and3Interval, appSettings.intTimeToLongPush, appSettings.intForm1Timer2Interval, appSettings.intForm1Width}))
        Assert.Equal(1.1, Ui(Function() appSettings.zoomAmount))
    End Sub

    <Fact>
    Public Sub ABadColourOrABrokenFileIsReplacedByNewSettings()
        RestartWith("strListView1And2BackColor", "#12")
        Assert.Contains(Messages, Function(m) m.Contains("描画色の値が正しくありません"))
        Assert.Equal(New Settings().strListView1And2BackColor, Ui(Function() appSettings.strListView1And2BackColor))
        ' The expected colour comes from a fresh Settings, and ListView1's back colour is that
        ' default read through FromHtml.
        Assert.Equal(ColorTranslator.FromHtml(New Settings().strListView1And2BackColor), Ui(Function() Main.ListView1.BackColor))

        Quit()
        ' "<Settings" is not well-formed XML; after the message, the file is rewritten with full
        ' settings such as intForm1Width.
        File.WriteAllText(config, "<Settings")
        Start()
        Assert.Contains(Messages, Function(m) m.Contains("壊れている可能性があります"))
        Assert.Contains("<Settings", File.ReadAllText(config))
        Assert.Contains("<intForm1Width>", File.ReadAllText(config))
    End Sub
End Class
