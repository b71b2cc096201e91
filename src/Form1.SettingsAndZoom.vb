' Loads, checks and saves the window and viewer settings kept in settings.config beside the
' executable, keeps them current while the user works, and zooms PictureBox1 about a clicked
' point. FuncForm1FirstLoadSetting must run first: it loads appSettings, forces out-of-range
' values back into fixed ranges, rejects bad color strings, then turns them into the Color fields
' the rest of the form reads. While the form is open, the splitter and move handlers copy layout
' into appSettings, gated by flagForm1_Shown and flagForm1Maximized. On closing,
' FuncForm1CloseSetting writes the values back in the same formats the loader checks, unless
' flagSettingsConfigNoCreate marks that the user refused to recreate a broken file. The zoom
' routines scale PictureBox1 by appSettings.zoomAmount and shift it so the clicked image point
' stays under the cursor.
Imports System.IO
Imports System.Runtime.InteropServices.Marshal

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    'Form1関係の関数はなるべく以下に書く


#Region "ツールチップ、コンテキストメニュー作成"
    ''' <summary>
    ''' Builds five tooltips owned by the form's components container. The slideshow buttons use a
    ''' 40 ms initial delay and the others 100 ms. Both combo boxes keep their text up for 20 s
    ''' instead of 10 s because their text is longer. ShowAlways lets the tips appear even when the
    ''' form is not the active window.
    ''' </summary>
    Private Sub FuncToolTipSetting()
        'ツールチップ作成
        Me.ToolTipSlideShowBegin = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipSlideShowStop = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipComboBox1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipButton2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipComboBox2 = New System.Windows.Forms.ToolTip(Me.components)

        'ツールチップ待ち時間をデフォルト500ミリ秒から変更
        'ツールチップが表示されるまで　カーソル移動した直後から
        Me.ToolTipSlideShowBegin.InitialDelay = 40
        Me.ToolTipSlideShowStop.InitialDelay = 40
        Me.ToolTipComboBox1.InitialDelay = 100
        Me.ToolTipButton2.InitialDelay = 100
        Me.ToolTipComboBox2.InitialDelay = 100

        'ツールチップが表示されるまで　カーソル移動した位置に既にカーソルが来ていた状態から
        Me.ToolTipSlideShowBegin.ReshowDelay = 1000
        Me.ToolTipSlideShowStop.ReshowDelay = 1000
        Me.ToolTipComboBox1.ReshowDelay = 1000
        Me.ToolTipButton2.ReshowDelay = 1000
        Me.ToolTipComboBox2.ReshowDelay = 1000

        'ツールチップが表示されている間の待ち時間をデフォルト500ミリ秒から変更
        'ツールチップがしばらく表示されている状態で　ツールチップが消えるまで
        Me.ToolTipSlideShowBegin.AutoPopDelay = 10000
        Me.ToolTipSlideShowStop.AutoPopDelay = 10000
        Me.ToolTipComboBox1.AutoPopDelay = 20000
        Me.ToolTipButton2.AutoPopDelay = 10000
        Me.ToolTipComboBox2.AutoPopDelay = 20000

        'ツールチップが常に表示されるようにする
        Me.ToolTipSlideShowBegin.ShowAlways = True
        Me.ToolTipSlideShowStop.ShowAlways = True
        Me.ToolTipComboBox1.ShowAlways = True
        Me.ToolTipButton2.ShowAlways = True
        Me.ToolTipComboBox2.ShowAlways = True

        '各コントロールのツールチップのテキストを設定
        Me.ToolTipSlideShowBegin.SetToolTip(Me.Button3, "スライドショーを開始します")
        Me.ToolTipSlideShowStop.SetToolTip(Me.Button4, "スライドショーを停止します")
        ' Lists three drawing modes, matching the 0 to 2 range that the loader enforces on the
        ' saved ComboBox1 index.
        Me.ToolTipComboBox1.SetToolTip(Me.ComboBox1, "サムネイルの描画モードを選択できます" & vbCrLf & "サムネイルを利用しない： 文字ベースでファイル情報を表示します" & vbCrLf & "通常モード： サムネイル作成に時間がかかりますがスクロールがスムーズです" & vbCrLf & "仮想モード： 素早くサムネイル作成しますがスクロールが少しもたつきます")
        Me.ToolTipButton2.SetToolTip(Me.Button2, "サムネイル作成を中止します")
        Me.ToolTipComboBox2.SetToolTip(Me.ComboBox2, "サムネイルの項目の並び順を設定します")

    End Sub

#End Region


#Region "Form1のイベント"

