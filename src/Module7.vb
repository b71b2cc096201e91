' Loads picture files into Form1.PictureBox1 and steps through the file list in ListBox2, keeping
' the ListView chosen by flagForm3RadioButton in step (1 uses ListView3, 2 uses ListView1, 3 uses
' ListView2). It computes where the image is actually painted inside a PictureBox, and uses that
' for mouse hit tests and zoom limits. A mouse press arms timers, and their tick handlers keep
' moving backward or forward and call ShowPicture. ShowPicture's error paths stop those timers and
' clear their flags. State passes through shared flags such as flagTimer2, flagTimer3,
' flagMouseDownLeftOrRight and flagMouseLongDown rather than through parameters. The module also
' adds bookmark nodes to a TreeView and positions PictureBox2 as a strip at the top of
' SplitContainer4.Panel2.
Imports System.Linq
Imports System.Windows.Forms
Imports System.IO

Module Module7
    Dim displayHeight As Integer
    Dim displayWidth As Integer
    Dim form2Height As Integer
    Dim form2Width As Integer
    '画像の実際のサイズを保存する変数
    Dim imageHeight As Integer
    ''' <summary>
    ''' Together with imageHeight, holds the pixel size of the last image ShowPicture displayed,
    ''' read after a successful load or after the error image is put in.
    ''' </summary>
    Dim imageWidth As Integer

    ''' <summary>
    ''' The Zoom branch of ImageRectangleFromSizeMode declares its own local ratio, so that branch
    ''' never reads or writes this field.
    ''' </summary>
    Dim ratio As Double


    Private _form2Instance As Form2
    Private Const SRCCOPY As Integer = &HCC0020 '= 13369376
    ''' <summary>
    ''' Win32 imports: MoveWindow sets a window's position and size, and BitBlt copies a pixel block
    ''' between device contexts using a raster-operation code such as SRCCOPY.
    ''' </summary>
    Private Declare Function MoveWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
    Private Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean


    '------------------------------------------------------------------
    '
    '10_09変更箇所
    '
    '------------------------------------------------------------------
    ' PictureBoxコントロールのSizeModeプロパティの値によって、
    '画像が描画されるのに使用されている領域を返す
    Public Function ImageRectangleFromSizeMode(ByVal pbox As PictureBox) As Rectangle
        '画像が描画されている部分の大きさを格納する変数
        Dim rect As Rectangle = DeflateRect(pbox.ClientRectangle, pbox.Padding)

        '画像が設定されていないときは、余白を除いた領域を返す
        If pbox.Image Is Nothing Then Return rect

        ' A SizeMode not listed here, such as StretchImage, keeps the padded client rectangle,
        ' because the image fills that whole area.
        Select Case pbox.SizeMode
            ' Only the size changes, so the rectangle keeps the padded origin set by DeflateRect.
            Case PictureBoxSizeMode.Normal, PictureBoxSizeMode.AutoSize

                'Locationプロパティは無視されることに注意。
                '"0, 0"と"Padding.Left, Padding.Top"のいずれか大きい方の
                '座標に描画される
                rect.Size = pbox.Image.Size
            ' Centres the image inside the padded area; a negative offset results when the image
            ' is larger than the box.
            Case PictureBoxSizeMode.CenterImage

                'Locationプロパティは無視される
                rect.X += (rect.Width - pbox.Image.Width) / 2
                ' The Double half-difference is rounded back to Integer; e.g. 300 - 101 = 199, and
                ' 199 / 2 = 99.5, which becomes 100 by round-half-to-even.
                rect.Y += (rect.Height - pbox.Image.Height) / 2
                rect.Size = pbox.Image.Size
            ' Position and scale are taken from the full ClientRectangle rather than the padded
            ' rect.
            Case PictureBoxSizeMode.Zoom

                '縦横比を固定して拡大縮小
                Dim imageSize As Size = pbox.Image.Size
                ' Takes the smaller scale factor so the whole image fits; e.g. client 800x600 and
                ' image 1600x900 give 0.5 and 0.667, so ratio = 0.5.
                Dim ratio As Single = Math.Min(pbox.ClientRectangle.Width / imageSize.Width, pbox.ClientRectangle.Height / imageSize.Height)
                '上下に黒をつける場合

                If pbox.ClientRectangle.Width / imageSize.Width < pbox.ClientRectangle.Height / imageSize.Height Then
                    ' Set when the width limits the scale, which leaves empty bands above and
                    ' below; with the example above, 0.5 < 0.667 gives True.
                    flagMargin = True
                Else
                    flagMargin = False
                End If
                rect.Width = imageSize.Width * ratio
                rect.Height = imageSize.Height * ratio
                ' With the example above, the rect becomes 800x450 at X = 0 and Y = (600 - 450) /
                ' 2 = 75.
                rect.X = (pbox.ClientRectangle.Width - rect.Width) / 2
                rect.Y = (pbox.ClientRectangle.Height - rect.Height) / 2
        End Select
        Return rect
    End Function

    '四辺が縮小されたRectangleを返す
    Private Function DeflateRect(ByVal rect As Rectangle, ByVal padding As Padding) As Rectangle
        ' Padding.Horizontal is Left + Right and Vertical is Top + Bottom; e.g. 200x100 with
        ' padding 5 on every side gives 190x90 at (5,5).
        rect.X += padding.Left
        rect.Y += padding.Top
        rect.Width -= padding.Horizontal
        rect.Height -= padding.Vertical
        Return rect
    End Function

    ' A still picture is shown as a 32-bit copy, since Mono's libgdiplus corrupts its heap
    ' rotating a drawn 24-bit image (JPEG, BMP), and its file is closed once the copy is made; an
    ' animated picture is shown itself, so that it plays, and its file stays open while it is shown.
    Public Function ImageFromFileToShow(ByVal str As String) As Image
        Dim img As Image = Image.FromFile(str)
        ' The animated image is returned as is, and the caller then owns it together with its open
        ' file.
        If ImageAnimator.CanAnimate(img) Then Return img
        ' New Bitmap draws the pixels into a new bitmap before Using disposes the loaded image.
        Using img
            Return New Bitmap(img)
        End Using
    End Function

    Public Function ShowPicture(ByVal str As String) As Boolean

        ' A Nothing path returns False without touching the form, so callers can pass
        ' ListBox2.SelectedItem directly even when nothing is selected.
        If str Is Nothing Then Return False ' no item selected: nothing to show, and no message
        Try
            Form1.PictureBox1.Image = ImageFromFileToShow(str)
            ' -40 moves PictureBox2's top edge above the visible area; the OutOfMemoryException
            ' path does the same.
            Form1.PictureBox2.Top = -40
        Catch ex As System.IO.FileNotFoundException
            ' The file is gone, so long-press navigation is stopped: the cursor is reset, Timer6,
            ' Timer4 and Timer5 are disabled, and the button code is cleared.
            flagMouseLongDown = False
            Form1.PictureBox1.Cursor = Cursors.Default
            Form1.Timer6.Enabled = False
            flagMouseDownLeftOrRight = 0
            If Form1.Timer4.Enabled = True Then
                Form1.Timer4.Enabled = False
                ' Clearing flagTimer2 makes Timer2_Tick skip its first tick again the next time it
                ' starts; flagTimer3 does the same for Timer3_Tick.
                flagTimer2 = False
            End If
            If Form1.Timer5.Enabled = True Then
                Form1.Timer5.Enabled = False
                flagTimer3 = False
            End If

            Dim result As DialogResult =
                MessageBox.Show("ディレクトリ内に表示できる画像ファイルがありません", "確認",
                                MessageBoxButtons.OK)
            ' Returns True after the message without updating the title, Label1 or the stored
            ' image size.
            Return True
        Catch ex As System.OutOfMemoryException
            flagMouseLongDown = False
            Form1.PictureBox1.Cursor = Cursors.Default
            Form1.Timer6.Enabled = False
            flagMouseDownLeftOrRight = 0
            If Form1.Timer4.Enabled = True Then
                Form1.Timer4.Enabled = False
                flagTimer2 = False
            End If
            If Form1.Timer5.Enabled = True Then
                Form1.Timer5.Enabled = False
                flagTimer3 = False
            End If
            ' The message is shown only when Timer2 is not running, so continuous stepping is not
            ' interrupted by a dialog.
            If Form1.Timer2.Enabled = False Then
                Form1.Activate()
                MessageBox.Show("ファイルを開けません", "確認",
                                MessageBoxButtons.OK)
            End If

            Form1.PictureBox2.Top = -40
            ' A clone is shown so that the PictureBox holds its own copy of imgError; execution
            ' then falls through to the normal title and size update.
            Form1.PictureBox1.Image = DirectCast(imgError.Clone(), Image)

        Catch
            ' Any other failure returns False, and the message is suppressed while Timer2 is
            ' running.
            If Form1.Timer2.Enabled = False Then MessageBox.Show("ファイルを開けません", "確認", MessageBoxButtons.OK)
            Return False
        End Try

        Form1.Text = str
        ' Stores the displayed image's dimensions, which are those of the error image when that
        ' branch ran.
        imageHeight = Form1.PictureBox1.Image.Height
        imageWidth = Form1.PictureBox1.Image.Width
        Form1.Label1.Text = str

        ' When this setting is on, the picture is refitted to the window after each load.
        If appSettings.flagForm3CheckBox5 = True Then
            Form1.FuncPictureSizeFitWindowSizeOnForm1()
        End If

        Return True
    End Function


    Public Sub PictureBox1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        ' differentX/differentY keep the press point in PictureBox1 client coordinates;
        ' Timer1_Tick refreshes them.
        Dim cursorOnForm1 As Point = Cursor.Position
        Dim cursorOnPictureBox As Point = Form1.PictureBox1.PointToClient(cursorOnForm1)
        differentX = cursorOnPictureBox.X
        differentY = cursorOnPictureBox.Y

        ' The exact runtime type name is compared, so only a plain PictureBox whose image area
        ' contains the point sets flagCursorOnImage; anything else takes the Else branch.
        If (sender.GetType().ToString() = "System.Windows.Forms.PictureBox" AndAlso FuncJudgementCursorOnImage(DirectCast(sender, PictureBox), cursorOnPictureBox.Y, cursorOnPictureBox.X)) Then
            flagCursorOnImage = True
            Form1.Timer3.Enabled = True
        Else
            flagCursorOnImage = False
            ' A press off the image starts Timer6 and records the button: 1 for left, 2 for right,
            ' and the value is left unchanged for any other button.
            Form1.Timer6.Enabled = True
            If e.Button = Windows.Forms.MouseButtons.Left Then
                flagMouseDownLeftOrRight = 1
            Else
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    flagMouseDownLeftOrRight = 2
                End If
            End If
        End If
    End Sub
    Public Sub PictureBox1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
    End Sub
    ''' <summary>
    ''' Marks the press as a long press, shows the hand cursor and re-reads the cursor offset inside
    ''' PictureBox1.
    ''' </summary>
    Public Sub Timer1_Tick(sender As Object, e As System.EventArgs)

        Form1.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand

        flagMouseLongDown = True

        Dim cursorOnForm1 As Point = Cursor.Position
        Dim cursorOnPictureBox As Point = Form1.PictureBox1.PointToClient(cursorOnForm1)
        differentX = cursorOnPictureBox.X
        differentY = cursorOnPictureBox.Y
    End Sub

    Public Sub Timer2_Tick(sender As Object, e As System.EventArgs)
        flagMouseLongDown = True
        ' flagTimer2 is False on the first tick after a reset, so that tick only sets the flag;
        ' later ticks step back one item.
        If flagTimer2 = True Then
            ' And evaluates both sides; stepping happens only when the list is non-empty and the
            ' current index is above 0, so index 0 stops the run.
            If Form1.ListBox2.Items.Count > 0 And Form1.ListBox2.SelectedIndex > 0 Then
                If flagForm3RadioButton = 2 Then

                    FuncSetListView1Selected(Form1.ListBox2.SelectedIndex - 1)


                Else
                    If flagForm3RadioButton = 3 Then

                        FuncSetListView2Selected(Form1.ListBox2.SelectedIndex - 1)

                    Else
                        FuncSetListView3Selected(Form1.ListBox2.SelectedIndex - 1)


                    End If
                End If

                ' Shows whatever ListBox2 has selected once the ListView selection call returns.
                ShowPicture(Form1.ListBox2.SelectedItem.ToString())
            End If

        End If
        flagTimer2 = True

    End Sub
    Public Sub Timer3_Tick(sender As Object, e As System.EventArgs)
        flagMouseLongDown = True

        ' Like Timer2_Tick, the first tick after flagTimer3 is cleared does nothing but set the
        ' flag.
        If flagTimer3 = True Then
            ' With 5 items, index 3 moves to 4 and index 4 stops; index -1 moves to 0.
            If (Form1.ListBox2.Items.Count > 0 And Form1.ListBox2.SelectedIndex < Form1.ListBox2.Items.Count - 1) Then
                Form1.ListBox2.SetSelected(Form1.ListBox2.SelectedIndex + 1, True)

                If flagForm3RadioButton = 2 Then
                    ' The same index is used for ListBox2 and the active ListView, so the two
                    ' lists must hold the same items in the same order.
                    Form1.ListView1.Items.Item(Form1.ListBox2.SelectedIndex).Focused = True
                    Form1.ListView1.Items.Item(Form1.ListBox2.SelectedIndex).Selected = True
                    Form1.ListView1.EnsureVisible(Form1.ListBox2.SelectedIndex)
                Else
                    If flagForm3RadioButton = 3 Then
                        Form1.ListView2.Items.Item(Form1.ListBox2.SelectedIndex).Focused = True
                        Form1.ListView2.Items.Item(Form1.ListBox2.SelectedIndex).Selected = True
                        Form1.ListView2.EnsureVisible(Form1.ListBox2.SelectedIndex)

                    Else
                        Form1.ListView3.Items.Item(Form1.ListBox2.SelectedIndex).Focused = True
                        Form1.ListView3.Items.Item(Form1.ListBox2.SelectedIndex).Selected = True
                        Form1.ListView3.EnsureVisible(Form1.ListBox2.SelectedIndex)
                    End If
                End If
                ShowPicture(Form1.ListBox2.SelectedItem.ToString())
            End If
        End If
        flagTimer3 = True
    End Sub


    '------------------------------------------------------------------
    'v0.1.3
    'イメージを非活性状態でもドラック&ドロップできるようにするための
    '処理
    '<MouseDown>,<MouseMove>イベントを受け取ったPictureBoxコントロールから
    '呼び出される
    '------------------------------------------------------------------
    Public Sub PictureBox1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Public Sub FuncZoomIn()
        Dim rect As Rectangle = ImageRectangleFromSizeMode(Form1.PictureBox1)
        ' The step is refused when the painted image would exceed the maximum size; e.g.
        ' zoomAmount 1.25 and a 900-pixel rect against a maximum of 1000 gives 1125, so nothing
        ' changes.
        If rect.Height * appSettings.zoomAmount > intMaxPictureBoxHeight Then Exit Sub
        If rect.Width * appSettings.zoomAmount > intMaxPictureBoxWidth Then Exit Sub

        Dim tmpHeight As Integer = Form1.PictureBox1.Height
        Dim tmpWidth As Integer = Form1.PictureBox1.Width
        ' Height is set before Top so the offset uses the new height; e.g. 400 * 1.25 = 500, so
        ' Top moves up (500 - 400) / 2 = 50 and the box stays centred.
        Form1.PictureBox1.Height = Form1.PictureBox1.Height * appSettings.zoomAmount

        Form1.PictureBox1.Top = Form1.PictureBox1.Top - (Form1.PictureBox1.Height - tmpHeight) / 2
        Form1.PictureBox1.Width = Form1.PictureBox1.Width * appSettings.zoomAmount

        Form1.PictureBox1.Left = Form1.PictureBox1.Left - (Form1.PictureBox1.Width - tmpWidth) / 2

        ' Clears flagZoomIn after the resize.
        flagZoomIn = False
    End Sub


    Public Sub FuncZoomOut()


        Dim rect As Rectangle = ImageRectangleFromSizeMode(Form1.PictureBox1)

        ' Mirror of FuncZoomIn. Example: 500 / 1.25 = 400, and Top moves down 50.
        If rect.Height / appSettings.zoomAmount < intMinPictureBoxHeight Then Exit Sub
        If rect.Width / appSettings.zoomAmount < intMinPictureBoxWidth Then Exit Sub

        Dim tmpHeight As Integer = Form1.PictureBox1.Height
        Dim tmpWidth As Integer = Form1.PictureBox1.Width
        Form1.PictureBox1.Height = Form1.PictureBox1.Height / appSettings.zoomAmount

        Form1.PictureBox1.Top = Form1.PictureBox1.Top + (tmpHeight - Form1.PictureBox1.Height) / 2
        Form1.PictureBox1.Width = Form1.PictureBox1.Width / appSettings.zoomAmount
        Form1.PictureBox1.Left = Form1.PictureBox1.Left + (tmpWidth - Form1.PictureBox1.Width) / 2

        flagZoomOut = False
    End Sub

    Public Function FuncJudgementCursorOnImage(pbox As PictureBox, cursorOnPictureBoxY As Integer, cursorOnPictureBoxX As Integer) As Boolean

        Dim rect = ImageRectangleFromSizeMode(pbox)


        ' Both edges are inclusive, so a point exactly at X + Width or Y + Height still counts as
        ' on the image.
        If rect.Y <= cursorOnPictureBoxY And rect.Y + rect.Height >= cursorOnPictureBoxY And rect.X <= cursorOnPictureBoxX And rect.X + rect.Width >= cursorOnPictureBoxX Then

            Return True
        Else
            Return False
        End If
    End Function
    Public Function FuncPreviousImage() As Boolean

        ' In mode 1 ListBox2 is moved directly and ListView3 follows; modes 2 and 3 only call the
        ' ListView setter.
        If flagForm3RadioButton = 1 Then

            Dim num = Form1.ListBox2.SelectedIndex
            If num > 0 Then
                num = num - 1

                Form1.ListBox2.SetSelected(num, True)
                FuncSetListView3Selected(num)
            End If
            ' Also runs at index 0, so the first image is shown again rather than skipped; the
            ' same holds in mode 2.
            ShowPicture(Form1.ListBox2.SelectedItem)

        Else
            If flagForm3RadioButton = 2 Then
                Dim num = Form1.ListBox2.SelectedIndex

                If num > 0 Then
                    num = num - 1
                    FuncSetListView1Selected(num)

                End If
                ShowPicture(Form1.ListBox2.SelectedItem)


            Else
                If flagForm3RadioButton = 3 Then
                    Dim num = Form1.ListBox2.SelectedIndex
                    If num > 0 Then
                        num = num - 1
                        FuncSetListView2Selected(num)
                        ' In mode 3 ShowPicture runs only when the index actually moved.
                        ShowPicture(Form1.ListBox2.SelectedItem)

                    End If

                End If

            End If
        End If

        ' Returns True whether or not a move happened, including modes other than 1 to 3.
        Return True
    End Function

    '------------------------------------------------------------------
    '
    '10_09変更箇所
    '
    '------------------------------------------------------------------
    Public Function FuncNextImage() As Boolean
        Dim num = Form1.ListBox2.SelectedIndex
        If flagForm3RadioButton = 1 Then
            Dim cnt As Integer = FunkGetForm1ListBox2Count()

            ' At the last item (num >= cnt - 1) the method returns False without showing anything,
            ' so callers can tell the end of the list was reached.
            If num < cnt - 1 Then
                num = num + 1
                Form1.ListBox2.SetSelected(num, True)
                FuncSetListView3Selected(num)

            Else
                Return False
            End If

            ShowPicture(Form1.ListBox2.SelectedItem)

        Else
            If flagForm3RadioButton = 2 Then
                Dim cnt As Integer = FunkGetForm1ListBox2Count()
                If num < cnt - 1 Then
                    num = num + 1
                    FuncSetListView1Selected(num)

                Else
                    Return False
                End If

                ShowPicture(Form1.ListBox2.SelectedItem)
            Else
                If flagForm3RadioButton = 3 Then
                    Dim cnt As Integer = FunkGetForm1ListBox2Count()
                    If num < cnt - 1 Then
                        num = num + 1
                        FuncSetListView2Selected(num)

                        ShowPicture(Form1.ListBox2.SelectedItem)

                    Else
                        Return False
                    End If

                End If

            End If
        End If

        ' Also returned for a mode outside 1 to 3, where nothing is done.
        Return True
    End Function

    '------------------------------------------------------------------
    '
    'Form2内でのキープレス操作全体処理
    '以下のようなKeyEventArgsのキー値をチェックし、必要な操作を実行する
    '-左矢印キー(Keys.Left)前の画像を表示する
    '
    '------------------------------------------------------------------
    Private Sub Form2_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Left Then
            ' The flag prevents a nested call from starting a second navigation while one is still
            ' running.
            If flagFuncPreviousImage = False Then
                flagFuncPreviousImage = True
                FuncPreviousImage()
                flagFuncPreviousImage = False
            End If
        Else
            If e.KeyCode = Keys.Right Then
                If flagFuncNextImage = False Then
                    flagFuncNextImage = True
                    FuncNextImage()
                    flagFuncNextImage = False
                End If
            End If
        End If
        ' Checked independently of the arrow keys, and R rotates the shown image in place by 90
        ' degrees clockwise; ?. skips it when no image is loaded.
        If e.KeyCode = Keys.R Then

            Form1.PictureBox1.Image?.RotateFlip(RotateFlipType.Rotate90FlipNone)

            Form1.PictureBox1.Refresh()
        End If
    End Sub


    Public Property Form2Instance() As Form2
        Get
            Return _form2Instance
        End Get
        Set(value As Form2)
            _form2Instance = value
        End Set
    End Property

    ''' <summary>
    ''' Despite its name, this property reads and writes Form1.Timer4.Interval.
    ''' </summary>
    Public Property timer2Interval As Integer
        ' Getter
        Get
            Return Form1.Timer4.Interval
        End Get
        ' Setter
        Set(value As Integer)
            Form1.Timer4.Interval = value
        End Set
    End Property

    Public Sub Timer4_Tick(sender As Object, e As System.EventArgs)
        'マウスボタン長押しのときのスピード
        Form1.Timer4.Interval = appSettings.intTimer2and3Interval
        Form1.Timer5.Interval = appSettings.intTimer2and3Interval


        ' The button code from PictureBox1_MouseDown chooses the timer: 1 enables Timer4, 2
        ' enables Timer5, and any other value, including 0, enables neither.
        If flagMouseDownLeftOrRight = 1 Then
            Form1.Timer4.Enabled = True

        Else
            If flagMouseDownLeftOrRight = 2 Then
                Form1.Timer5.Enabled = True

            End If
        End If

    End Sub


    Public Sub PictureBox2_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs)
    End Sub

    Public Function FuncAddNodeToTreeView() As Boolean

        Dim tn As New TreeNode()
        ' Label1 holds the path set by ShowPicture, so the node shows the end name and the tooltip
        ' holds the full path.
        tn.Text = FuncGetEndName(Form1.Label1.Text)
        tn.ToolTipText = Form1.Label1.Text
        tn.ImageIndex = 1
        tn.SelectedImageIndex = 1
        tn.ContextMenuStrip = ctMenuStrip_f1_1

        '既登録ならば足されない
        If FuncCheckExistNode() Then
            ndBookMarkList.Nodes.Add(tn)
            tn.Parent.Expand()
            tn.EnsureVisible()
            flagBookMarkChange = True
        End If

        Return True
    End Function

    Public Function FuncAddNodeToTreeViewFromListView() As Boolean

        Dim selectedItemText As String = ""

        ' The selector value picks the source list using the same mapping as navigation: 1 uses
        ' ListView3, 2 uses ListView1 and 3 uses ListView2. The chosen ListView must have at least
        ' one selected item.
        If FuncCheckComboBoxAndSetFlag() = 1 Then
            selectedItemText = Form1.ListBox2.Items(Form1.ListView3.SelectedIndices.Item(0)).ToString()
        Else
            If FuncCheckComboBoxAndSetFlag() = 2 Then

                selectedItemText = Form1.ListBox2.Items(Form1.ListView1.SelectedIndices.Item(0)).ToString()
            Else
                If FuncCheckComboBoxAndSetFlag() = 3 Then
                    selectedItemText = Form1.ListBox2.Items(Form1.ListView2.SelectedIndices.Item(0)).ToString()
                End If
            End If
        End If

        ' An empty text means no branch matched, so an error is shown and False is returned.
        If selectedItemText = "" Then
            MessageBox.Show("FuncAddNodeToTreeViewFromListView()でエラーが発生しました")
            Return False
        End If

        Dim tn As New TreeNode()
        tn.Text = FuncGetEndName(selectedItemText)
        tn.ToolTipText = selectedItemText


        tn.ImageIndex = 1
        tn.SelectedImageIndex = 1
        tn.ContextMenuStrip = ctMenuStrip_f1_1


        '既登録ならば足されない
        If Form1.FuncCheckTreeViewNodeCount(tn) Then
            ' When ndBookMarkList is not attached to a parent, the node goes under the first
            ' grandchild of TreeView1's first root instead.
            If ndBookMarkList.Parent Is Nothing Then
                Form1.TreeView1.Nodes(0).Nodes(0).Nodes.Add(tn)
                flagBookMarkChange = True
            Else
                ndBookMarkList.Nodes.Add(tn)
                flagBookMarkChange = True
            End If

            tn.Parent.Expand()
            tn.EnsureVisible()

            ' True means the node was added; False means FuncCheckTreeViewNodeCount rejected it.
            Return True
        End If

        Return False
    End Function

    '------------------------------------------------------------------
    'v2_2_2
    'Form1から呼ばれるPictureBox2の表示（非活性）処理
    '------------------------------------------------------------------
    Public Function CaptureControl2(fm1 As Form1) As Boolean

        ' The capture runs only when the panel is wider than 220 and taller than 60 and CheckBox2
        ' is checked; otherwise False is returned and nothing changes.
        If fm1.SplitContainer4.Panel2.Width > 220 AndAlso fm1.SplitContainer4.Panel2.Height > 60 AndAlso fm1.CheckBox2.Checked Then
            ' Centres PictureBox2 in the panel; e.g. a panel 800 wide and a box 200 wide give Left
            ' = 300.
            fm1.PictureBox2.Left = fm1.SplitContainer4.Panel2.Width / 2.0 - fm1.PictureBox2.Width / 2.0


            Dim pointPT2Before As New Point(fm1.PictureBox2.Left, fm1.PictureBox2.Top)


            Dim pointPT2AllAfter As Point = fm1.SplitContainer4.Panel2.PointToScreen(pointPT2Before)
            Dim pointPT2MouseAfter As Point = fm1.SplitContainer4.Panel2.PointToClient(pointPT2AllAfter)


            'Bitmapオブジェクトをつくる
            Dim bmp As New Bitmap(fm1.SplitContainer4.Panel2.Width, fm1.SplitContainer4.Panel2.Height)
            'パネルの描画内容をBitmapに写す
            fm1.SplitContainer4.Panel2.DrawToBitmap(bmp, New Rectangle(0, 0, fm1.SplitContainer4.Panel2.Width, fm1.SplitContainer4.Panel2.Height))


            ' Crops from y = 0 at PictureBox2's Left and size, so the box must lie inside the
            ' panel snapshot for Clone to succeed.
            Dim rectCaptureControl2 As New Rectangle(fm1.PictureBox2.Left, 0, fm1.PictureBox2.Width, fm1.PictureBox2.Height)
            Dim bmp2 As Bitmap = bmp.Clone(rectCaptureControl2, bmp.PixelFormat)
            ' The full snapshot is disposed once the crop is taken; only bmp2 is kept.
            bmp.Dispose()

            Dim imgOld As Image = fm1.PictureBox2.BackgroundImage
            fm1.PictureBox2.BackgroundImage = bmp2
            ' The old background is disposed only after the new one is assigned, so the control
            ' never holds a disposed image.
            If imgOld IsNot Nothing Then imgOld.Dispose()
            fm1.PictureBox2.Refresh()

            Return True

        End If
        Return False

    End Function


    Public Function FuncDisplayTranslucentForm2(ByVal obj As Form1) As Boolean

        Dim form2ClientWidthHalf As Integer = obj.PictureBox1.ClientSize.Width / 2
        Dim pictureBox2WidthHalf As Integer = obj.PictureBox2.Width / 2

        Return True
    End Function


    Public Function FuncAutoMovePictureBox2OnForm1() As Boolean

        ' Centres PictureBox2 against PictureBox1's width; e.g. 800 and 200 give halves 400 and
        ' 100, so Left = 300.
        Dim form2ClientWidthHalf As Integer = Form1.PictureBox1.Width / 2
        Dim pictureBox2WidthHalf As Integer = Form1.PictureBox2.Width / 2

        Dim LeftLocateX As Integer
        LeftLocateX = form2ClientWidthHalf - pictureBox2WidthHalf
        Form1.PictureBox2.Left = LeftLocateX
        Return True

    End Function

    Public Function FuncJudgementMouseCursorOnFormTop(ByVal x As Integer, ByVal y As Integer) As Boolean
        ' Only y matters: 0 to 44 inclusive counts as the top band, so 44 gives True and 45 gives
        ' False; x is ignored.
        If y < 10 + 35 And y >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function FuncDisplayTranslucentForm() As Boolean
        Dim form2ClientWidthHalf As Integer = f2.ClientSize.Width / 2
        Dim pictureBox2WidthHalf As Integer = f2.PictureBox2.Width / 2
        ' Uses the same -40 offset as ShowPicture, putting f2's PictureBox2 top edge above the
        ' client area while centring it horizontally.
        Dim topLocateY As Integer = -40
        Dim LeftLocateX As Integer
        LeftLocateX = form2ClientWidthHalf - pictureBox2WidthHalf

        f2.PictureBox2.Top = topLocateY
        f2.PictureBox2.Left = LeftLocateX
        Return True
    End Function

    Public Function FuncMoveSlideForm() As Boolean

        ' The size threshold here (at least 220 wide, more than 90 high) differs from
        ' CaptureControl2's, and the horizontal centring below runs even when Top is left
        ' unchanged.
        If Form1.SplitContainer4.Panel2.Width >= 220 And Form1.SplitContainer4.Panel2.Height > 90 Then
            Form1.PictureBox2.Top = 0
        End If

        Form1.PictureBox2.Left = Form1.SplitContainer4.Panel2.Width / 2.0 - Form1.PictureBox2.Width / 2.0
        Return True

    End Function

End Module
