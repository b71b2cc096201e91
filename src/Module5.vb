''' <summary>
''' Manages a favourites tree in Form1.TreeView1. The tree has a root node (image 0) that holds list
''' nodes (image 3), and lists hold file nodes (image 1), folder nodes (image 2) or further lists.
''' Each node kind has its own context menu. Every menu handler acts on TreeView1.SelectedNode. Copy
''' and cut only store a node in the shared treeNodeCopyAndCutAndPast, and the paste handlers later
''' read it back. Most edits set flagBookMarkChange. New favourites go into the list held in
''' ndBookMarkList, which FuncCheckExistNode checks first. The tree is saved to and loaded from
''' TreeView.xml beside the executable. The two collect functions flatten a list into file records
''' for fileListArrayList and stop when BackCollectFilePath has a cancellation pending.
''' </summary>
Module Module5
    ''' <summary>
    ''' The menus for the root node (image 0), file nodes (image 1), folder nodes (image 2) and list
    ''' nodes (image 3). They start empty, and FuncInitializationContextMenuStripForm1 fills them.
    ''' Their handlers find their node through Form1.TreeView1.SelectedNode and ignore sender.
    ''' </summary>
    Public ctMenuStrip_f1_0 As New ContextMenuStrip
    Public ctMenuStrip_f1_1 As New ContextMenuStrip
    Public ctMenuStrip_f1_2 As New ContextMenuStrip
    Public ctMenuStrip_f1_3 As New ContextMenuStrip
    ''' <summary>
    ''' The menu for the directory list box and the menus for three list views. Each list-view menu
    ''' has a single add item, and all three handlers run the same FuncCheckExistNode and
    ''' FuncAddNodeToTreeViewFromListView sequence.
    ''' </summary>
    Public ctMenuStrip_f1_DirListBox As New ContextMenuStrip
    Public ctMenuStrip_f1_tw1 As New ContextMenuStrip
    Public ctMenuStrip_f1_tw2 As New ContextMenuStrip
    Public ctMenuStrip_f1_tw3 As New ContextMenuStrip
    ''' <summary>
    ''' The list node that receives new favourites. It starts as a detached New TreeNode, so its
    ''' TreeView is Nothing until FuncInitializationTreeView, the target menu item or
    ''' FuncCheckExistNode points it at a list inside the tree.
    ''' </summary>
    Public ndBookMarkList As New TreeNode
    ''' <summary>
    ''' The paste source. It holds the node itself, not a clone. Its Tag is overwritten with "copy"
    ''' or "cut", which replaces whatever Tag the node carried before. A pasted cut sets this back
    ''' to Nothing. A pasted copy leaves it set, so the same copy can be pasted again.
    ''' </summary>
    Public treeNodeCopyAndCutAndPast As TreeNode = Nothing
    ''' <summary>
    ''' ImageIndex values throughout this module index into this list: 0 is the root, 1 a file, 2 a
    ''' folder and 3 a list.
    ''' </summary>
    Public imgListForTreeView As New ImageList
    ''' <summary>
    ''' Full file paths gathered by FuncCollectBookMarkListElement and
    ''' FuncBookMarkListFolderElementCollect, then read by FuncCreateArrayListFromBookMarkList. No
    ''' function here clears it, so entries pile up across calls unless a caller clears it.
    ''' </summary>
    Public arrListBookMarkListFullFileNameCollection As New ArrayList
    Public flagBookMarkListOpen As Boolean = False

    ''' <summary>
    ''' Builds the default tree: one root and one list under it, named リスト１. That list becomes the
    ''' favourites target. The root's Tag holds the target list's Name, the same convention that the
    ''' target menu item and FuncCheckExistNode follow. Always returns True.
    ''' </summary>
    Public Function FuncinItializationTreeView() As Boolean
        imgListForTreeView.Images.Add(imgSeg0)
        imgListForTreeView.Images.Add(imgSeg1)
        imgListForTreeView.Images.Add(imgSeg2)
        imgListForTreeView.Images.Add(imgSeg3)
        imgListForTreeView.Images.Add(imgSeg4)
        Form1.TreeView1.ImageList = imgListForTreeView

        Dim ndRoot As New TreeNode
        ndRoot.Text = "お気に入り"
        ' The paste depth count in 貼り付けctMenuStripf1_3_Click stops climbing when it reaches a node
        ' with this Name.
        ndRoot.Name = "rootBookMark"
        ndRoot.ImageIndex = 0
        ndRoot.SelectedImageIndex = 0
        ndRoot.ContextMenuStrip = ctMenuStrip_f1_0
        Dim ndList1 As New TreeNode
        ' A list is identified by its Name, the text of Rnd() times 10,000,000. Because Rnd()
        ' returns a Single in [0, 1), the number is always below 10,000,000.
        ndList1.Name = (Rnd() * 10000000).ToString
        ndList1.Text = "リスト１"
        ndList1.ImageIndex = 3
        ndList1.SelectedImageIndex = 3
        ndList1.ContextMenuStrip = ctMenuStrip_f1_3
        ' Randomize reseeds the generator from the system timer. Here it runs after the Rnd call
        ' above, so it only affects names made later.
        Randomize()
        ' The root's Tag records which list is the favourites target, by that list's Name.
        ' Tooltips on the root and on each list show these Names.
        ndRoot.Tag = ndList1.Name.ToString
        ndRoot.ToolTipText = ndRoot.Tag.ToString
        ndList1.ToolTipText = ndList1.Name
        Form1.TreeView1.Nodes.Add(ndRoot)
        ' Nodes(0) is the root just added. Every handler in this module assumes the root sits at
        ' Nodes(0).
        Form1.TreeView1.Nodes(0).Nodes.Add(ndList1)
        ' The new list becomes the favourites target, so additions work at once without a dialog
        ' from FuncCheckExistNode.
        ndBookMarkList = ndRoot.Nodes(0)
        ndRoot.Expand()
        Return True
    End Function

    ''' <summary>
    ''' Fills each menu and wires each item's Click handler by its position in Items. The AddHandler
    ''' indexes must match the order of the Items.Add calls, so inserting an item shifts every later
    ''' index and needs matching changes. Always returns True.
    ''' </summary>
    Public Function FuncInitializationContextMenuStripForm1() As Boolean
        ctMenuStrip_f1_0.Items.Add("展開する")
        ctMenuStrip_f1_0.Items.Add("一番上のリストだけ展開する")
        ctMenuStrip_f1_0.Items.Add("全て展開する")
        ctMenuStrip_f1_0.Items.Add("折りたたむ")
        ctMenuStrip_f1_0.Items.Add("貼り付け")
        ctMenuStrip_f1_0.Items.Add("リストを作成する")
        ' Each item index below belongs to the Items.Add call at the same position above.
        AddHandler ctMenuStrip_f1_0.Items(0).Click, AddressOf 展開するctMenuStripf1_0_Click
        AddHandler ctMenuStrip_f1_0.Items(1).Click, AddressOf 一番上のリストだけ展開するctMenuStripf1_0_Click
        AddHandler ctMenuStrip_f1_0.Items(2).Click, AddressOf 全て展開するctMenuStripf1_0_Click
        AddHandler ctMenuStrip_f1_0.Items(3).Click, AddressOf 折りたたむctMenuStripf1_0_Click
        AddHandler ctMenuStrip_f1_0.Items(4).Click, AddressOf 貼り付けctMenuStripf1_0_Click
        AddHandler ctMenuStrip_f1_0.Items(5).Click, AddressOf リストを作成するctMenuStripf1_0_Click

        ctMenuStrip_f1_1.Items.Add("開く")
        ctMenuStrip_f1_1.Items.Add("上に移動する")
        ctMenuStrip_f1_1.Items.Add("下に移動する")
        ctMenuStrip_f1_1.Items.Add("一番上に移動する")
        ctMenuStrip_f1_1.Items.Add("一番下に移動する")
        ctMenuStrip_f1_1.Items.Add("コピー")
        ctMenuStrip_f1_1.Items.Add("切り取り")
        ctMenuStrip_f1_1.Items.Add("貼り付け")
        ctMenuStrip_f1_1.Items.Add("削除")
        AddHandler ctMenuStrip_f1_1.Items(0).Click, AddressOf 開くctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(1).Click, AddressOf 上に移動するctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(2).Click, AddressOf 下に移動するctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(3).Click, AddressOf 一番上に移動するctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(4).Click, AddressOf 一番下に移動するctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(5).Click, AddressOf コピーctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(6).Click, AddressOf 切り取りctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(7).Click, AddressOf 貼り付けctMenuStripf1_1_Click
        AddHandler ctMenuStrip_f1_1.Items(8).Click, AddressOf 削除ctMenuStripf1_1_Click

        ctMenuStrip_f1_2.Items.Add("開く")
        ctMenuStrip_f1_2.Items.Add("上に移動する")
        ctMenuStrip_f1_2.Items.Add("下に移動する")
        ctMenuStrip_f1_2.Items.Add("一番上に移動する")
        ctMenuStrip_f1_2.Items.Add("一番下に移動する")
        ctMenuStrip_f1_2.Items.Add("コピー")
        ctMenuStrip_f1_2.Items.Add("切り取り")
        ctMenuStrip_f1_2.Items.Add("貼り付け")
        ctMenuStrip_f1_2.Items.Add("削除")
        AddHandler ctMenuStrip_f1_2.Items(0).Click, AddressOf 開くctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(1).Click, AddressOf 上に移動するctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(2).Click, AddressOf 下に移動するctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(3).Click, AddressOf 一番上に移動するctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(4).Click, AddressOf 一番下に移動するctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(5).Click, AddressOf コピーctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(6).Click, AddressOf 切り取りctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(7).Click, AddressOf 貼り付けctMenuStripf1_2_Click
        AddHandler ctMenuStrip_f1_2.Items(8).Click, AddressOf 削除ctMenuStripf1_2_Click

        ctMenuStrip_f1_3.Items.Add("開く")
        ctMenuStrip_f1_3.Items.Add("展開する")
        ctMenuStrip_f1_3.Items.Add("全て展開する")
        ctMenuStrip_f1_3.Items.Add("コピー")
        ctMenuStrip_f1_3.Items.Add("切り取り")
        ctMenuStrip_f1_3.Items.Add("貼り付け")
        ctMenuStrip_f1_3.Items.Add("名前を変更する")
        ctMenuStrip_f1_3.Items.Add("削除")
        ctMenuStrip_f1_3.Items.Add("お気に入りボタンの保存先に指定する")
        AddHandler ctMenuStrip_f1_3.Items(0).Click, AddressOf 開くctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(1).Click, AddressOf 展開するctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(2).Click, AddressOf 全て展開するctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(3).Click, AddressOf コピーctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(4).Click, AddressOf 切り取りctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(5).Click, AddressOf 貼り付けctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(6).Click, AddressOf 名前を変更するctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(7).Click, AddressOf 削除ctMenuStripf1_3_Click
        AddHandler ctMenuStrip_f1_3.Items(8).Click, AddressOf お気に入りボタンの保存先に指定するctMenuStripf1_3_Click

        ctMenuStrip_f1_DirListBox.Items.Add("お気に入りリストに追加する")
        ' The "-" entry at index 1 gets no handler, so the open item is at index 2, not 1.
        ctMenuStrip_f1_DirListBox.Items.Add("-")
        ctMenuStrip_f1_DirListBox.Items.Add("開く")
        AddHandler ctMenuStrip_f1_DirListBox.Items(0).Click, AddressOf お気に入りリストに追加するctMenuStrip_f1_DirListBox_Click
        AddHandler ctMenuStrip_f1_DirListBox.Items(2).Click, AddressOf 開くctMenuStrip_f1_DirListBox_Click

        ctMenuStrip_f1_tw1.Items.Add("お気に入りリストに追加する")
        AddHandler ctMenuStrip_f1_tw1.Items(0).Click, AddressOf お気に入りリストに追加するctMenuStrip_f1_tw1_Click
        ctMenuStrip_f1_tw2.Items.Add("お気に入りリストに追加する")
        AddHandler ctMenuStrip_f1_tw2.Items(0).Click, AddressOf お気に入りリストに追加するctMenuStrip_f1_tw2_Click
        ctMenuStrip_f1_tw3.Items.Add("お気に入りリストに追加する")
        AddHandler ctMenuStrip_f1_tw3.Items(0).Click, AddressOf お気に入りリストに追加するctMenuStrip_f1_tw3_Click
        Return True
    End Function

    Public Sub 展開するctMenuStripf1_0_Click(sender As Object, e As EventArgs)
        Form1.TreeView1.Nodes(0).Expand()
    End Sub

    ''' <summary>
    ''' Expands the root and each top-level list by one level. Lists nested deeper keep their
    ''' current state.
    ''' </summary>
    Public Sub 一番上のリストだけ展開するctMenuStripf1_0_Click(sender As Object, e As EventArgs)
        Form1.TreeView1.Nodes(0).Expand()
        Dim intCount As Integer
        For intCount = 0 To Form1.TreeView1.Nodes(0).Nodes.Count - 1
            Form1.TreeView1.Nodes(0).Nodes(intCount).Expand()
        Next
    End Sub

    Public Sub 全て展開するctMenuStripf1_0_Click(sender As Object, e As EventArgs)
        Form1.TreeView1.Nodes(0).ExpandAll()
    End Sub

    Public Sub 折りたたむctMenuStripf1_0_Click(sender As Object, e As EventArgs)
        Form1.TreeView1.Nodes(0).Collapse()
    End Sub

    ''' <summary>
    ''' Pastes into the root. Files and folders (images 1 and 2) are refused, so only lists end up
    ''' directly under the root. The pasted node becomes the first child of TreeView1.SelectedNode.
    ''' </summary>
    Public Sub 貼り付けctMenuStripf1_0_Click(sender As Object, e As EventArgs)
        If treeNodeCopyAndCutAndPast Is Nothing Then
            Exit Sub
        End If
        If treeNodeCopyAndCutAndPast.ImageIndex = 1 Or treeNodeCopyAndCutAndPast.ImageIndex = 2 Then
            Exit Sub
        End If

        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        If treeNodeCopyAndCutAndPast.Tag = "copy" Then
            Dim ndCopyTargetNode As TreeNode
            ' Clone copies the whole subtree with the same Names. So the copy itself and any lists
            ' up to three levels below it get a fresh random Name with a matching ToolTipText.
            ' Lists nested deeper keep the cloned Names.
            ndCopyTargetNode = treeNodeCopyAndCutAndPast.Clone
            Randomize()
            ndCopyTargetNode.Name = (Rnd() * 10000000).ToString
            ndCopyTargetNode.ToolTipText = ndCopyTargetNode.Name
            ' When Form1.FuncCheckTreeViewNodeCount returns False, the paste is abandoned before
            ' anything is inserted.
            If Form1.FuncCheckTreeViewNodeCount(ndCopyTargetNode) = False Then
                Exit Sub
            End If
            Dim intCount As Integer
            Dim ndTmp As TreeNode
            For intCount = 0 To ndCopyTargetNode.Nodes.Count - 1
                ndTmp = ndCopyTargetNode.Nodes(intCount)
                If ndTmp.ImageIndex = 3 Then
                    Randomize()
                    ndTmp.Name = (Rnd() * 10000000).ToString
                    ndTmp.ToolTipText = ndTmp.Name
                    Dim j As Integer
                    Dim ndTmp2 As TreeNode
                    For j = 0 To ndTmp.Nodes.Count - 1
                        ndTmp2 = ndTmp.Nodes(j)
                        If ndTmp2.ImageIndex = 3 Then
                            Randomize()
                            ndTmp2.Name = (Rnd() * 10000000).ToString
                            ndTmp2.ToolTipText = ndTmp2.Name
                            Dim k As Integer
                            Dim ndTmp3 As TreeNode
                            For k = 0 To ndTmp2.Nodes.Count - 1
                                ndTmp3 = ndTmp2.Nodes(k)
                                If ndTmp3.ImageIndex = 3 Then
                                    Randomize()
                                    ndTmp3.Name = (Rnd() * 10000000).ToString
                                    ndTmp3.ToolTipText = ndTmp3.Name
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ndSelectedNode.Nodes.Insert(0, ndCopyTargetNode)
            Form1.TreeView1.SelectedNode = ndCopyTargetNode
            Exit Sub
        End If
        ' A cut moves the original node, not a copy. Clearing the paste source afterwards makes a
        ' second paste do nothing.
        If treeNodeCopyAndCutAndPast.Tag = "cut" Then
            Dim ndCutTargetNode As TreeNode
            ndCutTargetNode = treeNodeCopyAndCutAndPast
            ndCutTargetNode.Remove()
            Form1.TreeView1.SelectedNode = ndCutTargetNode
            ndSelectedNode.Nodes.Insert(0, ndCutTargetNode)
            treeNodeCopyAndCutAndPast = Nothing
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Adds a new, empty list at the end of the root's children. Its Text is "リスト" followed by the
    ''' smallest full-width number from 1 to 1000 that no top-level list already uses. For example,
    ''' with リスト１ and リスト３ present, the new list is named リスト２. FuncCheckExistNode also calls this
    ''' handler, with Nothing for both arguments.
    ''' </summary>
    Public Sub リストを作成するctMenuStripf1_0_Click(sender As Object, e As EventArgs)
        Dim newNode As New TreeNode
        newNode.ImageIndex = 3
        newNode.SelectedImageIndex = 3
        newNode.ContextMenuStrip = ctMenuStrip_f1_3
        Randomize()
        newNode.Name = (Rnd() * 10000000).ToString
        newNode.ToolTipText = newNode.Name

        If Form1.FuncCheckTreeViewNodeCount(newNode) = False Then
            Exit Sub
        End If
        Dim intCount As Integer
        For intCount = 1 To 1000
            Dim newNodeName As String = "リスト"
            ' StrConv with VbStrConv.Wide turns each digit into its full-width form, so 12 becomes
            ' １２.
            Dim strTexttoNum As String = StrConv(intCount.ToString, VbStrConv.Wide)
            newNodeName = newNodeName & strTexttoNum
            Dim flagExistNode = False
            Dim ndrItembind As TreeNode
            ' Only the root's direct children are checked, so a nested list may share a name with
            ' the new one. If all 1000 names are taken, the loop ends without setting Text and the
            ' list is added with an empty name.
            For Each ndrItembind In Form1.TreeView1.Nodes(0).Nodes
                If ndrItembind.Text = newNodeName Then
                    flagExistNode = True
                End If
            Next
            If flagExistNode = False Then
                newNode.Text = newNodeName
                Exit For
            End If
        Next
        Form1.TreeView1.Nodes(0).Nodes.Add(newNode)
        newNode.Parent.Expand()
    End Sub

    Public Sub 開くctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        ' Opens the picture the way a double-click on the node does.
        Form1.TreeView1_NodeMouseDoubleClick(sender, New TreeNodeMouseClickEventArgs(Form1.TreeView1.SelectedNode, MouseButtons.Left, 2, 0, 0))
    End Sub

    ''' <summary>
    ''' Moves the node up one place. An Index of 0 means it is already first, so nothing changes.
    ''' Otherwise the node is removed and reinserted one place earlier. For example, a node at index
    ''' 3 goes back in at index 2, ahead of the node that was there.
    ''' </summary>
    Public Sub 上に移動するctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        If Form1.TreeView1.SelectedNode.Index <= 0 Then
            Exit Sub
        End If
        Dim intNodeNum As Integer
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        intNodeNum = Form1.TreeView1.SelectedNode.Index
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        ndSelectedNode.Remove()
        ndParentNode.Nodes.Insert(intNodeNum - 1, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        ' flagBookMarkChange records that the tree has been edited.
        flagBookMarkChange = True
    End Sub

    ''' <summary>
    ''' Moves the node down one place. Suppose a parent has five children (0 to 4) and the node is
    ''' at 2. After Remove, the former index-3 node sits at 2, so inserting at 3 places the moved
    ''' node just after it. A node already at LastNode.Index is left alone.
    ''' </summary>
    Public Sub 下に移動するctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        Dim intNodeNum As Integer
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        intNodeNum = Form1.TreeView1.SelectedNode.Index
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        If intNodeNum >= ndParentNode.LastNode.Index Then
            Exit Sub
        End If

        ndSelectedNode.Remove()
        ndParentNode.Nodes.Insert(intNodeNum + 1, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        flagBookMarkChange = True
    End Sub

    ''' <summary>
    ''' Has no guard for a node already first. Such a node is removed and reinserted at index 0,
    ''' which leaves the order unchanged.
    ''' </summary>
    Public Sub 一番上に移動するctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        ndSelectedNode.Remove()
        ndParentNode.Nodes.Insert(0, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        flagBookMarkChange = True
    End Sub

    Public Sub 一番下に移動するctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        Dim intNodeNum As Integer
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode
        intNodeNum = Form1.TreeView1.SelectedNode.Index
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        ndSelectedNode.Remove()
        ' After Remove, the new child count is the place after the last child, so this appends.
        ndParentNode.Nodes.Insert(ndParentNode.Nodes.Count, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        flagBookMarkChange = True
    End Sub

    ''' <summary>
    ''' Copy and cut only record the node and its mode. The tree changes only when one of the paste
    ''' handlers runs.
    ''' </summary>
    Public Sub コピーctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        treeNodeCopyAndCutAndPast = Form1.TreeView1.SelectedNode
        treeNodeCopyAndCutAndPast.Tag = "copy"
    End Sub

    Public Sub 切り取りctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        treeNodeCopyAndCutAndPast = Form1.TreeView1.SelectedNode
        treeNodeCopyAndCutAndPast.Tag = "cut"
    End Sub

    ''' <summary>
    ''' Pastes beside a file node. Lists (image 3) are refused, and files or folders go in directly
    ''' after the selected node, under the same parent.
    ''' </summary>
    Public Sub 貼り付けctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        '貼り付け先が「リスト」の時はだめ
        If treeNodeCopyAndCutAndPast Is Nothing Then
            Exit Sub
        End If
        If treeNodeCopyAndCutAndPast.ImageIndex = 3 Then
            Exit Sub
        End If
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        If treeNodeCopyAndCutAndPast.Tag = "copy" Then
            Dim ndCopyTargetNode As TreeNode
            ' The cloned subtree is inserted as it is. Its Names are not regenerated here, unlike
            ' in the root and list paste handlers.
            ndCopyTargetNode = treeNodeCopyAndCutAndPast.Clone
            If Form1.FuncCheckTreeViewNodeCount(ndCopyTargetNode) = False Then
                Exit Sub
            End If
            ndParentNode.Nodes.Insert(Form1.TreeView1.SelectedNode.Index + 1, ndCopyTargetNode)
            Form1.TreeView1.SelectedNode = ndCopyTargetNode
            flagBookMarkChange = True
            Exit Sub
        End If
        If treeNodeCopyAndCutAndPast.Tag = "cut" Then
            Dim ndCutTargetNode As TreeNode
            ndCutTargetNode = treeNodeCopyAndCutAndPast
            ' The cut node is removed before ndSelectedNode.Index is read, so that index is
            ' already shifted. For example, with the cut node at 1 and the selected node at 3 in
            ' the same parent, the selected node moves to 2 after Remove, and inserting at 3 still
            ' lands directly after it.
            ndCutTargetNode.Remove()
            Form1.TreeView1.SelectedNode = ndCutTargetNode
            ndParentNode.Nodes.Insert(ndSelectedNode.Index + 1, ndCutTargetNode)
            treeNodeCopyAndCutAndPast = Nothing
            flagBookMarkChange = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Removes the node and everything under it, with no confirmation.
    ''' </summary>
    Public Sub 削除ctMenuStripf1_1_Click(sender As Object, e As EventArgs)
        Form1.TreeView1.SelectedNode.Remove()
        flagBookMarkChange = True
    End Sub

    ''' <summary>
    ''' A folder node's ToolTipText holds the folder's full path, set when it was added from the
    ''' directory list box. That path goes to FuncBeforeRedrawListView2 with 2 as the first
    ''' argument.
    ''' </summary>
    Public Sub 開くctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        Dim strFullPicFileName As String
        strFullPicFileName = Form1.TreeView1.SelectedNode.ToolTipText
        FuncBeforeRedrawListView2(2, strFullPicFileName, "", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The folder menu repeats the file menu's move, copy, cut, paste and delete handlers step for
    ''' step. A change to one set usually needs the same change in the other.
    ''' </summary>
    Public Sub 上に移動するctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        If Form1.TreeView1.SelectedNode.Index <= 0 Then
            Exit Sub
        End If
        Dim intNodeNum As Integer
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        intNodeNum = Form1.TreeView1.SelectedNode.Index
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        ndSelectedNode.Remove()
        ndParentNode.Nodes.Insert(intNodeNum - 1, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        flagBookMarkChange = True
    End Sub

    Public Sub 下に移動するctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        Dim intNodeNum As Integer
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        intNodeNum = Form1.TreeView1.SelectedNode.Index
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        If intNodeNum >= ndParentNode.LastNode.Index Then
            Exit Sub
        End If

        ndSelectedNode.Remove()
        ndParentNode.Nodes.Insert(intNodeNum + 1, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        flagBookMarkChange = True
    End Sub

    Public Sub 一番上に移動するctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        ndSelectedNode.Remove()
        ndParentNode.Nodes.Insert(0, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        flagBookMarkChange = True
    End Sub

    Public Sub 一番下に移動するctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        Dim intNodeNum As Integer
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode
        intNodeNum = Form1.TreeView1.SelectedNode.Index
        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        ndSelectedNode.Remove()
        ' After Remove, Nodes.Count is the position past the last child, so this Insert appends.
        ndParentNode.Nodes.Insert(ndParentNode.Nodes.Count, ndSelectedNode)
        Form1.TreeView1.SelectedNode = ndSelectedNode
        flagBookMarkChange = True
    End Sub

    Public Sub コピーctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        treeNodeCopyAndCutAndPast = Form1.TreeView1.SelectedNode
        treeNodeCopyAndCutAndPast.Tag = "copy"
    End Sub

    Public Sub 切り取りctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        treeNodeCopyAndCutAndPast = Form1.TreeView1.SelectedNode
        treeNodeCopyAndCutAndPast.Tag = "cut"
    End Sub

    Public Sub 貼り付けctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        '貼り付け先が「リスト」の時はだめ
        If treeNodeCopyAndCutAndPast Is Nothing Then
            Exit Sub
        End If
        If treeNodeCopyAndCutAndPast.ImageIndex = 3 Then
            Exit Sub
        End If
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        If treeNodeCopyAndCutAndPast.Tag = "copy" Then
            Dim ndCopyTargetNode As TreeNode
            ndCopyTargetNode = treeNodeCopyAndCutAndPast.Clone
            If Form1.FuncCheckTreeViewNodeCount(ndCopyTargetNode) = False Then
                Exit Sub
            End If
            ndParentNode.Nodes.Insert(Form1.TreeView1.SelectedNode.Index + 1, ndCopyTargetNode)
            Form1.TreeView1.SelectedNode = ndCopyTargetNode
            flagBookMarkChange = True
            Exit Sub
        End If
        If treeNodeCopyAndCutAndPast.Tag = "cut" Then
            Dim ndCutTargetNode As TreeNode
            ndCutTargetNode = treeNodeCopyAndCutAndPast
            ndCutTargetNode.Remove()
            Form1.TreeView1.SelectedNode = ndCutTargetNode
            ndParentNode.Nodes.Insert(ndSelectedNode.Index + 1, ndCutTargetNode)
            treeNodeCopyAndCutAndPast = Nothing
            flagBookMarkChange = True
            Exit Sub
        End If
    End Sub

    Public Sub 削除ctMenuStripf1_2_Click(sender As Object, e As EventArgs)
        Form1.TreeView1.SelectedNode.Remove()
        flagBookMarkChange = True
    End Sub

    ''' <summary>
    ''' For a list, the node itself goes to FuncBeforeRedrawListView2 with 3 as the first argument,
    ''' instead of a path.
    ''' </summary>
    Public Sub 開くctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        FuncBeforeRedrawListView2(3, "", "", Form1.TreeView1.SelectedNode, Nothing)
    End Sub

    ''' <summary>
    ''' These expand handlers act only when the selected node is a list (ImageIndex 3).
    ''' </summary>
    Public Sub 展開するctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        If Form1.TreeView1.SelectedNode.ImageIndex = 3 Then
            Form1.TreeView1.SelectedNode.Expand()
        End If
    End Sub

    Public Sub 全て展開するctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        If Form1.TreeView1.SelectedNode.ImageIndex = 3 Then
            Form1.TreeView1.SelectedNode.ExpandAll()
        End If
    End Sub

    Public Sub コピーctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        treeNodeCopyAndCutAndPast = Form1.TreeView1.SelectedNode
        treeNodeCopyAndCutAndPast.Tag = "copy"
    End Sub

    Public Sub 切り取りctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        treeNodeCopyAndCutAndPast = Form1.TreeView1.SelectedNode
        treeNodeCopyAndCutAndPast.Tag = "cut"
    End Sub

    ''' <summary>
    ''' Pastes into a list. A file or folder becomes the list's first child. A list goes through a
    ''' depth check first. A paste source with any other ImageIndex does nothing.
    ''' </summary>
    Public Sub 貼り付けctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        '貼り付け先が「リスト」の時だけ有効
        If treeNodeCopyAndCutAndPast Is Nothing Then
            Exit Sub
        End If
        Dim ndSelectedNode As TreeNode
        Dim ndParentNode As TreeNode

        ndSelectedNode = Form1.TreeView1.SelectedNode
        ndParentNode = Form1.TreeView1.SelectedNode.Parent

        If treeNodeCopyAndCutAndPast.ImageIndex = 1 Or treeNodeCopyAndCutAndPast.ImageIndex = 2 Then
            If treeNodeCopyAndCutAndPast.Tag = "copy" Then
                Dim ndCopyTargetNode As TreeNode
                ndCopyTargetNode = treeNodeCopyAndCutAndPast.Clone
                ndSelectedNode.Nodes.Insert(0, ndCopyTargetNode)
                Form1.TreeView1.SelectedNode = ndCopyTargetNode
                flagBookMarkChange = True
                Exit Sub
            ElseIf treeNodeCopyAndCutAndPast.Tag = "cut" Then
                Dim ndCutTargetNode As TreeNode
                ndCutTargetNode = treeNodeCopyAndCutAndPast
                ndCutTargetNode.Remove()
                Form1.TreeView1.SelectedNode = ndCutTargetNode
                ndSelectedNode.Nodes.Insert(0, ndCutTargetNode)
                treeNodeCopyAndCutAndPast = Nothing
                flagBookMarkChange = True
                Exit Sub
            End If
        ElseIf treeNodeCopyAndCutAndPast.ImageIndex = 3 Then

            ' For a list pasted into a list, intNodeCount becomes the level the pasted list will
            ' have, with top-level lists at level 1. The count starts at 2 and rises by one for
            ' each list between the selected list and the root. A paste into a top-level list
            ' gives 2. A paste into a second-level list gives 3. A paste into a third-level list
            ' gives 4, which is refused.
            If treeNodeCopyAndCutAndPast.Tag = "copy" Then
                Dim ndCopyTargetNode As TreeNode
                ndCopyTargetNode = treeNodeCopyAndCutAndPast.Clone
                Dim intNodeCount As Integer = 2
                Dim ndTmpParent As TreeNode = ndSelectedNode.Parent
                Dim flagNodeCountTooMany As Boolean = False
                If Form1.FuncCheckTreeViewNodeCount(ndCopyTargetNode) = False Then
                    Exit Sub
                End If
                ' Worked trace for a third-level selected list L3 under L2 under L1 under the
                ' root. ndTmpParent starts at L2. L2's parent is L1, not the root, so the loop
                ' steps to L1 and the count becomes 3. L1's parent is the root, so the loop exits,
                ' and the check below adds one more, giving 4.
                Do While ndTmpParent.Parent IsNot Nothing
                    If ndTmpParent.Parent.Name = "rootBookMark" Then
                        Exit Do
                    End If
                    ndTmpParent = ndTmpParent.Parent
                    intNodeCount += 1
                Loop
                ' The loop exits on reaching a top-level list but does not count that level, so
                ' the count is added here. When the selected list is itself top-level, ndTmpParent
                ' is the root, whose Parent is Nothing, so nothing is added.
                If ndTmpParent.Parent IsNot Nothing Then
                    If ndTmpParent.Parent.Name = "rootBookMark" Then
                        intNodeCount += 1
                    End If
                End If
                Randomize()
                ndCopyTargetNode.Name = (Rnd() * 10000000).ToString
                ndCopyTargetNode.ToolTipText = ndCopyTargetNode.Name
                If intNodeCount >= 4 Then
                    MessageBox.Show("「リスト」は3階層までしか作れません")
                    flagNodeCountTooMany = True
                    Exit Sub
                End If
                ' The nested checks stop the paste when a loop body would reach level 5. When the
                ' count is 3, any child list with children of its own sets the flag. While
                ' walking, each list in the copy also gets a fresh Name, the same way the root
                ' paste handler does it.
                For i = 0 To ndCopyTargetNode.Nodes.Count - 1
                    If intNodeCount + 1 >= 5 Then
                        flagNodeCountTooMany = True
                        Exit For
                    End If
                    Dim ndTmp1 As TreeNode
                    ndTmp1 = ndCopyTargetNode.Nodes(i)
                    If ndTmp1.ImageIndex = 3 Then '「リスト」ならば
                        Randomize()
                        ndTmp1.Name = (Rnd() * 10000000).ToString
                        ndTmp1.ToolTipText = ndTmp1.Name
                        For j = 0 To ndTmp1.Nodes.Count - 1
                            If intNodeCount + 2 >= 5 Then
                                flagNodeCountTooMany = True
                                Exit For
                            End If
                            Dim ndTmp2 As TreeNode
                            ndTmp2 = ndTmp1.Nodes(j)
                            If ndTmp2.ImageIndex = 3 Then '「リスト」ならば
                                Randomize()
                                ndTmp2.Name = (Rnd() * 10000000).ToString
                                ndTmp2.ToolTipText = ndTmp2.Name
                                For k = 0 To ndTmp2.Nodes.Count - 1
                                    If intNodeCount + 3 >= 5 Then
                                        flagNodeCountTooMany = True
                                        Exit For
                                    End If
                                    Dim ndTmp3 As TreeNode
                                    ndTmp3 = ndTmp2.Nodes(k)
                                    If ndTmp3.ImageIndex = 3 Then '「リスト」ならば
                                        Randomize()
                                        ndTmp3.Name = (Rnd() * 10000000).ToString
                                        ndTmp3.ToolTipText = ndTmp3.Name
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
                ' When the flag is set, nothing has been inserted yet, so a refused paste leaves
                ' the tree unchanged.
                If flagNodeCountTooMany = True Then
                    MessageBox.Show("「リスト」は3階層までしか作れません")
                    Exit Sub
                End If
                ndSelectedNode.Nodes.Insert(0, ndCopyTargetNode)
                Form1.TreeView1.SelectedNode = ndCopyTargetNode
                flagBookMarkChange = True
                Exit Sub
            ElseIf treeNodeCopyAndCutAndPast.Tag = "cut" Then
                Dim intNodeCount As Integer = 2
                Dim ndTmpParent As TreeNode = ndSelectedNode.Parent
                Dim flagNodeCountTooMany As Boolean = False
                Do While ndTmpParent.Parent IsNot Nothing
                    If ndTmpParent.Parent.Name = "rootBookMark" Then
                        Exit Do
                    End If
                    ndTmpParent = ndTmpParent.Parent
                    intNodeCount += 1
                Loop
                If ndTmpParent.Parent IsNot Nothing Then
                    If ndTmpParent.Parent.Name = "rootBookMark" Then
                        intNodeCount += 1
                    End If
                End If
                If intNodeCount >= 4 Then
                    MessageBox.Show("「リスト」は3階層までしか作れません")
                    flagNodeCountTooMany = True
                    Exit Sub
                End If
                Dim ndCutTargetNode As TreeNode
                ndCutTargetNode = treeNodeCopyAndCutAndPast
                For i = 0 To ndCutTargetNode.Nodes.Count - 1
                    If intNodeCount + 1 >= 5 Then
                        flagNodeCountTooMany = True
                        Exit For
                    End If
                    Dim ndTmp1 As TreeNode
                    ndTmp1 = ndCutTargetNode.Nodes(i)
                    If ndTmp1.ImageIndex = 3 Then '「リスト」ならば
                        For j = 0 To ndTmp1.Nodes.Count - 1
                            If intNodeCount + 2 >= 5 Then
                                flagNodeCountTooMany = True
                                Exit For
                            End If
                            Dim ndTmp2 As TreeNode
                            ndTmp2 = ndTmp1.Nodes(j)
                            If ndTmp2.ImageIndex = 3 Then '「リスト」ならば
                                For k = 0 To ndTmp2.Nodes.Count - 1
                                    If intNodeCount + 3 >= 5 Then
                                        flagNodeCountTooMany = True
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
                If flagNodeCountTooMany = True Then
                    MessageBox.Show("「リスト」は3階層までしか作れません")
                    Exit Sub
                End If
                ' If the target is the cut list itself, or Form1.IsChildNode returns True for the
                ' pair, the paste ends before anything is removed and the paste source stays set.
                If ndSelectedNode Is ndCutTargetNode OrElse Form1.IsChildNode(ndCutTargetNode, ndSelectedNode) Then
                    Exit Sub
                End If
                ndCutTargetNode.Remove()
                ndSelectedNode.Nodes.Insert(0, ndCutTargetNode)
                treeNodeCopyAndCutAndPast = Nothing
                flagBookMarkChange = True
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' BeginEdit starts in-place renaming. TreeView raises InvalidOperationException from it unless
    ''' the view's LabelEdit is True.
    ''' </summary>
    Public Sub 名前を変更するctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        Form1.TreeView1.SelectedNode.BeginEdit()
    End Sub

    Public Sub 削除ctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        ' Counts the root's direct children, which are the top-level lists.
        Dim intRootNodeCount As Integer = Form1.TreeView1.Nodes(0).Nodes.Count
        ' A list inside another list can always be deleted. A top-level list can be deleted only
        ' while another top-level list remains. Deleting the favourites target, or a list holding
        ' it, leaves ndBookMarkList outside the tree, which FuncCheckExistNode later detects.
        If Form1.TreeView1.SelectedNode.Parent.ImageIndex = 3 Then
            Form1.TreeView1.SelectedNode.Remove()
            flagBookMarkChange = True
        Else
            If intRootNodeCount > 1 Then
                Form1.TreeView1.SelectedNode.Remove()
                flagBookMarkChange = True
            Else
                MessageBox.Show("「リスト」は一つ以上必要なので削除できません")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes the selected list the favourites target. Its Name goes into the root's Tag, the same
    ''' convention FuncCheckExistNode follows.
    ''' </summary>
    Public Sub お気に入りボタンの保存先に指定するctMenuStripf1_3_Click(sender As Object, e As EventArgs)
        ndBookMarkList = Form1.TreeView1.SelectedNode
        Form1.TreeView1.Nodes(0).Tag = ndBookMarkList.Name
    End Sub

    ''' <summary>
    ''' Adds the folder chosen in the directory list box as a folder node at the end of the target
    ''' list. The shown text is the list box item, while ToolTipText holds the full path from
    ''' DirList at DirListIndex. The folder open handler and FuncCollectBookMarkListElement read
    ''' that path back.
    ''' </summary>
    Public Sub お気に入りリストに追加するctMenuStrip_f1_DirListBox_Click(sender As Object, e As EventArgs)
        ' A False result means no valid target list exists and the user declined to set one, so
        ' nothing is added.
        If FuncCheckExistNode() = False Then
            Exit Sub
        End If
        Dim ndNewNode As New TreeNode
        ndNewNode.Text = Form1.DirListBox1.SelectedItem.ToString
        Dim strFullPath As String = Form1.DirListBox1.DirList(Form1.DirListBox1.DirListIndex).ToString
        ndNewNode.ToolTipText = strFullPath
        ndNewNode.ImageIndex = 2
        ndNewNode.SelectedImageIndex = 2
        ndNewNode.ContextMenuStrip = ctMenuStrip_f1_2
        If Form1.FuncCheckTreeViewNodeCount(ndNewNode) = False Then
            Exit Sub
        End If
        ndBookMarkList.Nodes.Add(ndNewNode)
        ndBookMarkList.Expand()
        flagBookMarkChange = True
    End Sub

    ''' <summary>
    ''' Moves the directory list box into the highlighted directory by setting its Path to that
    ''' entry's full path.
    ''' </summary>
    Public Sub 開くctMenuStrip_f1_DirListBox_Click(sender As Object, e As EventArgs)
        Dim strFullPath As String
        strFullPath = Form1.DirListBox1.DirList(Form1.DirListBox1.DirListIndex).ToString
        Form1.DirListBox1.Path = strFullPath
    End Sub

    Public Sub お気に入りリストに追加するctMenuStrip_f1_tw1_Click(sender As Object, e As EventArgs)
        If FuncCheckExistNode() = False Then
            Exit Sub
        End If
        FuncAddNodeToTreeViewFromListView()
    End Sub

    Public Sub お気に入りリストに追加するctMenuStrip_f1_tw2_Click(sender As Object, e As EventArgs)
        If FuncCheckExistNode() = False Then
            Exit Sub
        End If
        FuncAddNodeToTreeViewFromListView()
    End Sub

    Public Sub お気に入りリストに追加するctMenuStrip_f1_tw3_Click(sender As Object, e As EventArgs)
        If FuncCheckExistNode() = False Then
            Exit Sub
        End If
        FuncAddNodeToTreeViewFromListView()
    End Sub

    ''' <summary>
    ''' Writes the whole tree to TreeView.xml in Application.StartupPath through
    ''' clsTree.SerializeTreeView. Returns True whatever that call does.
    ''' </summary>
    Public Function FuncSaveTreeViewToXML() As Boolean
        Dim strXMLFileName As String
        strXMLFileName = Application.StartupPath() & "\TreeView.xml"
        Dim objTree As New clsTree
        objTree.SerializeTreeView(Form1.TreeView1, strXMLFileName)
        Return True
    End Function

    ''' <summary>
    ''' Makes sure TreeView.xml exists, then rebuilds the tree from it. Returns False when
    ''' clsTree.DeserializeTreeView fails or Form1.FuncCheckTreeViewNodeCorrect rejects the loaded
    ''' root. The TreeView is cleared before loading, so a failed load does not bring back the
    ''' previous tree.
    ''' </summary>
    Public Function FuncLoadTreeViewFromXML() As Boolean
        FuncCheckExistTreeViewXmlFile()
        strBookMarkFileName = "(TreeView.xml)"
        Dim strXMLFileName As String
        strXMLFileName = Application.StartupPath() & "\TreeView.xml"
        Dim objTree As New clsTree
        Form1.TreeView1.Nodes.Clear()
        If objTree.DeserializeTreeView(Form1.TreeView1, strXMLFileName) = False Then
            Return False
        ElseIf Form1.FuncCheckTreeViewNodeCorrect(Form1.TreeView1.Nodes(0)) = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' When TreeView.xml is missing, tells the user and copies the file out of the manifest
    ''' resource named after the assembly plus ".TreeView.xml". An existing file is never touched.
    ''' </summary>
    Public Sub FuncCheckExistTreeViewXmlFile()
        If System.IO.File.Exists(Application.StartupPath() & "\TreeView.xml") = False Then
            MessageBox.Show("お気に入りリストを保存するファイル「TreeView.xml」が見つからないので作成します", "確認", MessageBoxButtons.OK)
            Dim strCurName As String = "TreeView.xml"

            Dim A As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim B As String = My.Application.Info.AssemblyName & "." & strCurName
            Dim streamReader As System.IO.StreamReader =
                New System.IO.StreamReader(A.GetManifestResourceStream(B),
                                           System.Text.Encoding.GetEncoding(
                                            System.Text.Encoding.Unicode.EncodingName))
            Dim streamDataText As String = streamReader.ReadToEnd()
            streamReader.Close()

            Dim sw As System.IO.StreamWriter = Nothing
            ' The second argument True asks StreamWriter to append. Because the file was just
            ' found missing, this creates it. Encoding.Unicode writes UTF-16 with a byte order
            ' mark.
            sw = New System.IO.StreamWriter(Application.StartupPath() & "\TreeView.xml", True, System.Text.Encoding.Unicode)
            sw.Write(streamDataText)
            If Not sw Is Nothing Then
                sw.Close()
                sw.Dispose()
                sw = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks every node below treeNd depth first and gives each one the menu for its ImageIndex: 1
    ''' file, 2 folder, 3 list. The leaf and non-leaf branches assign menus the same way, and only
    ''' non-leaf nodes recurse. Image 0 is not handled here, since only the top-level caller meets
    ''' the root. Always returns True.
    ''' </summary>
    Public Function FuncTreeViewCheckRecursion(ByRef treeNd As TreeNode) As Boolean
        Dim intCount As Integer
        For intCount = 0 To treeNd.Nodes.Count - 1
            If treeNd.Nodes(intCount).Nodes.Count = 0 Then
                If treeNd.Nodes(intCount).ImageIndex = 1 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_1
                ElseIf treeNd.Nodes(intCount).ImageIndex = 2 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_2
                ElseIf treeNd.Nodes(intCount).ImageIndex = 3 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_3
                End If
                Continue For
            Else
                If treeNd.Nodes(intCount).ImageIndex = 1 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_1
                ElseIf treeNd.Nodes(intCount).ImageIndex = 2 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_2
                ElseIf treeNd.Nodes(intCount).ImageIndex = 3 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_3
                End If
                FuncTreeViewCheckRecursion(treeNd.Nodes(intCount))
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Does the same as FuncTreeViewCheckRecursion for treeNd's children, and also handles image 0.
    ''' The check that gives treeNd itself the root menu runs inside the loop, so a root with no
    ''' children does not get that menu.
    ''' </summary>
    Public Function FuncTreeViewCheck(ByRef treeNd As TreeNode) As Boolean
        Dim intCount As Integer
        For intCount = 0 To treeNd.Nodes.Count - 1
            If treeNd.ImageIndex = 0 Then
                treeNd.ContextMenuStrip = ctMenuStrip_f1_0
            End If
            If treeNd.Nodes(intCount).Nodes.Count = 0 Then
                If treeNd.Nodes(intCount).ImageIndex = 0 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_0
                ElseIf treeNd.Nodes(intCount).ImageIndex = 1 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_1
                ElseIf treeNd.Nodes(intCount).ImageIndex = 2 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_2
                ElseIf treeNd.Nodes(intCount).ImageIndex = 3 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_3
                End If
                Continue For
            Else
                If treeNd.Nodes(intCount).ImageIndex = 0 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_0
                ElseIf treeNd.Nodes(intCount).ImageIndex = 1 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_1
                ElseIf treeNd.Nodes(intCount).ImageIndex = 2 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_2
                ElseIf treeNd.Nodes(intCount).ImageIndex = 3 Then
                    treeNd.Nodes(intCount).ContextMenuStrip = ctMenuStrip_f1_3
                End If
                FuncTreeViewCheckRecursion(treeNd.Nodes(intCount))
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the tree from a clone of the root with menus assigned by ImageIndex, then adds a
    ''' clone of that clone as the new root. Every node in the view is replaced by a new object. Any
    ''' reference held to an old node, such as ndBookMarkList or treeNodeCopyAndCutAndPast, no
    ''' longer points inside the tree afterwards.
    ''' </summary>
    Public Function FuncSettingContextMenuStrip() As Boolean
        Dim ndTmp As TreeNode
        ndTmp = Form1.TreeView1.Nodes(0).Clone
        Form1.TreeView1.Nodes.Clear()
        FuncTreeViewCheck(ndTmp)
        Form1.TreeView1.Nodes.Add(ndTmp.Clone)
        ndTmp.Remove()
        Return True
    End Function

    ''' <summary>
    ''' Searches depth first under treeNd for the first list whose Tag, as text, equals tag. When
    ''' one is found, the current target list loses all its children, the found list becomes
    ''' ndBookMarkList, and the function returns True. Returns False if no list matches.
    ''' </summary>
    Public Function FuncSearchFavoriteButtonTargetList2(ByRef treeNd As TreeNode, ByVal tag As String) As Boolean
        Dim intCount As Integer
        For intCount = 0 To treeNd.Nodes.Count - 1
            If treeNd.Nodes(intCount).Nodes.Count = 0 Then
                If treeNd.Nodes(intCount).ImageIndex = 3 Then
                    If treeNd.Nodes(intCount).Tag.ToString = tag Then
                        ndBookMarkList.Nodes.Clear()
                        ndBookMarkList = treeNd.Nodes(intCount)
                        Return True
                    End If
                End If
                Continue For
            Else
                If treeNd.Nodes(intCount).ImageIndex = 3 Then
                    If treeNd.Nodes(intCount).Tag.ToString = tag Then
                        ndBookMarkList.Nodes.Clear()
                        ndBookMarkList = treeNd.Nodes(intCount)
                        Return True
                    End If
                End If
                If FuncSearchFavoriteButtonTargetList2(treeNd.Nodes(intCount), tag) = True Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Has the same body as FuncSearchFavoriteButtonTargetList2 and hands all deeper levels to that
    ''' function, so both produce the same match and the same side effects.
    ''' </summary>
    Public Function FuncSearchFavoriteButtonTargetList(ByRef treeNd As TreeNode, ByVal tag As String) As Boolean
        Dim intCount As Integer
        For intCount = 0 To treeNd.Nodes.Count - 1
            If treeNd.Nodes(intCount).Nodes.Count = 0 Then
                If treeNd.Nodes(intCount).ImageIndex = 3 Then
                    If treeNd.Nodes(intCount).Tag.ToString = tag Then
                        ndBookMarkList.Nodes.Clear()
                        ndBookMarkList = treeNd.Nodes(intCount)
                        Return True
                    End If
                End If
                Continue For
            Else
                If treeNd.Nodes(intCount).ImageIndex = 3 Then
                    If treeNd.Nodes(intCount).Tag.ToString = tag Then
                        ndBookMarkList.Nodes.Clear()
                        ndBookMarkList = treeNd.Nodes(intCount)
                        Return True
                    End If
                End If
                If FuncSearchFavoriteButtonTargetList2(treeNd.Nodes(intCount), tag) = True Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Appends to the shared path collection in tree order. A file node adds its ToolTipText path,
    ''' a folder node adds the picture files directly inside its folder, and a list is walked
    ''' recursively. Returns False as soon as cancellation is pending.
    ''' </summary>
    Public Function FuncCollectBookMarkListElement(ByVal treeNd As TreeNode) As Boolean
        Dim intCount As Integer
        For intCount = 0 To treeNd.Nodes.Count - 1
            If BackCollectFilePath.CancellationPending = True Then
                Return False
            End If
            If treeNd.Nodes(intCount).ImageIndex = 1 Then
                arrListBookMarkListFullFileNameCollection.Add(treeNd.Nodes(intCount).ToolTipText)
            ElseIf treeNd.Nodes(intCount).ImageIndex = 2 Then
                FuncBookMarkListFolderElementCollect(treeNd.Nodes(intCount).ToolTipText)
            ElseIf treeNd.Nodes(intCount).ImageIndex = 3 Then
                ' The result of the recursive call is ignored. A cancellation seen inside it is
                ' caught again by the check at the top of this loop on its next pass.
                FuncCollectBookMarkListElement(treeNd.Nodes(intCount))
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds each file directly inside strFolderPath that FuncDiscriminationPicFileExtension
    ''' accepts. Subfolders are not searched. A missing folder shows a message and returns False,
    ''' and the calling loop goes on with the next node.
    ''' </summary>
    Public Function FuncBookMarkListFolderElementCollect(ByVal strFolderPath As String) As Boolean
        If Not System.IO.Directory.Exists(strFolderPath) Then
            MessageBox.Show("フォルダ " & strFolderPath & "は見つかりません。")
            Return False
        End If
        Form1.ToolStripStatusLabel1.Text = "サムネイル作成を開始しました"
        Dim str As String
        For Each str In System.IO.Directory.GetFiles(strFolderPath, "*", IO.SearchOption.TopDirectoryOnly)
            If BackCollectFilePath.CancellationPending = True Then
                Return False
            End If
            Dim strExtention As String
            Dim strEndName As String
            strEndName = FuncGetEndName(str)
            ' The extension is lower-cased before the check, so C:\a\B.JPG is tested as ".jpg".
            strExtention = System.IO.Path.GetExtension(str).ToLower
            If FuncDiscriminationPicFileExtension(strExtention) = False Then
                Continue For
            End If
            arrListBookMarkListFullFileNameCollection.Add(str)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds fileListArrayList with one FileListClass record for each collected path. Creation
    ''' and last-write times are stored as 14-character text: a four-digit year, then two digits
    ''' each for month, day, hour, minute and second.
    ''' </summary>
    Public Function FuncCreateArrayListFromBookMarkList() As Boolean
        fileListArrayList.Clear()
        Dim intCount As Integer
        For intCount = 0 To arrListBookMarkListFullFileNameCollection.Count - 1
            If BackCollectFilePath.CancellationPending = True Then
                Return False
            End If
            Dim strFullFileName As String = FuncGetEndName(arrListBookMarkListFullFileNameCollection(intCount))
            Dim strNameOnly As String = strFullFileName
            Dim strExtension As String
            strExtension = FuncGetExtension(strNameOnly)

            Dim fi As System.IO.FileInfo
            ' fi.Length is a Long but goes into an Integer. A file above 2,147,483,647 bytes
            ' overflows here, lands in the Catch below, and gets the same zero-size record as an
            ' unreadable file.
            Dim lngFileSize As Integer
            Try
                fi = New System.IO.FileInfo(arrListBookMarkListFullFileNameCollection(intCount))
                lngFileSize = fi.Length
            Catch ex As Exception
                ' A path whose FileInfo or Length cannot be read still gets a record, with size 0
                ' and both times as fourteen zeros, so the list keeps one entry for each collected
                ' path.
                lngFileSize = 0
                fileListArrayList.Add(New FileListClass(arrListBookMarkListFullFileNameCollection(intCount), strNameOnly, strNameOnly, lngFileSize, strExtension, "00000000000000", "00000000000000", -1))
                Continue For
            End Try

            Dim strCreateionTimeYear As String = fi.CreationTime.Year.ToString("0000")
            Dim strCreateionTimeMonth As String = fi.CreationTime.Month.ToString("00")
            Dim strCreateionTimeDay As String = fi.CreationTime.Day.ToString("00")
            Dim strCreateionTimeHour As String = fi.CreationTime.Hour.ToString("00")
            Dim strCreateionTimeMinute As String = fi.CreationTime.Minute.ToString("00")
            Dim strCreateionTimeSecond As String = fi.CreationTime.Second.ToString("00")
            Dim strCreationYMDHMS As String = strCreateionTimeYear + strCreateionTimeMonth + strCreateionTimeDay + strCreateionTimeHour + strCreateionTimeMinute + strCreateionTimeSecond

            Dim strLastWriteTimeYear As String = fi.LastWriteTime.Year.ToString("0000")
            Dim strLastWriteTimeMonth As String = fi.LastWriteTime.Month.ToString("00")
            Dim strLastWriteTimeDay As String = fi.LastWriteTime.Day.ToString("00")
            Dim strLastWriteTimeHour As String = fi.LastWriteTime.Hour.ToString("00")
            Dim strLastWriteTimeMinute As String = fi.LastWriteTime.Minute.ToString("00")
            Dim strLastWriteTimeSecond As String = fi.LastWriteTime.Second.ToString("00")
            Dim strLastWriteTimeYMDHMS As String = strLastWriteTimeYear + strLastWriteTimeMonth + strLastWriteTimeDay + strLastWriteTimeHour + strLastWriteTimeMinute + strLastWriteTimeSecond
            Try
                fileListArrayList.Add(New FileListClass(arrListBookMarkListFullFileNameCollection(intCount), strNameOnly, strNameOnly, lngFileSize, strExtension, strCreationYMDHMS, strLastWriteTimeYMDHMS, -1))
            Catch ex As Exception
                ' A failure to build a record ends the whole build. fileListArrayList keeps the
                ' records added so far.
                Return False
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' Makes sure a valid target list exists before a favourite is added, asking the user when it
    ''' does not. Returns True when additions may go ahead and False when the user declines or the
    ''' tree has no usable first list.
    ''' </summary>
    Public Function FuncCheckExistNode() As Boolean
        ' GetNodeCount(False) counts only the root's direct children, so this branch runs only
        ' when there is no top-level list at all.
        If Form1.TreeView1.Nodes(0).GetNodeCount(False) <= 0 Then
            If MessageBox.Show("お気に入りに保存するためのリストがありません" & vbCrLf &
                            "保存リストを作成していいですか", "確認", MessageBoxButtons.YesNo) = DialogResult.Yes Then

                リストを作成するctMenuStripf1_0_Click(Nothing, Nothing)
                ' The create-list handler has just added the only top-level list, so Nodes(0) is
                ' that list.
                ndBookMarkList = Form1.TreeView1.Nodes(0).Nodes(0)
                Form1.TreeView1.Nodes(0).Tag = ndBookMarkList.Name
                Return True
            Else
                Return False
            End If
        End If

        ' Nothing or a missing TreeView covers both the initial placeholder and a target that was
        ' removed from the tree, alone or inside a removed list.
        If ndBookMarkList Is Nothing OrElse ndBookMarkList.TreeView Is Nothing Then
            Dim reply As DialogResult
            reply = MessageBox.Show("お気に入りの保存先リストが指定されていません" & vbCrLf &
                                    "一番上のリストを保存先に指定していいですか？", "確認", MessageBoxButtons.YesNo)
            If reply = DialogResult.Yes Then
                ' This branch runs only when the first branch did not, so the root has at least
                ' one child. The user is refused if that child is not a list.
                If Form1.TreeView1.Nodes(0).Nodes(0).ImageIndex <> 3 Then
                    MessageBox.Show("お気に入りリストが正しくありません", "確認", MessageBoxButtons.OK)
                    Return False
                End If
                ndBookMarkList = Form1.TreeView1.Nodes(0).Nodes(0)
                Form1.TreeView1.Nodes(0).Tag = ndBookMarkList.Name
                Return True
            ElseIf reply = DialogResult.No Then
                Return False
            End If
            Return True
        End If
        Return True
    End Function

End Module