#Region "Form1_Resize"

    ''' <summary>
    ''' Records the time of every resize in dtForm1Maximized, then recomputes the SplitContainer3
    ''' panel layout for the new size.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        dtForm1Maximized = DateTime.Now
        FuncAdjustSplitContainer3Panel2()
    End Sub

#End Region

#Region "フォーム1_コントロールのサイズが変わった時に発生"

    Private Sub SplitContainer1_Panel1_ClientSizeChanged(sender As Object, e As System.EventArgs) Handles SplitContainer1.ClientSizeChanged

        ' Size changes raised while the form is still being built are ignored;
        ' FuncForm1FirstLoadSetting runs the same adjustment once itself at its end.
        If flagForm1_Shown = True Then FuncAdjustSplitContainer3Panel2()

    End Sub

#End Region


    ''' <summary>
    ''' Runs in three stages: make sure the file exists and parses, clamp every numeric value and
    ''' validate the color strings, then derive the Color fields and folder paths. Both failure
    ''' paths either rebuild the file or stop the program with End, so the code after them only runs
    ''' with a usable appSettings.
    ''' </summary>
    Sub FuncForm1FirstLoadSetting()
        Dim strTemp As String


#Region "settings.config設定ファイルのチェック"

        strTemp = Application.StartupPath & "\settings.config"
        ''設定ファイルが無ければ作成する
        If System.IO.File.Exists(strTemp) = False Then
            MessageBox.Show("設定ファイル「settings.config」が見つからないので作成します", "確認", MessageBoxButtons.OK)
            ' Create returns an open FileStream; closing it releases the empty file before
            ' SaveToXmlFile writes the in-memory appSettings values into it.
            System.IO.File.Create(strTemp).Close()
            appSettings.SaveToXmlFile()
        End If

        Try
            appSettings.LoadFromXmlFile()
        Catch ex As Exception
            If MessageBox.Show("設定ファイルの読み込みに失敗しました" & vbCrLf & "設定ファイルが壊れている可能性があります" & vbCrLf & "新しく設定ファイルを作成しますか？", "確認", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                System.IO.File.Create(strTemp).Close()
                appSettings.SaveToXmlFile()
            Else
                ' FormClosing checks this flag and skips saving when it is set, so the broken file
                ' is not overwritten. End then stops the program at once.
                flagSettingsConfigNoCreate = True
                End
            End If
        End Try

#End Region


        '閉じた時の位置やサイズがおかしい場合は直す
        Try
            ' Width and height are first capped at the primary screen size. A stored size below
            ' the floor is replaced by a value above that floor, not by the floor itself: a width
            ' of 120 becomes 350, while a width of exactly 300 is kept.
            If appSettings.intForm1Width > Screen.PrimaryScreen.Bounds.Width Then
                appSettings.intForm1Width = Screen.PrimaryScreen.Bounds.Width
            End If

            If appSettings.intForm1Height > Screen.PrimaryScreen.Bounds.Height Then
                appSettings.intForm1Height = Screen.PrimaryScreen.Bounds.Height
            End If

            'おかしければ大き目の規定値にする
            If appSettings.intForm1Width < 300 Then
                appSettings.intForm1Width = 350
            End If

            If appSettings.intForm1Height < 250 Then
                appSettings.intForm1Height = 300
            End If


            ' Thumbnail width and height are kept within 20 to 255, and each padding within 0 to
            ' 300, each bound checked on its own.
            If appSettings.intThumbnailWidth > 255 Then
                appSettings.intThumbnailWidth = 255
            End If
            If appSettings.intThumbnailHeight > 255 Then
                appSettings.intThumbnailHeight = 255
            End If
            If appSettings.intThumbnailWidth < 20 Then
                appSettings.intThumbnailWidth = 20
            End If
            If appSettings.intThumbnailHeight < 20 Then
                appSettings.intThumbnailHeight = 20
            End If

            If appSettings.intThumbnailLeftPadding > 300 Then
                appSettings.intThumbnailLeftPadding = 300
            End If
            If appSettings.intThumbnailTopPadding > 300 Then
                appSettings.intThumbnailTopPadding = 300
            End If
            If appSettings.intThumbnailLeftPadding < 0 Then
                appSettings.intThumbnailLeftPadding = 0
            End If
            If appSettings.intThumbnailTopPadding < 0 Then
                appSettings.intThumbnailTopPadding = 0
            End If

            ' Timer and long-press values are clamped: intTimer2and3Interval to 30 to 5000,
            ' intTimeToLongPush to 200 to 5000, and intForm1Timer2Interval to 200 to 20000.
            If appSettings.intTimer2and3Interval > 5000 Then
                appSettings.intTimer2and3Interval = 5000
            End If
            If appSettings.intTimer2and3Interval < 30 Then
                appSettings.intTimer2and3Interval = 30
            End If
            If appSettings.intTimeToLongPush > 5000 Then
                appSettings.intTimeToLongPush = 5000
            End If
            If appSettings.intTimeToLongPush < 200 Then
                appSettings.intTimeToLongPush = 200
            End If
            If appSettings.intForm1Timer2Interval > 20000 Then
                appSettings.intForm1Timer2Interval = 20000
            End If
            If appSettings.intForm1Timer2Interval < 200 Then
                appSettings.intForm1Timer2Interval = 200
            End If

            ' Only these eight factors are accepted. Anything else, such as 1.12, falls back to
            ' 1.1, the factor the zoom routines then multiply or divide the picture box size by.
            If appSettings.zoomAmount <> 1.05 And appSettings.zoomAmount <> 1.1 And appSettings.zoomAmount <> 1.15 And appSettings.zoomAmount <> 1.2 And appSettings.zoomAmount <> 1.25 And appSettings.zoomAmount <> 1.3 And appSettings.zoomAmount <> 1.4 And appSettings.zoomAmount <> 1.5 Then
                appSettings.zoomAmount = 1.1
            End If

            ' Form2's saved size is held between Form2.MinimumSize and the primary screen size.
            If appSettings.intForm2Width > Screen.PrimaryScreen.Bounds.Width Then
                appSettings.intForm2Width = Screen.PrimaryScreen.Bounds.Width
            End If
            If appSettings.intForm2Width < Form2.MinimumSize.Width Then
                appSettings.intForm2Width = Form2.MinimumSize.Width
            End If
            If appSettings.intForm2Height > Screen.PrimaryScreen.Bounds.Height Then
                appSettings.intForm2Height = Screen.PrimaryScreen.Bounds.Height
            End If
            If appSettings.intForm2Height < Form2.MinimumSize.Height Then
                appSettings.intForm2Height = Form2.MinimumSize.Height
            End If

            ' A negative position becomes 0. A position that would start within 10 px of the right
            ' edge (20 px of the bottom edge for Y) is pulled back by the window size. For
            ' example, on a 1920 px screen, a window 800 wide saved at X 1915 moves to 1920 - 800
            ' - 10 = 1110.
            If appSettings.intForm2PosX < 0 Then
                appSettings.intForm2PosX = 0
            End If
            If appSettings.intForm2PosX > Screen.PrimaryScreen.Bounds.Width - 10 Then
                appSettings.intForm2PosX = Screen.PrimaryScreen.Bounds.Width - appSettings.intForm2Width - 10
            End If
            If appSettings.intForm2PosY < 0 Then
                appSettings.intForm2PosY = 0
            End If
            If appSettings.intForm2PosY > Screen.PrimaryScreen.Bounds.Height - 20 Then
                appSettings.intForm2PosY = Screen.PrimaryScreen.Bounds.Height - appSettings.intForm2Height - 20
            End If

            ' An index outside 0 to 2 becomes 2. This includes -1, which FuncForm1CloseSetting
            ' stores when nothing is selected.
            If appSettings.intForm1ComboBox1 > 2 Or appSettings.intForm1ComboBox1 < 0 Then
                appSettings.intForm1ComboBox1 = 2
            End If


            ' 0, 1 and 2 are the Normal, Maximized and Minimized codes written by
            ' FuncForm1CloseSetting; any other value means Normal.
            If appSettings.intWindowState < 0 Or appSettings.intWindowState > 2 Then
                appSettings.intWindowState = 0
            End If

            ' Normal-state splitter distances that are zero, negative, or within 100 px of the
            ' screen size reset to 100. Distances 1 and 2 are measured against screen width and
            ' distance 4 against screen height.
            If appSettings.intSplitterDistance1 <= 0 Then
                appSettings.intSplitterDistance1 = 100
            End If
            If appSettings.intSplitterDistance2 <= 0 Then
                appSettings.intSplitterDistance2 = 100
            End If
            If appSettings.intSplitterDistance4 <= 0 Then
                appSettings.intSplitterDistance4 = 100
            End If

            If appSettings.intSplitterDistance1 > Screen.PrimaryScreen.Bounds.Width - 100 Then
                appSettings.intSplitterDistance1 = 100
            End If
            If appSettings.intSplitterDistance2 > Screen.PrimaryScreen.Bounds.Width - 100 Then
                appSettings.intSplitterDistance2 = 100
            End If

            If appSettings.intSplitterDistance4 > Screen.PrimaryScreen.Bounds.Height - 100 Then
                appSettings.intSplitterDistance4 = 100
            End If


            ' The maximized-state distances use the same rule, except the upper limit is the full
            ' screen width or height with no 100 px margin.
            If appSettings.intSplitterDistance1Maximized <= 0 Then
                appSettings.intSplitterDistance1Maximized = 100
            End If
            If appSettings.intSplitterDistance2Maximized <= 0 Then
                appSettings.intSplitterDistance2Maximized = 100
            End If
            If appSettings.intSplitterDistance4Maximized <= 0 Then
                appSettings.intSplitterDistance4Maximized = 100
            End If

            If appSettings.intSplitterDistance1Maximized > Screen.PrimaryScreen.Bounds.Width Then
                appSettings.intSplitterDistance1Maximized = 100
            End If
            If appSettings.intSplitterDistance2Maximized > Screen.PrimaryScreen.Bounds.Width Then
                appSettings.intSplitterDistance2Maximized = 100
            End If
            If appSettings.intSplitterDistance4Maximized > Screen.PrimaryScreen.Bounds.Height Then
                appSettings.intSplitterDistance4Maximized = 100
            End If


            ' If the saved folder no longer exists, the user either accepts the executable's
            ' folder or the program ends here.
            If System.IO.Directory.Exists(appSettings.strCurrentDirectoryPathButton1Click) = False Then

                If MessageBox.Show("カレントディレクトリに設定しているパスを開けませんでした" & vbCrLf & "実行ファイルがあるディレクトリをカレントディレクトリに指定していいですか", "確認", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    appSettings.strCurrentDirectoryPathButton1Click = Application.StartupPath
                Else
                    End
                End If
            End If


            ' Each color must be exactly seven characters, the "#RRGGBB" form that
            ' FuncForm1CloseSetting writes. Throwing here jumps to the Catch below, so "#FFF" is
            ' rejected even though FromHtml would accept it.
            If appSettings.strListView1And2BackColor.Length <> 7 Then
                Throw New System.Exception("(文字列の長さが正しくありません)")
            End If
            If appSettings.strThumbnaiMarginColor.Length <> 7 Then
                Throw New System.Exception("(文字列の長さが正しくありません)")
            End If
            If appSettings.strThumbnaiSelectedBorderColor.Length <> 7 Then
                Throw New System.Exception("(文字列の長さが正しくありません)")
            End If
            If appSettings.strPictureBoxAndForm2BackColor.Length <> 7 Then
                Throw New System.Exception("(文字列の長さが正しくありません)")
            End If
            If appSettings.strThumbnailVirtualSelectedFontColor.Length <> 7 Then
                Throw New System.Exception("(文字列の長さが正しくありません)")
            End If
            If appSettings.strThumbnailVirtualFontColor.Length <> 7 Then
                Throw New System.Exception("(文字列の長さが正しくありません)")
            End If

            '各色の文字列が不正ならここでエラーになる
            ColorTranslator.FromHtml(appSettings.strListView1And2BackColor)
            ColorTranslator.FromHtml(appSettings.strThumbnaiMarginColor)
            ColorTranslator.FromHtml(appSettings.strThumbnaiSelectedBorderColor)
            ColorTranslator.FromHtml(appSettings.strPictureBoxAndForm2BackColor)
            ColorTranslator.FromHtml(appSettings.strThumbnailVirtualSelectedFontColor)
            ColorTranslator.FromHtml(appSettings.strThumbnailVirtualFontColor)

        Catch ex As Exception

            If MessageBox.Show("設定ファイルの読み込みに失敗しました" & vbCrLf & "描画色の値が正しくありません" & vbCrLf & "新しく設定ファイルを作成しますか？", "確認", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                System.IO.File.Create(strTemp).Close()
                ' The new file holds the defaults, not the values that failed the checks.
                appSettings = New Settings
                appSettings.SaveToXmlFile()
            Else
                flagSettingsConfigNoCreate = True
                End
            End If
        End Try


        '各色の文字列は問題ないことがわかっているのでColor型に変換
        colorListView1And2BackColor = ColorTranslator.FromHtml(appSettings.strListView1And2BackColor)
        colorThumbnaiMargin = ColorTranslator.FromHtml(appSettings.strThumbnaiMarginColor)
        colorThumbnaiSelectedBorderColor = ColorTranslator.FromHtml(appSettings.strThumbnaiSelectedBorderColor)
        colorPictureBoxAndForm2BackColor = ColorTranslator.FromHtml(appSettings.strPictureBoxAndForm2BackColor)
        colorThumbnailVirtualSelectedFontColor = ColorTranslator.FromHtml(appSettings.strThumbnailVirtualSelectedFontColor)
        colorThumbnailVirtualFontColor = ColorTranslator.FromHtml(appSettings.strThumbnailVirtualFontColor)


        ' strCurrentFolderPath starts from the saved folder, which at this point either passed the
        ' existence check or was set to the executable's folder. The panel layout is then adjusted
        ' once for the loaded sizes.
        strOldCurrentFolderPath = Application.StartupPath
        strCurrentFolderPath = appSettings.strCurrentDirectoryPathButton1Click
        FuncAdjustSplitContainer3Panel2()

        'setting end--------------------------------------------------------------------------

    End Sub

#Region "フォーム1_クローズ前設定"


    ''' <summary>
    ''' Window position, size and normal splitter distances are saved only in the Normal state.
    ''' Maximized saves only the maximized splitter slots, and Minimized saves no geometry, so
    ''' restored sizes never come from a maximized or minimized window.
    ''' </summary>
    Private Sub FuncForm1CloseSetting()
        '最小化や最大化の位置、サイズは保存する必要がない
        'ウィンドウ状態が通常モードならば
        If WindowState <> FormWindowState.Maximized And WindowState <> FormWindowState.Minimized Then
            appSettings.intForm1PosX = Me.Location.X
            appSettings.intForm1PosY = Me.Location.Y
            appSettings.intForm1Height = Me.Height
            appSettings.intForm1Width = Me.Width
            appSettings.intSplitterDistance1 = SplitContainer1.SplitterDistance
            appSettings.intSplitterDistance2 = SplitContainer2.SplitterDistance
            appSettings.intSplitterDistance4 = SplitContainer4.SplitterDistance

        '最大化されてる場合はスプリッタの位置はここで保存する
        ElseIf WindowState = FormWindowState.Maximized Then
            appSettings.intSplitterDistance1Maximized = SplitContainer1.SplitterDistance
            appSettings.intSplitterDistance2Maximized = SplitContainer2.SplitterDistance
            appSettings.intSplitterDistance4Maximized = SplitContainer4.SplitterDistance
        End If

        ' The inverse of the code check in FuncForm1FirstLoadSetting: Normal is 0, Maximized is 1,
        ' Minimized is 2.
        Select Case WindowState
            Case FormWindowState.Normal
                appSettings.intWindowState = 0
            Case FormWindowState.Maximized
                appSettings.intWindowState = 1
            Case FormWindowState.Minimized
                appSettings.intWindowState = 2
        End Select

        appSettings.flagForm1CheckBox1 = CheckBox1.Checked
        appSettings.flagForm1CheckBox2 = CheckBox2.Checked
        ' SelectedIndex is -1 when nothing is selected; the next load turns that into 2.
        appSettings.intForm1ComboBox1 = ComboBox1.SelectedIndex

        Dim colorTemp As Color
        colorTemp = colorListView1And2BackColor
        ' Writes each color as "#RRGGBB" with two uppercase hex digits per channel and drops
        ' alpha. For example, R=255 G=128 B=0 becomes "#FF8000", seven characters, which passes
        ' the loader's length check.
        appSettings.strListView1And2BackColor = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        colorTemp = colorThumbnaiMargin
        appSettings.strThumbnaiMarginColor = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        colorTemp = colorThumbnaiSelectedBorderColor
        appSettings.strThumbnaiSelectedBorderColor = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        colorTemp = colorPictureBoxAndForm2BackColor
        appSettings.strPictureBoxAndForm2BackColor = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        colorTemp = colorThumbnailVirtualFontColor
        appSettings.strThumbnailVirtualFontColor = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        colorTemp = colorThumbnailVirtualSelectedFontColor
        appSettings.strThumbnailVirtualSelectedFontColor = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)

        Dim strPath As String
        ' If the file was removed while the program ran, an empty one is recreated before saving,
        ' the same way startup does.
        strPath = Application.StartupPath & "\settings.config"
        ''設定ファイルが無ければ作成する
        If System.IO.File.Exists(strPath) = False Then
            MessageBox.Show("設定ファイル「settings.config」が見つからないので作成します", "確認", MessageBoxButtons.OK)
            System.IO.File.Create(strPath).Close()
        End If


        appSettings.SaveToXmlFile()

    End Sub
