''' <summary>
''' Drives the Form3 settings dialog: each test opens it, fills fields, presses OK, Cancel, Defaults
''' or a picker button, and reads appSettings afterwards. The dialog is modal, so OpenSettings
''' queues the menu click with Later and finds the dialog through ModalForm once it is shown.
''' </summary>
Public Class SettingsTests
    ''' <summary>Opens 設定 and returns the modal settings dialog.</summary>
    Private Function OpenSettings() As Form3
        Start()
        Later(Sub() Main.設定SToolStripMenuItem.PerformClick())
        Assert.True(WaitFor(Function() TypeOf ModalForm() Is Form3))
        Return CType(ModalForm(), Form3)
    End Function

    <Fact>
    Public Sub OkRefusesAValueOutOfRangeThenAppliesTheFields()
        Dim f As Form3 = OpenSettings()
        Ui(Sub() f.TextBox1.Text = "10")
        ' TextBox1 accepts whole numbers from 20 to 5000; 10 and 1.5 are both refused with the
        ' same message, and the dialog stays open.
        Assert.Equal({"長押時の次の画像への間隔は20から5000の範囲の数値を入力してください"}, AnswerAll(Sub() f.Button1.PerformClick()))
        Assert.True(Ui(Function() f.Visible))
        Ui(Sub() f.TextBox1.Text = "1.5")
        Assert.Equal({"長押時の次の画像への間隔は20から5000の範囲の数値を入力してください"}, AnswerAll(Sub() f.Button1.PerformClick()))
        ' TextBox1 sets intTimer2and3Interval and Timer4's interval, TextBox8 sets
        ' intForm1Timer2Interval, TextBox7 sets intThumbnailWidth and CheckBox2 sets
        ' flagForm3CheckBox2.
        Ui(Sub()
               f.TextBox1.Text = "300"
               f.TextBox8.Text = "1500"
               f.TextBox7.Text = "90"
               f.CheckBox2.Checked = True
           End Sub)
        AnswerAll(Sub() f.Button1.PerformClick())
        Assert.True(WaitFor(Function() Not f.Visible))
        Assert.Equal(300, Ui(Function() appSettings.intTimer2and3Interval))
        Assert.Equal(1500, Ui(Function() appSettings.intForm1Timer2Interval))
        Assert.True(Ui(Function() appSettings.flagForm3CheckBox2))
        Assert.Equal(90, Ui(Function() appSettings.intThumbnailWidth))
        Assert.Equal(300, Ui(Function() Main.Timer4.Interval))
    End Sub

    <Fact>
    Public Sub DefaultsFillTheFieldsAndCancelLeavesTheSettings()
        Dim f As Form3 = OpenSettings()
        Dim before As Integer = Ui(Function() appSettings.intThumbnailWidth)
        Ui(Sub()
               f.TextBox7.Text = "77"
               f.TextBox1.Text = "999"
               ' Button6 puts the default values back in the fields, overwriting 77 and 999.
               f.Button6.PerformClick()
           End Sub)
        Assert.Equal(New Settings().intTimer2and3Interval.ToString(), Ui(Function() f.TextBox1.Text))
        Assert.Equal("100", Ui(Function() f.TextBox7.Text))
        Ui(Sub() f.TextBox7.Text = "77")
        ' Button7 closes without applying, so the 77 typed for the thumbnail width is not kept and
        ' flagForm3Open is cleared.
        Ui(Sub() f.Button7.PerformClick())
        Assert.True(WaitFor(Function() Not f.Visible))
        Assert.Equal(before, Ui(Function() appSettings.intThumbnailWidth))
        Assert.False(Ui(Function() flagForm3Open))
    End Sub

    <Fact>
    Public Sub TheColourAndFolderButtonsFillTheirFields()
        Dim f As Form3 = OpenSettings()
        Ui(Sub() f.TextBox9.Text = "")
        ' Button2 shows one dialog, and its answer fills the field as # followed by six upper-case
        ' hex digits.
        Dim texts As List(Of String) = AnswerAll(Sub() f.Button2.PerformClick())
        Assert.Single(texts)
        Assert.Matches("^#[0-9A-F]{6}$", Ui(Function() f.TextBox9.Text))
        Dim dir As String = MakeFolder()
        ' Button10's folder dialog is answered with dir, which lands in TextBox14.
        AnswerAll(Sub() f.Button10.PerformClick(), chosen:=dir)
        Assert.Equal(dir, Ui(Function() f.TextBox14.Text))
        ' Cancel closes the dialog.
        Ui(Sub() f.Button7.PerformClick())
    End Sub
End Class
