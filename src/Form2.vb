' Shows one picture at a time from the file list in Form1.ListBox2 and lets the user page, zoom,
' pan, rotate and bookmark it, keeping most of its state in shared module-level flags. PictureBox1
' draws the image in Zoom mode, and ImageRectangleFromSizeMode works out where the image actually
' lies inside it; the zoom, hit-test and edge-correction methods all build on that rectangle. A
' press on the image starts Timer1, which turns the press into a drag. A press elsewhere starts
' Timer4, which switches on Timer2 or Timer3 to step backwards or forwards through the list while
' the button stays down. The MouseUp handlers stop all four timers, and when no long press took
' place they move one picture or toggle full screen; PictureBox2 is a bookmark strip that slides
' in at the top edge over a captured copy of what lies behind it.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing.Imaging

Public Class Form2

	'------------フィールド定数------------------------------------
	Private flagMouseOnPictureBox2 As Boolean = False	'Form1上のPictureBox2(ブックマーク起動位置)上にマウスがある場合にTrue
	Private displayHeight As Integer					'表示画面の垂直解像度
	Private displayWidth As Integer						'表示画面の水平解像度
	Private form2Height As Integer						'表示画面の高さ
	Private form2Width As Integer						'表示画面の幅
	''' <summary>
	''' Pixel height of the image most recently loaded by ShowPicture. Together with imageWidth it
	''' is written only there and read nowhere in this class.
	''' </summary>
	Private imageHeight As Integer
	Private imageWidth As Integer
	''' <summary>
	''' Form2 height divided by width, recomputed on every size change; for an 800 x 600 window it
	''' is 0.75.
	''' </summary>
	Private ratio As Double

	'------------フィールド変数------------------------------------
	Shared _form2Instance As Form2			'Form2のインスタンス
	'------------API-----------------------------------------------
	Private Declare Function MoveWindow Lib "user32.dll" _
	   (ByVal hWnd As IntPtr, _
		ByVal X As Integer, _
		ByVal Y As Integer, _
		ByVal nWidth As Integer, _
		ByVal nHeight As Integer, _
		ByVal bRepaint As Boolean) As Boolean
	'Platform Invoke (COM相互運用サービス)

	'Platform Invokeは外部アセンブリを呼び出す機能で、
	'Windows APIを利用する場合などに使用される。
	'呼び出したいAPIのシグネチャ(関数名、引数の型、戻り値の型)をマネージコードに翻訳して定義し、
	'その動作を記述した共有ライブラリをDllImportによって指定する。

	Public Shared Function ImageRectangleFromSizeMode(ByVal pbox As PictureBox) As Rectangle
		' The starting point is the client area minus Padding. With no image that padded rectangle
		' is returned as it is, and a SizeMode not listed below (for example StretchImage) also
		' leaves it unchanged. The result is in PictureBox client coordinates, which is what the
		' hit tests and the zoom-at-point maths expect.
		Dim rect As Rectangle = DeflateRect(pbox.ClientRectangle, pbox.Padding)
		If pbox.Image Is Nothing Then GoTo CleanUp
		Select Case pbox.SizeMode

			Case PictureBoxSizeMode.Normal, PictureBoxSizeMode.AutoSize
				rect.Size = pbox.Image.Size

			Case PictureBoxSizeMode.CenterImage
				' The offset is half the spare room and turns negative when the image is larger
				' than the box. For a 300-wide box and a 500-wide image X moves by -100, so the
				' image starts left of the box edge.
				rect.X += (rect.Width - pbox.Image.Width) / 2
				rect.Y += (rect.Height - pbox.Image.Height) / 2
				rect.Size = pbox.Image.Size

			Case PictureBoxSizeMode.Zoom
				Dim imageSize As Size = pbox.Image.Size
				' The smaller of the two scale factors is the one that makes the whole image fit.
				' For a client area of 800 x 600 and an image of 1600 x 800 the factors are 0.5
				' and 0.75, so ratio is 0.5.
				Dim ratio As Single = Math.Min(pbox.ClientRectangle.Width / imageSize.Width, pbox.ClientRectangle.Height / imageSize.Height)
				'画面アスペクトが画像アスペクトより縦長の場合はTrue
				'分岐したらmodule1にフラグを伝達。
				If (CDbl(pbox.ClientRectangle.Width) / CDbl(imageSize.Width) < CDbl(pbox.ClientRectangle.Height) / CDbl(imageSize.Height)) Then
					' flagMargin is a module-level flag that FuncPictureBoxOverFix reads to choose
					' its clamping rules. True means width is the limiting side, so the image
					' spans the full width with empty bands above and below. In the 800 x 600 /
					' 1600 x 800 example, 0.5 < 0.75 gives True.
					flagMargin = True
				Else
					flagMargin = False
				End If
				' Continuing the example: the drawn image is 800 x 400, X = (800 - 800) / 2 = 0
				' and Y = (600 - 400) / 2 = 100. This branch measures from ClientRectangle, so
				' Padding does not shift the centred image.
				rect.Width = CInt(imageSize.Width * ratio)
				rect.Height = CInt(imageSize.Height * ratio)
				rect.X = CInt((pbox.ClientRectangle.Width - rect.Width) / 2)
				rect.Y = CInt((pbox.ClientRectangle.Height - rect.Height) / 2)

		End Select
