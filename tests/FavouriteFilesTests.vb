''' <summary>
''' Saves the favourites tree to its XML files through the menu items, loads it back, and compares
''' the whole tree before and after with Dump. JapaneseTree builds a list holding a picture, a
''' folder and a nested list, so non-ASCII text, nesting and the list image must all survive.
''' ScrollDown moves the tree's top node away from the root before loads and new lists. The tests
''' cover the default file, a chosen file, a damaged file both at run time and at start, and a file
''' whose target list no longer exists.
''' </summary>
Public Class FavouriteFilesTests
    Private ReadOnly xml As String = Path.Combine(StartDir, "TreeView.xml")

    ''' <summary>Every node as text|name|image|tooltip, nested by indentation.</summary>
    Private Function Dump() As String
        Dim sb As New Text.StringBuilder
        ' walk is declared before it is assigned so that the lambda can call itself. Each level
        ' adds one space of indentation. Tag and SelectedImageIndex are not dumped, so the tests
        ' check them separately.
        Dim walk As Action(Of TreeNode, String) = Nothing
        walk = Sub(nd, ind)
                   sb.AppendLine(ind & nd.Text & "|" & nd.Name & "|" & nd.ImageIndex & "|" & nd.ToolTipText)
                   For Each c As TreeNode In nd.Nodes
                       walk(c, ind & " ")
                   Next
               End Sub
        Ui(Sub() walk(Main.TreeView1.Nodes(0), ""))
        Return sb.ToString()
    End Function

    ''' <summary>A new list holding a picture, a folder and a sub-list with a picture, all with Japanese names.</summary>
    Private Sub JapaneseTree()
        Start()
        AnswerAll(Sub() Main.お気に入りリストを新規作成するToolStripMenuItem.PerformClick(), DialogResult.Yes)
        Ui(Sub()
               Dim list As TreeNode = ndBookMarkList
               Dim add As Func(Of TreeNode, String, Integer, String, TreeNode) = Function(parent, text, image, tip)
                                                                                      Dim nd As TreeNode = parent.Nodes.Add(text)
                                                                                      nd.ImageIndex = image : nd.SelectedImageIndex = image : nd.ToolTipText = tip
                                                                                      Return nd
                                                                                  End Function
               add(list, "画像.png", 1, "/写真/画像.png")
               add(list, "フォルダ", 2, "/写真/フォルダ")
               ' Image 3 marks a list, which is what clsTree looks for when it picks a fallback
               ' target. The name set here is saved and restored as the name attribute.
               Dim sublist As TreeNode = add(list, "サブ", 3, "42")
               sublist.Name = "42"
               add(sublist, "絵.jpg", 1, "/写真/絵.jpg")
           End Sub)
    End Sub

    <Fact>
    Public Sub SavedFavouritesLoadBackTheSameAndOverwriteWritesTheLoadedFile()
        JapaneseTree()
        Ui(Sub() Main.お気に入りリストを保存するToolStripMenuItem.PerformClick())
        Dim saved As String = Dump()
        ' FF FE is the UTF-16 little-endian byte order mark, which Encoding.Unicode puts at the
        ' start of the file.
        Assert.Equal({&HFF, &HFE}, File.ReadAllBytes(xml).Take(2).Select(Function(b) CInt(b)).ToArray())

        Ui(Sub() ndBookMarkList.Nodes.Clear())
        Ui(Sub() Main.お気に入りリストを読み込むToolStripMenuItem.PerformClick())
        Assert.Equal(saved, Dump())
        Assert.Equal("お気に入り(TreeView.xml)", Ui(Function() Main.TreeView1.Nodes(0).Text))
        Assert.Equal(Ui(Function() Main.TreeView1.Nodes(0).Tag), Ui(Function() ndBookMarkList.Name))
        ' This is root, then list, then the list's third child, the sub-list サブ. ReadNode copies
        ' the image index into SelectedImageIndex, which the save never writes.
        Assert.Equal(3, Ui(Function() Main.TreeView1.Nodes(0).Nodes(0).Nodes(2).SelectedImageIndex))

        Ui(Sub() ndBookMarkList.Nodes.Add("追加").ToolTipText = "/追加")
        Ui(Sub() Main.お気に入りリストを上書き保存するToolStripMenuItem.PerformClick())
        Assert.Contains("追加", File.ReadAllText(xml))
    End Sub

    ''' <summary>Scrolls the shown tree down to the last of many pictures in the target list, so that its first shown node is not the root.</summary>
    Private Sub ScrollDown()
        Ui(Sub()
               Main.CheckBox1.Checked = True
               For i As Integer = 0 To 59
                   ndBookMarkList.Nodes.Add("p" & i).ImageIndex = 1
               Next
               ndBookMarkList.Expand()
               Main.TreeView1.TopNode = ndBookMarkList.LastNode
           End Sub)
        Assert.NotSame(Ui(Function() Main.TreeView1.Nodes(0)), Ui(Function() Main.TreeView1.TopNode))
    End Sub

    <Fact>
    Public Sub ADamagedFileIsRefusedAndTheTreeIsKeptAndNewMakesOneListWithTheTreeScrolled()
        JapaneseTree()
        ScrollDown()
        Dim before As String = Dump()
        ' The element stops mid-tag, so XmlDocument.Load throws inside DeserializeTreeView. That
        ' returns False before the TreeView is cleared, so the tree is unchanged and a single
        ' failure message is shown.
        File.WriteAllText(xml, "<TreeView><node text=""お気に入り""")
        Try
            Dim msgs As List(Of String) = AnswerAll(Sub() Main.お気に入りリストを読み込むToolStripMenuItem.PerformClick())
            Assert.Single(msgs)
            Assert.Contains("失敗しました", msgs(0))
            Assert.Equal(before, Dump())
        Finally
            ' The file is deleted in every case, so later steps do not find the broken file.
            File.Delete(xml)
        End Try
        ScrollDown()
        AnswerAll(Sub() Main.お気に入りリストを新規作成するToolStripMenuItem.PerformClick(), DialogResult.Yes)
        ' A new list leaves the root with a single child: the empty list, which becomes the
        ' target.
        Assert.Equal(1, Ui(Function() Main.TreeView1.Nodes(0).Nodes.Count))
        Assert.Same(Ui(Function() Main.TreeView1.Nodes(0).Nodes(0)), Ui(Function() ndBookMarkList))
        Assert.Empty(Ui(Function() ndBookMarkList.Nodes.Cast(Of TreeNode).ToArray()))
        ' Leaves a favourites file, as a start needs one, for the tests that follow.
        Ui(Sub() Main.お気に入りリストを保存するToolStripMenuItem.PerformClick())
    End Sub

    <Fact>
    Public Sub SaveAsWritesTheChosenFileAndLoadFromFileReadsIt()
        JapaneseTree()
        Dim chosen As String = Path.Combine(MakeFolder(), "お気に入り.xml")
        AnswerAll(Sub() Main.お気に入りリストを場所を指定して保存するToolStripMenuItem.PerformClick(), chosen:=chosen)
        Assert.True(File.Exists(chosen))
        Dim saved As String = Dump()
        AnswerAll(Sub() Main.お気に入りリストを新規作成するToolStripMenuItem.PerformClick(), DialogResult.Yes)
        Assert.NotEqual(saved, Dump())
        AnswerAll(Sub() Main.お気に入りリストを場所を指定して読み込むToolStripMenuItem.PerformClick(), chosen:=chosen)
        ' The two dumps differ only in the file name shown in the root's text.
        Assert.Equal(saved.Replace("(TreeView.xml)", "(お気に入り.xml)"), Dump())
    End Sub

    <Fact>
    Public Sub AFileSavedAfterItsTargetListWasDeletedLoadsWithTheFirstListAsTarget()
        JapaneseTree()
        ' Item 5 of the root's menu adds a second list, the one the editing tests see named リスト２.
        Ui(Sub() Main.TreeView1.Nodes(0).ContextMenuStrip.Items(5).PerformClick())
        Dim first As TreeNode = Ui(Function() Main.TreeView1.Nodes(0).Nodes(0))
        Dim second As TreeNode = Ui(Function() Main.TreeView1.Nodes(0).Nodes(1))
        Ui(Sub()
               Main.TreeView1.SelectedNode = second
               ctMenuStrip_f1_3.Items(8).PerformClick()
               Main.TreeView1.SelectedNode = second
               ctMenuStrip_f1_3.Items(7).PerformClick()
               Main.お気に入りリストを保存するToolStripMenuItem.PerformClick()
           End Sub)
        Assert.Empty(AnswerAll(Sub() Main.お気に入りリストを読み込むToolStripMenuItem.PerformClick()))
        Assert.Equal(Ui(Function() first.Name), Ui(Function() ndBookMarkList.Name))
        ' On load, Find finds no node with the name in the Tag. DeserializeTreeView therefore sets
        ' the Tag to the name of the first child with image 3, here first, and shows no message.
        Assert.Equal(Ui(Function() first.Name), Ui(Function() Main.TreeView1.Nodes(0).Tag))
    End Sub

    <Fact>
    Public Sub ADamagedFileAtStartIsReplacedByANewListThatSavesAndLoads()
        Start()
        Quit()
        File.WriteAllText(xml, "damaged")
        ' This start cannot load the file and offers a new list; the root text still names the
        ' default file.
        Start()
        Assert.Contains(Messages, Function(m) m.Contains("新しくお気に入りリストを作成しますか"))
        Assert.Equal("お気に入り(TreeView.xml)", Ui(Function() Main.TreeView1.Nodes(0).Text))
        Ui(Sub() Main.お気に入りリストを保存するToolStripMenuItem.PerformClick())
        Quit()
        Start()
        ' The next start reads back what the new list saved, without a failure message.
        Assert.DoesNotContain(Messages, Function(m) m.Contains("失敗しました"))
    End Sub
End Class