#End Region

    ''' <summary>
    ''' Unsaved favorites prompt first; answering No cancels the close and skips all saving. Form2's
    ''' geometry is copied from f2 before FuncForm1CloseSetting runs, because that routine ends by
    ''' writing the file.
    ''' </summary>
    Public Overloads Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If flagBookMarkChange = True Then
            If MessageBox.Show("お気に入りリストが変更されましたが保存されていません" & vbCrLf & "このまま終了していいですか", "確認", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                flagBookMarkChange = False
            Else
                e.Cancel = True
                Exit Sub
            End If
        End If

        If flagForm2Open = True Then
            appSettings.intForm2Height = f2.Height
            appSettings.intForm2Width = f2.Width
            appSettings.intForm2PosY = f2.Top
            appSettings.intForm2PosX = f2.Left
        End If


        If flagSettingsConfigNoCreate = False Then FuncForm1CloseSetting()

    End Sub
    ''' <summary>
    ''' This overload takes one object and has no Handles clause; its only action is a message box.
    ''' </summary>
    Public Overloads Sub Form1_FormClosing(ByRef obj As Object)
        MessageBox.Show("aaa")
    End Sub

#Region "Form1 マウスクリックイベント1"

    ''' <summary>
    ''' Grows PictureBox1 by zoomAmount around pt, working on the image rectangle from
    ''' ImageRectangleFromSizeMode. Nothing happens if the enlarged image would exceed
    ''' intMaxPictureBoxHeight or intMaxPictureBoxWidth, or if pt lies outside the image. flagZoomIn
    ''' is cleared only when a zoom actually happened.
    ''' </summary>
    Public Sub FuncZoomInAtPoint(ByRef pt As Point)
        Dim imageRect As Rectangle
        imageRect = ImageRectangleFromSizeMode(PictureBox1)
        If imageRect.Height * appSettings.zoomAmount > intMaxPictureBoxHeight Then Exit Sub
        If imageRect.Width * appSettings.zoomAmount > intMaxPictureBoxWidth Then Exit Sub
        Dim xRatio As Double = 0
        Dim yRatio As Double = 0
        If 0 <> FuncJudgePointPictureBox1(imageRect, pt, xRatio, yRatio) Then

            Dim picTop As Integer
            Dim picLeft As Integer
            Dim picWidth As Integer
            Dim picHeight As Integer
            Dim rollBackX As Integer
            Dim rollBackY As Integer
            Dim rectBeforeHeight As Integer
            Dim rectBeforeWidth As Integer
            Dim rectTop As Integer
            Dim rectLeft As Integer

            Dim rectAfterHeight As Integer
            Dim rectAfterWidth As Integer

            picTop = PictureBox1.Top
            picLeft = PictureBox1.Left
            picWidth = PictureBox1.Width
            picHeight = PictureBox1.Height
            rectTop = imageRect.Top
            rectLeft = imageRect.Left
            rectBeforeHeight = imageRect.Height
            rectBeforeWidth = imageRect.Width

            ' The Double product is rounded into the Integer size; for example, a height of 500
            ' becomes 550 at factor 1.1.
            PictureBox1.Height = PictureBox1.Height * appSettings.zoomAmount
            PictureBox1.Width = PictureBox1.Width * appSettings.zoomAmount

            imageRect = ImageRectangleFromSizeMode(PictureBox1)

            rectAfterWidth = imageRect.Width
            rectAfterHeight = imageRect.Height
            ' The image's growth is split by where the click fell. xRatio 0 adds nothing to the
            ' shift, and xRatio 1 adds the full growth.
            rollBackX = (rectAfterWidth - rectBeforeWidth) * xRatio
            rollBackY = (rectAfterHeight - rectBeforeHeight) * yRatio


            ' Shift left by the image's growth left of the click, plus the change in the gap
            ' between box and image, so the clicked pixel stays under the cursor. Example: a 400
            ' px wide image clicked at xRatio 0.25 with zoomAmount 1.1 grows to 440, so rollBackX
            ' is 10 and the box moves 10 px left.
            PictureBox1.Left -= rollBackX + ((PictureBox1.Width - imageRect.Width) / 2 - (picWidth - rectBeforeWidth) / 2)
            ' The vertical counterpart of the Left shift above, using yRatio and the height gap.
            PictureBox1.Top -= rollBackY + ((PictureBox1.Height - imageRect.Height) / 2 - (picHeight - rectBeforeHeight) / 2)

            ' Refresh repaints immediately, so the enlarged image shows at its new position before
            ' further input.
            PictureBox1.Refresh()
            flagZoomIn = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the click position as fractions of the rectangle through xRatio and yRatio. For
    ''' example, Left 100, Width 400 and pt.X 200 give 0.25. The ratios are set even for points
    ''' outside, where they fall below 0 or above 1. The result is 5 when the point is inside, edges
    ''' included, and 0 otherwise; callers only test for nonzero.
    ''' </summary>
    Private Function FuncJudgePointPictureBox1(ByVal r As Rectangle, ByVal pt As Point, ByRef xRatio As Double, ByRef yRatio As Double) As Integer
        Dim ptLT As New Point(r.X, r.Y)
        Dim ptRT As New Point(r.X + r.Width, r.Y) ' 対角線 X + Width == Y + Height 、対角線 X + Height == Y + Width
        Dim ptLB As New Point(r.X, r.Y + r.Height)  ' 対角線 X + Width == Y + Height 、対角線 X + Height == Y + Width
        Dim ptRB As New Point(r.X + r.Width + r.Y + r.Height)
        Dim ptCenter As New Point(r.X + r.Width / 2, r.Y + r.Height / 2)

        xRatio = (pt.X - r.Left) / r.Width
        yRatio = (pt.Y - r.Top) / r.Height

        If pt.Y >= r.Y And pt.Y <= (r.Y + r.Height) And pt.X >= r.Left And pt.X <= r.Left + r.Width Then
            Return 5
        Else
            Return 0
        End If
    End Function

