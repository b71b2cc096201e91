''' <summary>
''' Exercises the favourites tree as a user would: adding pictures and folders to the target list,
''' opening nodes, editing them through each node's context menu, renaming lists and dragging with
''' the real pointer. NewListAndPictures begins each test with a fresh target list and a listed
''' folder holding p0 to p2 plus a sub folder, and returns the listed paths. Target, Paths and Menu
''' read the target list, read the children's paths from their tooltips, and click a node's menu
''' item by its text.
''' </summary>
Public Class FavouritesTests
    ''' <summary>Starts the viewer with a new favourites list (新規作成) and a listed folder of three pictures.</summary>
    Private Function NewListAndPictures() As String()
        Start()
        Ui(Sub() Main.CheckBox2.Checked = False)
        AnswerAll(Sub() Main.お気に入りリストを新規作成するToolStripMenuItem.PerformClick(), DialogResult.Yes)
        Dim dir As String = MakeFolder("p0.png", "p1.png", "p2.png")
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        Ui(Sub() Main.ComboBox2.SelectedIndex = 3)
        OpenFolder(dir)
        ' The listed entries are full paths, so callers take the folder from the first one.
        Return Ui(Function() Main.ListBox2.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
    End Function

    Private Function Target() As TreeNode
        Return Ui(Function() ndBookMarkList)
    End Function

    Private Function Paths(ByVal nd As TreeNode) As String()
        Return Ui(Function() nd.Nodes.Cast(Of TreeNode).Select(Function(n) n.ToolTipText).ToArray())
    End Function

    Private Sub Menu(ByVal nd As TreeNode, ByVal item As String)
        Ui(Sub()
               Main.TreeView1.SelectedNode = nd
               ' The node becomes the selected node before its own menu item is clicked, as after
               ' a right-click. First throws if no item has that text.
               nd.ContextMenuStrip.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = item).PerformClick()
           End Sub)
    End Sub

    <Fact>
    Public Sub PicturesFoldersAndListItemsAreAddedToTheTargetList()
        Dim files As String() = NewListAndPictures()
        Fire(Main.ListView3, "OnMouseDoubleClick", Mouse(MouseButtons.Left))
        Ui(Sub() Main.ListView3.Items(1).Selected = True)
        Fire(Main.ListView3, "OnMouseDoubleClick", Mouse(MouseButtons.Left))
        ' B is taken only 400 ms after the window's previous key.
        Fire(f2, "OnKeyDown", New KeyEventArgs(Keys.A))
        Threading.Thread.Sleep(500)
        Fire(f2, "OnKeyDown", New KeyEventArgs(Keys.B))
        Ui(Sub() Main.ListView3.Items(2).Selected = True)
        Ui(Sub() ctMenuStrip_f1_tw3.Items(0).PerformClick())
        ' With Path at the listed folder, the stub DirListBox selects Path's own row and lists the
        ' subfolders right after it. The next row is therefore DirListIndex 0, the only subfolder,
        ' sub.
        Ui(Sub() Main.DirListBox1.SelectedIndex += 1)
        Ui(Sub() ctMenuStrip_f1_DirListBox.Items(0).PerformClick())

        Dim dir As String = Path.GetDirectoryName(files(0))
        ' Only p1, p2 and sub end up in the list, in the order the adding steps ran. The node
        ' texts are bare names, the tooltips keep full paths, and images 1 and 2 mark pictures and
        ' a folder.
        Assert.Equal({files(1), files(2), Path.Combine(dir, "sub")}, Paths(Target()))
        Assert.Equal({"p1.png", "p2.png", "sub"}, Ui(Function() Target().Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()))
        Assert.Equal({1, 1, 2}, Ui(Function() Target().Nodes.Cast(Of TreeNode).Select(Function(n) n.ImageIndex).ToArray()))
    End Sub

    <Fact>
    Public Sub OpeningAPictureAFolderAndAListFromTheTree()
        Dim files As String() = NewListAndPictures()
        Dim dir As String = Path.GetDirectoryName(files(0))
        Dim subDir As String = Path.Combine(dir, "sub")
        File.Copy(files(0), Path.Combine(subDir, "s.png"))
        Dim list As TreeNode = Target()
        Dim pic As TreeNode = Nothing, folder As TreeNode = Nothing, inner As TreeNode = Nothing
        Ui(Sub()
               pic = list.Nodes.Add(files(2)) : pic.ToolTipText = files(2) : pic.ImageIndex = 1
               pic.ContextMenuStrip = ctMenuStrip_f1_1
               folder = list.Nodes.Add("sub") : folder.ToolTipText = subDir : folder.ImageIndex = 2
               inner = list.Nodes.Add("inner") : inner.ImageIndex = 3
               Dim p As TreeNode = inner.Nodes.Add("p0") : p.ToolTipText = files(0) : p.ImageIndex = 1
           End Sub)
        ' Raises a two-click double-click on the node without moving the pointer.
        Dim open As Action(Of TreeNode) = Sub(nd) Fire(Main.TreeView1, "OnNodeMouseDoubleClick", New TreeNodeMouseClickEventArgs(nd, MouseButtons.Left, 2, 0, 0))

        open(folder)
        Assert.True(WaitFor(Function() Main.ListBox2.Items.Count = 1 AndAlso Main.ListBox2.Items(0).ToString().StartsWith(subDir)))
        Idle()
        open(list)
        ' Opening a list gathers the picture node, the picture in the folder node's folder and the
        ' picture in the nested list, three in all. The order is not checked, so both sides are
        ' sorted.
        Assert.True(WaitFor(Function() Main.ListBox2.Items.Count = 3))
        Assert.Equal({files(2), Path.Combine(subDir, "s.png"), files(0)}.OrderBy(Function(f) f), Ui(Function() Main.ListBox2.Items.Cast(Of Object).Select(Function(i) i.ToString()).OrderBy(Function(f) f).ToArray()))
        Idle()

        ' 開く on a picture after the picture window was closed opens a new one.
        open(pic)
        Assert.Equal(files(2), Ui(Function() f2.Text))
        Ui(Sub() f2.Close())
        Assert.Null(Ui(Function() f2))
        Menu(pic, "開く")
        Assert.Equal(files(2), Ui(Function() f2.Text))
        Assert.True(Ui(Function() f2.Visible))
    End Sub

    <Fact>
    Public Sub EditingMovesCopiesCutsPastesAndDeletesNodes()
        NewListAndPictures()
        Dim list As TreeNode = Target()
        ' Three picture nodes, n0 to n2, with the picture menu. They are kept in n so the same
        ' objects can be followed through the moves.
        Dim n As TreeNode() = Ui(Function() Enumerable.Range(0, 3).Select(Function(i)
                                                                                Dim nd As TreeNode = list.Nodes.Add("n" & i)
                                                                                nd.ImageIndex = 1 : nd.ToolTipText = "/n" & i : nd.ContextMenuStrip = ctMenuStrip_f1_1
                                                                                Return nd
                                                                            End Function).ToArray())
        Dim texts As Func(Of TreeNode, String) = Function(nd) Ui(Function() String.Join(",", nd.Nodes.Cast(Of TreeNode).Select(Function(x) x.Text)))
        Menu(n(2), "上に移動する")
        Assert.Equal("n0,n2,n1", texts(list))
        Menu(n(0), "一番下に移動する")
        Assert.Equal("n2,n1,n0", texts(list))
        Menu(n(0), "一番上に移動する")
        Menu(n(0), "下に移動する")
        ' Starting from n0,n1,n2: moving n2 up gives n0,n2,n1; moving n0 to the bottom gives
        ' n2,n1,n0; moving n0 to the top and then down gives n2,n0,n1.
        Assert.Equal("n2,n0,n1", texts(list))

        Menu(n(2), "コピー")
        Menu(n(1), "貼り付け")
        Assert.Equal("n2,n0,n1,n2", texts(list))
        Menu(n(2), "切り取り")
        Menu(n(1), "貼り付け")
        Assert.Equal("n0,n1,n2,n2", texts(list))
        ' A copy pasted on n1 lands right after it. Cut and paste then moves the original n2
        ' object itself to just after n1, ahead of its copy.
        Assert.Same(n(2), Ui(Function() list.Nodes(2)))
        Ui(Sub() Main.TreeView1.Nodes(0).ContextMenuStrip.Items(5).PerformClick())
        Dim list2 As TreeNode = Ui(Function() Main.TreeView1.Nodes(0).Nodes(1))
        Assert.Equal("リスト２", Ui(Function() list2.Text))
        Menu(n(0), "切り取り")
        ' Pasting onto a list puts the node inside the list rather than after it.
        Menu(list2, "貼り付け")
        Assert.Equal("n1,n2,n2", texts(list))
        Assert.Equal("n0", texts(list2))
        Menu(n(1), "削除")
        Assert.Equal("n2,n2", texts(list))
        Menu(list2, "お気に入りボタンの保存先に指定する")
        Assert.Same(list2, Target())
        ' Making a list the target also stores its name in the root's Tag, which clsTree saves as
        ' the tag attribute.
        Assert.Equal(Ui(Function() list2.Name), Ui(Function() Main.TreeView1.Nodes(0).Tag))

        ' The only child of a list, picture or folder, moves to the bottom and stays.
        Menu(n(0), "一番下に移動する")
        Assert.Equal("n0", texts(list2))
        ' A list cut and pasted into its own sub-list stays where it was.
        Dim inner As TreeNode = Ui(Function() list2.Nodes.Add("l3"))
        Ui(Sub()
               inner.ImageIndex = 3 : inner.ContextMenuStrip = ctMenuStrip_f1_3
           End Sub)
        Menu(list2, "切り取り")
        ' The refused paste shows no message, and both nodes keep their parents.
        Assert.Empty(AnswerAll(Sub() Menu(inner, "貼り付け")))
        Assert.Same(list2, Ui(Function() inner.Parent))
        Assert.Same(Ui(Function() Main.TreeView1.Nodes(0)), Ui(Function() list2.Parent))
        Dim folder As TreeNode = Ui(Function() inner.Nodes.Add("f"))
        Ui(Sub()
               folder.ImageIndex = 2 : folder.ContextMenuStrip = ctMenuStrip_f1_2
           End Sub)
        Menu(folder, "一番下に移動する")
        Assert.Equal("f", texts(inner))
        ' With the list holding the target deleted, adding a favourite asks for a new target.
        Menu(inner, "お気に入りボタンの保存先に指定する")
        Menu(list2, "削除")
        Ui(Sub() Main.ListView3.Items(0).Selected = True)
        Dim msgs As List(Of String) = AnswerAll(Sub() ctMenuStrip_f1_tw3.Items(0).PerformClick(), DialogResult.Yes)
        Assert.Contains(msgs, Function(m) m.Contains("保存先リストが指定されていません"))
        ' Deleting list2 also removes inner, which was the target. The add then shows the
        ' no-target message and, with the answers given as Yes, the first list is the target
        ' again.
        Assert.Same(list, Target())
    End Sub

    <Fact>
    Public Sub ListNamesFollowTheRenameRules()
        NewListAndPictures()
        Dim list As TreeNode = Target()
        Dim msgs As New List(Of String)
        Dim rename As Func(Of String, Boolean) = Function(label)
                                                     Menu(list, "名前を変更する")
                                                     Dim e As New NodeLabelEditEventArgs(list, label)
                                                     ' OnAfterLabelEdit is protected, so it is called
                                                     ' through reflection with the new label. The
                                                     ' handler's verdict is read back from CancelEdit.
                                                     msgs = AnswerAll(Sub() Main.TreeView1.GetType().GetMethod("OnAfterLabelEdit", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main.TreeView1, {e}))
                                                     Return e.CancelEdit
                                                 End Function
        ' Cleared so the test can see whether each rename marks the favourites as changed.
        Ui(Sub() flagBookMarkChange = False)
        Assert.True(rename(New String("あ"c, 31)))
        Assert.Equal({"リスト名は31文字以上にはできません"}, msgs)
        Assert.True(rename("a/b"))
        Assert.Single(msgs)
        ' A refused name, whether 31 characters or one like a/b, shows one message and leaves the
        ' change flag unset.
        Assert.False(Ui(Function() flagBookMarkChange))
        ' Thirty characters is accepted: nothing is shown, and the favourites are marked as
        ' changed.
        Assert.False(rename(New String("あ"c, 30)))
        Assert.Empty(msgs)
        Assert.True(Ui(Function() flagBookMarkChange))
    End Sub

    <Fact>
    Public Sub ANodeDraggedOntoAPictureMovesAfterIt()
        NewListAndPictures()
        Dim list As TreeNode = Target()
        Dim n As TreeNode() = Ui(Function() {list.Nodes.Add("n0"), list.Nodes.Add("n1")})
        Ui(Sub()
               For Each nd As TreeNode In n
                   nd.ImageIndex = 1
               Next
               ' Expanded so that both nodes are shown and have bounds to aim at.
               list.Expand()
           End Sub)
        Dim at As Func(Of TreeNode, String) = Function(nd) Ui(Function()
                                                                  ' A point five pixels inside the node, in screen
                                                                  ' coordinates, written as "x y" for the input
                                                                  ' commands.
                                                                  Dim p As Point = Main.TreeView1.PointToScreen(New Point(nd.Bounds.X + 5, nd.Bounds.Y + 5))
                                                                  Return p.X & " " & p.Y
                                                              End Function)
        ' A plain drag by the pointer, as a user makes it: press on n0, move onto n1, release. The
        ' tree is shown, and the picture window, open since the start, would cover it.
        Ui(Sub()
               If f2 IsNot Nothing Then f2.Close()
               Main.CheckBox1.Checked = True
           End Sub)
        Dim from As String = at(n(0)), onto As String = at(n(1))
        ' The short move after the press starts the drag before the pointer reaches n1. The final
        ' one-pixel nudge gives the tree a move over n1 before the release, and the sleeps let
        ' each step be handled.
        XInput("mousemove " & from & " mousedown 1 sleep 0.3 mousemove_relative 0 8 sleep 0.3 mousemove " & onto & " sleep 0.3 mousemove_relative 1 1 sleep 0.5 mouseup 1")
        ' Allows up to ten seconds, since the drag runs on real input. n0 dropped onto the picture
        ' n1 ends up after it.
        Assert.True(WaitFor(Function() list.Nodes.Count = 2 AndAlso list.Nodes(1).Text = "n0", 10000))
        Assert.Equal("n1,n0", Ui(Function() String.Join(",", list.Nodes.Cast(Of TreeNode).Select(Function(x) x.Text))))
        Assert.True(Ui(Function() flagBookMarkChange))
    End Sub
End Class
