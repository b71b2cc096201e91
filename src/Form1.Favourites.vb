' Runs the main form's favourites tree, the right-click on the folder list, the right-click menus
' of three list views, and the mouse handling of the picture panel. The favourites tree stores
' each node's kind in ImageIndex: 0 is the root named rootBookMark, 3 is a list node, and kinds 1
' and 2 may be dropped onto lists or onto each other. A drag starts in TreeView1_ItemDrag.
' TreeView1_DragOver then picks the effect and highlights the target, and TreeView1_DragDrop
' inserts a clone of the dragged node. The original is removed afterwards only when the drop
' reports Move. Shared state includes ndBookMarkList (the current list node, which moves and
' reloads re-point), flagBookMarkChange, and strBookMarkFavoriteName plus strBookMarkFileName,
' which together form the root's label. Saving strips the file-name suffix from the root label
' first, and both menu-driven loads keep a cloned snapshot of the root to put back if reading
' fails.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'DirListBox1でマウス右クリックをした場合の処理。
    Private Sub DirListBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DirListBox1.MouseDown
        ' Only the right button is handled here; every other button leaves the list box to its own
        ' selection behaviour.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If DirListBox1.SelectedItem IsNot Nothing Then
                If DirListBox1.SelectedIndex >= 0 Then
                    ' IndexFromPoint at the client origin gives the index of the first visible
                    ' row, which is the scroll offset used below.
                    Dim pt As Point = New Point(0, 0)
                    Dim intTop As Integer = DirListBox1.IndexFromPoint(pt)
                    If intTop <= DirListBox1.SelectedIndex Then
                        ' The selected row's pixel offset assumes every row has the height of row
                        ' 0. Example: first visible row 5, selected row 8, height 16 gives top =
                        ' 48, so a click with 46 < e.Y < 66 opens the menu.
                        Dim count As Integer = DirListBox1.SelectedIndex - intTop
                        Dim top As Integer = DirListBox1.GetItemHeight(0) * count
                        ' A right click within 2 pixels of the selected row opens the folder menu.
                        ' A click elsewhere selects the row under the cursor instead. Nothing
                        ' happens when the selection is scrolled above the top, or below the
                        ' last row.
                        If top - 2 < e.Y AndAlso top + DirListBox1.GetItemHeight(0) + 2 > e.Y Then
                            ctMenuStrip_f1_DirListBox.Show(DirListBox1, New Point(e.X, e.Y))
                            Return
                        End If

                        ' IndexFromPoint returns -1 for a point below the last row, so such a
                        ' click changes nothing.
                        Dim currentIndex As Integer = DirListBox1.IndexFromPoint(New System.Drawing.Point(e.X, e.Y))
                        If currentIndex < 0 Then Return
                        DirListBox1.SelectedIndex = currentIndex

                        ' When Button3 is disabled, Button4_Click runs before the selection is
                        ' processed; CheckBox2_CheckedChanged applies the same guard.
                        If Button3.Enabled = False Then
                            Button4_Click(sender, e)
                        End If

                        ' The old path is read only when the clicked row equals the stored current
                        ' index. Only a re-click on the current folder can therefore satisfy the
                        ' comparison after the save.
                        Dim strDirectoryOld As String = ""
                        If intDirListBox1CurrentIndex = DirListBox1.SelectedIndex Then
                            strDirectoryOld = arrDirListBox1FolderPathCollection(intDirListBox1CurrentIndex)
                        End If

                        ' The stored index is updated before the save call, so anything that save
                        ' reads from intDirListBox1CurrentIndex sees the new row.
                        intDirListBox1CurrentIndex = DirListBox1.SelectedIndex

                        'すべてのフォルダパスをファイルに書き込む
                        FuncDirListBoxFoldersPathSave()

                        ' When the path at the current index is unchanged after saving, the folder
                        ' view is refreshed: folder mode is set, bookmark-list mode is cleared,
                        ' and the status text is set.
                        If strDirectoryOld = arrDirListBox1FolderPathCollection(intDirListBox1CurrentIndex) Then
                            strCurrentFolderPath = strDirectoryOld
                            flagBookMarkListOpen = False
                            FuncBeforeRedrawListView2(0, "", "", Nothing, Nothing)
                            strStatusBarTextFolderOrList = "フォルダ"
                            ' Toggles Visible off and on for the list view chosen by
                            ' flagForm3RadioButton: 1 is ListView3, 2 is ListView1, 3 is
                            ' ListView2. Any other value touches none of them.
                            If flagForm3RadioButton = 1 Then
                                ListView3.Visible = False
                                ListView3.Visible = True
                            ElseIf flagForm3RadioButton = 2 Then
                                ListView1.Visible = False
                                ListView1.Visible = True
                            ElseIf flagForm3RadioButton = 3 Then
                                ListView2.Visible = False
                                ListView2.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    'TreeNodeの編集について
    Private Sub TreeView1_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        '親ノードがないものとお気に入りリストは編集不可
        If e.Node.Parent Is Nothing OrElse e.Node.ImageIndex = 0 OrElse e.Node.ImageIndex = 1 OrElse e.Node.ImageIndex = 2 Then e.CancelEdit = True

    End Sub

    'マウスでドラッグしたときノードを移動できるようにする
    'ノードのドラッグを始めたときに呼ばれる
    Private Sub TreeView1_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        ' DirectCast throws unless sender is a TreeView. The drag handlers below make the same
        ' assumption.
        Dim tree As TreeView = DirectCast(sender, TreeView)
        'ドラッグされているノードを選択しておく
        tree.SelectedNode = DirectCast(e.Item, TreeNode)
        ' DoDragDrop does not return until the drop ends. Its result includes Move only when
        ' DragDrop left Move as the effect, so a rejected drop, which sets None, keeps the
        ' original node. A Copy drop also keeps the original next to the clone.
        tree.Focus()

        'ノードのドラッグを始める
        If (tree.DoDragDrop(e.Item, DragDropEffects.All) And DragDropEffects.Move) = DragDropEffects.Move Then
            'ドラッグが成功したときノードを削除
            DirectCast(e.Item, TreeNode).Remove()
        End If

    End Sub

    'ドラッグしているときに、マウス下にあるノードを見つけて選択する
    Private Sub TreeView1_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        'ドラッグされているデータがTreeNodeか調べる
        If e.Data.GetDataPresent(GetType(TreeNode)) Then
            ' Bit 8 of KeyState is the Ctrl key. Copy is chosen only if Ctrl is held and the
            ' source allows Copy; otherwise Move is used if it is allowed.
            If (e.KeyState And 8) = 8 And (e.AllowedEffect And DragDropEffects.Copy) = DragDropEffects.Copy Then
                'コントロールキーが押されていればCopy
                e.Effect = DragDropEffects.Copy
            ElseIf (e.AllowedEffect And DragDropEffects.Move) = DragDropEffects.Move Then
                '何も押されていなければMove
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            '他のデータならノードは受け入れない
            e.Effect = DragDropEffects.None
        End If

        ' The target is examined only when some effect is still possible.
        If e.Effect <> DragDropEffects.None Then
            'ドロップされているノードを取得
            Dim tree As TreeView = DirectCast(sender, TreeView)
            ' e.X and e.Y are screen coordinates, so they are converted to the tree's client
            ' coordinates before the hit test.
            Dim dropNode As TreeNode = tree.GetNodeAt(tree.PointToClient(New Point(e.X, e.Y)))
            'ドラッグされているノードを取得
            Dim dragNode As TreeNode = DirectCast(e.Data.GetData(GetType(TreeNode)), TreeNode)
            ' IsChildNode(dragNode, dropNode) rejects dropping a node onto one of its own
            ' descendants, which would otherwise detach the subtree from the tree.
            If Not (dropNode Is Nothing) AndAlso dropNode IsNot dragNode AndAlso Not (IsChildNode(dragNode, dropNode)) Then
                ' And binds tighter than Or, so each line is one allowed pair (dragged kind,
                ' target kind). Kinds 1 and 2 may go onto 1, 2 or 3, a list (3) onto a list, and a
                ' list onto the root (0). Every other pair is refused.
                If dragNode.ImageIndex = 1 And dropNode.ImageIndex = 1 Or
                    dragNode.ImageIndex = 1 And dropNode.ImageIndex = 2 Or
                    dragNode.ImageIndex = 2 And dropNode.ImageIndex = 1 Or
                    dragNode.ImageIndex = 2 And dropNode.ImageIndex = 2 Or
                    dragNode.ImageIndex = 1 And dropNode.ImageIndex = 3 Or
                    dragNode.ImageIndex = 2 And dropNode.ImageIndex = 3 Or
                    dragNode.ImageIndex = 3 And dropNode.ImageIndex = 3 Or
                    dragNode.ImageIndex = 3 And dropNode.ImageIndex = 0 Then
                    ' Selecting the hovered node gives visual feedback. Returning early keeps the
                    ' effect chosen above.
                    If Not dropNode.IsSelected Then
                        'マウスのあるノードを選択する
                        tree.SelectedNode = dropNode
                        Return
                    End If
                Else
                    ' A disallowed pair of kinds refuses the drop even though the type check
                    ' passed.
                    e.Effect = DragDropEffects.None
                    Return
                End If
            Else
                '違う場合はドロップしない
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    'マウスボタンが離されたときに呼ばれる
    Private Sub TreeView1_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        'ドロップされたデータがTreeNodeか調べる
        If e.Data.GetDataPresent(GetType(TreeNode)) Then

            ' The target is recomputed here rather than taken from DragOver, so the same
            ' distinct-node and no-descendant checks are repeated.
            Dim tree As TreeView = DirectCast(sender, TreeView)
            'ドラッグされているノードを取得
            Dim dragNode As TreeNode = DirectCast(e.Data.GetData(GetType(TreeNode)), TreeNode)

            'ドロップ先の取得
            Dim dropNode As TreeNode = tree.GetNodeAt(tree.PointToClient(New Point(e.X, e.Y)))

            'データをコピーする
            If Not (dropNode Is Nothing) AndAlso dropNode IsNot dragNode AndAlso Not (IsChildNode(dragNode, dropNode)) Then

                ' A kind 1 or 2 node dropped onto another kind 1 or 2 node becomes that node's
                ' next sibling. Example: target at index 2 under its parent gives a clone inserted
                ' at index 3.
                If dragNode.ImageIndex = 1 And dropNode.ImageIndex = 1 Or dragNode.ImageIndex = 1 And dropNode.ImageIndex = 2 Or dragNode.ImageIndex = 2 And dropNode.ImageIndex = 1 Or dragNode.ImageIndex = 2 And dropNode.ImageIndex = 2 Then
                    '「リスト」を「リスト」の所に

                    Dim dropNodeIndex As Integer = dropNode.Index
                    ' TreeNode.Clone copies the whole subtree. The clone is what stays in the
                    ' tree, while the dragged original is removed later by TreeView1_ItemDrag
                    ' after a Move.
                    Dim newNode As TreeNode = DirectCast(dragNode.Clone(), TreeNode)
                    Dim dropNodeParent As TreeNode = dropNode.Parent
                    newNode.Remove()
                    dropNodeParent.Nodes.Insert(dropNodeIndex + 1, newNode)

                    '選択ノードを変更する
                    TreeView1.SelectedNode = newNode
                    'ブックマークに変更があったことにする
                    flagBookMarkChange = True
                ElseIf dropNode.Name = "rootBookMark" Then
                    '「リスト」を「ルート」の所に
                    Dim newNode As TreeNode = DirectCast(dragNode.Clone(), TreeNode)
                    ' The dragged list will be removed, so a reference to it as the current list
                    ' is moved to its clone.
                    If ndBookMarkList Is dragNode Then ndBookMarkList = newNode
                    Dim ndBookMarkListNew As TreeNode = ndBookMarkList

                    ' The original and the clone are walked in parallel by child index, which
                    ' relies on Clone keeping child order. This finds the clone of a current list
                    ' nested up to two levels inside the dragged list.
                    Dim nodeFrom As TreeNode = dragNode
                    Dim nodeTo As TreeNode = newNode
                    For index As Integer = 0 To nodeFrom.Nodes.Count - 1

                        Dim fromChild As TreeNode = nodeFrom.Nodes(index)
                        Dim toChild As TreeNode = nodeTo.Nodes(index)
                        If fromChild.ImageIndex = 3 Then
                            If ndBookMarkList Is fromChild Then ndBookMarkListNew = toChild
                            For index2 As Integer = 0 To fromChild.Nodes.Count - 1
                                Dim fromChild2 As TreeNode = fromChild.Nodes(index2)
                                Dim toChild2 As TreeNode = toChild.Nodes(index2)
                                If fromChild2.ImageIndex = 3 Then
                                    If ndBookMarkList Is fromChild2 Then ndBookMarkListNew = toChild2
                                    For index3 As Integer = 0 To fromChild2.Nodes.Count - 1
                                    Next
                                End If
                            Next
                        End If
                    Next
                    ndBookMarkList = ndBookMarkListNew

                    ' A list dropped on the root is appended as the root's last child, and the
                    ' root is expanded so the list is visible.
                    dropNode.Nodes.Add(newNode)
                    dropNode.Expand()

                    '選択ノードを変更する
                    tree.SelectedNode = newNode
                    'ブックマークに変更があったことにする
                    flagBookMarkChange = True
                Else
                    '「リスト」を「リスト」の所以外に
                    Dim newNode As TreeNode = DirectCast(dragNode.Clone(), TreeNode)
                    ' intNestCounter ends as the level the new node will occupy. Example: with
                    ' target L2 in root > L1 > L2, the walk stops at L1, whose parent is the root,
                    ' and the extra step makes 3. A target directly under the root gives 2.
                    Dim intNestCounter As Integer = 2
                    Dim nd As TreeNode = dropNode.Parent
                    Dim flagMoveCanceled As Boolean = False
                    Do
                        If nd.Parent Is Nothing Then Exit Do
                        If nd.Parent.Name = "rootBookMark" Then Exit Do
                        nd = nd.Parent
                        intNestCounter += 1
                    Loop
                    If nd.Parent IsNot Nothing Then
                        If nd.Parent.Name = "rootBookMark" Then
                            intNestCounter += 1
                        End If
                    End If
                    ' A list whose new level would be 4 or deeper is refused. Kind 1 and 2 nodes
                    ' are exempt from this limit.
                    If 4 <= intNestCounter And dragNode.ImageIndex <> 1 And dragNode.ImageIndex <> 2 Then
                        MessageBox.Show("「リスト」は3階層までしか作れません")
                        flagMoveCanceled = True
                        ' Setting None here makes DoDragDrop report no Move, so TreeView1_ItemDrag
                        ' keeps the original node.
                        e.Effect = DragDropEffects.None
                        Return
                    End If
                    'ドラッグ元のノードとドラッグ先のノードを取得
                    Dim nodeFrom As TreeNode = dragNode
                    Dim nodeTo As TreeNode = newNode
                    Dim ndBookMarkListNew As TreeNode = ndBookMarkList
                    If ndBookMarkList Is dragNode Then ndBookMarkListNew = nodeTo
                    ' Each level of the dragged subtree is checked against the limit before it is
                    ' read. Example: at intNestCounter 3, a list child that itself has children
                    ' reaches 3 + 2 = 5 and cancels the move. The same walk also tracks where the
                    ' current list's clone is.
                    For index As Integer = 0 To nodeFrom.Nodes.Count - 1
                        If intNestCounter + 1 >= 5 Then
                            flagMoveCanceled = True
                            Exit For
                        End If

                        Dim fromChild As TreeNode = nodeFrom.Nodes(index)
                        Dim toChild As TreeNode = nodeTo.Nodes(index)
                        If fromChild.ImageIndex = 3 Then
                            If ndBookMarkList Is fromChild Then ndBookMarkListNew = toChild
                            For index2 As Integer = 0 To fromChild.Nodes.Count - 1
                                If intNestCounter + 2 >= 5 Then
                                    flagMoveCanceled = True
                                    Exit For
                                End If
                                Dim fromChild2 As TreeNode = fromChild.Nodes(index2)
                                Dim toChild2 As TreeNode = toChild.Nodes(index2)
                                If fromChild2.ImageIndex = 3 Then
                                    If ndBookMarkList Is fromChild2 Then ndBookMarkListNew = toChild2
                                    For index3 As Integer = 0 To fromChild2.Nodes.Count - 1
                                        If intNestCounter + 3 >= 5 Then
                                            flagMoveCanceled = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                    ' The depth cancellation applies only to lists; kind 1 and 2 nodes are still
                    ' added.
                    If flagMoveCanceled And dragNode.ImageIndex <> 1 And dragNode.ImageIndex <> 2 Then
                        MessageBox.Show("「リスト」は3階層までしか作れません")
                        e.Effect = DragDropEffects.None
                        Return
                    End If

                    ' ndBookMarkList is committed only after every check has passed, so a refused
                    ' drop leaves it pointing at the original node.
                    ndBookMarkList = ndBookMarkListNew

                    ' The clone becomes the target's last child, and the target is expanded to
                    ' show it.
                    dropNode.Nodes.Add(newNode)
                    dropNode.Expand()

                    '選択ノードを変更する
                    tree.SelectedNode = newNode
                    'ブックマークに変更があったことにする
                    flagBookMarkChange = True
                End If

            Else
                'ドロップできない場合は、Noneにする
                e.Effect = DragDropEffects.None
            End If
        Else
            '他のデータならノードは受け入れない
            e.Effect = DragDropEffects.None
        End If
    End Sub

    '子ノードかどうか調べる
    Friend Shared Function IsChildNode(ByVal parentNode As TreeNode, ByVal childNode As TreeNode) As Boolean
        ' Walks up from childNode and returns True when parentNode is any ancestor, not only the
        ' direct parent. A node whose parent is Nothing ends the walk with False.
        If childNode.Parent Is parentNode Then
            Return True
        ElseIf Not (childNode.Parent Is Nothing) Then
            Return IsChildNode(parentNode, childNode.Parent)
        End If
        Return False
    End Function


    ''' <summary>
    ''' Saves the tree, then rebuilds the context menus from it.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FuncSaveTreeViewToXML()
        FuncSettingContextMenuStrip()
    End Sub

    '上書き保存
    Private Sub お気に入りリストをToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles お気に入りリストを保存するToolStripMenuItem.Click
        ' The overwrite save always targets the default file, so the label suffix is fixed. The
        ' root label is reset to the bare favourite name before saving, so the suffix is not saved
        ' along with it.
        strBookMarkFileName = "(TreeView.xml)"

        TreeView1.Nodes(0).Text = strBookMarkFavoriteName
        FuncSaveTreeViewToXML()

        ' The bare name is read back from the root after saving and before the suffix is appended
        ' again.
        strBookMarkFavoriteName = TreeView1.Nodes(0).Text

        TreeView1.Nodes(0).Text += strBookMarkFileName
        ' The tooltip shows the full path of the default file, built from the startup folder.
        TreeView1.Nodes(0).ToolTipText = Application.StartupPath + "\TreeView.xml"

        ' After a successful save the tree counts as unchanged.
        flagBookMarkChange = False
    End Sub

    '場所を指定して保存
    Private Sub お気に入りリストを場所を指定して保存するToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles お気に入りリストを場所を指定して保存するToolStripMenuItem.Click
        ' The save dialog opens in the startup folder with a suggested file name and lists only
        ' .xml files.
        Dim fd As New SaveFileDialog()
        fd.InitialDirectory = Application.StartupPath
        fd.FileName = "MyTreeView.xml"
        '[ファイルの種類]に表示される選択肢を指定する
        fd.Filter = "XMLファイル(*.xml)|*.xml;"

        'ダイアログを表示する
        If fd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The label suffix is the chosen file's name in parentheses, for example
            ' "(MyTreeView.xml)".
            strBookMarkFileName = "(" + Path.GetFileName(fd.FileName) + ")"

            ' The suffix is stripped from the root label before clsTree.SerializeTreeView writes
            ' the tree and is appended again afterwards; the tooltip holds the chosen full path.
            TreeView1.Nodes(0).Text = strBookMarkFavoriteName
            TreeView1.Nodes(0).ToolTipText = fd.FileName

            Dim ts As New clsTree()
            ts.SerializeTreeView(TreeView1, fd.FileName)

            TreeView1.Nodes(0).Text += strBookMarkFileName
            flagBookMarkChange = False
        End If
    End Sub

    '上書き読み込み
    Public Sub お気に入りリストを読み込むToolStripMenuItem_Click() Handles お気に入りリストを読み込むToolStripMenuItem.Click

        ' The current list's Name is remembered so that the same list can be found again in the
        ' restored snapshot.
        Dim strndBookMarkListOld As String = ndBookMarkList.Name.ToString()

        ' A clone of the root is kept in a separate TreeView as the snapshot that a failed load
        ' restores.
        Dim myTreeView As New TreeView()
        myTreeView.Nodes.Add(CType(TreeView1.Nodes(0).Clone, TreeNode))
        Dim flagResult As Boolean = FuncLoadTreeViewFromXML()

        If flagResult = False Then
            ' Restores the snapshot, expands the root and its first child, and searches every
            ' level by Name for the list that was current before.
            MessageBox.Show("お気に入りリストを記録したXMLファイルの読み込みに失敗しました" + vbCrLf + "元のお気に入りリストに戻します")
            TreeView1.Nodes.Clear()
            TreeView1.Nodes.Add(myTreeView.Nodes(0).Clone)
            TreeView1.Nodes(0).Expand()
            TreeView1.Nodes(0).Nodes(0).Expand()
            ndBookMarkList = TreeView1.Nodes(0).Nodes.Find(strndBookMarkListOld, True)(0)
            Exit Sub
        End If
        ' After a successful load the root's Tag holds the Name of the list to open. New trees
        ' store it there when they are created.
        FuncSettingContextMenuStrip()
        ndBookMarkList = TreeView1.Nodes(0).Nodes.Find(TreeView1.Nodes(0).Tag.ToString(), True)(0)
        FuncTreeViewOpen()

        ' The loaded tree came from the default file, so the label and tooltip are rebuilt for it.
        strBookMarkFileName = "(TreeView.xml)"

        strBookMarkFavoriteName = TreeView1.Nodes(0).Text

        TreeView1.Nodes(0).ToolTipText = Application.StartupPath + "\TreeView.xml"
        TreeView1.Nodes(0).Text += strBookMarkFileName
    End Sub

    ''' <summary>
    ''' Loads the default favourites file without keeping a snapshot. On failure the user may create
    ''' a new tree; answering No ends the application with End.
    ''' </summary>
    Public Sub お気に入りリストを読み込む()
        If FuncLoadTreeViewFromXML() = False Then
            If MessageBox.Show("お気に入りリストを記録したXMLファイルの読み込みに失敗しました" +
                               vbCrLf + "新しくお気に入りリストを作成しますか？", "確認",
                               System.Windows.Forms.MessageBoxButtons.YesNo) =
                               System.Windows.Forms.DialogResult.Yes Then
                TreeView1.Nodes.Clear()
                '親ノードを追加する
                Dim parentNd As New TreeNode()
                TreeView1.Nodes.Add(parentNd)
                parentNd.ImageIndex = 0 '他（フォルダアイコン表示なし）
                parentNd.Text = "お気に入り"
                parentNd.Name = "rootBookMark"
                'パス指定のためにフォルダノードを追加する
                Dim ndFolder As New TreeNode
                ' The new list's Name is the text of Rnd scaled to 0–10,000,000. The same string
                ' becomes the tooltip and the root's Tag, which the Find call below uses.
                ndFolder.Name = (Rnd() * 10000000).ToString
                ndFolder.Text = "リスト１"
                ndFolder.ImageIndex = 3 '他（リストアイコン表示）
                ndFolder.SelectedImageIndex = 3 '他（リストアイコン表示）
                ndFolder.ContextMenuStrip = ctMenuStrip_f1_3
                Randomize()
                parentNd.Tag = ndFolder.Name.ToString()
                'パスをノードのToolTipTextを使って表示する
                ndFolder.ToolTipText = ndFolder.Name
                '親ノードに追加する
                TreeView1.Nodes(0).Nodes.Add(ndFolder)
                ' The only list just created becomes the current list.
                ndBookMarkList = parentNd.Nodes(0)

                parentNd.Expand()
            Else
                End
            End If
        End If
        ' Both the loaded tree and the newly built one pass through here, which sets up the menus,
        ' opens the list named in the root's Tag and builds the label.
        FuncSettingContextMenuStrip()
        ndBookMarkList = TreeView1.Nodes(0).Nodes.Find(TreeView1.Nodes(0).Tag.ToString(), True)(0)
        FuncTreeViewOpen()

        strBookMarkFileName = "(TreeView.xml)"

        strBookMarkFavoriteName = TreeView1.Nodes(0).Text

        TreeView1.Nodes(0).ToolTipText = Application.StartupPath + "\TreeView.xml"
        TreeView1.Nodes(0).Text += strBookMarkFileName
    End Sub

    '場所を指定して読み込む
    Private Sub お気に入りリストを場所を指定して読み込むToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles お気に入りリストを場所を指定して読み込むToolStripMenuItem.Click

        ' Uses the same dialog setup as the Save As command. Cancelling returns before any state
        ' is touched.
        Dim ofd As New OpenFileDialog()
        ofd.InitialDirectory = Application.StartupPath
        ofd.FileName = "MyTreeView.xml"
        '[ファイルの種類]に表示される選択肢を指定する
        ofd.Filter = "XMLファイル(*.xml)|*.xml;"

        'ダイアログを表示する
        If Not (ofd.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then Exit Sub

        Dim strndBookMarkListOld As String = ndBookMarkList.Name.ToString()

        Dim myTreeView As New TreeView()
        myTreeView.Nodes.Add(CType(TreeView1.Nodes(0).Clone, TreeNode))
        ' TreeView1 is cleared before clsTree.DeserializeTreeView fills it, so a failed read
        ' leaves it empty until the snapshot is added back.
        TreeView1.Nodes.Clear()
        Dim ts As New clsTree()
        Dim flagResult As Boolean = ts.DeserializeTreeView(TreeView1, ofd.FileName)

        If flagResult = False Then
            MessageBox.Show("お気に入りリストを記録したXMLファイルの読み込みに失敗しました" + vbCrLf + "元のお気に入りリストに戻します")
            TreeView1.Nodes.Clear()
            TreeView1.Nodes.Add(myTreeView.Nodes(0).Clone)
            TreeView1.Nodes(0).Expand()
            TreeView1.Nodes(0).Nodes(0).Expand()
            ndBookMarkList = TreeView1.Nodes(0).Nodes.Find(strndBookMarkListOld, True)(0)
            Exit Sub
        End If

        ' A file that reads successfully must also pass FuncCheckTreeViewNodeCorrect on its root,
        ' or the snapshot is restored in the same way.
        Dim flagResult3 As Boolean = FuncCheckTreeViewNodeCorrect(TreeView1.Nodes(0))
        If flagResult3 = False Then
            MessageBox.Show("お気に入りリストを記録したXMLファイルの読み込みに失敗しました" + vbCrLf + "元のお気に入りリストに戻します")
            TreeView1.Nodes.Clear()
            TreeView1.Nodes.Add(myTreeView.Nodes(0).Clone)
            TreeView1.Nodes(0).Expand()
            TreeView1.Nodes(0).Nodes(0).Expand()
            ndBookMarkList = TreeView1.Nodes(0).Nodes.Find(strndBookMarkListOld, True)(0)
            Exit Sub
        End If
        ' The suffix comes from the chosen file name. The bare root text is captured before the
        ' suffix is appended, so a later save can strip it again.
        strBookMarkFileName = "(" + Path.GetFileName(ofd.FileName) + ")"

        strBookMarkFavoriteName = TreeView1.Nodes(0).Text

        TreeView1.Nodes(0).Text += strBookMarkFileName
        TreeView1.Nodes(0).ToolTipText = ofd.FileName

        FuncSettingContextMenuStrip()
        ndBookMarkList = TreeView1.Nodes(0).Nodes.Find(TreeView1.Nodes(0).Tag.ToString(), True)(0)
        FuncTreeViewOpen()
    End Sub

    ''' <summary>
    ''' With an item selected, a right-click shows ctMenuStrip_f1_tw1 at the cursor.
    ''' ContextMenuStrip is then replaced with a new empty strip, so the menu is attached only for
    ''' this explicit Show.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If ListView1.SelectedItems.Count > 0 Then
                ListView1.ContextMenuStrip = ctMenuStrip_f1_tw1
                ListView1.ContextMenuStrip.Show(Cursor.Position)
                ListView1.ContextMenuStrip = New ContextMenuStrip
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ListView1, using ctMenuStrip_f1_tw3.
    ''' </summary>
    Private Sub ListView3_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView3.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If ListView3.SelectedItems.Count > 0 Then
                ListView3.ContextMenuStrip = ctMenuStrip_f1_tw3
                ListView3.ContextMenuStrip.Show(Cursor.Position)
                ListView3.ContextMenuStrip = New ContextMenuStrip
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, using ctMenuStrip_f1_tw2, with the selection checked through SelectedIndices.
    ''' </summary>
    Private Sub ListView2_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView2.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If ListView2.SelectedIndices.Count > 0 Then
                ListView2.ContextMenuStrip = ctMenuStrip_f1_tw2
                ListView2.ContextMenuStrip.Show(Cursor.Position)
                ListView2.ContextMenuStrip = New ContextMenuStrip
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggling CheckBox2 rebuilds the picture area. Panel colour, f2, list sizes and picture box
    ''' initialisation are all handled before any picture is shown.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged

        If Button3.Enabled = False Then Button4_Click(sender, e)

        '表示を切り替える前にBackColorを元の色に戻しておく
        SplitContainer4.Panel2.BackColor = colorPictureBoxAndForm2BackColor

        If flagForm2Open Then
            f2.Close() '先に閉じる
            flagForm2Open = False
        End If
        FuncListViewSizeAutoChange(Me)

        'Form2の初期設定
        FuncInitializationPictureBoxOnForm1()

        ' When checked, the path selected in ListBox2 is shown with PictureBox1 placed at (10, 10)
        ' in its container.
        If CheckBox2.Checked Then
            Dim strPath As String
            strPath = ListBox2.SelectedItem
            PictureBox1.Top = 10
            PictureBox1.Left = 10
            ShowPicture(strPath)
        End If
    End Sub
    'Form2の初期設定(Form1用)
    Public Function FuncInitializationPictureBoxOnForm1() As Boolean
        ' Runs Form2_Load on this form and always returns True.
        Form2_Load()
        Return True
    End Function

    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        ' Timer3 and Timer4 ticks are forwarded to Module7 unchanged.
        Module7.Timer1_Tick(sender, e)
    End Sub

    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        Module7.Timer2_Tick(sender, e)
    End Sub

    Private Sub PictureBox1_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles PictureBox1.PreviewKeyDown
    End Sub

    Private Sub PictureBox2_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub


    ''' <summary>
    ''' Panel and picture size changes both re-run FuncDisplayTranslucentForm2(Me).
    ''' </summary>
    Private Sub PictureBox1_ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.ClientSizeChanged
        FuncDisplayTranslucentForm2(Me)
    End Sub

    Private Sub PictureBox1_BackgroundImageChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.BackgroundImageChanged
    End Sub

    Private Sub SplitContainer4_Panel2_ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SplitContainer4.ClientSizeChanged
        FuncDisplayTranslucentForm2(Me)
    End Sub

    ''' <summary>
    ''' Fits the picture to the panel when appSettings.flagForm3CheckBox5 is set. The capture runs
    ''' only when the panel is wider than 220 and taller than 50. This shares
    ''' SplitContainer4.SizeChanged with SplitContainer4_SizeChanged, so both handlers run.
    ''' </summary>
    Private Sub SplitContainer4_Panel2_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SplitContainer4.SizeChanged
        If appSettings.flagForm3CheckBox5 Then
            FuncPictureSizeFitWindowSizeOnForm1()
        End If

        If SplitContainer4.Panel2.Width > 220 AndAlso SplitContainer4.Panel2.Height > 50 Then
            CaptureControl2(Me)
        End If
    End Sub

    ''' <summary>
    ''' While a long press is on the image, PictureBox1 follows the cursor and keeps the grab offset
    ''' differentX, differentY. Example: cursor at panel point (300, 200) with offsets 50 and 20
    ''' places the box at (250, 180).
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        If (flagMouseLongDown And flagCursorOnImage) Then
            'マウスカーソルの画面座標を取得
            Dim screenPoint As Point = Cursor.Position

            'スクリーン座標をSplitContainer4.Panel2のクライアント座標に変換
            Dim beforePoint As Point = SplitContainer4.Panel2.PointToClient(screenPoint)

            'マウスカーソルの座標に画像を移動する
            PictureBox1.SetBounds(beforePoint.X - differentX, beforePoint.Y - differentY, PictureBox1.Width, PictureBox1.Height)
        Else

            '何もボタンを押さないでマウスを動かした場合
            Static i As Integer = 0
            ' i Mod 1 is 0 for every i, so the hover branch runs on every move event.
            i += 1
            If i Mod 1 = 0 Then '!!インターバル!!

                'スクリーン座標をSplitContainer4.Panel2のクライアント座標に変換
                Dim afterPoint As Point = SplitContainer4.Panel2.PointToClient(PictureBox1.PointToScreen(New Point(e.X, e.Y)))
                ' Near the top area reported by Module7, a capture runs when the panel is at least
                ' 220 wide or taller than 50, followed by the slide. Anywhere else PictureBox2 is
                ' set to Top -40 and centred. Example: panel 800 wide, box 120 wide gives Left
                ' 340.
                If Module7.FuncJudgementMouseCursorOnFormTop(afterPoint.X, afterPoint.Y) Then
                    If SplitContainer4.Panel2.Width >= 220 OrElse SplitContainer4.Panel2.Height > 50 Then
                        CaptureControl2(Me)
                    End If
                    Module7.FuncMoveSlideForm()
                Else
                    PictureBox2.Top = -40
                    FuncReplacePictureBox2Image(DirectCast(imgBookmark2.Clone(), Image))
                    PictureBox2.Left = CInt(SplitContainer4.Panel2.Width / 2 - PictureBox2.Width / 2)
                End If
            End If
        End If

    End Sub

    Private Sub PictureBox2_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' flagPictureBox2_MouseDown guards against re-entry. A press strictly inside x 66–99 and y
    ''' 1–39 resets PictureBox2's image and adds a node to the tree.
    ''' </summary>
    Private Sub PictureBox2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Static mouseDownHoverTime As Date = Nothing
        Dim mouseDownDoubleClickTimeAfter As Date = Date.Now
        Static hoverAfterTime As DateTimeOffset = Date.Now
        Dim hoverAfterTimeNow As DateTimeOffset = Date.Now

        If Not (flagPictureBox2_MouseDown) Then
            flagPictureBox2_MouseDown = True

            mouseDownHoverTime = Date.Now
            hoverAfterTime = Date.Now

            If (e.Location.X < 100 And e.Location.X > 65 And e.Location.Y < 40 And e.Location.Y > 0) Then
                PictureBox2.Image = DirectCast(imgBookmark2.Clone(), Image)
                FuncAddNodeToTreeView()
            End If

            flagPictureBox2_MouseDown = False
        End If

    End Sub

    ''' <summary>
    ''' When the press was not a long press, left button goes to the previous image and right button
    ''' to the next. Each call is guarded by its own flag so it is not re-entered while it runs.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        If flagMouseLongDown = False Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If flagFuncPreviousImage = False Then
                    flagFuncPreviousImage = True
                    FuncPreviousImage()
                    flagFuncPreviousImage = False
                End If
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                If flagFuncNextImage = False Then
                    flagFuncNextImage = True
                    FuncNextImage()
                    flagFuncNextImage = False
                End If
            ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            End If
        End If
        ' Whatever the button, all drag and timer state is reset, so the next press starts clean.
        flagMouseLongDown = False
        Timer3.Enabled = False
        Timer4.Enabled = False
        Timer5.Enabled = False
        flagTimer2 = False
        flagTimer3 = False
        'カーソルを戻す
        PictureBox1.Cursor = Cursors.Default
        Timer6.Enabled = False
        flagMouseDownLeftOrRight = 0
        flagCursorOnImage = False
    End Sub

    ''' <summary>
    ''' Does nothing but return True; SplitContainer4_SizeChanged calls it on every resize.
    ''' </summary>
    Public Function FuncSplitContainer3AutoSizeChange() As Boolean
        Return True
    End Function
    Private Sub SplitContainer4_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SplitContainer4.SizeChanged
        Call FuncSplitContainer3AutoSizeChange()
    End Sub


End Class
