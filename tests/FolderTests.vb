''' <summary>
''' Drives the main window's folder controls on scratch folders of pictures. Each test starts the
''' viewer, builds a folder and opens it through the folder list, the current-folder button or the
''' folder dialog. It then checks the file list, the status text and the folder list's path. UI
''' reads and writes go through Ui, and steps that raise message boxes or dialogs run inside
''' AnswerAll, whose returned list holds the texts shown.
''' </summary>
Public Class FolderTests
    <Fact>
    Public Sub DriveAndFolderListsListTheFolderAndRefuseAMissingOne()
        Start()
        Dim dir As String = MakeFolder("b.png", "a.png")
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        OpenFolder(dir)
        ' The subfolder is not listed, and the names are sorted here so the check holds whatever
        ' order the view uses; the status text then reports the same count of 2.
        Assert.Equal({"a.png", "b.png"}, Ui(Function() Main.ListView3.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t).ToArray()))
        Assert.Equal("現在のフォルダの対応画像ファイル数は2です", Ui(Function() Main.ToolStripStatusLabel1.Text))
        ' DirList uses the folder-list indexing in which -1 is the open folder, -2 its parent and
        ' 0 the first subfolder, so the one folder "sub" sits at 0.
        Assert.Equal(dir, Ui(Function() Main.DirListBox1.DirList(-1)))
        Assert.Equal(Path.GetDirectoryName(dir), Ui(Function() Main.DirListBox1.DirList(-2)))
        Assert.Equal(Path.Combine(dir, "sub"), Ui(Function() Main.DirListBox1.DirList(0)))
        ' A right click below the last row, with a row selected, changes nothing.
        Dim below As Integer = Ui(Function() Main.DirListBox1.ClientSize.Height - 3)
        ' IndexFromPoint returning -1 proves the point lies past the rows before the right click
        ' is sent.
        Assert.Equal(-1, Ui(Function() Main.DirListBox1.IndexFromPoint(5, below)))
        Fire(Main.DirListBox1, "OnMouseDown", Mouse(MouseButtons.Right, 5, below))
        Assert.Equal(dir, Ui(Function() Main.DirListBox1.Path))

        ' Setting Path to a folder that does not exist must throw IOException, which the lambda
        ' turns into True; the next assert shows the old path is kept.
        Assert.True(Ui(Function()
                           Try
                               Main.DirListBox1.Path = Path.Combine(dir, "none")
                               Return False
                           Catch ex As IOException
                               Return True
                           End Try
                       End Function))
        Assert.Equal(dir, Ui(Function() Main.DirListBox1.Path))
    End Sub

    <Fact>
    Public Sub DoubleClickOnASubfolderOpensIt()
        Start()
        Dim dir As String = MakeFolder("a.png")
        Dim subDir As String = Path.Combine(dir, "sub")
        Directory.CreateDirectory(subDir)
        File.Copy(Path.Combine(dir, "a.png"), Path.Combine(subDir, "s1.png"))
        File.Copy(Path.Combine(dir, "a.png"), Path.Combine(subDir, "s2.png"))
        OpenFolder(dir)
        ' The selection starts on the open folder's own row, so one step on selects "sub", the
        ' only subfolder.
        Ui(Sub() Main.DirListBox1.SelectedIndex += 1)
        Fire(Main.DirListBox1, "OnDoubleClick", EventArgs.Empty)
        ' The listing refills after the double click, hence the wait until both copies placed in
        ' sub are listed.
        Assert.True(WaitFor(Function() Main.ListView3.Items.Count = 2))
        Assert.Equal(subDir, Ui(Function() Main.DirListBox1.Path))
    End Sub

    <Fact>
    Public Sub AnUnreadyDriveIsUndone()
        Start()
        Dim dir As String = MakeFolder("a.png")
        OpenFolder(dir)
        Dim root As String = Ui(Function() Main.DriveListBox1.Drive)
        ' An index of -1 gives the drive list no drive to switch to; exactly one message is shown,
        ' and both the drive and the folder go back to what they were.
        Dim msgs As List(Of String) = AnswerAll(Sub() Main.DriveListBox1.SelectedIndex = -1)
        Assert.Single(msgs)
        Assert.Equal(root, Ui(Function() Main.DriveListBox1.Drive))
        Assert.Equal(dir, Ui(Function() Main.DirListBox1.Path))


    End Sub

    <Fact>
    Public Sub CurrentFolderButtonOpensTheSavedCurrentFolder()
        Start()
        Dim dir As String = MakeFolder("a.png", "b.png", "c.png")
        ' The saved path is what Button1 opens; ListBox2 holds full paths, so each of the three
        ' entries starts with dir.
        Ui(Sub() appSettings.strCurrentDirectoryPathButton1Click = dir)
        Ui(Sub() Main.Button1.PerformClick())
        Assert.True(WaitFor(Function() Main.ListBox2.Items.Count = 3 AndAlso Main.ListBox2.Items(0).ToString().StartsWith(dir)))
        Assert.Equal(dir, Ui(Function() Main.DirListBox1.Path))
    End Sub

    <Fact>
    Public Sub TheFolderDialogOpensTheChosenFolder()
        Start()
        Dim dir As String = MakeFolder("a.png", "b.png")
        Ui(Sub() Main.ComboBox1.SelectedIndex = 0)
        Idle()
        ' The folder dialog raised by the menu item is answered with dir through chosen, and the
        ' wait below covers the lists filling afterwards.
        AnswerAll(Sub() Main.フォルダを開くOToolStripMenuItem.PerformClick(), chosen:=dir)
        Assert.True(WaitFor(Function() Main.ListView3.Items.Count = 2 AndAlso Main.ListBox2.Items(0).ToString().StartsWith(dir)))
        Assert.Equal(dir, Ui(Function() Main.DirListBox1.Path))
    End Sub
End Class
