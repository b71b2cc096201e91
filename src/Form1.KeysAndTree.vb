' Handles the main window's file drag-and-drop, keyboard moving and zooming, and the favorites
' tree of bookmark lists. A dropped picture is shown either by this form or by a second window f2,
' which is created once and then reused; CheckBox2 picks which. The favorites tree under
' TreeView1.Nodes(0) is reset, renamed, counted and checked here, and both the count and the check
' use the same 5000-item limit. Two timers do deferred work: one turns queued thumbnail requests
' into redraws using rotating ImageList slots, and the other briefly holds f2 on top. MouseDown
' timing feeds BeforeCollapse so that a quick second press does not collapse a node.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub お気に入りリストToolStripMenuItem_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles お気に入りリストToolStripMenuItem.DropDownClosed

    End Sub

    Private Sub お気に入りリストToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles お気に入りリストToolStripMenuItem.DropDownOpening

    End Sub

    Private Sub Form1_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles MyBase.DragEnter

        Dim strExtension As String

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then

            ' Only the first dropped path is examined, so accepting the drag depends on that
            ' file's extension alone, whatever else is in the selection.
            Dim strDragDropFileName() As String = CType(e.Data.GetData( _
                                                  DataFormats.FileDrop, False), String())

            strExtension = System.IO.Path.GetExtension(strDragDropFileName(0))
            If FuncDiscriminationPicFileExtension(strExtension) = True Then
                ' Setting Copy here is what lets DragDrop fire; with None, Windows shows the
                ' no-drop cursor and DragDrop is never raised.
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If

        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub Form1_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles MyBase.DragDrop

        ' DragDrop only runs after DragEnter set Copy, so element 0 has already passed the
        ' extension check and the file list is known to exist.
        Dim strDragDropFileName() As String = CType(e.Data.GetData( _
                                                        DataFormats.FileDrop, False), String())

        If CheckBox2.Checked Then
            ShowPicture(strDragDropFileName(0))
            Me.Activate()
        Else

            ' flagForm2Open ensures FuncCreateForm2Instance runs only on the first drop; later
            ' drops reuse the same f2 and only reload its picture.
            If flagForm2Open = False Then
                FuncCreateForm2Instance()
                f2.Show()
                flagForm2Open = True
            End If
            f2.ShowPicture(strDragDropFileName(0))

            f2.Activate()
        End If

    End Sub

    Private Sub SplitContainer4_Panel2_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles SplitContainer4.PreviewKeyDown


    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Dim moveNum As Integer = 10

        ' The branch order matters: the Ctrl+Shift tests must come before the Shift-only and
        ' Ctrl-only tests, because a Shift-only test is also true while Ctrl is held and would
        ' catch the key first. Ctrl+Shift+arrow moves PictureBox1, Shift+arrow moves the window,
        ' and each step is moveNum = 10 pixels.
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (
            Control.ModifierKeys And Keys.Control) = Keys.Control And
            e.KeyCode = Keys.Up Then
            PictureBox1.Top -= moveNum
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (
            Control.ModifierKeys And Keys.Control) = Keys.Control And
            e.KeyCode = Keys.Right Then
            PictureBox1.Left += moveNum
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (
            Control.ModifierKeys And Keys.Control) = Keys.Control And
            e.KeyCode = Keys.Down Then
            PictureBox1.Top += moveNum
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (
            Control.ModifierKeys And Keys.Control) = Keys.Control And
            e.KeyCode = Keys.Left Then
            PictureBox1.Left -= moveNum
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And
            e.KeyCode = Keys.Up Then
            Me.Top -= moveNum
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And
            e.KeyCode = Keys.Right Then
            Me.Left += moveNum
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And
            e.KeyCode = Keys.Down Then
            Me.Top += moveNum
        ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And
            e.KeyCode = Keys.Left Then
            Me.Left -= moveNum
        ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control And
            e.KeyCode = Keys.Up Then
            ' The same 3500 by 4500 ceiling also guards Ctrl+Down. Once the window has grown past
            ' it, neither key changes its size.
            If Me.Height <= 3500 And Me.Width <= 4500 Then
                Me.Height = Me.Height * appSettings.zoomAmount
                Me.Width = Me.Width * appSettings.zoomAmount
            End If
        ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control And
            e.KeyCode = Keys.Down Then
            If Me.Height <= 3500 And Me.Width <= 4500 Then
                Me.Height = Me.Height / appSettings.zoomAmount
                Me.Width = Me.Width / appSettings.zoomAmount
            End If
        ElseIf e.KeyCode = Keys.Left Then
            ' The flag blocks a second call while FuncPreviousImage is still running, for example
            ' when key repeat raises KeyDown again during a slow image load. The Right branch
            ' guards FuncNextImage the same way.
            If flagFuncPreviousImage = False Then
                flagFuncPreviousImage = True
                FuncPreviousImage()
                flagFuncPreviousImage = False
            End If
        ElseIf e.KeyCode = Keys.Right Then
            If Not (flagFuncNextImage) Then
                flagFuncNextImage = True
                FuncNextImage()
                flagFuncNextImage = False
            End If
        ElseIf e.KeyCode = Keys.Up Then
            ' zoomNum is 2 percent of the current picture height, so each step scales with the
            ' image. For example, a height of 600 gives CInt(6 * 2) = 12.
            zoomNum = CInt((PictureBox1.Height / 100) * 2)
            If PictureBox1.Height < 16500 And PictureBox1.Width < 18500 Then
                FuncZoomIn()
            End If
        ElseIf e.KeyCode = Keys.Down Then
            zoomNum = CInt((PictureBox1.Height / 100) * 2)
            ' Zooming out stops once either side is 150 pixels or less. Zooming in above stops
            ' once the height reaches 16500 or the width reaches 18500.
            If PictureBox1.Height > 150 And PictureBox1.Width > 150 Then
                FuncZoomOut()
            End If
        End If

    End Sub

    Public Sub お気に入りリストを新規作成するToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles お気に入りリストを新規作成するToolStripMenuItem.Click

        If MessageBox.Show("現在のお気に入りリストを削除していいですか", "確認", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then

            ' Every existing list under the root is removed, and then exactly one fresh list is
            ' added. The root node itself is kept.
            TreeView1.Nodes(0).Nodes.Clear()

            Dim nd As TreeNode = TreeView1.Nodes(0)

            Dim nd2 As New TreeNode
            ' The list's Name is a random number turned into text. It is copied into the root's
            ' Tag and into the node's tooltip, so all three hold the same identifier. Randomize
            ' afterwards reseeds the generator for later Rnd calls.
            nd2.Name = (Rnd() * 10000000).ToString()
            nd2.Text = "リスト１"
            nd2.ImageIndex = 3
            nd2.SelectedImageIndex = 3
            nd2.ContextMenuStrip = ctMenuStrip_f1_3
            Randomize()

            nd.Tag = nd2.Name.ToString
            nd2.ToolTipText = nd2.Name

            TreeView1.Nodes(0).Nodes.Add(nd2)
            'この場合TreeViewの最上段にあるNodeをNodes(0)とします。
            ndBookMarkList = nd.Nodes(0)
            nd.Expand()
        End If
    End Sub

    Private Sub TreeView1_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles TreeView1.AfterLabelEdit

        ' e.Label is Nothing when the user cancels the edit or leaves the text unchanged, so
        ' nothing is checked or flagged in that case.
        If Not IsNothing(e.Label) Then

            Dim labelStr As String = e.Label

            ' Labels of 31 or more characters are rejected, so 30 is the longest name allowed.
            ' CancelEdit puts the old text back.
            If labelStr.Length > 30 Then

                MessageBox.Show("リスト名は31文字以上にはできません")
                e.CancelEdit = True
            ElseIf labelStr.Contains("<") Or labelStr.Contains(">") Or labelStr.Contains("""") Or labelStr.Contains("?") Or labelStr.Contains("*") Or labelStr.Contains(":") Or labelStr.Contains("/") Or labelStr.Contains("|") Then
                MessageBox.Show("リスト名に <  >  ""  ?  *  :  /  | を含めることはできません")
                e.CancelEdit = True
            Else
                ' Only an accepted rename sets flagBookMarkChange, which marks the favorites as
                ' modified.
                flagBookMarkChange = True

            End If
        End If

    End Sub
    ''' <summary>
    ''' Counts the nodes currently under the favorites root, down to four levels, plus the nodes of
    ''' copyNd about to be added. modoroNum starts at 1 to count copyNd itself. Example: 4990
    ''' existing nodes plus a copy with 10 descendants gives 4990 + 11 = 5001, which is over 5000,
    ''' so the user is told and False is returned. Nodes deeper than the fourth level are not
    ''' counted on either side.
    ''' </summary>
    Public Function FuncCheckTreeViewNodeCount(ByVal copyNd As TreeNode) As Boolean

        Dim topNd As TreeNode = TreeView1.Nodes(0)
        Dim totalNodeNum As Integer = 0

        For I = 0 To topNd.Nodes.Count - 1
            Dim nd As TreeNode = topNd.Nodes(I)
            totalNodeNum += 1

            For K = 0 To nd.Nodes.Count - 1
                Dim nd2 As TreeNode = nd.Nodes(K)
                totalNodeNum += 1

                For J = 0 To nd2.Nodes.Count - 1
                    Dim nd3 As TreeNode = nd2.Nodes(J)
                    totalNodeNum += 1

                    For M = 0 To nd3.Nodes.Count - 1
                        totalNodeNum += 1

                    Next

                Next

            Next

        Next

        Dim copyTopNd As TreeNode = copyNd
        Dim modoroNum As Integer = 1

        For I = 0 To copyTopNd.Nodes.Count - 1
            Dim nd As TreeNode = copyTopNd.Nodes(I)
            modoroNum += 1

            For K = 0 To nd.Nodes.Count - 1
                Dim nd2 As TreeNode = nd.Nodes(K)
                modoroNum += 1

                For J = 0 To nd2.Nodes.Count - 1
                    Dim nd3 As TreeNode = nd2.Nodes(J)
                    modoroNum += 1

                    For M = 0 To nd3.Nodes.Count - 1
                        modoroNum += 1

                    Next

                Next

            Next

        Next

        If totalNodeNum + modoroNum > 5000 Then
            MessageBox.Show("お気に入りリストのアイテムの数が5000個を超えています")
            FuncCheckTreeViewNodeCount = False
            Exit Function

        Else
            FuncCheckTreeViewNodeCount = True
        End If


    End Function


    Public Function FuncCheckTreeViewNodeCorrect(ByVal topNd As TreeNode) As Boolean
        ' The root must be the favorites node with text "お気に入り", ImageIndex 0 and Name
        ' "rootBookMark", and its tooltip must be at least 3 characters long; otherwise the whole
        ' tree is rejected before any child is looked at.
        If topNd.Text <> "お気に入り" Or topNd.ImageIndex <> 0 Or topNd.Name <> "rootBookMark" Or topNd.ToolTipText.Length < 3 Then

            FuncCheckTreeViewNodeCorrect = False
            Exit Function
        Else
            Dim totalNodeNum As Integer = 0

            For I = 0 To topNd.Nodes.Count - 1
                Dim nd As TreeNode = topNd.Nodes(I)
                totalNodeNum += 1

                ' Nodes on levels one to three are checked by FuncCheckTreeViewNodeImageIndex,
                ' which also checks how each node relates to its parent. The first failure ends
                ' the whole check with False.
                If Not (FuncCheckTreeViewNodeImageIndex(nd)) Then

                    FuncCheckTreeViewNodeCorrect = False
                    Exit Function

                Else

                    For K = 0 To nd.Nodes.Count - 1
                        Dim nd2 As TreeNode = nd.Nodes(K)
                        totalNodeNum += 1

                        If Not (FuncCheckTreeViewNodeImageIndex(nd2)) Then

                            FuncCheckTreeViewNodeCorrect = False
                            Exit Function

                        Else

                            For J = 0 To nd2.Nodes.Count - 1
                                Dim nd3 As TreeNode = nd2.Nodes(J)
                                totalNodeNum += 1

                                If Not (FuncCheckTreeViewNodeImageIndex(nd3)) Then

                                    FuncCheckTreeViewNodeCorrect = False
                                    Exit Function

                                Else

                                    For M = 0 To nd3.Nodes.Count - 1
                                        Dim nd4 As TreeNode = nd3.Nodes(M)
                                        ' Fourth-level nodes may only have image 1 or 2. Their own
                                        ' children are neither counted nor checked.
                                        If nd4.ImageIndex <> 1 And nd4.ImageIndex <> 2 Then

                                            FuncCheckTreeViewNodeCorrect = False
                                            Exit Function
                                        Else
                                            totalNodeNum += 1

                                        End If

                                    Next
                                End If

                            Next
                        End If

                    Next
                End If

            Next

            ' An empty root gives a total of 0 and is rejected. This means a valid tree has at
            ' least one node and at most 5000.
            If totalNodeNum < 1 Or totalNodeNum > 5000 Then

                FuncCheckTreeViewNodeCorrect = False
                Exit Function
            Else
                FuncCheckTreeViewNodeCorrect = True
                Exit Function

            End If

        End If

    End Function

    ''' <summary>
    ''' Every Exit Function returns the default False; True is only reached at the end. Nodes with
    ''' image 1 or 2 must have no children and must not sit under another image-1 or image-2 node.
    ''' Image 3 may have children but has the same parent rule. Any other image index is invalid.
    ''' </summary>
    Private Function FuncCheckTreeViewNodeImageIndex(ByRef nd As TreeNode) As Boolean
        If nd.ImageIndex = 1 Then
            If nd.Nodes.Count >= 1 Then

                Exit Function
            ElseIf nd.Parent.ImageIndex = 1 Or nd.Parent.ImageIndex = 2 Then

                Exit Function
            End If
        ElseIf nd.ImageIndex = 2 Then
            If nd.Nodes.Count >= 1 Then
                Exit Function
            ElseIf nd.Parent.ImageIndex = 1 Or nd.Parent.ImageIndex = 2 Then

                Exit Function
            End If

        ElseIf nd.ImageIndex = 3 Then
            If nd.Parent.ImageIndex = 1 Or nd.Parent.ImageIndex = 2 Then
                Exit Function
            End If
        Else
            Exit Function

        End If
        FuncCheckTreeViewNodeImageIndex = True

    End Function

    Private Sub Timer7_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer7.Tick
        ' The statics persist across ticks: the tick counter picks the ImageList slot, and
        ' clsOldItem is the last request that was drawn.
        Static intTimer7count As Integer = 0
        Static clsOldItem As classDrawThumbnail

        If queClassDrawThumbnail.Count >= 1 Then
            ' Queued requests are collapsed down to the newest one, so a burst of requests between
            ' ticks leads to a single redraw.
            Do While queClassDrawThumbnail.Count >= 2
                queClassDrawThumbnail.Dequeue()
            Loop
            Dim clsItem As classDrawThumbnail = queClassDrawThumbnail.Peek
            ' A request with intNum 0 is replaced by a copy of the previously drawn request, so it
            ' redraws with the last settings. Its empty folder path is then filled from
            ' strCurrentFolderPath.
            If clsItem.intNum = 0 And Not (clsOldItem Is Nothing) Then
                clsItem = clsOldItem.Clone()
            End If
            If clsItem.strCurrentFolderPath = "" Then
                clsItem.strCurrentFolderPath = strCurrentFolderPath
            End If
            ' Slots rotate starting one past the tick count. With three ImageLists, the ticks use
            ' slots 1, 2, 0, 1 and so on.
            clsItem.intListImageList = (intTimer7count + 1) Mod listImageList.Count

            Dim listImageListDummy As New ImageList

            ' The old ImageList in the chosen slot is disposed and replaced by a new one sized to
            ' the thumbnail settings before the redraw, so the redraw starts from an empty list.
            listImageList(clsItem.intListImageList).Dispose()
            listImageListDummy.ImageSize = New Size(appSettings.intThumbnailWidth, _
                                                    appSettings.intThumbnailHeight)
            listImageList(clsItem.intListImageList) = listImageListDummy

            FuncBeforeRedrawListView(clsItem)

            intTimer7count += 1

            clsOldItem = clsItem
            ' The remaining request is removed only after FuncBeforeRedrawListView returns, so it
            ' stays at the head of the queue while it is drawn.
            queClassDrawThumbnail.Dequeue()
        End If

    End Sub
    Private Sub TreeView1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand


    End Sub

    Private Sub TreeView1_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterExpand


    End Sub

    Private Sub TreeView1_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeCollapse


        ' A collapse is cancelled when the gap between the last two mouse presses, measured in
        ' TreeView1_MouseDown, is nonzero and within the system double-click time. Example:
        ' presses 300 ms apart with a 500 ms double-click time keep the node expanded.
        If dblTreeViewDoubleClickTotalMilliSeconde <> 0 And dblTreeViewDoubleClickTotalMilliSeconde <= SystemInformation.DoubleClickTime Then

            e.Cancel = True


        End If

    End Sub

    Private Sub TreeView1_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterCollapse


    End Sub


    Private Sub TreeView1_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView1.MouseDoubleClick
    End Sub


    Private Sub TreeView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick


    End Sub
    Private Sub TreeView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.Click

    End Sub

    Private Sub TreeView1_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView1.MouseClick

    End Sub

    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        Static dtNow0 As Date
        ' dtNow holds the time of the previous press. Shifting it into dtNow0 before reading Now
        ' gives the gap between successive presses in milliseconds.
        Static dtNow As Date = Now
        dtNow0 = dtNow
        dtNow = Now
        dblTreeViewDoubleClickTotalMilliSeconde = (dtNow - dtNow0).TotalMilliseconds
    End Sub
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView1.MouseUp

    End Sub

    Private Sub ヘルプYToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ヘルプYToolStripMenuItem.Click
        ' The help file is looked up only in the executable's own folder.
        If System.IO.File.Exists(Application.StartupPath & "\help.chm") = False Then
            'ファイルが存在しないときは、メッセージを表示する
            MessageBox.Show("実行ファイルと同じフォルダにヘルプファイルが見つかりませんでした")
        Else

            Help.ShowHelp(Me, Application.StartupPath & "\help.chm")
        End If


    End Sub

    Private Sub バージョン情報ZToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles バージョン情報ZToolStripMenuItem.Click
        Dim f4 As New Form4

        f4.ShowDialog(Me)
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' after the dialog returns.
        f4.Dispose()

    End Sub

    Private Sub DirListBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DirListBox1.MouseUp

    End Sub

    Private Sub Timer8_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer8.Tick
        Static i As Integer = 0
        ' f2 is made topmost on the first two ticks. On the second tick the counter reaches 2,
        ' TopMost is cleared, f2 is brought forward and the timer stops itself. The counter goes
        ' back to 0 so the next time the timer is enabled, the same sequence runs again.
        If i <= 1 Then
            f2.TopMost = True
        End If
        i += 1
        If i >= 2 Then
            i = 0
            f2.TopMost = False
            f2.BringToFront()
            f2.BringToFront()
            Timer8.Enabled = False
        End If
    End Sub
End Class
