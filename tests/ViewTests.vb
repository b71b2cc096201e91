''' <summary>
''' Each test starts or reuses the viewer, builds a temporary folder of pictures with MakeFolder,
''' opens it and reads the lists, status bar and workers on the UI thread. Listing and thumbnails
''' finish asynchronously, so steps are separated by WaitFor or Idle, because the program drops a
''' request that arrives while a listing collects.
''' </summary>
Public Class ViewTests
    ''' <summary>
    ''' Returns the file names in ListBox2's shown order without their folder, so the sort checks
    ''' compare names only.
    ''' </summary>
    Private Function Listed() As String()
        Return Ui(Function() Main.ListBox2.Items.Cast(Of Object).Select(Function(i) Path.GetFileName(i.ToString())).ToArray())
    End Function

    <Fact>
    Public Sub EachViewListsTheFolderAndTheStatusBarCountsIt()
        Start()
        Dim dir As String = MakeFolder("a.png", "b.png", "c.png")
        OpenFolder(dir, 0)
        Assert.True(Ui(Function() Main.ListView3.Visible AndAlso Not Main.ListView1.Visible AndAlso Not Main.ListView2.Visible))
        Assert.Equal(3, Ui(Function() Main.ListView3.Items.Count))
        Assert.Equal("現在のフォルダの対応画像ファイル数は3です", Ui(Function() Main.ToolStripStatusLabel1.Text))

        ' ComboBox1 index 1 switches to ListView1, whose items arrive asynchronously, so they are
        ' sorted before the comparison.
        Ui(Sub() Main.ComboBox1.SelectedIndex = 1)
        Assert.True(WaitFor(Function() Main.ListView1.Visible AndAlso Main.ListView1.Items.Count = 3))
        Assert.Equal({"a.png", "b.png", "c.png"}, Ui(Function() Main.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t).ToArray()))
        ' Without this Idle, the switch to view 2 could come while the listing collects and be
        ' dropped.
        Idle()
        Ui(Sub() Main.ComboBox1.SelectedIndex = 2)
        Assert.True(WaitFor(Function() Main.ListView2.Visible AndAlso Main.ListView2.VirtualListSize = 3))
    End Sub

    <Fact>
    Public Sub AboveSeventyPicturesFiveWorkersBuildTheThumbnails()
        Start()
        ' There are 75 pictures, above the seventy that the test's name ties to five workers, so
        ' the longer 60-second wait is given.
        Dim dir As String = MakeFolder(Enumerable.Range(0, 75).Select(Function(i) "p" & i & ".png").ToArray())
        OpenFolder(dir, 1)
        Assert.True(WaitFor(Function() Main.ListView1.Items.Count = 75, 60000))
        ' Distinct counts 75 only if no picture was added twice across the workers.
        Assert.Equal(75, Ui(Function() Main.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).Distinct().Count()))
    End Sub

    <Fact>
    Public Sub StoppingThumbnailCreationStopsTheWorkers()
        Start()
        ' With 400 pictures, thumbnail creation is still running when Button2 is clicked.
        Dim dir As String = MakeFolder(Enumerable.Range(0, 400).Select(Function(i) "p" & i & ".png").ToArray())
        Ui(Sub() Main.ComboBox1.SelectedIndex = 1)
        Idle()
        ' The folder list is set directly and only the file count is awaited, so the click comes
        ' mid-creation.
        Ui(Sub() Main.DirListBox1.Path = dir)
        Assert.True(WaitFor(Function() Main.ListBox2.Items.Count = 400))
        Ui(Sub() Main.Button2.PerformClick())
        Assert.Equal("サムネイル作成を中止しました", Ui(Function() Main.ToolStripStatusLabel1.Text))
        Assert.False(Ui(Function() Main.Button2.Enabled))
        Assert.False(Ui(Function() Back0.IsBusy OrElse Back1.IsBusy OrElse Back2.IsBusy OrElse Back3.IsBusy OrElse Back4.IsBusy))
    End Sub

    <Fact>
    Public Sub TheSortComboOrdersTheList()
        Start()
        Dim dir As String = MakeFolder("ccc.png", "a.png", "bb.png")
        Ui(Sub() Main.ComboBox2.SelectedIndex = 0)
        OpenFolder(dir, 0)
        Dim sortBy As Func(Of Integer, String()) = Function(i)
                                                       Ui(Sub() Main.ComboBox2.SelectedIndex = i)
                                                       Idle()
                                                       Return Listed()
                                                   End Function
        Assert.Equal({"a.png", "bb.png", "ccc.png"}, sortBy(1))
        Assert.Equal({"ccc.png", "bb.png", "a.png"}, sortBy(2))
        ' MakeFolder wrote ccc at 20x10, a at 21x11 and bb at 22x12. Indexes 5 and 6 give that
        ' order reversed and as written, which no name order produces.
        Assert.Equal({"bb.png", "a.png", "ccc.png"}, sortBy(5))
        Assert.Equal({"ccc.png", "a.png", "bb.png"}, sortBy(6))
    End Sub

    <Fact>
    Public Sub TheCheckBoxesShowAndHideTheFavouritesAndThePicturePane()
        Start()
        Ui(Sub() Main.CheckBox1.Checked = False)
        Assert.True(Ui(Function() Main.SplitContainer2.Panel1Collapsed AndAlso Not Main.TreeView1.Visible))
        Ui(Sub() Main.CheckBox1.Checked = True)
        Assert.False(Ui(Function() Main.SplitContainer2.Panel1Collapsed))
        ' CheckBox2 is rechecked with nothing selected, so the pane opens empty.
        Ui(Sub()
               Main.CheckBox2.Checked = False
               Main.ListBox2.ClearSelected()
           End Sub)
        ' With no picture selected the pane opens empty, without a message.
        Assert.Empty(AnswerAll(Sub() Main.CheckBox2.Checked = True))
        Assert.False(Ui(Function() Main.SplitContainer4.Panel2Collapsed))
        Assert.True(Ui(Function() Main.PictureBox1.Visible))
        ' AnswerAll is used here too, so any box this opens is answered instead of blocking the UI
        ' thread.
        AnswerAll(Sub() Main.CheckBox2.Checked = False)
        Assert.True(Ui(Function() Main.SplitContainer4.Panel2Collapsed))
    End Sub
End Class