CleanUp:
		Return rect
	End Function

	''' <summary>
	''' Padding.Horizontal is Left + Right and Vertical is Top + Bottom. A 100 x 80 rectangle at 0,0
	''' with padding 5 on every side becomes 90 x 70 at 5,5. The Rectangle argument is a structure
	''' passed ByVal, so the caller's copy is not changed.
	''' </summary>
	Private Shared Function DeflateRect(ByVal rect As Rectangle, ByVal padding As Padding) As Rectangle
		rect.X += padding.Left
		rect.Y += padding.Top
		rect.Width -= padding.Horizontal
		rect.Height -= padding.Vertical
		Return rect
	End Function

	Private Sub PictureBox1_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.LocationChanged
		' Only the instance whose hash matches the shared form2HashCode string reacts. The second
		' guard stops recursion: FuncPictureBoxOverFix moves PictureBox1, which raises
		' LocationChanged again. The ClientSizeChanged handler uses the same guard flag, so a
		' correction made by one handler does not start the other.
		If form2HashCode <> Me.GetHashCode().ToString() Then Return		'form2HashCodeと自身のハッシュコードの不一致は終了
		If flagPictureBox1_LocationChanged Then Return				'自身の呼び出しは終了
		flagPictureBox1_LocationChanged = True
		Dim pictureBoxA As PictureBox = CType(sender, PictureBox)		'SenderをPictureBoxに下方型変換
		Dim rectImageRectangleFromSizeMode As Rectangle															'PictureBox1画像の座標サイズ変数
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(pictureBoxA)								'PictureBox1画像の座標サイズを取得
		' The image rectangle is converted from PictureBox1 coordinates to screen coordinates and
		' then to Form2 client coordinates. FuncPictureBoxOverFix compares it against
		' Me.ClientSize, so it must be in that space.
		FuncPictureBoxOverFix(Me.RectangleToClient(pictureBoxA.RectangleToScreen(rectImageRectangleFromSizeMode)))			'PicutreBox1画像が画面から出ていた場合、位置を修正。
		flagPictureBox1_LocationChanged = False
	End Sub

	'------------サブルーチン
	''' <param name="rect">呼び出し元が指定する座標と最大・最小に合わせた大きさを表す矩形</param>
	''' <param name="oldHeight">変更前の座標の高さ(ピクセル)</param>
	''' <param name="oldWidth">変更前の座標の幅(ピクセル)</param>
	''' <remarks></remarks>
	Public Sub SetWindowBounds(ByVal rect As Rectangle, ByRef oldHeight As Integer, ByVal oldWidth As Integer)
		'コントロールの幅・高さが最大サイズより大きい場合MaximumSizeを拡大
		If Me.MaximumSize.Width < rect.Width Then
			' MaximumSize is widened first so a limit smaller than the requested bounds cannot cap
			' the new window. It is only ever raised here, never lowered.
			Me.MaximumSize = New Size(rect.Width, Me.MaximumSize.Height)
		End If

		If Me.MaximumSize.Height < rect.Height Then
			Me.MaximumSize = New Size(Me.MaximumSize.Width, rect.Height)
		End If

		' MoveWindow sets position and size in one native call and repaints. UpdateBounds then
		' copies the window's real bounds back into the form's own Left, Top, Width and Height.
		MoveWindow(Me.Handle, rect.X, rect.Y, rect.Width, rect.Height, True)		'コントロールの座標と大きさを変更
		Me.UpdateBounds()
	End Sub

	''' <summary>
	''' Restores the window size and position saved by Form2_FormClosing and prepares both picture
	''' boxes. The appSettings values must therefore already be loaded before the form is shown.
	''' </summary>
	Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
		PictureBox1.Anchor = AnchorStyles.None
		PictureBox1.BackColor = colorPictureBoxAndForm2BackColor
		Me.BackColor = colorPictureBoxAndForm2BackColor
		Me.Height = appSettings.intForm2Height
		Me.Width = appSettings.intForm2Width
		Me.Top = appSettings.intForm2PosY
		Me.Left = appSettings.intForm2PosX
		Me.Icon = imgPc_folder
		' Leaves a 10-pixel border on each side. An 800 x 600 client area gives a 780 x 580 box at
		' 10,10.
		PictureBox1.SetBounds(10, 10, Me.ClientSize.Width - 20, Me.ClientSize.Height - 20)
		' Timer1 measures how long a press on the image must last before it becomes a drag, so the
		' long-press threshold comes from settings.
		Timer1.Interval = appSettings.intTimeToLongPush
		Me.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)	'Panel1とPictureBox1間の隙間をなくす
		PictureBox2.Height = 40
		PictureBox2.Width = 210
		PictureBox2.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)	'PictureBoxを接している最大パネル
		' Centres the 210-pixel strip. With an 800-pixel client width, Left = 400 - 105 = 295.
		PictureBox2.Left = (Me.ClientSize.Width / 2) - (PictureBox2.Width / 2)
		' The strip gets its own copy of the shared bookmark image, so later replacing or
		' disposing PictureBox2.Image leaves the shared one untouched.
		PictureBox2.Image = CType(imgBookmark2.Clone, Image)
		PictureBox2.Show()
		' Keeps the strip drawn above the other controls so it stays visible when it slides in.
		If Me.Contains(PictureBox2) Then
			PictureBox2.BringToFront()
		End If

	End Sub

	''' <summary>
	''' 表示の成否をTrueFalseで返します。
	''' </summary>
	''' <param name="str"></param>
	''' <returns></returns>
	Public Function ShowPicture(ByVal str As String) As Boolean
		'イメージファイルをPictureBox1にロード
		Try
			' Image.FromFile throws OutOfMemoryException for a file it cannot decode.
			PictureBox1.Image = ImageFromFileToShow(str)
		Catch ex As System.IO.FileNotFoundException
			'フォーム3のPictureBox1ダブルクリックで開いたディレクトリ内の
			'画像ファイルをすべて消した場合に起こる例外
			flagMouseLongDown = False													'マウスが長押しされていない
			' This resets the same long-press state that the MouseUp handlers clear, so a held
			' button or a running repeat timer stops stepping through a folder whose files are
			' gone. The picture shown before stays in PictureBox1.
			Me.Cursor = Cursors.Default													'カーソルの形をデフォルトに戻す
			Timer4.Enabled = False														'タイマー4を停止
			flagMouseDownLeftOrRight = 0												'マウスダウンしている方向のフラグをリセット
			' In a single-line If, every statement after Then, including the one after the colon,
			' runs only when the condition holds. The flag is therefore cleared only together with
			' the timer.
			If Timer2.Enabled Then Timer2.Enabled = False : flagTimer2 = False			'タイマー2が作動しているときフォーム2のタイマー2とTimer2フラグを停止
			If Timer3.Enabled Then Timer3.Enabled = False : flagTimer3 = False			'左右押しタイマーが作動していたらフォーム2の左右押しタイマーとフラグを終了あるべき
			Dim dr As DialogResult = MessageBox.Show("ディレクトリ内に表示できる画像ファイルがありません", "確認", MessageBoxButtons.OK)
			Return False
		Catch ex As System.OutOfMemoryException
			'フォーム3のPictureBox1ダブルクリックで開いたディレクトリ内の
			'RAWファイルが開けない場合に起こる例外
			flagMouseLongDown = False													'マウスが長押しされていない
			' This is the same reset as the FileNotFoundException case; the difference is that
			' this branch replaces the picture with the error image.
			Me.Cursor = Cursors.Default													'カーソルの形をデフォルトに戻す
			Timer4.Enabled = False														'タイマー4を停止
			flagMouseDownLeftOrRight = 0												'マウスダウンしている方向のフラグをリセット
			If Timer2.Enabled Then Timer2.Enabled = False : flagTimer2 = False			'タイマー2が作動しているときフォーム2のタイマー2とTimer2フラグを停止
			If Timer3.Enabled Then Timer3.Enabled = False : flagTimer3 = False			'左右押しタイマーが作動していたらフォーム2の左右押しタイマーとフラグを終了あるべき
			' While Form1.Timer2 is running, the failure is shown only as the error picture, so no
			' modal box interrupts the run.
			If Not (Form1.Timer2.Enabled) Then																		'フォーム1のTimer2が停止している場合。start_application_flag.Trueなのはディレクトリからの呼出である。
				MessageBox.Show("ファイルを開けません", "確認", MessageBoxButtons.OK)
			End If
			Me.Activate()																								'フォーム2を前面へ
			' RotateFlip elsewhere in this class rotates PictureBox1.Image in place. Cloning keeps
			' the shared error image from being rotated with it.
			PictureBox1.Image = CType(imgError.Clone, Image)																		'エラー画像を設定
			Return False
		Catch ex As Exception
			' For any other error the previous picture, title and Label1 stay as they were, and
			' the user is told while no slide show runs.
			If Not (Form1.Timer2.Enabled) Then MessageBox.Show("ファイルを開けません", "確認", MessageBoxButtons.OK)
			' The title and Label1 are set only after a successful load. On this path both still
			' name the previous file.
			Return False
		End Try


		'Form2の題名にPath名を表示
		Me.Text = str

		'イメージのpixel数を記録
		imageHeight = Me.PictureBox1.Image.Height													'PictureBox1に読んだファイルの高さを取得
		imageWidth = Me.PictureBox1.Image.Width													'PictureBox1に読んだファイルの幅を取得

		'Form2にPath名を表示
		Label1.Text = str

		'画像の大きさに合わせてPictureBox1を拡大
		If appSettings.flagForm3CheckBox5 = True Then
			' When the fit-to-window setting is on, PictureBox1 is reset to fill the client area,
			' which discards any zoom or pan from the previous picture.
			FuncPictureSizeFitWindowSizeOnForm2()
			PictureBox1.Refresh()
		End If

		f2.BringToFront()

		' True tells Form2_DragDrop to activate the window. FuncPreviousImage and FuncNextImage
		' ignore the value.
		Return True
	End Function

	Private Sub Form2_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' Before closing, Form1's Button4 handler runs and Button3 is re-enabled, so Form1 takes
		' back control of opening this window.
		Form1.Button4_Click(sender, e)
		Form1.Button3.Enabled = True		'form2オープンボタン 
		flagForm2Open = False		'フォーム2が開かれているフラグを設定
		' These four values are the ones Form2_Load applies the next time the form opens.
		appSettings.intForm2Height = Me.Height				'フォーム2の高さをSettingsに記憶
		appSettings.intForm2Width = Me.Width				'フォーム2の幅をSettingsに記憶
		appSettings.intForm2PosY = Me.Top				'フォーム2のY座標をSettingsに記憶
		appSettings.intForm2PosX = Me.Left				'フォーム2のX座標をSettingsに記憶
	End Sub

	''' <summary>
	''' Both arguments are PictureBox1's current height and width as passed by every caller in this
	''' class. They are reapplied after the window state changes.
	''' </summary>
	Public Sub FuncFullScreen(ByVal oldHeight As Integer, ByVal oldWidth As Integer)
		'最大化(全画面表示)のフラグがTrueならば
		If Me.WindowState = FormWindowState.Maximized Then
			Me.FormBorderStyle = FormBorderStyle.Sizable
			Me.WindowState = FormWindowState.Normal
			PictureBox1.Height = oldHeight
			PictureBox1.Width = oldWidth
		Else
			form2Height = Me.Height						'フォーム2の高さを記憶
			form2Width = Me.Width						'フォーム2の幅を記憶
			Dim formScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromControl(Me)	'Form2が存在する画面(モニタ)を取得
			' The border is removed before maximizing so the maximized window has no frame or
			' title bar.
			Me.FormBorderStyle = FormBorderStyle.None	'Form2の枠線をなくす
			Me.WindowState = FormWindowState.Maximized	'Form2を最大化する
			PictureBox1.Height = oldHeight
			PictureBox1.Width = oldWidth
		End If

		' With fit-to-window on, the box is stretched to the new client area, which overrides the
		' size just reapplied.
		If appSettings.flagForm3CheckBox5 = True Then
			FuncPictureSizeFitWindowSizeOnForm2()
		End If
	End Sub

	''' <summary>
	''' Formのサイズが変わったとき発動
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub Form2_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
		' Refitting runs before the size is recorded, so the box follows every resize when the
		' setting is on.
		If appSettings.flagForm3CheckBox5 Then
			FuncPictureSizeFitWindowSizeOnForm2()
		End If
		form2Height = Me.Height		'Form2の高さを取得
		form2Width = Me.Width		'Form2の幅を取得
		ratio = CDbl(form2Height) / CDbl(form2Width)		'Form2の縦横比を計算

		' OpenForms is searched by the form Name, so Module4 is called only while a form named
		' Form2 is open.
		If Not (My.Application.OpenForms("Form2") Is Nothing) Then
			Module4.FuncDisplayTranslucentForm()						'Form1も一緒に起動(サイズ変更を行う)
		End If

		' Records the last window state other than Minimized, as long as the module flag says
		' Form2 is open.
		If flagForm2Open AndAlso Not f2.WindowState = FormWindowState.Minimized Then
			preWindowState = f2.WindowState
		End If

	End Sub

	''' <summary>
	''' differentX and differentY hold where inside PictureBox1 the press landed.
	''' PictureBox1_MouseMove subtracts them so the box keeps that grab point under the cursor while
	''' it is dragged.
	''' </summary>
	Private Sub PictureBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
		Dim ptMouceCursorPosition As System.Drawing.Point = Cursor.Position					'マウスカーソルの座標をスクリーン座標で取得
		Dim pt1ImagePosition As Point = PictureBox1.PointToClient(ptMouceCursorPosition)
		differentX = pt1ImagePosition.X
		differentY = pt1ImagePosition.Y

		' Note the argument order, Y then X, which matches FuncJudgementCursorOnImage. A press on
		' the image arms Timer1 for dragging. A press on the box's empty margin arms Timer4 for
		' repeat stepping; left stores 1 and right stores 2, and Timer4_Tick turns that into
		' Timer2 or Timer3.
		If FuncJudgementCursorOnImage(CType(sender, PictureBox), pt1ImagePosition.Y, pt1ImagePosition.X) Then
			flagCursorOnImage = True
			Timer1.Enabled = True
		Else
			flagCursorOnImage = False
			Timer4.Enabled() = True				'防ブレのため、全てのMouseDownイベント後に左右押しどちらかのタイマーを制御するタイマー4を起動
			If e.Button = MouseButtons.Left Then				'マウスボタンが左ボタンの場合flagMouseDownLeftOrRightを「1」にする
				flagMouseDownLeftOrRight = 1
			ElseIf e.Button = MouseButtons.Right Then			'マウスボタンが右ボタンの場合flagMouseDownLeftOrRightを「2」にする
				flagMouseDownLeftOrRight = 2
			End If
		End If
	End Sub

	Private Sub Form2_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
		' Mono hands a wheel turn to the focused control, this form, and not to the control under
		' the pointer: it goes on to that control's handler with the pointer's place in it.
		Dim pt As Point = PictureBox1.PointToClient(Control.MousePosition)
		' Uses PictureBox1's client rectangle, margins included, not just the drawn image.
		If PictureBox1.ClientRectangle.Contains(pt) Then
			PictureBox1_MouseWheel(PictureBox1, New MouseEventArgs(e.Button, e.Clicks, pt.X, pt.Y, e.Delta))
		Else
			pt = Panel1.PointToClient(Control.MousePosition)
			' The point is recomputed in Panel1 coordinates because Panel1_MouseWheel tests it
			' against a rectangle offset by PictureBox1's Left and Top.
			Panel1_MouseWheel(Panel1, New MouseEventArgs(e.Button, e.Clicks, pt.X, pt.Y, e.Delta))
		End If
	End Sub

	Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
		' e.X and e.Y are PictureBox1 client coordinates, the same space as the image rectangle
		' that FuncJudgePointPictureBox1 tests against.
		Dim ptPictureBoxPt As Point = New Point(e.X, e.Y)
		' A positive Delta means the wheel turned away from the user and zooms in; a negative one
		' zooms out. A zero Delta does nothing.
		If (Me.WindowState = FormWindowState.Maximized) Then
			If 0 < e.Delta Then
				Me.FuncZoomInAtPoint(ptPictureBoxPt)
			ElseIf 0 > e.Delta Then
				Me.FuncZoomOutAtPoint(ptPictureBoxPt)
			End If
		Else
			' In the normal window a notch zooms only if flagZoomIn was already True. FuncZoomInAtPoint
			' clears the flag and the next line re-arms it, so only a notch that arrives after
			' something else cleared the flag is swallowed. In full screen every notch zooms.
			If 0 < e.Delta Then
				If flagZoomIn Then Me.FuncZoomInAtPoint(ptPictureBoxPt)
				flagZoomIn = True
			ElseIf 0 > e.Delta Then
				If flagZoomOut Then Me.FuncZoomOutAtPoint(ptPictureBoxPt)
				flagZoomOut = True
			End If
		End If
	End Sub

	Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
		' flagMouseLongDown is set only by the Timer1, Timer2 and Timer3 ticks. A release after a
		' drag or after repeat stepping therefore does not step again. Left goes back, right goes
		' forward and middle toggles full screen.
		If flagMouseLongDown = False Then							'長押しによる移動をしていなかった場合
			If e.Button = MouseButtons.Left Then
				If flagFuncPreviousImage = False Then
					' The busy flag stops a second click from starting another step while the
					' first is still inside ShowPicture, for example while its message box is
					' running a modal loop.
					flagFuncPreviousImage = True
					FuncPreviousImage()
					flagFuncPreviousImage = False
				End If
			ElseIf e.Button = MouseButtons.Right Then
				If flagFuncNextImage = False Then
					flagFuncNextImage = True
					FuncNextImage()
					flagFuncNextImage = False
				End If
			ElseIf e.Button = MouseButtons.Middle Then
				FuncFullScreen(PictureBox1.Height, PictureBox1.Width)
			End If
		End If
		' Every release clears all long-press state, whatever the button. Timer4 must be stopped
		' too, or its next tick would switch Timer2 or Timer3 back on.
		flagMouseLongDown = False									'マウスが長押し作動いていない
		f2.Timer1.Enabled = False									'タイマー1は停止
		f2.Timer2.Enabled = False									'タイマー2は停止
		f2.Timer3.Enabled = False									'タイマー3は停止
		flagTimer2 = False											'左押しタイマー作動を「していない」へ
		flagTimer3 = False											'右押しタイマー作動を「していない」へ
		Me.Cursor = Cursors.Default									'カーソルの形をデフォルトに戻す
		Timer4.Enabled() = False									'防ブレのため、全てのMouseUpイベント後に左右押しどちらかのタイマーを制御するタイマー4を停止
		flagMouseDownLeftOrRight = 0								'マウスダウンしている方向のフラグをリセット
		flagCursorOnImage = False
	End Sub

	''' <summary>
	''' Timer1 is not stopped here, so it keeps setting the same state until MouseUp disables it.
	''' From the first tick, MouseMove starts dragging the box.
	''' </summary>
	Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		Me.Cursor = Cursors.Hand									'カーソルの形をハンドに変更
		flagMouseLongDown = True									'マウスが長押ししている
	End Sub

	Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
		' The MouseUp handlers clear flagTimer2, so the first tick after a press only arms the
		' flag and stepping starts one interval later. After that, each tick moves back one entry
		' until index 0 is reached.
		flagMouseLongDown = True									'マウスの長押し作動中
		If flagTimer2 AndAlso ((Form1.ListBox2.Items.Count > 0) And (Form1.ListBox2.SelectedIndex > 0)) Then
			If flagForm3RadioButton = 2 Then
				' The selection helper chosen by flagForm3RadioButton gets the index one below the
				' current one. The path shown is then read back from ListBox2's selection; from
				' index 5 the target is 4.
				FuncSetListView1Selected(Form1.ListBox2.SelectedIndex - 1)
			ElseIf flagForm3RadioButton = 3 Then
				FuncSetListView2Selected(Form1.ListBox2.SelectedIndex - 1)
			Else
				FuncSetListView3Selected(Form1.ListBox2.SelectedIndex - 1)
			End If
			f2.ShowPicture(Form1.ListBox2.SelectedItem.ToString())
		End If
		flagTimer2 = True
	End Sub

	Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
		flagMouseLongDown = True									'マウスの長押し作動中
		' The upper bound is Count - 1. With 10 items, stepping stops once index 9 is selected.
		' The first tick only arms flagTimer3, just as Timer2 does.
		If flagTimer3 AndAlso ((Form1.ListBox2.Items.Count > 0) And (Form1.ListBox2.SelectedIndex < (Form1.ListBox2.Items.Count - 1))) Then
			' ListBox2 moves first, and the same index is then used in the ListView for the
			' current mode. The two lists must therefore hold their items in the same order.
			Form1.ListBox2.SetSelected((Form1.ListBox2.SelectedIndex + 1), True)			'次画像
			If flagForm3RadioButton = 2 Then
				Form1.ListView1.Items(Form1.ListBox2.SelectedIndex).Focused = True
				Form1.ListView1.Items(Form1.ListBox2.SelectedIndex).Selected = True
				Form1.ListView1.EnsureVisible(Form1.ListBox2.SelectedIndex)
			ElseIf flagForm3RadioButton = 3 Then
				Form1.ListView2.Items(Form1.ListBox2.SelectedIndex).Focused = True
				Form1.ListView2.Items(Form1.ListBox2.SelectedIndex).Selected = True
				Form1.ListView2.EnsureVisible(Form1.ListBox2.SelectedIndex)
			Else
				Form1.ListView3.Items(Form1.ListBox2.SelectedIndex).Focused = True
				Form1.ListView3.Items(Form1.ListBox2.SelectedIndex).Selected = True
				Form1.ListView3.EnsureVisible(Form1.ListBox2.SelectedIndex)
			End If
			f2.ShowPicture(Form1.ListBox2.SelectedItem.ToString())
		End If
		flagTimer3 = True
	End Sub

	Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
		' Dragging needs both a long press (Timer1 ticked) and a press that started on the image.
		' With a grab offset of 30,40 and the cursor at 200,300 in form coordinates, the box moves
		' to 170,260.
		If flagMouseLongDown And flagCursorOnImage Then
			Dim ptMouceCursorPosition As System.Drawing.Point = Cursor.Position 'マウスカーソルの座標をスクリーン座標で取得する()
			Dim ptCursorToClient As Point = Me.PointToClient(ptMouceCursorPosition)
			PictureBox1.SetBounds(ptCursorToClient.X - differentX, ptCursorToClient.Y - differentY, PictureBox1.Width, PictureBox1.Height)
		End If

		' The event position is converted into Form2 client coordinates. Module4 then decides
		' whether the pointer is near the top edge and picks between its two display routines.
		Dim ptMouceCursorPosition2 As Point = Me.PointToClient(f2.PictureBox1.PointToScreen(New Point(e.X, e.Y)))
		If Module4.FuncJudgementMouseCursorOnFormTop(ptMouceCursorPosition2.X, ptMouceCursorPosition2.Y) Then
			Module4.FuncMoveSlideForm()
		Else
			Module4.FuncDisplayTranslucentForm()
		End If
	End Sub

	''' <summary>
	''' Every move of the window resets both shared centre values to 500.
	''' </summary>
	Private Sub Form2_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
		centerYform2 = 500
		centerXform2 = 500
		If Not (My.Application.OpenForms("Form2") Is Nothing) Then
		End If
	End Sub

	Public Sub FuncZoomIn()
		Dim rectImageRectangleFromSizeMode As Rectangle															'PictureBox1画像の座標サイズ変数
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(PictureBox1)										'PictureBox1画像の座標サイズを取得
		' Zooming is allowed only if the scaled image would stay within the module limits. With
		' zoomAmount 1.2, a 500 x 400 image becomes 600 x 480, which passes a 1000 x 800 limit.
		If rectImageRectangleFromSizeMode.Height * appSettings.zoomAmount <= intMaxPictureBoxHeight AndAlso rectImageRectangleFromSizeMode.Width * appSettings.zoomAmount <= intMaxPictureBoxWidth Then		'中心を基準に拡大する時、画像がPictureBox1率倍の時、PictureBox1がWindowからMaxPictureBoxHeight,Width)の時，実行。
			Dim intHeight As Integer = PictureBox1.Height													'拡大前のPictureBox1.Heightを一時変数へ保存
			Dim intWidth As Integer = PictureBox1.Width													'拡大前のPictureBox1.Widthを一時変数へ保存
			' The box grows about its centre: Top drops by half the growth. Height 400 becoming
			' 480 with Top 50 gives Top 10. Width and Left follow the same rule, each computed
			' after the new size is set.
			PictureBox1.Height = CInt(PictureBox1.Height * appSettings.zoomAmount)							'PictureBox1について新たなHeight(拡大後)を載せる
			PictureBox1.Top = CInt(PictureBox1.Top - ((PictureBox1.Height - intHeight) / 2))							'PictureBox1について新たなY座標を載せる(拡大後)のY座標＜半分＞(高さを増やすので)を減らす
			PictureBox1.Width = CInt(PictureBox1.Width * appSettings.zoomAmount)							'PictureBox1について新たなWidth(拡大後)を載せる
			PictureBox1.Left = CInt(PictureBox1.Left - ((PictureBox1.Width - intWidth) / 2))
			PictureBox1.Refresh()															'PictureBox1を再描画
			Me.Refresh()																	'フォーム2を再描画
			' Clearing the flag means that, in the normal window, the next wheel notch is ignored
			' unless something re-arms the flag.
			flagZoomIn = False
		End If
	End Sub

	''' <summary>
	''' pt is only read, never changed, despite being ByRef.
	''' </summary>
	Public Sub FuncZoomInAtPoint(ByRef pt As Point)
		Dim ptPictureBoxPt As Point = pt
		Dim intScreenHeight As Integer = Screen.PrimaryScreen.Bounds.Height				'画面(モニタ)の縦幅を取得
		Dim intScreenWidth As Integer = Screen.PrimaryScreen.Bounds.Width				'画面(モニタ)の横幅を取得
		Dim rectImageRectangleFromSizeMode As Rectangle															'PictureBox1画像の座標サイズ変数
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(PictureBox1)										'PictureBox1画像の座標サイズを取得
		If rectImageRectangleFromSizeMode.Height * appSettings.zoomAmount <= intMaxPictureBoxHeight AndAlso rectImageRectangleFromSizeMode.Width * appSettings.zoomAmount <= intMaxPictureBoxWidth Then		'中心を基準に拡大する時、画像がPictureBox1率倍の時
			Dim xRatio As Double = 0.0															'ターゲットポイントの横位置比率変数(横幅との比率)
			Dim yRatio As Double = 0.0															'ターゲットポイントの縦位置比率変数(縦幅との比率)
			' The call fills xRatio and yRatio with the pointer's position within the image as
			' fractions. Its non-zero result means the pointer is on the image, which is the only
			' case where zooming happens.
			If FuncJudgePointPictureBox1(rectImageRectangleFromSizeMode, ptPictureBoxPt, xRatio, yRatio) Then				'ターゲットポイントがピクチャーボックス1の範囲ならば
				Dim intPictureBox1Top As Integer = PictureBox1.Top												'ターゲットポイントがPictureBox1上ならば
				Dim intPictureBox1Left As Integer = PictureBox1.Left												'ターゲットポイントがPictureBox1上ならば
				Dim intPictureBox1Width As Integer = PictureBox1.Width											'ターゲットポイントがPictureBox1上ならば
				Dim intPictureBox1Height As Integer = PictureBox1.Height												'ターゲットポイントがPictureBox1上ならば
				Dim intImageTop As Integer = rectImageRectangleFromSizeMode.Top							'ターゲットポイントがPictureBox1上ならば
				Dim intImageLeft As Integer = rectImageRectangleFromSizeMode.Left							'ターゲットポイントがPictureBox1上ならば
				Dim intImageHeight As Integer = rectImageRectangleFromSizeMode.Height			'ターゲットポイントがPictureBox1上ならば
				Dim intImageWidth As Integer = rectImageRectangleFromSizeMode.Width				'ターゲットポイントがPictureBox1上ならば
				' The box is resized, and the new image rectangle is taken after resizing, because
				' Zoom mode recentres the image inside the larger box.
				PictureBox1.Height = CInt(PictureBox1.Height * appSettings.zoomAmount)
				PictureBox1.Width = CInt(PictureBox1.Width * appSettings.zoomAmount)
				Dim rectImageNewRectangle As Rectangle = ImageRectangleFromSizeMode(PictureBox1)	'PictureBox1画像の新たな座標サイズ変数
				' The box is shifted so the image point under the pointer stays put. Take a 400 x
				' 300 box fully covered by its image, a pointer at 100,150 (ratios 0.25 and 0.5)
				' and a factor of 1.5. The image becomes 600 x 450, so rollBackX = 200 x 0.25 = 50
				' and rollBackY = 150 x 0.5 = 75, and the point is again 100 pixels from the old
				' left edge.
				Dim rollBackX As Integer = CInt((rectImageNewRectangle.Width - intImageWidth) * xRatio)
				Dim rollBackY As Integer = CInt((rectImageNewRectangle.Height - intImageHeight) * yRatio)
				' The two halved terms are the image's side margin inside the box after and before
				' resizing. Their difference is subtracted as well, because the centred image
				' moves within the box. The Double result is rounded when assigned to Left.
				PictureBox1.Left = PictureBox1.Left - (rollBackX + (((PictureBox1.Width - rectImageNewRectangle.Width) / 2) - ((intPictureBox1Width - intImageWidth) / 2)))
				PictureBox1.Top = PictureBox1.Top - (rollBackY + (((PictureBox1.Height - rectImageNewRectangle.Height) / 2) - ((intPictureBox1Height - intImageHeight) / 2)))
				PictureBox1.Refresh()															'PictureBox1を再描画
				Me.Refresh()																	'フォーム2を再描画
				flagZoomIn = False
			End If
		End If
	End Sub

	''' <summary>
	''' Returns 5 when the point lies on the rectangle and 0 otherwise; callers only test it for
	''' non-zero.
	''' </summary>
	Private Function FuncJudgePointPictureBox1(ByVal r As Rectangle, ByVal pt As Point, ByRef xRatio As Double, ByRef yRatio As Double) As Integer
		Dim ptTopLeftPosition As Point = New Point(r.X, r.Y)												'ポインタ左上頂点座標
		Dim ptTopRightPosition As Point = New Point(r.X + r.Width, r.Y)							'ポインタ右上頂点座標
		Dim ptBottomLeftPosition As Point = New Point(r.X, r.Y + r.Height)					'ポインタ左下頂点座標
		Dim ptBottomRightgPosition As Point = New Point(r.X + r.Width + r.Y + r.Height)		'ポインタ右下頂点座標
		Dim ptCenterPosition As Point = New Point(CInt(r.X + (r.Width / 2)), CInt(r.Y + (r.Height / 2)))			'ポインタ中央座標
		' The ratios are set before the inside test, so they are filled even for points outside,
		' where they fall below 0 or above 1. Dividing with / gives a Double, so a zero width
		' yields Infinity or NaN rather than an exception.
		xRatio = (pt.X - r.Left) / r.Width
		yRatio = (pt.Y - r.Top) / r.Height
		' All four edges are inclusive. For a rectangle at 10,10 sized 100 x 50, the point 110,60
		' counts as inside.
		If pt.Y >= r.Y And pt.Y <= r.Y + r.Height And pt.X >= r.Left And pt.X <= r.Left + r.Width Then
			FuncJudgePointPictureBox1 = 5																											'Pictureboxは時計まわりに5通り
		Else
			FuncJudgePointPictureBox1 = 0
		End If
	End Function

	Public Sub FuncZoomOut()
		Dim rectImageRectangleFromSizeMode As Rectangle															'PictureBox1画像の座標サイズ変数
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(PictureBox1)										'PictureBox1画像の座標サイズを取得
		' The shrunken image must stay at least at the module minimum. With zoomAmount 1.2 and a
		' minimum of 100 x 80, a 120 x 96 image may shrink to 100 x 80, but a 119-wide image would
		' reach 99.2 and is refused.
		If rectImageRectangleFromSizeMode.Height / appSettings.zoomAmount >= intMinPictureBoxHeight AndAlso rectImageRectangleFromSizeMode.Width / appSettings.zoomAmount >= intMinPictureBoxWidth Then		'中心を基準に縮小する時、PictureBox1が最小サイズ以下である時
			Dim intHeight As Integer = PictureBox1.Height													'縮小前のPictureBox1.Heightを一時変数へ保存
			Dim intWidth As Integer = PictureBox1.Width													'縮小前のPictureBox1.Widthを一時変数へ保存
			Dim intTop As Integer = PictureBox1.Top														'縮小前のPictureBox1.Topを一時変数へ保存
			PictureBox1.Height = CInt(PictureBox1.Height / appSettings.zoomAmount)							'PictureBox1について新たなHeight(縮小後)を載せる
			' Top rises by half the height lost, so the box shrinks about its centre. Height 480
			' becoming 400 with Top 10 gives Top 50.
			PictureBox1.Top = CInt(intTop + ((intHeight - PictureBox1.Height) / 2))							'PictureBox1について新たなY座標を載せる(縮小後)の高さのY座標＜半分＞(高さを減らすので)を増やす
			PictureBox1.Width = CInt(PictureBox1.Width / appSettings.zoomAmount)							'PictureBox1について新たなWidth(縮小後)を載せる
			PictureBox1.Left = CInt(PictureBox1.Left + ((intWidth - PictureBox1.Width) / 2))
			PictureBox1.Refresh()															'PictureBox1を再描画
			Me.Refresh()																	'フォーム2を再描画
			flagZoomOut = False
		End If
	End Sub

	Public Sub FuncZoomOutAtPoint(ByRef pt As Point)
		Dim ptPictureBoxPt As Point = pt
		Dim rectImageRectangleFromSizeMode As Rectangle															'PictureBox1画像の座標サイズ変数
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(PictureBox1)										'PictureBox1画像の座標サイズを取得
		If rectImageRectangleFromSizeMode.Height / appSettings.zoomAmount >= intMinPictureBoxHeight AndAlso rectImageRectangleFromSizeMode.Width / appSettings.zoomAmount >= intMinPictureBoxWidth Then		'中心を基準に縮小する時、PictureBox1が最小サイズ以下である時
			Dim xRatio As Double = 0.0
			Dim yRatio As Double = 0.0
			If FuncJudgePointPictureBox1(rectImageRectangleFromSizeMode, ptPictureBoxPt, xRatio, yRatio) Then				'ターゲットポイントがピクチャーボックス1の範囲ならば
				Dim intPictureBox1Top As Integer = PictureBox1.Top												'ターゲットポイントがPictureBox1上ならば
				Dim intPictureBox1Left As Integer = PictureBox1.Left												'ターゲットポイントがPictureBox1上ならば
				Dim intPictureBox1Width As Integer = PictureBox1.Width											'ターゲットポイントがPictureBox1上ならば
				Dim intPictureBox1Height As Integer = PictureBox1.Height												'ターゲットポイントがPictureBox1上ならば
				Dim intImageTop As Integer = rectImageRectangleFromSizeMode.Top							'ターゲットポイントがPictureBox1上ならば
				Dim intImageLeft As Integer = rectImageRectangleFromSizeMode.Left							'ターゲットポイントがPictureBox1上ならば
				Dim intImageHeight As Integer = rectImageRectangleFromSizeMode.Height			'ターゲットポイントがPictureBox1上ならば
				Dim intImageWidth As Integer = rectImageRectangleFromSizeMode.Width				'ターゲットポイントがPictureBox1上ならば

				PictureBox1.Height = CInt(PictureBox1.Height / appSettings.zoomAmount)
				PictureBox1.Width = CInt(PictureBox1.Width / appSettings.zoomAmount)
				Dim rectImageNewRectangle As Rectangle = ImageRectangleFromSizeMode(PictureBox1)	'PictureBox1画像の新たな座標サイズ変数
				' This mirrors the zoom-in maths: the lost size times each ratio is added back to
				' the position, so the point under the pointer stays fixed while the image
				' shrinks.
				Dim rollBackX As Integer = CInt((intImageWidth - rectImageNewRectangle.Width) * xRatio)
				Dim rollBackY As Integer = CInt((intImageHeight - rectImageNewRectangle.Height) * yRatio)
				' The centring terms are swapped compared with FuncZoomInAtPoint because the box
				' is getting smaller, not larger.
				PictureBox1.Left = PictureBox1.Left + (rollBackX + ((intPictureBox1Width - intImageWidth) / 2) - ((PictureBox1.Width - rectImageNewRectangle.Width) / 2))
				PictureBox1.Top = PictureBox1.Top + (rollBackY + ((intPictureBox1Height - intImageHeight) / 2) - ((PictureBox1.Height - rectImageNewRectangle.Height) / 2))
				PictureBox1.Refresh()															'PictureBox1を再描画
				Me.Refresh()																	'フォーム2を再描画
				flagZoomOut = False
			End If
		End If
	End Sub

	''' <summary>
	''' PictureBox1が表示されているRectangleを調べて、TopLeftがForm2の領域外ならForm2と同じ位置にコントロールするメソッド
	''' </summary>
	''' <param name="rect"></param>
	''' <remarks></remarks>
	Public Sub FuncPictureBoxOverFix(ByVal rect As Rectangle)
		' rect is the drawn image in Form2 client coordinates. Each rule pulls the box back so
		' that roughly 10 pixels or more of the image stays inside the client area. Nothing
		' happens after the form reference has been set to Nothing on close.
		If Not f2 Is Nothing Then
			If flagMargin Then
				' When the image has bands above and below, this test fires only once its bottom
				' goes above 0, not 10. An image bottom at -30 moves the box down by 30 + 10,
				' leaving the bottom at 10.
				If (rect.Y + rect.Height) < 0 Then
					PictureBox1.Top = PictureBox1.Top + Math.Abs(0 - (rect.Y + rect.Height)) + 10
				End If
				If rect.Y > Me.ClientSize.Height - 10 Then
					' Half the gap between box height and image height is the image's top margin
					' inside the box. Subtracting it puts the image's top edge, not the box's, 10
					' pixels above the bottom. For example, client 600, box 500, image 300 gives
					' Top = 600 - (100 + 10) = 490.
					PictureBox1.Top = CInt(Me.ClientSize.Height - (Math.Abs(PictureBox1.Height - rect.Height) / 2 + 10))
				End If
				If (rect.X + rect.Width) < 10 Then
					PictureBox1.Left = PictureBox1.Left + Math.Abs(0 - (rect.X + rect.Width)) + 10
				End If
				If rect.X > Me.ClientSize.Width - 10 Then
					' In this branch the image spans the box width, so placing the box's left edge
					' at 10 pixels from the right also places the image there.
					PictureBox1.Left = Me.ClientSize.Width - 10
				End If
			Else
				If (rect.Y + rect.Height) < 10 Then
					PictureBox1.Top = PictureBox1.Top + Math.Abs(0 - (rect.Y + rect.Height)) + 10
				End If
				If rect.Y > Me.ClientSize.Height - 10 Then
					' Without top and bottom bands the image fills the box height, so the box's
					' top can go directly to 10 pixels above the bottom.
					PictureBox1.Top = Me.ClientSize.Height - 10
				End If
				If (rect.X + rect.Width) < 10 Then
					PictureBox1.Left = PictureBox1.Left + Math.Abs(0 - (rect.X + rect.Width)) + 10
				End If
				If rect.X > Me.ClientSize.Width - 10 Then
					PictureBox1.Left = Me.ClientSize.Width - 10
					' This second assignment moves the box left by half the difference between box
					' width and image width, so the image's left edge lands 10 pixels inside. With
					' a 600-wide box and a 400-wide image, Left becomes client width - 10 - 100.
					PictureBox1.Left = CInt((PictureBox1.Left) - ((PictureBox1.Width - rect.Width) / 2))
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' This handles releases on the form's own surface. It applies the same stepping and
	''' full-screen rules and the same full reset as PictureBox1_MouseUp.
	''' </summary>
	Private Sub Form2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
		If flagMouseLongDown = False Then							'長押しによる移動をしていなかった場合
			Dim intListCountF3 As Integer = Form1.ListBox2.SelectedIndex
			If e.Button = MouseButtons.Left Then						'マウスボタンが左ボタンの場合
				If flagFuncPreviousImage = False Then
					flagFuncPreviousImage = True
					FuncPreviousImage()
					flagFuncPreviousImage = False
				End If
			ElseIf e.Button = MouseButtons.Right Then					'マウスボタンが右ボタンの場合
				If flagFuncNextImage = False Then
					flagFuncNextImage = True
					FuncNextImage()
					flagFuncNextImage = False
				End If
			ElseIf e.Button = MouseButtons.Middle Then					'マウスボタンが中ボタンの場合
				FuncFullScreen(PictureBox1.Height, PictureBox1.Width)
			End If
		End If
		flagMouseLongDown = False									'マウスが長押し作動いていない
		f2.Timer1.Enabled = False									'タイマー1は停止
		f2.Timer2.Enabled = False									'タイマー2は停止
		f2.Timer3.Enabled = False									'タイマー3は停止
		flagTimer2 = False											'左押しタイマー作動を「していない」へ
		flagTimer3 = False											'右押しタイマー作動を「していない」へ
		Me.Cursor = Cursors.Default									'カーソルの形をデフォルトに戻す
		f2.Timer4.Enabled() = False									'防ブレのため、全てのMouseUpイベント後に左右押しどちらかのタイマーを制御するタイマー4を停止
		flagMouseDownLeftOrRight = 0								'マウスダウンしている方向のフラグをリセット
		flagCursorOnImage = False
	End Sub

	''' <summary>
	''' //CursorOnImageを利用してクリック範囲を分ける場合に昔のPictureBox2のMouseDown範囲と
	''' </summary>
	''' <param name="pbox"></param>
	''' <param name="cursorOnPictureBoxY"></param>
	''' <param name="cursorOnPictureBoxX"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function FuncJudgementCursorOnImage(ByVal pbox As PictureBox, ByVal cursorOnPictureBoxY As Integer, ByVal cursorOnPictureBoxX As Integer) As Boolean
		' The cursor position must be in pbox client coordinates. When pbox has no image, the
		' rectangle is the padded client area, so any point inside it counts as on the image.
		Dim rectImageRectangleFromSizeMode As Rectangle															'PictureBox1画像の座標サイズ取得
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(pbox)										'PictureBox1画像の座標サイズを取得
		' The edges are inclusive on all four sides, matching FuncJudgePointPictureBox1.
		If (rectImageRectangleFromSizeMode.Y <= cursorOnPictureBoxY) And (rectImageRectangleFromSizeMode.Y + rectImageRectangleFromSizeMode.Height >= cursorOnPictureBoxY) And (rectImageRectangleFromSizeMode.X <= cursorOnPictureBoxX) And (rectImageRectangleFromSizeMode.X + rectImageRectangleFromSizeMode.Width >= cursorOnPictureBoxX) Then
			Return True			'			(PictureBox1画像の座標にカーソルがあった場合)
		Else
			Return False		'			(PictureBox1画像の座標にカーソルがなかった場合)
		End If
	End Function

	''' <summary>
	''' フォーム2で左クリックの時、Listboxの項番をマイナス1する。
	''' </summary>
	''' <returns>Listboxの項番」を値で返す.</returns>
	''' <remarks></remarks>
	Public Function FuncPreviousImage() As Boolean
		'Listboxの項番を取得
		If flagForm3RadioButton = 1 Then
			'フォーム1のListbox2の現在位置の項番を取得して
			Dim intListCount As Integer = Form1.ListBox2.SelectedIndex
			' At index 0 nothing moves. In modes 1 and 2 the current picture is still reloaded,
			' while mode 3 loads only after an actual move. From index 3 the selection goes to 2.
			If intListCount > 0 Then
				intListCount -= 1
				' Mode 1 updates ListBox2 directly and mirrors the index into ListView3. Mode 2
				' calls only the ListView1 helper before reading ListBox2's selection.
				Form1.ListBox2.SetSelected(intListCount, True)			'最初の画像にする。
				FuncSetListView3Selected(intListCount)
			End If

			'フォーム1Listbox2選択中の項番を取得する
			'取得した項番により、ファイルパスを取得し、
			Dim path2 As String = CType(Form1.ListBox2.SelectedItem, String)
			'フォーム2Showにそのパスを読み込ませ
			Me.ShowPicture(path2)
		ElseIf flagForm3RadioButton = 2 Then
			Dim intListCount As Integer = Form1.ListBox2.SelectedIndex
			If intListCount > 0 Then
				intListCount -= 1
				FuncSetListView1Selected(intListCount)			'最初の画像にする。
			End If

			'フォーム1Listbox2選択中の項番を取得する
			'取得した項番により、ファイルパスを取得し、
			Dim path2 As String = CType(Form1.ListBox2.SelectedItem, String)
			'フォーム2Showにそのパスを読み込ませ
			Me.ShowPicture(path2)
		ElseIf flagForm3RadioButton = 3 Then
			Dim intListCount As Integer = Form1.ListBox2.SelectedIndex
			If intListCount > 0 Then
				intListCount -= 1
				FuncSetListView2Selected(intListCount)			'最初の画像にする。
				'フォーム1Listbox2選択中の項番を取得する
				'取得した項番により、ファイルパスを取得し、
				Dim path2 As String = CType(Form1.ListBox2.SelectedItem, String)
				'フォーム2Showにそのパスを読み込ませ
				Me.ShowPicture(path2)
			End If
		End If
		' The result is True in every case, including when nothing moved or the load failed.
		Return True
	End Function

	''' <summary>
	''' フォーム2で右クリックの時、Listboxの項番をプラス1する。
	''' </summary>
	''' <returns>フォームが存在しない場合および、Listboxの項番が範囲を超えている場合、Falseを返す</returns>
	''' <remarks></remarks>
	Public Function FuncNextImage() As Boolean
		' A SelectedIndex of -1 (no selection) counts as before the first item, so the next step
		' goes to index 0.
		Dim intSelectedIndex As Integer = Form1.ListBox2.SelectedIndex
		Dim intListCount2 As Integer
		Dim str2 As String

		'Listboxの項番を取得
		If flagForm3RadioButton = 1 Then
			'フォーム1のListbox2の現在位置の項番を取得して
			'フォーム1のListbox2の項目数を取得する。posが範囲を超えている場合、Falseを返す
			intListCount2 = CType(FunkGetForm1ListBox2Count(), Integer)
			' Stepping past the end is refused with False and no reload. With 10 items, index 9
			' returns False and index 8 moves to 9.
			If intSelectedIndex < intListCount2 - 1 Then
				intSelectedIndex = intSelectedIndex + 1
				Form1.ListBox2.SetSelected(intSelectedIndex, True)			'最初の画像にする。
				FuncSetListView3Selected(intSelectedIndex)
			Else
				Return False
			End If

			'フォーム1Listbox2選択中の項番を取得する
			str2 = CStr(Form1.ListBox2.SelectedItem)
			'フォーム2Showにそのパスを読み込ませる
			Me.ShowPicture(str2)
		ElseIf flagForm3RadioButton = 2 Then
			intListCount2 = CType(FunkGetForm1ListBox2Count(), Integer)			'Form1List2のCountを取得
			'フォーム1のListbox2の現在位置の項番を取得して
			'フォーム1のListbox2の項目数を取得する。posが範囲を超えている場合、Falseを返す
			If intSelectedIndex < intListCount2 - 1 Then
				intSelectedIndex = intSelectedIndex + 1
				FuncSetListView1Selected(intSelectedIndex)			'最初の画像にする。
			Else
				Return False
			End If

			'フォーム1Listbox2選択中の項番を取得する
			str2 = CStr(Form1.ListBox2.SelectedItem)
			'フォーム2Showにそのパスを読み込ませる
			Me.ShowPicture(str2)
		ElseIf flagForm3RadioButton = 3 Then
			intListCount2 = CType(FunkGetForm1ListBox2Count(), Integer)			'Form1List2のCountを取得
			'フォーム1のListbox2の現在位置の項番を取得して
			'フォーム1のListbox2の項目数を取得する。posが範囲を超えている場合、Falseを返す
			If intSelectedIndex < intListCount2 - 1 Then
				intSelectedIndex = intSelectedIndex + 1
				FuncSetListView2Selected(intSelectedIndex)			'最初の画像にする。
				'フォーム1Listbox2選択中の項番を取得する
				str2 = CStr(Form1.ListBox2.SelectedItem)
				'フォーム2Showにそのパスを読み込ませる
				Me.ShowPicture(str2)
			Else
				Return False
			End If
		End If
		' True means a move happened in mode 1, 2 or 3, whether or not ShowPicture succeeded. Any
		' other mode value does nothing and still returns True.
		Return True
	End Function

	Private Sub Form2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
		' A press on the form's bare surface can never start a drag; it only arms the repeat
		' stepping through Timer4.
		Timer4.Enabled() = True				'防ブレのため、全てのMouseDownイベント後に左右押しどちらかのタイマーを制御するタイマー4を起動
		If e.Button = MouseButtons.Left Then				'マウスボタンが左ボタンの場合flagMouseDownLeftOrRightを「1」にする
			flagMouseDownLeftOrRight = 1
		ElseIf e.Button = MouseButtons.Right Then			'マウスボタンが右ボタンの場合flagMouseDownLeftOrRightを「2」にする
			flagMouseDownLeftOrRight = 2
		End If
	End Sub

	Private Sub Form2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' The Static locals keep their values between key presses. On the first call both readings
		' are taken back to back, and the zero test in the B branches lets that first press
		' through.
		Static timeNow As Date = Now()
		Static lastTimeNow As Date
		Dim diffrence As TimeSpan
		lastTimeNow = timeNow
		timeNow = Now()
		diffrence = timeNow - lastTimeNow
		' The branch order matters. Shift+Ctrl combinations are tested before Shift alone and Ctrl
		' alone; otherwise Shift+Ctrl+Up would match Shift+Up and move the window instead of the
		' picture.
		If Me.WindowState <> FormWindowState.Maximized Then											'最大化(全画面表示)でなければ, 画像パネルの移動
			Dim intFormSpeed As Integer = 10
			If (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Up Then			'Shift Ctrlキー+上で上へ移動(管理するフォームは移動)
				PictureBox1.Top = PictureBox1.Top - intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Right Then	'Shift Ctrlキー+右で右へ移動(管理するフォームは移動)
				PictureBox1.Left = PictureBox1.Left + intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Down Then	'Shift Ctrlキー+下で下へ移動(管理するフォームは移動)
				PictureBox1.Top = PictureBox1.Top + intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Left Then	'Shift Ctrlキー+左で左へ移動(管理するフォームは移動)
				PictureBox1.Left = PictureBox1.Left - intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And e.KeyCode = Keys.Up Then	'Shift + 上で上へ移動(管理するフォームは移動)
				' Shift with an arrow moves the whole window 10 pixels; Shift+Ctrl with an arrow
				' moves only the picture box.
				Me.Top = Me.Top - intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And e.KeyCode = Keys.Right Then	'Shift + 右で右へ移動(管理するフォームは移動)
				Me.Left = Me.Left + intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And e.KeyCode = Keys.Down Then	'Shift + 下で下へ移動(管理するフォームは移動)
				Me.Top = Me.Top + intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And e.KeyCode = Keys.Left Then	'Shift + 左で左へ移動(管理するフォームは移動)
				Me.Left = Me.Left - intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Down Then			'Ctrlキー+下縦拡大
				' The window grows by zoomAmount while it is more than 100 pixels shorter than the
				' primary screen, and one step may pass that mark. With zoomAmount 1.2, a height
				' of 900 on a 1080-pixel screen becomes 1080.
				If Me.Height < Screen.PrimaryScreen.Bounds.Height - 100 Then
					Me.Height = CInt(Me.Height * appSettings.zoomAmount)
				End If
			ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Up Then			'Ctrlキー+上で縦縮小
				' Shrinking stops once the height is at MinimumSize or below.
				If Me.Height > f2.MinimumSize.Height Then
					Me.Height = CInt(Me.Height / appSettings.zoomAmount)
				End If
			ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Left Then			'Ctrlキー＋左で横縮小
				If Me.Width > f2.MinimumSize.Width Then
					Me.Width = CInt(Me.Width / appSettings.zoomAmount)
				End If
			ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Right Then		'Ctrlキー＋右で横拡大
				If Me.Width < Screen.PrimaryScreen.Bounds.Width - 100 Then
					Me.Width = CInt(Me.Width * appSettings.zoomAmount)
				End If
			ElseIf e.KeyCode = Keys.Left Then				'Ctrl無し，左キーの場合
				If Not (flagFuncPreviousImage) Then
					flagFuncPreviousImage = True
					FuncPreviousImage()
					flagFuncPreviousImage = False
				End If
			ElseIf e.KeyCode = Keys.Right Then			'Ctrl無し、右キーの場合ならば
				If flagFuncNextImage = False Then
					flagFuncNextImage = True
					FuncNextImage()
					flagFuncNextImage = False
				End If
			ElseIf e.KeyCode = Keys.Up Then
				FuncZoomIn()
			ElseIf e.KeyCode = Keys.Down Then
				FuncZoomOut()
			ElseIf e.KeyCode = Keys.Space Then				'Spaceキー押下の場合
				FuncFullScreen(PictureBox1.Height, PictureBox1.Width)
			ElseIf e.KeyCode = Keys.B Then										'[B]キー押下の場合、[return]でもよいが。
				' The interval is measured from the previous KeyDown of any key, not only B.
				' Holding B, whose auto-repeat arrives faster than 400 ms, therefore adds a single
				' bookmark.
				If (diffrence.TotalMilliseconds = 0 OrElse diffrence.TotalMilliseconds > 400) Then		'400ミリ秒以内の連続入力を無視する(デバウンス処理)
					f2.FuncAddNodeToTreeView()
				End If
			End If
		Else
			Dim intFormSpeed As Integer = 10
			If (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Up Then			'Shift Ctrlキー+上で上へ移動(画像)
				PictureBox1.Top = PictureBox1.Top - intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Right Then	'Shift Ctrlキー+右で右へ移動(画像)
				PictureBox1.Left = PictureBox1.Left + intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Down Then	'Shift Ctrlキー+下で下へ移動(画像)
				PictureBox1.Top = PictureBox1.Top + intFormSpeed
			ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift And (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.Left Then	'Shift Ctrlキー+左で左へ移動(画像)
				PictureBox1.Left = PictureBox1.Left - intFormSpeed
			ElseIf e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Space Then				'SpaceキーまたはEscキー押下の場合
				FuncFullScreen(PictureBox1.Height, PictureBox1.Width)
			ElseIf e.KeyCode = Keys.Left Then			'Ctrl無し，左キーの場合
				If Not (flagFuncPreviousImage) Then
					flagFuncPreviousImage = True
					FuncPreviousImage()
					flagFuncPreviousImage = False
				End If
			ElseIf e.KeyCode = Keys.Right Then			'Ctrl無し、右キーの場合ならば
				If flagFuncNextImage = False Then
					flagFuncNextImage = True
					FuncNextImage()
					flagFuncNextImage = False
				End If
			ElseIf e.KeyCode = Keys.Up Then
				FuncZoomIn()
			ElseIf e.KeyCode = Keys.Down Then
				FuncZoomOut()
			ElseIf e.KeyCode = Keys.B Then										'[B]キー押下の場合、[return]でもよいが。
				If (diffrence.TotalMilliseconds = 0 OrElse diffrence.TotalMilliseconds > 400) Then		'400ミリ秒以内の連続入力を無視する(デバウンス処理)
					f2.FuncAddNodeToTreeView()
				End If
			End If
		End If
		' R is checked after both mode chains, so it rotates in either mode and even with Shift or
		' Ctrl held. RotateFlip changes the loaded image object itself, so the turn lasts until
		' another file is loaded.
		If e.KeyCode = Keys.R Then
			PictureBox1.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
			PictureBox1.Refresh()
		End If
	End Sub

	''' <summary>
	''' One shared slot serves all instances of the class.
	''' </summary>
	Public Shared Property Form2Instance() As Form2
		Get
			Return _form2Instance
		End Get
		Set(ByVal Value As Form2)
			_form2Instance = Value
		End Set
	End Property
	''' <summary>
	''' Exposes only Timer2's repeat interval; Timer3 keeps its own.
	''' </summary>
	Public Property timer2Interval() As Integer
		Get
			Return Timer2.Interval
		End Get
		Set(ByVal Value As Integer)
			Timer2.Interval = Value
		End Set
	End Property

	''' <summary>
	''' Timer4 keeps running until MouseUp and re-enables Timer2 or Timer3 on each tick, depending
	''' on which button was pressed. When the direction flag is 0 it does nothing.
	''' </summary>
	Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
		If flagMouseDownLeftOrRight = 1 Then
			Timer2.Enabled = True				'PictureBox1のマウスダウンがTrueなら、タイマー２を起動。
		ElseIf flagMouseDownLeftOrRight = 2 Then
			Timer3.Enabled = True				'PictureBox1のマウスダウンがTrueなら、タイマー３を起動。
		End If
	End Sub

	''' <summary>
	''' The same guard and correction as PictureBox1_LocationChanged, applied when the box is
	''' resized by zooming or fitting.
	''' </summary>
	Private Sub PictureBox1_ClientSizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.ClientSizeChanged
		If form2HashCode <> Me.GetHashCode().ToString() Then Return		'form2HashCodeと自身のハッシュコードの不一致は終了
		If flagPictureBox1_LocationChanged Then Return				'自身の呼び出しは終了
		flagPictureBox1_LocationChanged = True
		Dim pictureBoxA As PictureBox = CType(sender, PictureBox)		'SenderをPictureBoxに下方型変換
		Dim rectImageRectangleFromSizeMode As Rectangle															'PictureBox1画像の座標サイズ変数
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(pictureBoxA)								'PictureBox1画像の座標サイズを取得
		FuncPictureBoxOverFix(Me.RectangleToClient(pictureBoxA.RectangleToScreen(rectImageRectangleFromSizeMode)))			'PicutreBox1画像が画面から出ていた場合、位置を修正。
		flagPictureBox1_LocationChanged = False
	End Sub

	Private Sub Form2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
	End Sub

	Private Sub PictureBox2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseMove
	End Sub

	''' <summary>
	''' PictureBox2クリック
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub PictureBox2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseDown
		' The strip is split into 40-pixel zones from the left. Up to 40 zooms in, up to 80 zooms
		' out, up to 120 rotates left, up to 160 rotates right and up to 200 adds a bookmark; the
		' last 10 pixels of the 210-pixel strip do nothing. A press at x = 95 rotates left.
		If e.X <= 40 Then
			' The pressed-look image is set before and after the action. PictureBox2_MouseUp later
			' puts back a fresh copy of the normal strip.
			PictureBox2.Image = CType(imgBookmark_plus2, Image)
			f2.PictureBox2_MouseClick_On_PlusMark()
			PictureBox2.Image = CType(imgBookmark_plus2, Image)
		ElseIf e.X <= 80 Then
			PictureBox2.Image = CType(imgBookmark_minus2, Image)
			f2.PictureBox2_MouseClick_On_MainusMark()
			PictureBox2.Image = CType(imgBookmark_minus2, Image)
		ElseIf e.X <= 120 Then
			PictureBox2.Image = CType(imgBookmark_left2, Image)
			f2.PictureBox1_Rotate_Left()
			PictureBox2.Image = CType(imgBookmark_left2, Image)
		ElseIf e.X <= 160 Then
			PictureBox2.Image = CType(imgBookmark_right2, Image)
			f2.PictureBox1_Rotate_Right()
			PictureBox2.Image = CType(imgBookmark_right2, Image)
		ElseIf e.X <= 200 Then
			PictureBox2.Image = CType(imgBookmark_hurt2, Image)
			f2.FuncAddNodeToTreeView()
			PictureBox2.Image = CType(imgBookmark_hurt2, Image)
		End If
		f2.PictureBox2.BringToFront()
		' The background behind the strip is captured again after the action, because zooming or
		' rotating has changed what lies under it.
		CaputureControlBegin()
	End Sub

	Private Sub PictureBox2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseLeave
		flagMouseOnPictureBox2 = False
		' Moving the 40-pixel strip to Top -40 places it just above the client area, which hides
		' it.
		PictureBox2.Top = -40
		PictureBox2.Image = CType(imgBookmark2.Clone, Image)
	End Sub

	Private Sub PictureBox2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseUp
		f2.PictureBox2.Image = CType(imgBookmark2.Clone, Image)
	End Sub

	Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		bmp = CaptureControl(Me)
		Dim bmp2 As New Bitmap(PictureBox2.Width, PictureBox2.Height)		'Bitmapの作成
		Dim g As Graphics = Graphics.FromImage(bmp2)						'ImageオブジェクトのGraphicsオブジェクトを作成する
		g.DrawImage(bmp, 0, 0, PictureBox2.Width, PictureBox2.Height)		'ImageオブジェクトのGraphicsオブジェクトにControlの画像を描画する
		bmp.Dispose()
		g.Dispose()															'リソースを解放する
		PictureBox2.BackgroundImage = bmp2
		bmp.Dispose()														'リソースを解放する
	End Sub

	''' <returns>ノードを追加すればTrueを返す.necessity"True"を返す場合、必要性ありと返す.</returns>
	''' <remarks></remarks>
	Public Function FuncAddNodeToTreeView() As Boolean
		'ノードの生成
		Dim nd1_1 As New TreeNode
		' The node text is the file-name part of the path shown in Label1, and the full path is
		' kept in the tooltip text.
		nd1_1.Text = FuncGetEndName(f2.Label1.Text)						'ファイル名だけを切り出す
		nd1_1.ToolTipText = f2.Label1.Text								'Imagenexは複数のインスタンスを持つと考えた場合
		nd1_1.ImageIndex = 1													'Label1.TextをTooltipTextに格納して後で取り出す。
		nd1_1.SelectedImageIndex = 1											'Label1.TextはPictureBoxに絶対パスを表示している
		nd1_1.ContextMenuStrip = ctMenuStrip_f1_1 							'コンテキストメニューを設定します
		' A node is added only when FuncCheckExistNode returns True. The Parent used on the next
		' lines is ndBookMarkList, which is then expanded so the new entry is visible.
		If FuncCheckExistNode() Then
			ndBookMarkList.Nodes.Add(nd1_1)									'ノードを追加します
			nd1_1.Parent.Expand()
			nd1_1.EnsureVisible()
			flagBookMarkChange = True
		End If
		' The result is True whether or not a node was added.
		Return True
	End Function

	Private Sub PictureBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
	End Sub

	Public Sub PictureBox2_MouseClick_On_PlusMark()
		f2.FuncZoomIn()
		' FuncZoomIn clears flagZoomIn, and setting it back to True lets the next wheel notch zoom.
		flagZoomIn = True
	End Sub

	Public Sub PictureBox2_MouseClick_On_MainusMark()
		f2.FuncZoomOut()
		' As with the plus button, the zoom-out flag is re-armed so the next wheel notch in the
		' normal window zooms out.
		flagZoomOut = True
	End Sub

	Public Sub PictureBox1_Rotate_Left()
		' Rotate270FlipNone turns the image a quarter turn counter-clockwise in place.
		PictureBox1.Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
		PictureBox1.Refresh()
	End Sub

	Public Sub PictureBox1_Rotate_Right()
		PictureBox1.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
		PictureBox1.Refresh()
	End Sub

	Public Function CaptureControl2(ByVal fm2 As Form2) As Boolean
		Dim ptStartOfForm2TopLeft As Point = New Point(fm2.PictureBox2.Left, fm2.Height - fm2.ClientSize.Height())
		'コントロールの位置をフォームのクライアント領域を左上とした座標に変換
		fm2.PointToClient(ptStartOfForm2TopLeft)

		'フォームの上部空白も含んだ大きさのBitmapの作成
		Dim bmp1 As New Bitmap(fm2.Width, fm2.Height)

		'Bitmapに描画
		fm2.DrawToBitmap(bmp1, New Rectangle(0, 0, fm2.Width, fm2.Height))

		'bmpの一部分を切り取る
		Dim rect As Rectangle = New Rectangle(fm2.PictureBox2.Left(), fm2.Height - fm2.ClientSize.Height(), fm2.PictureBox2.Width(), fm2.PictureBox2.Height())
		' The crop starts at the strip's left edge and at the height difference between the window
		' and its client area. The cut-out is the same size as the strip.
		Dim bmND As Bitmap = bmp1.Clone(rect, bmp1.PixelFormat)

		'PictureBoxに表示
		fm2.PictureBox2.BackgroundImage = bmND

		'処理を終了
		fm2.PictureBox2.Refresh()
		Return True
	End Function

	Public Function CaptureControl3(ByVal fm2 As Form2, ByVal sp As Point) As Boolean
		' A negative capture point is refused before any bitmap is made.
		If sp.Y < 0 Then Return False
		Try
			'フォームの上部空白も含んだ大きさのBitmapの作成
			Dim bmp1 As New Bitmap(fm2.Width, fm2.ClientSize.Height())

			'Bitmapに描画
			Me.Panel1.DrawToBitmap(bmp1, New Rectangle(0, 0, Me.Panel1.Width(), fm2.Panel1.Height()))

			'bmpの一部分を切り取る
			If sp.X < 0 Or sp.Y < 0 Then Return False	'PictureBox2が格納されているForm2がFormの外にはみ出すとき、処理を終了する。
			' The crop is the strip's size at sp. For sp 295,0 and a 210 x 40 strip it covers x
			' 295 to 505 and y 0 to 40. A crop reaching past the bitmap makes Clone throw, which
			' ends in the Catch below.
			Dim rect As Rectangle = New Rectangle(sp.X, sp.Y, fm2.PictureBox2.Width(), fm2.PictureBox2.Height())
			Dim bmND As Bitmap = bmp1.Clone(rect, bmp1.PixelFormat)
			bmp1.Dispose()

			'BackgroundImageに表示
			Dim imgOld As Image = fm2.PictureBox2.BackgroundImage
			fm2.PictureBox2.BackgroundImage = bmND
			If imgOld IsNot Nothing Then imgOld.Dispose()
			fm2.PictureBox2.Refresh()
		Catch
			Return False
		End Try
		Return True
	End Function

	Public Function CaputureControlBegin() As Boolean
		If Not (Application.OpenForms("Form2") Is Nothing) Then				'Form2が存在している場合
			' Converting the strip's location to screen coordinates and back on the same form
			' gives the location unchanged, x and 0. The capture then runs with the strip at -40,
			' out of view, and takes the part of Panel1 the strip will cover once it returns to
			' Top 0.
			f2.PictureBox2.Top = 0															'PictureBox2を移動してキャプチャ可能にする
			'コントロールの小さな黒い枠線を取り除いた位置を取得
			Dim pt1StartOfForm3TopLeft As Point = CType(PictureBox2.Location, Point)
			'フォームのクライアント領域を左上とした座標に変換
			Dim pt2BookMarkCaptured As Point = f2.PointToScreen(New Point(pt1StartOfForm3TopLeft))
			Dim pt3StartOfForm3TopLeft As Point = f2.PointToClient(pt2BookMarkCaptured)
			f2.PictureBox2.Top = -40
			CaptureControl3(f2, pt3StartOfForm3TopLeft)
			f2.PictureBox2.Top = 0																			'PictureBox2を移動してキャプチャ可能にする
			f2.PictureBox2.BringToFront()
		End If
		Return True
	End Function

	''' <summary>
	''' Panel1にMouseMoveイベントを設定し、(画面上端の領域を特定する)クリック情報をModule4.FuncJudgementMouseCursorOnFormTopへ渡す。PictureBox2の位置を画面内に制御する。
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub Panel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove
		' While the cursor is a hand (a long press is active) the strip is left as it is.
		If Not (Me.Cursor = Cursors.Hand) Then
			If Module4.FuncJudgementMouseCursorOnFormTop(e.Location.X, e.Location.Y) Then
				If flagMouseOnPictureBox2 = False Then
					' The strip appears only when the window is at least 255 wide and 100 tall.
					' flagMouseOnPictureBox2 limits the capture to once per entry into the top
					' area.
					If Not (Me.Width < 255 Or _
					   Me.Height < 100) Then				'プレビューウインドウを起動
						CaputureControlBegin()
						f2.PictureBox2.Top = 0
						flagMouseOnPictureBox2 = True
					End If
				End If
			Else
				' Leaving the top area hides the strip and restores its normal image, and the next
				' entry captures again.
				PictureBox2.Top = -40
				PictureBox2.Image = CType(imgBookmark2.Clone, Image)
				flagMouseOnPictureBox2 = False
			End If
		End If
	End Sub

	Private Sub PictureBox2_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.LocationChanged
	End Sub

	Private Sub PictureBox2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseEnter
	End Sub

	Private Sub Form2_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClientSizeChanged
	End Sub

	Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown
		' The same repeat-stepping setup as Form2_MouseDown, for presses on the panel.
		Timer4.Enabled() = True				'防ブレのため、全てのMouseDownイベント後に左右押しどちらかのタイマーを制御するタイマー4を起動
		If e.Button = MouseButtons.Left Then				'マウスボタンが左ボタンの場合flagMouseDownLeftOrRightを「1」にする
			flagMouseDownLeftOrRight = 1
		ElseIf e.Button = MouseButtons.Right Then			'マウスボタンが右ボタンの場合flagMouseDownLeftOrRightを「2」にする
			flagMouseDownLeftOrRight = 2
		End If
	End Sub

	Private Sub Panel1_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseWheel
		Dim rectImageRectangleFromSizeMode As Rectangle
		rectImageRectangleFromSizeMode = ImageRectangleFromSizeMode(PictureBox1)										'PictureBox1画像の座標サイズを取得
		' The image rectangle is shifted by PictureBox1's Left and Top so it can be compared with
		' the event point in Panel1 coordinates.
		Dim r As New Rectangle(New Point(PictureBox1.Left + rectImageRectangleFromSizeMode.X, PictureBox1.Top + rectImageRectangleFromSizeMode.Y), New Size(rectImageRectangleFromSizeMode.Width, rectImageRectangleFromSizeMode.Height))
		' Only a wheel turn off the image zooms, about the box centre through the strip's plus and
		' minus actions, which also re-arm the zoom flags.
		If Not r.Contains(New Point(e.X, e.Y)) Then							'カーソルが画像上に無いとき
			If 0 < e.Delta Then
				PictureBox2_MouseClick_On_PlusMark()
			ElseIf 0 > e.Delta Then
				PictureBox2_MouseClick_On_MainusMark()
			End If
		End If
	End Sub

	''' <summary>
	''' The same stepping and full reset as PictureBox1_MouseUp, for releases on the panel.
	''' </summary>
	Private Sub Panel1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseUp
		If flagMouseLongDown = False Then							'長押しによる移動をしていなかった場合
			Dim intListCountF3 As Integer = Form1.ListBox2.SelectedIndex
			If e.Button = MouseButtons.Left Then						'マウスボタンが左ボタンの場合
				If flagFuncPreviousImage = False Then
					flagFuncPreviousImage = True
					FuncPreviousImage()
					flagFuncPreviousImage = False
				End If
			ElseIf e.Button = MouseButtons.Right Then					'マウスボタンが右ボタンの場合
				If flagFuncNextImage = False Then
					flagFuncNextImage = True
					FuncNextImage()
					flagFuncNextImage = False
				End If
			ElseIf e.Button = MouseButtons.Middle Then					'マウスボタンが中ボタンの場合
				FuncFullScreen(PictureBox1.Height, PictureBox1.Width)
			End If
		End If
		flagMouseLongDown = False									'マウスが長押し作動いていない
		f2.Timer1.Enabled = False									'タイマー1は停止
		f2.Timer2.Enabled = False									'タイマー2は停止
		f2.Timer3.Enabled = False									'タイマー3は停止
		flagTimer2 = False											'左押しタイマー作動を「していない」へ
		flagTimer3 = False											'右押しタイマー作動を「していない」へ
		Me.Cursor = Cursors.Default									'カーソルの形をデフォルトに戻す
		f2.Timer4.Enabled() = False									'防ブレのため、全てのMouseUpイベント後に左右押しどちらかのタイマーを制御するタイマー4を停止
		flagMouseDownLeftOrRight = 0								'マウスダウンしている方向のフラグをリセット
		flagCursorOnImage = False
	End Sub

	''' <summary>
	''' Panel1がダブルクリックされた
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub Panel1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.DoubleClick
		' A double-click only ends any long-press state; it does not step through the list.
		flagMouseLongDown = False									'マウスが長押し作動いていない
		f2.Timer1.Enabled = False									'タイマー1は停止
		f2.Timer2.Enabled = False									'タイマー2は停止
		f2.Timer3.Enabled = False									'タイマー3は停止
		flagTimer2 = False											'左押しタイマー作動を「していない」へ
		flagTimer3 = False											'右押しタイマー作動を「していない」へ
		Me.Cursor = Cursors.Default									'カーソルの形をデフォルトに戻す
		f2.Timer4.Enabled() = False									'防ブレのため、全てのMouseUpイベント後に左右押しどちらかのタイマーを制御するタイマー4を停止
		flagMouseDownLeftOrRight = 0								'マウスダウンしている方向のフラグをリセット
		flagCursorOnImage = False
	End Sub

	Private Sub Form2_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		' Disposes the form referenced by f2 and sets it to Nothing. Code that checks f2 Is
		' Nothing, such as FuncPictureBoxOverFix, then skips its work.
		f2.Dispose()
		f2 = Nothing
	End Sub

	Public Function FuncPictureSizeFitWindowSizeOnForm2() As Boolean
		'Form2大きさに合わせてPictureBox1を拡大
		PictureBox1.Left = 0														'PictureBox1の左座標をスタート地点0へ
		PictureBox1.Top = 0														'PictureBox1の上座標をスタート地点0へ
		PictureBox1.Height = Me.ClientSize.Height									'フォーム2サイズを取得してPictureBox1の高さとする
		PictureBox1.Width = Me.ClientSize.Width									'フォーム2サイズを取得してPictureBox1の幅とする
		Me.Refresh()
		PictureBox1.Refresh()														'PictureBox1を再描画
		' Resizing raises ClientSizeChanged, whose handler may move the box through
		' FuncPictureBoxOverFix. Setting the position again puts it back at the origin.
		PictureBox1.Left = 0
		PictureBox1.Top = 0
		Return True
	End Function

	''
	'PictureBox2半透明・アルファ
	''
	Private Function FuncPictureBox2Translucent(ByRef img As Bitmap)
		''''''''''''''''
		'防御
		''''''''''''''''
		PictureBox2.Height = 40 

		''''''''''''''''
		'段階用変数
		''''''''''''''''
		Dim img_no_trans As Bitmap
		Dim bmp_no_trans As Bitmap

		''''''''''''''''
		'透過する行数を含めた描画領域を作成
		''''''''''''''''
		img_no_trans = New Bitmap(img.Width, img.Height)
		' The target bitmap has the same size as the source, so the redraw keeps the picture's
		' size.
		Dim g As Graphics = Graphics.FromImage(img_no_trans)

		''''''''''''''''
		'Graphics.DrawImageメソッドで描画
		''''''''''''''''
		''''''''''''''''
		'0.未変換画像のColorMatrixを作る
		''''''''''''''''
		Dim color_matrix1_NoTrans As New ColorMatrix	'ColorMatrixを作成 
		color_matrix1_NoTrans.Matrix00 = 1.0F			'ノートランスカラーマトリクスを設定する
		color_matrix1_NoTrans.Matrix11 = 1.0F
		color_matrix1_NoTrans.Matrix22 = 1.0F
		' Matrix33 scales each pixel's alpha, so a fully opaque pixel (alpha 255) is drawn at
		' about 178. The other diagonal entries keep red, green and blue unchanged.
		color_matrix1_NoTrans.Matrix33 = 0.7F	'アルファ値のマトリクスを0.xxの値に設定する
		color_matrix1_NoTrans.Matrix44 = 1.0F
		Dim image_attributes1_NoTrans As New ImageAttributes	'ImageAttributesを作成しています 
		image_attributes1_NoTrans.SetColorMatrix(color_matrix1_NoTrans)	'ImageAttributesに色の行列を設定

		''''''''''''''''
		'1.未変換画像を描画する
		''''''''''''''''
		g.DrawImage(img, New Rectangle(0, 0, img.Width , img.Height), _
					   0, 0, img.Width , img.Height, GraphicsUnit.Pixel, image_attributes1_NoTrans)

		''''''''''''''''
		'対象画像パスを記憶変数設定し、元Image破棄
		''''''''''''''''
		bmp_no_trans = img_no_trans
		' The bitmap passed in is disposed here, so the caller must not use it after this call.
		img.Dispose()

		''''''''''''''''
		'アセットを解体
		''''''''''''''''
		g.Dispose()

		''''''''''''''''
		'PictureBox2.Imageを一旦破棄し、画像描出部分にPictureBox2.Imageへ代入
		''''''''''''''''
		If Not (PictureBox2.Image Is Nothing) Then PictureBox2.Image.Dispose()
		' The strip's previous image is disposed before the new one is assigned.
		PictureBox2.Image = bmp_no_trans

		Return True
	End Function

	Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
	End Sub

	Private Sub Form2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
	End Sub

	Private Sub Panel1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel1.MouseLeave
	End Sub

	Private Sub PictureBox1_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Move
	End Sub

	Private Sub Form2_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
		' Only the first dropped file is shown; any others are ignored.
		Dim fileNames() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
		If Not (ShowPicture(fileNames(0))) Then
			e.Effect = DragDropEffects.None
		Else
			Me.Activate()
		End If
	End Sub

	Private Sub Form2_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
		If e.Data.GetDataPresent(DataFormats.FileDrop) Then
			Dim fileNames() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
			' Acceptance is decided from the first file's extension alone. Copy allows the drop,
			' and None refuses it.
			Dim extension As String = Path.GetExtension(fileNames(0))
			'ドロップされたファイルが画像ファイルの拡張子の場合
			If FuncDiscriminationPicFileExtension(extension) Then
				'コピーなどを行う
				e.Effect = DragDropEffects.Copy
			Else
				e.Effect = DragDropEffects.None
			End If
		Else
			e.Effect = DragDropEffects.None
		End If
	End Sub


End Class