#End Region

#Region "Form1 マウスクリックイベント2"

    ''' <summary>
    ''' The mirror of FuncZoomInAtPoint. It divides by zoomAmount and refuses when the image would
    ''' drop below intMinPictureBoxHeight or intMinPictureBoxWidth, or when pt is outside the image.
    ''' </summary>
    Public Sub FuncZoomOutAtPoint(ByRef pt As Point)
        Dim imageRect As Rectangle
        imageRect = ImageRectangleFromSizeMode(PictureBox1)
        If imageRect.Height / appSettings.zoomAmount < intMinPictureBoxHeight Then Exit Sub
        If imageRect.Width / appSettings.zoomAmount < intMinPictureBoxWidth Then Exit Sub
        Dim xRatio As Double = 0
        Dim yRatio As Double = 0
        If 0 <> FuncJudgePointPictureBox1(imageRect, pt, xRatio, yRatio) Then

            Dim picTop As Integer
            Dim picLeft As Integer
            Dim picWidth As Integer
            Dim picHeight As Integer
            Dim rollBackX As Integer
            Dim rollBackY As Integer
            Dim rectBeforeHeight As Integer
            Dim rectBeforeWidth As Integer
            Dim rectTop As Integer
            Dim rectLeft As Integer

            Dim rectAfterHeight As Integer
            Dim rectAfterWidth As Integer

            picTop = PictureBox1.Top
            picLeft = PictureBox1.Left
            picWidth = PictureBox1.Width
            picHeight = PictureBox1.Height
            rectTop = imageRect.Top
            rectLeft = imageRect.Left
            rectBeforeHeight = imageRect.Height
            rectBeforeWidth = imageRect.Width

            PictureBox1.Height = PictureBox1.Height / appSettings.zoomAmount
            PictureBox1.Width = PictureBox1.Width / appSettings.zoomAmount

            imageRect = ImageRectangleFromSizeMode(PictureBox1)

            rectAfterWidth = imageRect.Width
            rectAfterHeight = imageRect.Height
            ' The shrink is split by the click ratios. If a 440 px wide image clicked at xRatio
            ' 0.25 shrinks to 400, rollBackX is 10.
            rollBackX = (rectBeforeWidth - rectAfterWidth) * xRatio
            rollBackY = (rectBeforeHeight - rectAfterHeight) * yRatio

            ' The box moves right by the shrink left of the click, corrected for the change in the
            ' gap between box and image, so the clicked pixel stays put.
            PictureBox1.Left += rollBackX + (picWidth - rectBeforeWidth) / 2 - (PictureBox1.Width - imageRect.Width) / 2
            PictureBox1.Top += rollBackY + (picHeight - rectBeforeHeight) / 2 - (PictureBox1.Height - imageRect.Height) / 2

            PictureBox1.Refresh()
            ' Left set when the point was outside the image or the size limit stopped the zoom.
            flagZoomOut = False
        End If
    End Sub

