' Event handlers for the main form's thumbnail pipeline, slideshow and navigation controls.
' Timer1_Tick2 polls shared stage flags and starts the BackAddListView0–4 workers in order, and
' each worker's completion handler adds its finished ListViewItems to ListView1.
' BackCollectFilePath_RunWorkerCompleted fills ListBox2 with the collected paths, so ListBox2
' indexes drive the slideshow and the list views. Button3 starts the Timer2 slideshow, and
' Button4_Click is the common stop routine that every stop path calls. CheckBox2 chooses where an
' image is shown: unchecked sends it to the Form2 instance f2, checked sends it to
' Module7.ShowPicture.
Imports System.Threading
Imports System.IO
Imports System.Xml.XPath
Imports Microsoft.VisualBasic.FileIO


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Only radio mode 2 is acted on. In that mode Button2 cancels thumbnail creation and then
        ' disables itself, so cancel can be pressed once per run.
        If flagForm3RadioButton = 2 Then
            '2つめのボタンの役割はサムネイル作成中止する
            Dim msg As String = ""
            FuncCancelFuncThumbnailBegin(msg)
            ToolStripStatusLabel1.Text = "サムネイル作成を中止しました"
            Button2.Enabled = False
            Return
            'キャンセルボタンを押したことに対する処理
        ElseIf flagForm3RadioButton = 3 Then

        End If
    End Sub

    ''' <summary>
    ''' ListView2 runs in virtual mode, so each item is built on demand from jpgFiles. The item's
    ''' image index is the same as its item index.
    ''' </summary>
    Private Sub ListView2_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ListView2.RetrieveVirtualItem
        'リストビュー作成処理の流れ
        '①アイコンをイメージリストに追加する

        '描かずに終了
        If jpgFiles.Count <= e.ItemIndex Then
            ' An index past the end of jpgFiles still needs an item, because virtual mode requires
            ' one for every index up to VirtualListSize. A placeholder is returned instead.
            e.Item = New ListViewItem("nofilenofile", e.ItemIndex)
            Return
        End If

        Try
            'Boolean型の変数を定義（staticなので初期化は初回のみ）
            Static first As Boolean = False
            first = True

            'コレクションを使用してリストビューを動的表示に変更
            e.Item = DirectCast _
                (New ListViewItem(FuncGetEndName(jpgFiles(e.ItemIndex)), e.ItemIndex), ListViewItem)
            first = False

        Catch ex As Exception
            ' Any failure while building the item is reported in a message box rather than passed
            ' back to the ListView.
            MessageBox.Show("ListView2_RetrieveVirtualItemでエラーが発生しました。　エラーメッセージは" & ex.Message)
        End Try

    End Sub
    Public Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If flagForm1_Shown = True Then
            ' Changes before the form has been shown are ignored, so setting the initial selection
            ' does not trigger a redraw.
            FuncBeforeRedrawListView2(0, "", "", Nothing, Nothing)
        End If
    End Sub
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged


    End Sub
    ''' <summary>
    ''' This path merges four batches of bitmaps into imagelist1, split at num1, num2 and num3. With
    ''' 10 files and num1=3, num2=5, num3=8, thumbnail1 holds files 0–2, thumbnail2 files 3–4,
    ''' thumbnail3 files 5–7 and thumbnail4 files 8–9. Each bitmap is keyed by its path and disposed
    ''' once added.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '1秒ごとに描画前に行う処理　①アイコンをイメージリストに追加する

        If flag1 And flag2 And flag3 And flag4 = True Then
            For i As Integer = 0 To num1 - 1
                imagelist1.Images.Add(jpgFiles(i), thumbnail1(i))
                thumbnail1(i).Dispose()
            Next

            If jpgFiles.Count > 0 Then
                ToolStripStatusLabel1.Text = "サムネイルをリストビューに追加しています" + " " + "１／５"
                ' Update forces a repaint, so the stage text appears while this handler still
                ' blocks the UI thread.
                Me.Update()
            End If

            For i As Integer = num1 To num2 - 1
                imagelist1.Images.Add(jpgFiles(i), thumbnail2(i - num1))
                thumbnail2(i - num1).Dispose()
            Next

            If jpgFiles.Count > 0 Then
                ToolStripStatusLabel1.Text = "サムネイルをリストビューに追加しています" + " " + "２／５"
                Me.Update()
            End If

            For i As Integer = num2 To num3 - 1
                imagelist1.Images.Add(jpgFiles(i), thumbnail3(i - num2))
                thumbnail3(i - num2).Dispose()
            Next

            If jpgFiles.Count > 0 Then
                ToolStripStatusLabel1.Text = "サムネイルをリストビューに追加しています" + " " + "３／５"
                Me.Update()
            End If

            For i As Integer = num3 To jpgFiles.Count - 1
                imagelist1.Images.Add(jpgFiles(i), thumbnail4(i - num3))
                thumbnail4(i - num3).Dispose()
            Next

            If jpgFiles.Count > 0 Then
                ToolStripStatusLabel1.Text = "サムネイルをリストビューに追加しています" + " " + "４／５"
                Me.Update()
            End If

            ' Item i uses image index i. That matches jpgFiles(i) only if imagelist1 was empty
            ' before the four loops ran.
            For i As Integer = 0 To jpgFiles.Count - 1
                Dim itemText As String = FuncGetEndName(jpgFiles(i))
                ' When the setting is off, items are added with empty captions, so only the
                ' thumbnails show.
                If appSettings.flagForm3CheckBox1 = False Then
                    itemText = ""
                End If
                ListView1.Items.Add(itemText, i)
            Next

            Button2.Enabled = False
            Timer1.Enabled = False

            ' The sleep blocks the UI thread before the list and Button1 are re-enabled.
            System.Threading.Thread.Sleep(400)

            ListBox1.Enabled = True
            Button1.Enabled = True

            FunkToolStripStatusLabel1_FileNum()
        Else

            Dim allCount As Integer = jpgFiles.Count
            ' Until all four batches are flagged done, the status bar shows how many thumbnails
            ' are finished against the total, for example 120／300.
            Dim loadCount As Integer = thumbnail1Count + thumbnail2Count + thumbnail3Count + thumbnail4Count
            Dim msg As String = loadCount.ToString + "／" + allCount.ToString + "のサムネイル画像を作成し終わりました"
            ToolStripStatusLabel1.Text = msg

        End If

    End Sub
    ''' <summary>
    ''' This is a staged state machine that runs on every Timer1 tick. Stage k (0–4) starts only
    ''' when flagk is set, flagkAddListView is still false, and every earlier stage's AddListView
    ''' flag is true. flagkBeginAddListView keeps a stage from starting on a second tick. The
    ''' timer's Tag must hold the classDrawThumbnail for this run.
    ''' </summary>
    Private Sub Timer1_Tick2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim drawThumbnailLocal As classDrawThumbnail = CType(CType(sender, System.Windows.Forms.Timer).Tag, classDrawThumbnail)

        If flag0 = True = True And flag0AddListView = False Then
            If flag0BeginAddListView = False Then
                flag0BeginAddListView = True
                ' Each worker gets a clone, not the object held by the timer's Tag.
                Dim drawThumbnailClone As classDrawThumbnail = drawThumbnailLocal.Clone
                ' If the worker is still busy, nothing starts on this tick. The Begin flag stays
                ' set until that worker's completed handler clears it, and the stage can run again
                ' after that.
                If BackAddListView0.IsBusy = False Then
                    BackAddListView0.RunWorkerAsync(drawThumbnailClone)
                End If
            End If
        ElseIf flag0 = True = True And flag0AddListView = True And flag1 = True And flag1AddListView = False Then
            If flag1BeginAddListView = False Then
                flag1BeginAddListView = True
                Dim drawThumbnailClone As classDrawThumbnail = drawThumbnailLocal.Clone
                If BackAddListView1.IsBusy = False Then
                    BackAddListView1.RunWorkerAsync(drawThumbnailClone)
                End If
            End If
        ElseIf flag0 = True And flag0AddListView = True And flag1 = True And flag1AddListView = True And flag2 = True And flag2AddListView = False Then

            If flag2BeginAddListView = False Then
                flag2BeginAddListView = True
                Dim drawThumbnailClone As classDrawThumbnail = drawThumbnailLocal.Clone

                If BackAddListView2.IsBusy = False Then
                    BackAddListView2.RunWorkerAsync(drawThumbnailClone)
                End If
            End If
        ElseIf flag0 = True And flag0AddListView = True And flag1 = True And flag1AddListView = True And flag2 = True And flag2AddListView = True And flag3 = True And flag3AddListView = False Then

            If flag3BeginAddListView = False Then

                ' Stage 3 is the only stage that sets ListView1's large image list first, choosing
                ' it with the index stored in the thumbnail object.
                ListView1.LargeImageList = listImageList(drawThumbnailLocal.intListImageList)
                flag3BeginAddListView = True

                Dim drawThumbnailClone As classDrawThumbnail = drawThumbnailLocal.Clone
                If BackAddListView3.IsBusy = False Then
                    BackAddListView3.RunWorkerAsync(drawThumbnailClone)
                End If
            End If
        ElseIf flag0 = True And flag0AddListView = True And flag1 = True And flag1AddListView = True And flag2 = True And flag2AddListView = True And flag3 = True And flag3AddListView = True And flag4 = True And flag4AddListView = False Then

            If flag4BeginAddListView = False Then
                flag4BeginAddListView = True
                Dim drawThumbnailClone As classDrawThumbnail = drawThumbnailLocal.Clone
                If BackAddListView4.IsBusy = False Then
                    BackAddListView4.RunWorkerAsync(drawThumbnailClone)
                End If
            End If

        ElseIf flag0 = True And flag0AddListView = True And flag1 = True And flag1AddListView = True And flag2 = True And flag2AddListView = True And flag3 = True And flag3AddListView = True And flag4 = True And flag4AddListView = True Then

            ' All five stages have added their items, so the pipeline is shut down. Cancel is
            ' disabled, the timer stops, and after a short pause on the UI thread the file list
            ' and Button1 are usable again.
            Button2.Enabled = False
            Timer1.Enabled = False

            System.Threading.Thread.Sleep(200)

            ListBox1.Enabled = True
            Button1.Enabled = True

            FunkToolStripStatusLabel1_FileNum()
        Else

            Dim allCount As Integer = jpgFiles.Count
            Dim loadCount As Integer = thumbnail1Count + thumbnail2Count + thumbnail3Count + thumbnail4Count
            Dim msg As String = loadCount.ToString + "／" + allCount.ToString + "のサムネイル画像を作成し終わりました"
            ToolStripStatusLabel1.Text = msg
        End If

    End Sub

    ''' <summary>
    ''' This handler runs after the file-path worker. It returns without touching the UI if that
    ''' worker was cancelled or a cancel is pending.
    ''' </summary>
    Public Sub BackCollectFilePath_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If BackCollectFilePath.CancellationPending Then
            Return
        End If

        If e.Cancelled Then
            Return
        End If
        Dim m_drawThumbnail As classDrawThumbnail = CType(e.Result, classDrawThumbnail)
        Dim cntForeach As Integer = 0

        ' Each collected file is numbered in list order. ListBox2 is appended to, not cleared, so
        ' a ListBox2 index equals the number given by indexNoSet only if ListBox2 starts empty.
        For Each fileClass As FileListClass In fileListArrayList
            If BackCollectFilePath.CancellationPending Then
                Return
            End If
            If e.Cancelled Then
                Return
            End If
            fileClass.indexNoSet(cntForeach)
            ListBox2.Items.Add(fileClass.fullFileName)
            cntForeach = cntForeach + 1

        Next
        If ListBox2.Items.Count > 0 Then
            ' Selecting the first entry gives the slideshow and the viewers a valid current index.
            ListBox2.SelectedIndex = 0
        End If
        flagBackCollectFilePathComplete = True

        'ListView1に追加
        If BackCollectFilePath.CancellationPending = True AndAlso e.Cancelled = True Then

        Else
            ' The thumbnail redraw starts only after the path list is complete and flagged.
            FuncRedrawListView(m_drawThumbnail)
        End If
        If e.Cancelled Then
            Return
        End If


    End Sub
    Public Sub Back2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The busy flag is cleared whether the worker finished or was cancelled.
        flagBack2Busy = False

        If e.Cancelled Then
            Return
        End If
    End Sub
    Public Sub Back3_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        flagBack3Busy = False

        If e.Cancelled Then
            Return
        End If
    End Sub
    Public Sub Back0_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        flagBack0Busy = False

        If e.Cancelled Then
            Return
        End If
    End Sub
    Public Sub Back1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        flagBack1Busy = False

        If e.Cancelled Then
            Return
        End If
    End Sub
    Public Sub Back4_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        flagBack4Busy = False

        If e.Cancelled Then
            Return
        End If
    End Sub
    ''' <summary>
    ''' Cancellation or a null result clears the Begin flag, so Timer1_Tick2 can start stage 0 again
    ''' on a later tick.
    ''' </summary>
    Public Sub BackAddListView0_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Cancelled Then
            flag0BeginAddListView = False
            Return
        End If
        If e.Result Is Nothing Then
            flag0BeginAddListView = False
            Return
        End If

        Dim m_drawThumbnail As classDrawThumbnail = CType(e.Result, classDrawThumbnail)

        Try
            ' BeginUpdate and EndUpdate suspend repainting, so the whole batch is drawn once
            ' instead of once per item. Exceptions from the add are ignored.
            ListView1.BeginUpdate()
            ListView1.Items.AddRange(m_drawThumbnail.items.ToArray)

            ListView1.EndUpdate()

        Catch ex As Exception

        End Try

        ' Clearing the flag after a successful add means Timer1_Tick2 starts stage 0 again unless
        ' flag0AddListView is true by the next tick. The status bar then goes back to the saved
        ' default text.
        flag0BeginAddListView = False
        ToolStripStatusLabel1.Text = strToolStripStatusLabel1

        If e.Cancelled Then

            Return
        End If
    End Sub
    Public Sub BackAddListView1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Stage 1 follows the same pattern as stage 0. It also shows progress text and calls
        ' Update so the text is painted before the add blocks the UI thread.
        If e.Cancelled Then
            flag1BeginAddListView = False
            Return
        End If
        If e.Result Is Nothing Then
            flag1BeginAddListView = False
            Return
        End If

        Dim m_drawThumbnail As classDrawThumbnail = CType(e.Result, classDrawThumbnail)

        Try
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加しています　１／４"
            ' Without Update, the text would not be painted before the add finishes.
            Me.Update()
            ListView1.BeginUpdate()
            ListView1.Items.AddRange(m_drawThumbnail.items.ToArray)

            ListView1.EndUpdate()
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加し終わりました　１／４"
            Me.Update()

        Catch ex As Exception
        End Try

        flag1BeginAddListView = False
        ' The default status text immediately replaces the "finished" message, so that message is
        ' visible only during the repaint forced above.
        ToolStripStatusLabel1.Text = strToolStripStatusLabel1

        If e.Cancelled Then
            Return
        End If
    End Sub
    Public Sub BackAddListView2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Stage 2 works the same way as stage 1, with its own Begin flag.
        If e.Cancelled Then
            flag2BeginAddListView = False
            Return
        End If
        If e.Result Is Nothing Then
            flag2BeginAddListView = False
            Return
        End If

        Dim m_drawThumbnail As classDrawThumbnail = CType(e.Result, classDrawThumbnail)

        Try
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加しています　２／４"
            Me.Update()

            ListView1.BeginUpdate()
            ListView1.Items.AddRange(m_drawThumbnail.items.ToArray)

            ListView1.EndUpdate()
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加し終わりました　２／４"
            Me.Update()

        Catch ex As Exception
        End Try

        flag2BeginAddListView = False
        ToolStripStatusLabel1.Text = strToolStripStatusLabel1

        If e.Cancelled Then
            Return
        End If
    End Sub
    ''' <summary>
    ''' Stage 3 works the same way, but sets its progress text without forcing a repaint.
    ''' </summary>
    Public Sub BackAddListView3_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Cancelled Then
            flag3BeginAddListView = False
            Return
        End If
        If e.Result Is Nothing Then
            flag3BeginAddListView = False
            Return
        End If

        Dim m_drawThumbnail As classDrawThumbnail = CType(e.Result, classDrawThumbnail)

        Try
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加しています　３／４"
            ListView1.BeginUpdate()
            ListView1.Items.AddRange(m_drawThumbnail.items.ToArray)

            ListView1.EndUpdate()
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加し終わりました　３／４"

        Catch ex As Exception
        End Try

        flag3BeginAddListView = False
        ToolStripStatusLabel1.Text = strToolStripStatusLabel1

        If e.Cancelled Then
            Return
        End If
    End Sub
    ''' <summary>
    ''' Stage 4 works the same way as stage 3 and is the last batch. After it, Timer1_Tick2 can
    ''' reach its shutdown branch.
    ''' </summary>
    Public Sub BackAddListView4_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Cancelled Then
            flag4BeginAddListView = False
            Return
        End If
        If e.Result Is Nothing Then
            flag4BeginAddListView = False
            Return
        End If

        Dim m_drawThumbnail As classDrawThumbnail = CType(e.Result, classDrawThumbnail)

        Try
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加しています　４／４"
            ListView1.BeginUpdate()
            ListView1.Items.AddRange(m_drawThumbnail.items.ToArray)

            ListView1.EndUpdate()
            ToolStripStatusLabel1.Text = "サムネイルウィンドウに画像を追加し終わりました　４／４"

        Catch ex As Exception
        End Try

        flag4BeginAddListView = False
        ToolStripStatusLabel1.Text = strToolStripStatusLabel1

        If e.Cancelled Then

            Return
        End If

    End Sub
    Public Sub BackAddListViewAll_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Cancelled Then Return

    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The interval is reloaded from settings and the tick counter is reset, so the first tick
        ' shows the current image instead of advancing.
        Timer2.Interval = appSettings.intForm1Timer2Interval
        intForm1Timer2_TickCount = 0
        Dim result As DialogResult
        Dim selectedIndexListBox2 As Integer = ListBox2.SelectedIndex
        ' If the last entry is already selected, the user chooses between restarting at the first
        ' item and stopping at once.
        If ListBox2.Items.Count > 0 And selectedIndexListBox2 = ListBox2.Items.Count - 1 Then
            result = MessageBox.Show("最後の項目が選択されています。" + _
                "最初から再生しますか？", _
                "確認", _
                MessageBoxButtons.YesNo)
            If result = DialogResult.Yes Then
                ListBox2.SetSelected(0, True)
            Else
                'スライドショーボタン押したときの処理
                Button4_Click(sender, e)
                Return
            End If
        End If

        If ListBox2.Items.Count > 0 Then
            Timer2.Enabled = True
            ' result is None unless the prompt was answered Yes, so Form2 is brought forward only
            ' after a restart from the first item.
            If flagForm2Open And result = DialogResult.Yes Then
                f2.Activate()
            End If
            ' Controls that would change the file list are locked while the slideshow runs.
            ' Button4_Click unlocks them.
            Button1.Enabled = False
            ComboBox1.Enabled = False
            ComboBox2.Enabled = False
        Else
            ToolStripStatusLabel1.Text = "スライドショーを開始できませんでした"
        End If

    End Sub
    ''' <summary>
    ''' The slideshow advances on each tick. Tick 0 shows the current selection, and later ticks
    ''' move to the next image. When the end is reached, the show either wraps to item 0 or stops,
    ''' depending on flagForm3CheckBox2.
    ''' </summary>
    Public Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        'スライドショーの回転処理
        If ListView1.Visible = True And ListView1.Items.Count <= 0 Then
            Timer2.Enabled = False
            Button4_Click(sender, e)
            Return
        ElseIf ListView2.Visible = True And ListView2.Items.Count <= 0 Then
            Timer2.Enabled = False
            Button4_Click(sender, e)
            Return
        ElseIf ListView3.Visible = True And ListView3.Items.Count <= 0 Then
            Timer2.Enabled = False
            Button4_Click(sender, e)
            Return
        End If
        Button3.Enabled = False


        ' In windowed mode, Form2 is created and shown on the first tick that needs it.
        If CheckBox2.Checked = False And flagForm2Open = False Then
            FuncCreateForm2Instance()
            flagForm2Open = True
            f2.Show()
        End If
        If CheckBox2.Checked Then
            If intForm1Timer2_TickCount = 0 Then
                intForm1Timer2_TickCount += 1
                FuncCurrentIndexShowPicture()
            Else
                intForm1Timer2_TickCount += 1
                If Module7.FuncNextImage() = False Then
                    If appSettings.flagForm3CheckBox2 = True Then
                        ' Setting the counter to 1 instead of 0 makes the next tick advance rather
                        ' than show item 0 a second time.
                        intForm1Timer2_TickCount = 1
                        ListBox2.SetSelected(0, True)
                        ' The focused and selected item is moved to the first entry of the list
                        ' view that matches the current mode: 1 is ListView3, 2 is ListView1, 3 is
                        ' ListView2.
                        If FuncCheckComboBoxAndSetFlag() = 1 Then
                            ListView3.Items.Item(0).Focused = True
                            ListView3.Items.Item(0).Selected = True
                        ElseIf FuncCheckComboBoxAndSetFlag() = 2 Then
                            ListView1.Items.Item(0).Focused = True
                            ListView1.Items.Item(0).Selected = True
                        ElseIf FuncCheckComboBoxAndSetFlag() = 3 Then
                            ListView2.Items.Item(0).Focused = True
                            ListView2.Items.Item(0).Selected = True
                        End If

                        FuncCurrentIndexShowPicture()
                    Else
                        Timer2.Enabled = False
                        intForm1Timer2_TickCount = 0
                        'スライドショーボタン押したときの処理
                        Button4_Click(sender, e)
                        Return
                    End If
                End If
            End If
        Else
            If intForm1Timer2_TickCount = 0 Then
                intForm1Timer2_TickCount += 1
                FuncCurrentIndexShowPicture()
            Else
                intForm1Timer2_TickCount += 1
                ' This branch matches the one above, but advances through Form2 instead of
                ' Module7.
                If f2.FuncNextImage() = False Then
                    If appSettings.flagForm3CheckBox2 = True Then
                        intForm1Timer2_TickCount = 1
                        ListBox2.SetSelected(0, True)
                        If FuncCheckComboBoxAndSetFlag() = 1 Then
                            ListView3.Items.Item(0).Focused = True
                            ListView3.Items.Item(0).Selected = True
                        ElseIf FuncCheckComboBoxAndSetFlag() = 2 Then
                            ListView1.Items.Item(0).Focused = True
                            ListView1.Items.Item(0).Selected = True
                        ElseIf FuncCheckComboBoxAndSetFlag() = 3 Then
                            ListView2.Items.Item(0).Focused = True
                            ListView2.Items.Item(0).Selected = True
                        End If

                        FuncCurrentIndexShowPicture()
                    Else
                        Timer2.Enabled = False
                        intForm1Timer2_TickCount = 0
                        'スライドショーボタン押したときの処理
                        Button4_Click(sender, e)
                        Return
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' This is the single stop routine for the slideshow. It stops Timer2, unlocks the controls
    ''' that Button3_Click and Timer2_Tick disabled, and returns focus to this form.
    ''' </summary>
    Public Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Timer2.Enabled = False

        Button3.Enabled = True
        Button1.Enabled = True
        ComboBox1.Enabled = True
        ComboBox2.Enabled = True

        Me.Activate()
    End Sub


    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged


    End Sub

    Private Sub ListView2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView2.SelectedIndexChanged

    End Sub

    Private Sub ListView2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView2.Click

    End Sub

    Private Sub ListView2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView2.KeyDown
        ' Any key press forces a repaint of the virtual list.
        ListView2.Invalidate()
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged


        ' The form caption is saved before the redraw and put back afterwards.
        Dim oldToolstripStatusText As String = Me.Text

        strVirtualThumbnailBegin = ""
        ' The selected index is stored as the sort pattern. The redraw then rebuilds the list in
        ' that order.
        flagSortPettern = ComboBox2.SelectedIndex


        FuncBeforeRedrawListView2(0, "", "", Nothing, Nothing)
        ListView2.Invalidate()
        Me.Text = oldToolstripStatusText  '再描画後に表示されていたものを書き直し
    End Sub

    Private Sub DriveListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DriveListBox1.SelectedIndexChanged
        ' Drive changes are handled only when the flag is false.
        If flagDirectryListBoxChangeOnOutsidePictureClick = False Then
            Try
                oldDirListBox1Path = DirListBox1.Path
                ' Moving the directory list to the new drive can throw, for example for an invalid
                ' path. On failure, both controls are put back to the previous drive and folder.
                DirListBox1.Path = DriveListBox1.Drive

            Catch ex As Exception
                MessageBox.Show(ex.Message, "エラー",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' System.ArgumentException: パスが無効です。

                '一つ前に戻す
                DriveListBox1.Drive = oldDrive

                DirListBox1.Path = oldDirListBox1Path

                Return

            End Try
            DirListBox1_SelectedIndexChanged(sender, Nothing)
            ' oldDrive is recorded only after a successful switch, so it always names the last
            ' drive that worked.
            oldDrive = DriveListBox1.Drive

        End If

    End Sub

    Private Sub DirListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DirListBox1.SelectedIndexChanged


    End Sub
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged

        If CheckBox1.Checked = False Then
            TreeView1.Visible = False
        Else
            TreeView1.Visible = True
        End If

        ' The split container and list views are resized after the tree is shown or hidden, so
        ' they take up or give back its space.
        FuncSplitContainer3AutoSizeChange()
        FuncListViewSizeAutoChange(Me)
    End Sub

    Private Sub SplitContainer3_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer3.SplitterMoved
        FuncDirListBoxSizeAutoChange(Me)
    End Sub


    ''' <summary>
    ''' A double-click opens the selected item. Without full-screen mode it goes to Form2, and with
    ''' full-screen mode it goes to Module7.
    ''' </summary>
    Private Sub ListView3_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListView3.MouseDoubleClick
        With ListView3
            If .SelectedItems.Count <> 0 Then

                If CheckBox2.Checked = False Then
                    If flagForm2Open = False Then

                        FuncCreateForm2Instance()

                        flagForm2Open = True
                        f2.Show()
                    End If

                    If f2.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                        ' A minimized Form2 is restored to the window state saved in
                        ' preWindowState before the picture is shown.
                        f2.WindowState = preWindowState
                    End If

                    'リストビューをダブルクリックしたら、前後の設定に合わせて表示する
                    ListBox2.SetSelected(ListView3.SelectedItems(0).Index, True)
                    ' The FilePath column holds the full path, so ListView3 items need at least two
                    ' subitems.
                    Dim fullNameString As String = .SelectedItems(0).SubItems(entListView3FileNumber.FilePath).Text
                    f2.ShowPicture(fullNameString)

                Else
                    If ListView3.SelectedItems.Count <> 0 Then
                        ' In full-screen mode, the path is read from ListBox2 at the same index.
                        ' This relies on ListView3 and ListBox2 holding the files in the same
                        ' order.
                        Dim intListView3_Index As Integer = ListView3.SelectedItems(0).Index
                        '今フォーム1上で操作しているので問題回避として特別に全画面に移るときに非表示に設定して、ShowPicture終了時にハンドルされて終わる仕組みにしておくこと
                        Dim path As String = ListBox2.Items.Item(intListView3_Index).ToString

                        ListBox2.SetSelected(ListView3.SelectedItems(0).Index, True)
                        Module7.ShowPicture(path)

                    End If

                End If
            End If
        End With
    End Sub

    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        '右クリックされたときにノードを選択する。
        Me.TreeView1.SelectedNode = e.Node
        ' Any click selects the node first, so a right-click menu acts on the node that was
        ' clicked.
        Me.TreeView1.Focus()

        '右クリックのときにコンテキストメニュー表示
        If e.Button = MouseButtons.Right Then
            ' Every node that is right-clicked must have its ContextMenuStrip set.
            e.Node.ContextMenuStrip.Show()
        End If

    End Sub
    ''' <summary>
    ''' Left double-clicks act by the node's image index. Index 1 is a file whose full path is in
    ''' the tooltip. Index 2 is a folder whose parent node's text is the root. Index 3 is a folder
    ''' whose subfolders are added as child nodes.
    ''' </summary>
    Friend Sub TreeView1_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseDoubleClick


        e.Node.Expand()
        If e.Button = MouseButtons.Left Then
            '左ダブルクリックされたときの処理
            'ファイル（イメージインデックス１のもの）を表示する処理
            If Button3.Enabled = False Then
                ' A disabled Button3 means a slideshow is running, so it is stopped before the new
                ' picture is shown.
                Button4_Click(sender, e)

            End If
            If e.Node.ImageIndex = 1 Then
                If CheckBox2.Checked = True Then
                    If IO.File.Exists(e.Node.ToolTipText) = False Then
                        MessageBox.Show("'" & e.Node.ToolTipText & "'は存在しません。")
                        PictureBox1.Image = CType(imgError.Clone, Image)
                        Return
                    End If
                    Module7.ShowPicture(e.Node.ToolTipText)
                Else
                    If flagForm2Open = False Then
                        ' Form2 is opened before the existence check, so the error image can be
                        ' shown on it.
                        FuncCreateForm2Instance()
                        f2.Show()
                        flagForm2Open = True
                    End If
                    If IO.File.Exists(e.Node.ToolTipText) = False Then
                        MessageBox.Show("'" & e.Node.ToolTipText & "'は存在しません。")
                        f2.PictureBox1.Image = CType(imgError.Clone, Image)
                        f2.BringToFront()
                        Return
                    End If
                    f2.ShowPicture(e.Node.ToolTipText)
                End If
                'フォルダ（イメージインデックス２のもの）のディレクトリを表示する処理
            ElseIf e.Node.ImageIndex = 2 Then
                Dim path As String = e.Node.ToolTipText
                ' A node with image index 2 must have a parent, because the parent's text is
                ' passed on as the root.
                Dim strVirtualThumbnailRoot As String = e.Node.Parent.Text
                If IO.Directory.Exists(path) = False Then
                    MessageBox.Show("フォルダ " & path & "は見つかりません。")
                    Return
                End If
                FuncBeforeRedrawListView2(2, path, strVirtualThumbnailRoot, Nothing, Nothing)


            ElseIf e.Node.ImageIndex = 3 Then
                'フォルダ（イメージインデックス３のもの）をダブルクリックしたときの処理(選択ノードのサブフォルダを表示する→子ノードに新しいノード追加でＯＫ)
                FuncBeforeRedrawListView2(3, "", "", e.Node, Nothing)
                e.Node.Expand()

            End If
            ' Hiding and then showing the list view for the current mode forces it to relayout
            ' with the new contents.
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


    End Sub


End Class
