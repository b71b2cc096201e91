''' <summary>
''' Checks three rules kept outside the windows. The first is the shape a favourites tree must have
''' to pass FuncCheckTreeViewNodeCorrect; the second is the three-level limit on lists pasted into
''' lists. The third is the order FileListClass sorts into under each flagSortPettern value. Trees
''' are built with Node and Root, and sorting goes through ArrayList.Sort, which relies on
''' FileListClass's own comparison.
''' </summary>
Public Class RulesTests
    ''' <summary>
    ''' Creates a node with the given image index and a tooltip of "/" plus its text, adds it under
    ''' parent unless parent is Nothing, and returns it, so nested calls build one level deeper
    ''' each.
    ''' </summary>
    Private Shared Function Node(ByVal parent As TreeNode, ByVal image As Integer, Optional ByVal text As String = "n") As TreeNode
        Dim nd As New TreeNode(text)
        nd.ImageIndex = image
        nd.ToolTipText = "/" & text
        If parent IsNot Nothing Then parent.Nodes.Add(nd)
        Return nd
    End Function

    ''' <summary>
    ''' Builds the root the check expects: named rootBookMark, with the text お気に入り and image 0.
    ''' </summary>
    Private Shared Function Root() As TreeNode
        Dim r As TreeNode = Node(Nothing, 0, "お気に入り")
        r.Name = "rootBookMark"
        Return r
    End Function

    <Fact>
    Public Sub TheTreeCheckAcceptsOnlyTreesOfTheFavouritesShape()
        Start()
        Dim check As Func(Of TreeNode, Boolean) = Function(r) Ui(Function() Main.FuncCheckTreeViewNodeCorrect(r))
        Dim good As TreeNode = Root()
        ' An accepted tree: three levels of image-3 nodes with an image-1 node at the bottom.
        Node(Node(Node(Node(good, 3), 3), 3), 1)
        Assert.True(check(good))

        ' Each tree below breaks one rule: an empty root, a renamed root, a child under an image-1
        ' node, an image-3 node under an image-2 one, a fourth image-3 level, and an image index
        ' of 4.
        Assert.False(check(Root()))
        Dim renamed As TreeNode = Root() : Node(renamed, 3) : renamed.Text = "x"
        Assert.False(check(renamed))
        Dim pictureWithChild As TreeNode = Root() : Node(Node(pictureWithChild, 1), 1)
        Assert.False(check(pictureWithChild))
        Dim listInFolder As TreeNode = Root() : Node(Node(listInFolder, 2), 3)
        Assert.False(check(listInFolder))
        Dim fourthLevelList As TreeNode = Root() : Node(Node(Node(Node(fourthLevelList, 3), 3), 3), 3)
        Assert.False(check(fourthLevelList))
        Dim badImage As TreeNode = Root() : Node(badImage, 4)
        Assert.False(check(badImage))
    End Sub

    <Fact>
    Public Sub PastedListsNestAtMostThreeLevels()
        Start()
        ' Answering Yes creates a new list, which ndBookMarkList then refers to.
        AnswerAll(Sub() Main.お気に入りリストを新規作成するToolStripMenuItem.PerformClick(), DialogResult.Yes)
        Dim level1 As TreeNode = Ui(Function() ndBookMarkList)
        ' Copies level1 with menu item 3 and pastes it into target with item 5, returning any
        ' message texts.
        Dim copyInto As Func(Of TreeNode, List(Of String)) = Function(target) AnswerAll(Sub()
                                                                                           Main.TreeView1.SelectedNode = level1
                                                                                           ctMenuStrip_f1_3.Items(3).PerformClick()
                                                                                           Main.TreeView1.SelectedNode = target
                                                                                           ctMenuStrip_f1_3.Items(5).PerformClick()
                                                                                       End Sub)
        ' level2 is a list inside level1, so pasting level1 there gives three levels with no
        ' message; the copy found by its text is level3, and pasting into it would make a fourth,
        ' so it is refused and its child count stays.
        Dim level2 As TreeNode = Ui(Function() Node(level1, 3, "l2"))
        Assert.Empty(copyInto(level2))
        Dim level3 As TreeNode = Ui(Function() level2.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = level1.Text))
        Dim before As Integer = Ui(Function() level3.Nodes.Count)
        Assert.Equal({"「リスト」は3階層までしか作れません"}, copyInto(level3))
        Assert.Equal(before, Ui(Function() level3.Nodes.Count))
    End Sub

    <Fact>
    Public Sub FilesCompareByCharacterCodeAndByTime()
        ' Each file uses the same text for both its times, so only the name and the time differ
        ' between the three.
        Dim f As Func(Of String, String, FileListClass) = Function(name, time) New FileListClass("/d/" & name, name, name, 1, "png", time, time, 0)
        Dim order As Func(Of Integer, String()) = Function(pattern)
                                                      flagSortPettern = pattern
                                                      Dim list As New ArrayList From {f("b.png", "20230102000000"), f("ab.png", "20230103000000"), f("a.png", "20230101000000")}
                                                      list.Sort()
                                                      Return list.Cast(Of FileListClass).Select(Function(x) x.fileName).ToArray()
                                                  End Function
        Dim byCode As String() = {"a.png", "ab.png", "b.png"}
        ' Patterns 3 and 4 order by character code, so a.png precedes ab.png ('.' is below 'b')
        ' and both precede b.png; 7 and 9 put the newest first (0103, 0102, 0101) and 8 and 10 the
        ' oldest first.
        Assert.Equal(byCode, order(3))
        Assert.Equal(byCode, order(4))
        Assert.Equal({"ab.png", "b.png", "a.png"}, order(7))
        Assert.Equal({"a.png", "b.png", "ab.png"}, order(8))
        Assert.Equal({"ab.png", "b.png", "a.png"}, order(9))
        Assert.Equal({"a.png", "b.png", "ab.png"}, order(10))
        ' flagSortPettern is shared state, so it is set back to 0 for the other tests.
        flagSortPettern = 0
    End Sub
End Class