#End Region

    Private Sub SplitContainer4_Panel2_Click(sender As Object, e As System.EventArgs) Handles SplitContainer4.Click

    End Sub

#End Region


    ''' <summary>
    ''' Sizes PictureBox1 to fill SplitContainer4.Panel2 at its origin, discarding any zoom or
    ''' offset. It always returns True.
    ''' </summary>
    Function FuncPictureSizeFitWindowSizeOnForm1() As Boolean
        PictureBox1.Height = SplitContainer4.Panel2.Height
        PictureBox1.Width = SplitContainer4.Panel2.Width
        PictureBox1.Left = 0
        PictureBox1.Top = 0
        Return True
    End Function


#Region "Form1 スプリットコンテナーの境界線が移動されたとき"

    ''' <summary>
    ''' Records the splitter live, in the normal slot when the window is in its normal state and not
    ''' flagged maximized, or in the maximized slot when both WindowState and flagForm1Maximized say
    ''' maximized. Mixed states and Minimized record nothing.
    ''' </summary>
    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        'forms1_shownがtrueでないとスプリッタの値は正しくないことがある
        If flagForm1_Shown = True And WindowState <> FormWindowState.Maximized And WindowState <> FormWindowState.Minimized And flagForm1Maximized = False Then
            appSettings.intSplitterDistance1 = SplitContainer1.SplitterDistance
        ElseIf flagForm1_Shown = True And WindowState = FormWindowState.Maximized And flagForm1Maximized = True Then
            appSettings.intSplitterDistance1Maximized = SplitContainer1.SplitterDistance
        End If
    End Sub

    ''' <summary>
    ''' Same slot rule as SplitContainer1, applied to SplitContainer2's distance.
    ''' </summary>
    Private Sub SplitContainer2_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer2.SplitterMoved
        'forms1_shownがtrueでないとスプリッタの値は正しくないことがある
        If flagForm1_Shown = True And WindowState <> FormWindowState.Maximized And WindowState <> FormWindowState.Minimized And flagForm1Maximized = False Then
            appSettings.intSplitterDistance2 = SplitContainer2.SplitterDistance
        ElseIf flagForm1_Shown = True And WindowState = FormWindowState.Maximized And flagForm1Maximized = True Then
            appSettings.intSplitterDistance2Maximized = SplitContainer2.SplitterDistance
        End If
    End Sub

    ''' <summary>
    ''' Same slot rule as SplitContainer1, applied to SplitContainer4's distance.
    ''' </summary>
    Private Sub SplitContainer4_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer4.SplitterMoved
        'forms1_shownがtrueでないとスプリッタの値は正しくないことがある
        If flagForm1_Shown = True And WindowState <> FormWindowState.Maximized And WindowState <> FormWindowState.Minimized And flagForm1Maximized = False Then
            appSettings.intSplitterDistance4 = SplitContainer4.SplitterDistance
        ElseIf flagForm1_Shown = True And WindowState = FormWindowState.Maximized And flagForm1Maximized = True Then
            appSettings.intSplitterDistance4Maximized = SplitContainer4.SplitterDistance
        End If
    End Sub

#End Region

    Private Sub Form1_Move(sender As Object, e As System.EventArgs) Handles Me.Move

        ' The Static counter keeps its value across Move events, so the position is stored on
        ' counts 0, 10, 20 and so on, cutting writes to appSettings during a drag.
        Static intMoveCount As Integer = 0


        'forms1_shownがtrueでないとスプリッタの値は正しくないことがあるので保存しない
        If intMoveCount Mod 10 = 0 And flagForm1_Shown = True And WindowState <> FormWindowState.Maximized And WindowState <> FormWindowState.Minimized Then
            appSettings.intForm1PosX = Me.Left
            appSettings.intForm1PosY = Me.Top
        End If
        intMoveCount += 1
        ' Wrapping at 1,000,000 keeps the counter from overflowing. Because 1,000,000 is a
        ' multiple of 10, the every-tenth cadence continues without a break.
        If intMoveCount >= 1000000 Then intMoveCount = 0

    End Sub

    Private Sub SplitContainer1_QueryAccessibilityHelp(sender As Object, e As System.Windows.Forms.QueryAccessibilityHelpEventArgs) Handles SplitContainer1.QueryAccessibilityHelp

    End Sub

    Private Sub ListView3_ColumnWidthChanged(sender As Object, e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles ListView3.ColumnWidthChanged

        ' Caching waits until at least six columns exist. The six widths are then read by their
        ' entListView3FileNumber positions.
        If ListView3.Columns.Count >= 6 Then
            intListView3ColumnsFileNameWidth = ListView3.Columns(entListView3FileNumber.FileName).Width
            intListView3ColumnsPathWidth = ListView3.Columns(entListView3FileNumber.FilePath).Width
            intListView3ColumnsExtensionWidth = ListView3.Columns(entListView3FileNumber.Extension).Width
            intListView3ColumnsSizeWidth = ListView3.Columns(entListView3FileNumber.Size).Width
            intListView3ColumnsCreateTimeWidth = ListView3.Columns(entListView3FileNumber.CreationTime).Width
            intListView3ColumnsUpdateWidth = ListView3.Columns(entListView3FileNumber.LastWriteTime).Width
        End If


    End Sub

    Private Sub TestToolStripMenuItem_Click(sender As Object, e As System.EventArgs)

        ' Opens test.chm from the executable's folder with the standard help viewer.
        Help.ShowHelp(Me, Application.StartupPath & "\test.chm")

    End Sub

    Private Sub Test2ToolStripMenuItem_Click(sender As Object, e As System.EventArgs)
        Me.Text = Application.StartupPath
    End Sub

    Private Sub お気に入りリストToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles お気に入りリストToolStripMenuItem.Click
        ' Acts only while Button3 is disabled, the slideshow state; otherwise the click does
        ' nothing. After stopping the slideshow, the form is brought forward and the favorites
        ' menu item is selected and its drop-down opened.
        If Button3.Enabled = False Then
            Button4_Click(sender, e) 'スライドショー中ならば停止させる
            Me.BringToFront()
            Me.Activate()
            Me.BringToFront()
            お気に入りリストToolStripMenuItem.CheckOnClick = True
            お気に入りリストToolStripMenuItem.Select()
            お気に入りリストToolStripMenuItem.ShowDropDown()
            Me.Activate()
            Me.BringToFront()
        End If

    End Sub

    ''' <summary>
    ''' Opens the favorites drop-down directly, with none of the slideshow or activation steps of
    ''' the click handler.
    ''' </summary>
    Private Sub FuncToolStripMenuDropDown()

        お気に入りリストToolStripMenuItem.ShowDropDown()

    End Sub

End Class
