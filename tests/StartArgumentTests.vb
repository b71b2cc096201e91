Public Class StartArgumentTests
    ''' <summary>
    ''' The program runs as its own process here, since the runner's own arguments reach every
    ''' start inside it: a copy of the built program with this folder's settings, started with a
    ''' picture, shows it in Form2, whose title xwininfo reads off the X server.
    ''' </summary>
    <Fact>
    Public Sub APictureGivenAtStartIsShownInThePictureWindow()
        Start()
        Ui(Sub()
               appSettings.flagForm1CheckBox2 = False
               appSettings.strCurrentDirectoryPathButton1Click = StartDir
           End Sub)
        Quit()
        Dim dir As String = MakeFolder("start.png")
        For Each name As String In {"Y20230217vb_picture_viewer.exe", "Y20230217vb_picture_viewer.exe.config", "Microsoft.VisualBasic.Compatibility.dll", "libuser32.so", "settings.config", "TreeView.xml"}
            File.Copy(Path.Combine(StartDir, name), Path.Combine(dir, name))
        Next
        Dim picture As String = Path.Combine(dir, "start.png")
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(dir, "Y20230217vb_picture_viewer.exe") & """ """ & picture & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using viewer As Process = Process.Start(psi)
            Try
                Dim shown As Boolean = False
                For i As Integer = 1 To 100
                    Dim xwininfo As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                    Using x As Process = Process.Start(xwininfo)
                        shown = x.StandardOutput.ReadToEnd().Contains("""" & picture & """")
                    End Using
                    If shown Then Exit For
                    Threading.Thread.Sleep(200)
                Next
                Assert.True(shown)
            Finally
                viewer.Kill()
            End Try
        End Using
    End Sub
End Class
