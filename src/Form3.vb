' Edits the viewer's timing, zoom step, thumbnail layout, color and start-folder settings.
' Form3_Load copies appSettings and the shared color fields into the controls. It also keeps the
' opening values in the old* fields and the strForm3TextBox* strings. The color buttons and the
' folder button only rewrite text boxes, and Button6 refills the controls from a new Settings.
' Nothing reaches appSettings until Button1 passes validation, writes the values back, rebuilds
' the thumbnails if layout or colors differ from the snapshot, updates timer intervals on Form1
' and f2, and closes. flagForm3Open is set on load and cleared on close.
Imports System.Drawing.Drawing2D '<--追加
Imports System.Resources
Imports System.ComponentModel
Imports System.Threading '<--追加
Imports System.Threading.Thread '<--追加

Public Class Form3

    ''' <summary>
    ''' This instance is replaced by FuncToolTipSetting, which Form3_Load calls, before any tip is
    ''' attached.
    ''' </summary>
    Dim ToolTip1 As New ToolTip()

    ''' <summary>
    ''' The checks run in on-screen order. The first failing field shows a message, takes focus and
    ''' returns, so nothing is applied unless every field passes. OrElse keeps Integer.Parse from
    ''' running on text that failed Integer.TryParse.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles Button1.Click

        '設定の判定
        If Not Integer.TryParse(TextBox1.Text, Nothing) OrElse Integer.Parse(TextBox1.Text) < 20 OrElse Integer.Parse(TextBox1.Text) > 5000 Then
            ' Each numeric field below follows this same pattern, with its own bounds. The first
            ' field that fails stops the handler, so the fields after it are not checked.
            MessageBox.Show("長押時の次の画像への間隔は20から5000の範囲の数値を入力してください")
            TextBox1.Focus()
            Return
        End If

        '設定の判定
        If Not Integer.TryParse(TextBox3.Text, Nothing) OrElse Integer.Parse(TextBox3.Text) < 20 OrElse Integer.Parse(TextBox3.Text) > 5000 Then
            MessageBox.Show("長押し判定時間は20から5000の範囲の数値を入力してください")
            TextBox3.Focus()
            Return
        End If

        '設定の判定
        If Not Integer.TryParse(TextBox4.Text, Nothing) OrElse Integer.Parse(TextBox4.Text) < 0 OrElse Integer.Parse(TextBox4.Text) > 300 Then
            MessageBox.Show("サムネイルの上の間隔は0から300の範囲の数値を入力してください")
            TextBox4.Focus()
            Return
        End If

        '設定の判定
        If Not Integer.TryParse(TextBox5.Text, Nothing) OrElse Integer.Parse(TextBox5.Text) < 0 OrElse Integer.Parse(TextBox5.Text) > 300 Then
            MessageBox.Show("サムネイルの横の間隔は0から300の範囲の数値を入力してください")
            TextBox5.Focus()
            Return
        End If

        '設定の判定
        If Not Integer.TryParse(TextBox6.Text, Nothing) OrElse Integer.Parse(TextBox6.Text) < 10 OrElse Integer.Parse(TextBox6.Text) > 255 Then
            ' The accepted bounds are the ones in the condition: a height of 15 passes, 9 and 256
            ' fail.
            MessageBox.Show("サムネイルの高さは20から255の範囲の数値を入力してください")
            TextBox6.Focus()
            Return
        End If

        '設定の判定
        If Not Integer.TryParse(TextBox7.Text, Nothing) OrElse Integer.Parse(TextBox7.Text) < 10 OrElse Integer.Parse(TextBox7.Text) > 255 Then
            MessageBox.Show("サムネイルの横幅は20から255の範囲の数値を入力してください")
            TextBox7.Focus()
            Return
        End If

        '設定の判定
        If Not Integer.TryParse(TextBox8.Text, Nothing) OrElse Integer.Parse(TextBox8.Text) < 200 OrElse Integer.Parse(TextBox8.Text) > 20000 Then
            MessageBox.Show("スライドショーの時間間隔は200から20000の範囲の数値を入力してください")
            TextBox8.Focus()
            Return
        End If

        '設定の判定
        Try
            ' A length of exactly 7 allows only the "#" plus six hex digits form. "#F00" or a
            ' named color such as "Red" is rejected here before FromHtml can interpret it, so a
            ' long form like "#0000FF" is what gets stored.
            If TextBox9.Text.ToString.Length <> 7 Then
                Throw (New Exception("(文字列の長さが正しくありません)"))
            End If
            ' The returned Color is discarded. The call only raises an exception when the text
            ' cannot be read as a color, which sends control to the Catch block.
            System.Drawing.ColorTranslator.FromHtml(TextBox9.Text.ToString)
        Catch ex As Exception
            Dim s As String = ""
            ' The length error thrown above is recognised by its exact message text. It is shown
            ' on its own line. Any other exception message is wrapped in parentheses under the
            ' field name, followed by example values.
            If ex.Message.ToString = "(文字列の長さが正しくありません)" Then
                s = "" & vbCrLf & ex.Message.ToString
            Else
                s = ex.Message.ToString
                s = vbCrLf & "(" & s & ")"
            End If
            MessageBox.Show("正しい「サムネイルの背景色」を指定してください" & s & vbCrLf & "(例) #0000ff、#00ffff")
            ' Focus returns to the failing box and the handler exits, so no setting has been
            ' written yet.
            TextBox9.Focus()
            Return
        End Try

        '設定の判定
        Try
            ' Same length and parse check as the first color box, applied to the margin color.
            If TextBox10.Text.ToString.Length <> 7 Then
                Throw (New Exception("(文字列の長さが正しくありません)"))
            End If
            ColorTranslator.FromHtml(TextBox10.Text.ToString)
        Catch ex As Exception
            Dim s As String = ""
            If ex.Message.ToString = "(文字列の長さが正しくありません)" Then
                s = "" & vbCrLf & ex.Message.ToString
            Else
                s = ex.Message.ToString
                s = vbCrLf & "(" & s & ")"
            End If
            MessageBox.Show("正しい「サムネイル余白の背景色」を指定してください" & s & vbCrLf & "(例) #0000ff、#00ffff")
            TextBox10.Focus()
            Return
        End Try

        '設定の判定
        Try
            ' Same check for the frame color of the selected item in virtual mode.
            If TextBox11.Text.ToString.Length <> 7 Then
                Throw (New Exception("(文字列の長さが正しくありません)"))
            End If
            ColorTranslator.FromHtml(TextBox11.Text.ToString)
        Catch ex As Exception
            Dim s As String = ""
            If ex.Message.ToString = "(文字列の長さが正しくありません)" Then
                s = "" & vbCrLf & ex.Message.ToString
            Else
                s = ex.Message.ToString
                s = vbCrLf & "(" & s & ")"
            End If
            MessageBox.Show("正しい「サムネイル(仮想モード)の選択項目の枠の色」を指定してください" & s & vbCrLf & "(例) #0000ff、#00ffff")
            TextBox11.Focus()
            Return
        End Try

        '設定の判定
        Try
            ' Same check for the image window background color.
            If TextBox12.Text.ToString.Length <> 7 Then
                Throw (New Exception("(文字列の長さが正しくありません)"))
            End If
            ColorTranslator.FromHtml(TextBox12.Text.ToString)
        Catch ex As Exception
            Dim s As String = ""
            If ex.Message.ToString = "(文字列の長さが正しくありません)" Then
                s = "" & vbCrLf & ex.Message.ToString
            Else
                s = ex.Message.ToString
                s = vbCrLf & "(" & s & ")"
            End If
            MessageBox.Show("正しい「画像表示ウィンドウの背景色」を指定してください" & s & vbCrLf & "(例) #0000ff、#00ffff")
            TextBox12.Focus()
            Return
        End Try

        '設定の判定
        Try
            ' Same check for the text color of the selected item in virtual mode, held in
            ' TextBox2.
            If TextBox2.Text.ToString.Length <> 7 Then
                Throw (New Exception("(文字列の長さが正しくありません)"))
            End If
            ColorTranslator.FromHtml(TextBox2.Text.ToString)
        Catch ex As Exception
            Dim s As String = ""
            If ex.Message.ToString = "(文字列の長さが正しくありません)" Then
                s = "" & vbCrLf & ex.Message.ToString
            Else
                s = ex.Message.ToString
                s = vbCrLf & "(" & s & ")"
            End If
            MessageBox.Show("正しい「サムネイル(仮想モード)の選択項目の文字色」を指定してください" & s & vbCrLf & "(例) #0000ff、#00ffff")
            TextBox2.Focus()
            Return
        End Try

        '設定の判定
        Try
            ' Same check for the thumbnail item text color. This is the last validation step;
            ' every write below runs only if all checks passed.
            If TextBox13.Text.ToString.Length <> 7 Then
                Throw (New Exception("(文字列の長さが正しくありません)"))
            End If
            System.Drawing.ColorTranslator.FromHtml(TextBox13.Text.ToString)
        Catch ex As Exception
            Dim s As String = ""
            If ex.Message.ToString = "(文字列の長さが正しくありません)" Then
                s = "" & vbCrLf & ex.Message.ToString
            Else
                s = ex.Message.ToString
                s = vbCrLf & "(" & s & ")"
            End If
            MessageBox.Show("正しい「サムネイルの項目の文字色」を指定してください" & s & vbCrLf & "(例) #0000ff、#00ffff")
            TextBox13.Focus()
            Return
        End Try

        ' CInt cannot fail here because TryParse already accepted this text within 20 to 5000.
        appSettings.intTimer2and3Interval = CInt(TextBox1.Text)

        ' ComboBox1 is a DropDownList filled in Form3_Load, so Text is one of the eight labels.
        ' For example, "1.25倍" stores 1.25. If no label matches, zoomAmount keeps its old value.
        If ComboBox1.Text = "1.05倍" Then
            appSettings.zoomAmount = 1.05
        ElseIf ComboBox1.Text = "1.10倍" Then
            appSettings.zoomAmount = 1.1
        ElseIf ComboBox1.Text = "1.15倍" Then
            appSettings.zoomAmount = 1.15
        ElseIf ComboBox1.Text = "1.20倍" Then
            appSettings.zoomAmount = 1.2
        ElseIf ComboBox1.Text = "1.25倍" Then
            appSettings.zoomAmount = 1.25
        ElseIf ComboBox1.Text = "1.30倍" Then
            appSettings.zoomAmount = 1.3
        ElseIf ComboBox1.Text = "1.40倍" Then
            appSettings.zoomAmount = 1.4
        ElseIf ComboBox1.Text = "1.50倍" Then
            appSettings.zoomAmount = 1.5
        End If

        appSettings.intTimeToLongPush = CInt(TextBox3.Text)

        ' The flag is cleared before Close. Form3_FormClosed clears it again, and that handler is
        ' the only one that runs on Cancel.
        flagForm3Open = False

        ' The layout values are written before the change test below, which compares them with the
        ' old* snapshot from Form3_Load.
        appSettings.intThumbnailTopPadding = CInt(TextBox4.Text)
        appSettings.intThumbnailLeftPadding = CInt(TextBox5.Text)
        appSettings.intThumbnailHeight = CInt(TextBox6.Text)
        appSettings.intThumbnailWidth = CInt(TextBox7.Text)
        appSettings.intForm1Timer2Interval = CInt(TextBox8.Text)

        'サムネイルにファイル名を表示するならチェック
        If CheckBox1.Checked Then
            ' The checkbox state is copied as a plain Boolean; the same mapping is used for
            ' CheckBox2 and CheckBox5.
            appSettings.flagForm3CheckBox1 = True
        Else
            appSettings.flagForm3CheckBox1 = False
        End If

        'スライドショーで最後まで行ったら最初から再生する
        If CheckBox2.Checked Then
            appSettings.flagForm3CheckBox2 = True
        Else
            appSettings.flagForm3CheckBox2 = False
        End If

        'カレントディレクトリ
        If TextBox14.Text.ToString.Length > 0 Then
            ' An empty box leaves the stored start directory unchanged instead of clearing it.
            appSettings.strCurrentDirectoryPathButton1Click = TextBox14.Text.ToString()
        End If

        ' Thumbnails are rebuilt only if a layout value, the file-name flag or any color text
        ' differs from the load-time snapshot. Changing only the slideshow interval skips the
        ' block. Colors are compared as text, so typing "#0000ff" where the snapshot was "#0000FF"
        ' counts as a change even though the color is the same.
        If (Not (oldintThumbnailTopPadding = appSettings.intThumbnailTopPadding) _
        Or Not (oldintThumbnailLeftPadding = appSettings.intThumbnailLeftPadding) _
        Or Not (oldintThumbnailHeight = appSettings.intThumbnailHeight) _
        Or Not (oldintThumbnailWidth = appSettings.intThumbnailWidth) _
        Or Not (oldFlagForm3CheckBox1 = appSettings.flagForm3CheckBox1) _
        Or Not TextBox9.Text = strForm3TextBox9 _
        Or Not TextBox10.Text = strForm3TextBox10 _
        Or Not TextBox11.Text = strForm3TextBox11 _
        Or Not TextBox12.Text = strForm3TextBox12 _
        Or Not TextBox2.Text = strForm3TextBox2 _
        Or Not TextBox13.Text = strForm3TextBox13) Then

            'リストビュー（サムネイル）の背景色
            strForm3TextBox9 = TextBox9.Text
            ' The snapshot strings are updated to the new text. The writes below and
            ' FuncCreateSettingFile both read the colors from these strings.
            strForm3TextBox10 = TextBox10.Text
            strForm3TextBox11 = TextBox11.Text
            strForm3TextBox12 = TextBox12.Text
            strForm3TextBox2 = TextBox2.Text
            strForm3TextBox13 = TextBox13.Text

            ' Each color is parsed into its shared Color field and its text is stored in
            ' appSettings, so both forms stay in step.
            colorListView1And2BackColor = System.Drawing.ColorTranslator.FromHtml(strForm3TextBox9)
            appSettings.strListView1And2BackColor = strForm3TextBox9

            ' Both list views share one background color.
            Form1.ListView1.BackColor = colorListView1And2BackColor
            Form1.ListView2.BackColor = colorListView1And2BackColor

            colorThumbnaiMargin = System.Drawing.ColorTranslator.FromHtml(strForm3TextBox10)
            appSettings.strThumbnaiMarginColor = strForm3TextBox10

            colorThumbnaiSelectedBorderColor = System.Drawing.ColorTranslator.FromHtml(strForm3TextBox11)
            appSettings.strThumbnaiSelectedBorderColor = strForm3TextBox11

            colorThumbnailVirtualFontColor = System.Drawing.ColorTranslator.FromHtml(strForm3TextBox13)
            appSettings.strThumbnailVirtualFontColor = strForm3TextBox13

            ' Of the colors parsed here, the thumbnail text color is set directly on ListView1 as
            ' its ForeColor, together with the background color above and the window colors below.
            Form1.ListView1.ForeColor = colorThumbnailVirtualFontColor

            colorThumbnailVirtualSelectedFontColor = System.Drawing.ColorTranslator.FromHtml(strForm3TextBox2)
            appSettings.strThumbnailVirtualSelectedFontColor = strForm3TextBox2

            '画像表示ウィンドウの背景色
            colorPictureBoxAndForm2BackColor = System.Drawing.ColorTranslator.FromHtml(strForm3TextBox12)
            appSettings.strPictureBoxAndForm2BackColor = strForm3TextBox12
            ' The window colors reach f2 only while flagForm2Open is set.
            If flagForm2Open Then
                f2.PictureBox1.BackColor = colorPictureBoxAndForm2BackColor
                f2.BackColor = colorPictureBoxAndForm2BackColor
            End If
            ' Form1's picture panel and PictureBox1 are recolored only when Form1.CheckBox2 is
            ' checked.
            If Form1.CheckBox2.Checked Then
                Form1.SplitContainer4.Panel2.BackColor = colorPictureBoxAndForm2BackColor
                Form1.PictureBox1.BackColor = colorPictureBoxAndForm2BackColor
            End If


            ' The thumbnail list is cleared and its spacing recalculated from the new values. It
            ' is then rebuilt for strCurrentFolderPath through FuncBeforeRedrawListView2 with the
            ' arguments shown, FuncflagThumbnailNoAllFalse is called, and the list is invalidated
            ' to repaint.
            FuncClearListView2()

            Call FuncSetThumbnailSpacing()

            Call Y20230217vb_picture_viewer.Module1.FuncBeforeRedrawListView2(1, _
                                                                        strCurrentFolderPath, _
                                                                        "", _
                                                                        Nothing, _
                                                                        Nothing)

            Call Y20230217vb_picture_viewer.Module1.FuncflagThumbnailNoAllFalse()
            Form1.ListView2.Invalidate()
        End If

        '画像をウィンドウのサイズに合わせる
        If CheckBox5.Checked Then
            ' The fit-to-window flag is saved here, before the check that follows Close.
            appSettings.flagForm3CheckBox5 = True
        Else
            appSettings.flagForm3CheckBox5 = False
        End If

        ' TextBox1's value sets the repeat timers and TextBox3's value sets the long-press timers.
        ' For example, entering 100 and 500 makes Timer2 and Timer3 tick every 100 ms and Timer1
        ' and Timer4 every 500 ms. f2 is updated only while flagForm2Open is set.
        If flagForm2Open Then
            f2.Timer2.Interval = appSettings.intTimer2and3Interval
            f2.Timer3.Interval = appSettings.intTimer2and3Interval
            f2.Timer1.Interval = appSettings.intTimeToLongPush
            f2.Timer4.Interval = appSettings.intTimeToLongPush
        End If

        ' Form1's timers are updated every time, using the same split: Timer4 and Timer5 repeat,
        ' Timer3 and Timer6 detect the long press.
        Form1.Timer4.Interval = appSettings.intTimer2and3Interval
        Form1.Timer5.Interval = appSettings.intTimer2and3Interval
        Form1.Timer3.Interval = appSettings.intTimeToLongPush
        Form1.Timer6.Interval = appSettings.intTimeToLongPush

        ' Close raises FormClosed, which disposes f3. The statements after this point read only
        ' appSettings and Form1, not this form's controls.
        Me.Close()

        '設定の変更
        If appSettings.flagForm3CheckBox5 AndAlso Form1.CheckBox2.Checked Then
            Form1.FuncPictureSizeFitWindowSizeOnForm1()
        End If

    End Sub

    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Button1 and Form3_FormClosed clear this flag again.
        flagForm3Open = True

        Me.Icon = imgPc_folder

        ' The numeric boxes are filled from appSettings. Button1 later parses the same boxes back
        ' into these members.
        TextBox4.Text = appSettings.intThumbnailTopPadding.ToString
        TextBox5.Text = appSettings.intThumbnailLeftPadding.ToString
        TextBox6.Text = appSettings.intThumbnailHeight.ToString
        TextBox7.Text = appSettings.intThumbnailWidth.ToString
        TextBox8.Text = appSettings.intForm1Timer2Interval.ToString

        CheckBox1.Text = "サムネイルにファイル名を表示する"
        CheckBox1.Checked = appSettings.flagForm3CheckBox1

        Button6.Text = "初期化"
        Button7.Text = "キャンセル"

        CheckBox5.Text = "画像をウィンドウのサイズに合わせる"

        CheckBox2.Checked = appSettings.flagForm3CheckBox2

        ' This snapshot is the baseline that Button1 compares against to decide whether the
        ' thumbnails must be rebuilt.
        oldintThumbnailTopPadding = appSettings.intThumbnailTopPadding
        oldintThumbnailLeftPadding = appSettings.intThumbnailLeftPadding
        oldintThumbnailHeight = appSettings.intThumbnailHeight
        oldintThumbnailWidth = appSettings.intThumbnailWidth
        oldFlagForm3CheckBox1 = appSettings.flagForm3CheckBox1
        oldFlagForm3CheckBox2 = appSettings.flagForm3CheckBox2

        TextBox1.Text = appSettings.intTimer2and3Interval.ToString
        ' The Integer is converted implicitly to the Text string.
        TextBox3.Text = appSettings.intTimeToLongPush

        '16進数変換で色を設定する
        Dim colorTemp As Drawing.Color
        colorTemp = colorListView1And2BackColor
        ' The shared Color is formatted as uppercase hex without alpha. For example, R=0, G=0,
        ' B=255 gives "#0000FF". The string is also kept in strForm3TextBox9 as the baseline for
        ' the change test in Button1.
        strForm3TextBox9 = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        TextBox9.Text = strForm3TextBox9

        '16進数変換で色を設定する
        colorTemp = colorThumbnaiMargin
        ' Margin color, converted the same way and kept as a baseline.
        strForm3TextBox10 = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        TextBox10.Text = strForm3TextBox10

        '16進数変換で色を設定する
        colorTemp = colorThumbnaiSelectedBorderColor
        ' Frame color of the selected item in virtual mode, converted the same way.
        strForm3TextBox11 = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        TextBox11.Text = strForm3TextBox11

        '16進数変換で色を設定する
        colorTemp = colorPictureBoxAndForm2BackColor
        ' Image window background color, converted the same way.
        strForm3TextBox12 = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        TextBox12.Text = strForm3TextBox12

        '16進数変換で色を設定する
        colorTemp = colorThumbnailVirtualSelectedFontColor
        ' Text color of the selected item, shown in TextBox2.
        strForm3TextBox2 = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        TextBox2.Text = strForm3TextBox2

        '16進数変換で色を設定する
        colorTemp = colorThumbnailVirtualFontColor
        ' Text color of thumbnail items, shown in TextBox13.
        strForm3TextBox13 = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        TextBox13.Text = strForm3TextBox13

        ' This sets CheckBox1 and CheckBox2 a second time to the same values they were given
        ' above.
        If appSettings.flagForm3CheckBox1 = True Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If

        If appSettings.flagForm3CheckBox2 = True Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If

        If appSettings.flagForm3CheckBox5 = True Then
            CheckBox5.Checked = True
        Else
            CheckBox5.Checked = False
        End If

        ' DropDownList blocks typed text, so Button1 only ever sees one of the labels added here.
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        With ComboBox1.Items
            .Add("1.05倍")
            .Add("1.10倍")
            .Add("1.15倍")
            .Add("1.20倍")
            .Add("1.25倍")
            .Add("1.30倍")
            .Add("1.40倍")
            .Add("1.50倍")
        End With
        ' The stored Double is matched exactly against each choice. For example, 1.25 selects
        ' index 4; any value not in the list falls back to index 0 ("1.05倍").
        If appSettings.zoomAmount = 1.05 Then
            ComboBox1.SelectedIndex = 0
        ElseIf appSettings.zoomAmount = 1.1 Then
            ComboBox1.SelectedIndex = 1
        ElseIf appSettings.zoomAmount = 1.15 Then
            ComboBox1.SelectedIndex = 2
        ElseIf appSettings.zoomAmount = 1.2 Then
            ComboBox1.SelectedIndex = 3
        ElseIf appSettings.zoomAmount = 1.25 Then
            ComboBox1.SelectedIndex = 4
        ElseIf appSettings.zoomAmount = 1.3 Then
            ComboBox1.SelectedIndex = 5
        ElseIf appSettings.zoomAmount = 1.4 Then
            ComboBox1.SelectedIndex = 6
        ElseIf appSettings.zoomAmount = 1.5 Then
            ComboBox1.SelectedIndex = 7
        Else
            ComboBox1.SelectedIndex = 0
        End If

        ' The start directory is shown as stored. Button1 saves it back only if the box is not
        ' empty.
        TextBox14.Text = appSettings.strCurrentDirectoryPathButton1Click

        ' The tooltips are attached after the controls are filled.
        FuncToolTipSetting()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles Button2.Click

        ' The dialog opens on the applied color, not on the text currently in TextBox9. A value
        ' typed but not yet applied is not the starting color.
        Dim cd As New ColorDialog()
        cd.Color = colorListView1And2BackColor
        ' cust(15) declares 16 elements and is then replaced by a 16-element literal, which fills
        ' the dialog's custom color slots.
        Dim cust(15) As Integer
        cust = {&H33, &H66, &H99, &HCC, &H3300, &H3333, &H3366, &H3399, &H33CC, &H6600, &H6633, &H6666, &H6699, &H66CC, &H9900, &H9933}
        cd.AllowFullOpen = True
        cd.SolidColorOnly = False
        cd.CustomColors = cust
        ' Only OK writes the chosen color, as uppercase "#RRGGBB", into the text box. It takes
        ' effect only when Button1 validates and applies it.
        If cd.ShowDialog() = DialogResult.OK Then
            Dim colorTemp As Drawing.Color
            colorTemp = cd.Color
            TextBox9.Text = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        End If

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles Button3.Click

        ' Same dialog flow for the margin color, writing into TextBox10.
        Dim cd As New ColorDialog()
        cd.Color = colorThumbnaiMargin
        Dim cust(15) As Integer
        cust = {&H33, &H66, &H99, &HCC, &H3300, &H3333, &H3366, &H3399, &H33CC, &H6600, &H6633, &H6666, &H6699, &H66CC, &H9900, &H9933}
        cd.AllowFullOpen = True
        cd.SolidColorOnly = False
        cd.CustomColors = cust
        If cd.ShowDialog() = DialogResult.OK Then
            Dim colorTemp As Drawing.Color
            colorTemp = cd.Color
            TextBox10.Text = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        End If

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles Button4.Click

        ' Same dialog flow for the frame color of the selected item, writing into TextBox11.
        Dim cd As New ColorDialog()
        cd.Color = colorThumbnaiSelectedBorderColor
        Dim cust(15) As Integer
        cust = {&H33, &H66, &H99, &HCC, &H3300, &H3333, &H3366, &H3399, &H33CC, &H6600, &H6633, &H6666, &H6699, &H66CC, &H9900, &H9933}
        cd.AllowFullOpen = True
        cd.SolidColorOnly = False
        cd.CustomColors = cust
        If cd.ShowDialog() = DialogResult.OK Then
            Dim colorTemp As Drawing.Color
            colorTemp = cd.Color
            TextBox11.Text = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        End If

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles Button5.Click

        ' Same dialog flow for the image window background, writing into TextBox12.
        Dim cd As New ColorDialog()
        cd.Color = colorPictureBoxAndForm2BackColor
        Dim cust(15) As Integer
        cust = {&H33, &H66, &H99, &HCC, &H3300, &H3333, &H3366, &H3399, &H33CC, &H6600, &H6633, &H6666, &H6699, &H66CC, &H9900, &H9933}
        cd.AllowFullOpen = True
        cd.SolidColorOnly = False
        cd.CustomColors = cust
        If cd.ShowDialog() = DialogResult.OK Then
            Dim colorTemp As Drawing.Color
            colorTemp = cd.Color
            TextBox12.Text = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        End If

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles Button6.Click

        ' A freshly constructed Settings supplies the values. Only the controls change;
        ' appSettings is untouched until Button1 runs, and TextBox14 is left as it is.
        Dim defaultSettings As New Settings

        TextBox1.Text = defaultSettings.intTimer2and3Interval
        ' Index 1 is the "1.10倍" item.
        ComboBox1.SelectedIndex = 1
        TextBox3.Text = defaultSettings.intTimeToLongPush

        TextBox4.Text = defaultSettings.intThumbnailTopPadding
        TextBox5.Text = defaultSettings.intThumbnailLeftPadding
        TextBox6.Text = defaultSettings.intThumbnailHeight
        TextBox7.Text = defaultSettings.intThumbnailWidth

        TextBox8.Text = defaultSettings.intForm1Timer2Interval
        TextBox9.Text = defaultSettings.strListView1And2BackColor
        TextBox10.Text = defaultSettings.strThumbnaiMarginColor
        TextBox11.Text = defaultSettings.strThumbnaiSelectedBorderColor
        TextBox12.Text = defaultSettings.strPictureBoxAndForm2BackColor

        TextBox13.Text = defaultSettings.strThumbnailVirtualFontColor
        TextBox2.Text = defaultSettings.strThumbnailVirtualSelectedFontColor

        CheckBox1.Checked = defaultSettings.flagForm3CheckBox1
        CheckBox2.Checked = defaultSettings.flagForm3CheckBox2

        CheckBox5.Checked = defaultSettings.flagForm3CheckBox5

    End Sub

    Private Sub Button7_Click(sender As Object, _
                                e As EventArgs) Handles Button7.Click

        ' Cancel closes without writing anything to appSettings. Colors and timers stay as they
        ' were.
        Me.Close()

    End Sub


    '設定ファイルの作成
    Function FuncCreateSettingFile() As Boolean

        ' The path is the executable's folder plus "config.txt". Both the existence check and the
        ' writer use it.
        Dim sf As IO.StreamWriter                           '<-- 書込
        Dim utf8 As System.Text.Encoding                    '<-- 追加

        ' If the file is missing, the user is asked first. No returns False without writing; Yes
        ' creates an empty file and closes its handle before the writer opens it.
        If Not System.IO.File.Exists(Application.StartupPath & "\" & "config.txt") Then

            Dim ret As DialogResult = MessageBox.Show("設定ファイルがありません。作成しますか？", _
                                           "確認メッセージ", _
                                           MessageBoxButtons.YesNo, _
                                           MessageBoxIcon.Exclamation)

            If ret = DialogResult.Yes Then
                System.IO.File.Create(Application.StartupPath & "\" & "config.txt").Close()
            ElseIf ret = DialogResult.No Then
                FuncCreateSettingFile = False
                Exit Function
            End If

        End If

        ' The writer encodes text as Shift_JIS, whatever the variable name.
        utf8 = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' Append is False, so each call replaces the whole file.
        sf = New IO.StreamWriter(Application.StartupPath & "\" & "config.txt", _
                                False, _
                                utf8)

        ' Each line is a label, a full-width "＝" and the value. The numbers and flags come from
        ' the unqualified fields, and the colors come from the strForm3TextBox* strings.
        sf.WriteLine("マウス長押時の次の画像への間隔" & "＝" & intTimer2and3Interval.ToString)
        sf.WriteLine("拡大縮小の倍率" & "＝" & zoomAmount.ToString)
        sf.WriteLine("長押し判定時間" & "＝" & intTimeToLongPush.ToString)

        sf.WriteLine("サムネイルの上の間隔" & "＝" & intThumbnailTopPadding.ToString)
        sf.WriteLine("サムネイルの横の間隔" & "＝" & intThumbnailLeftPadding.ToString)
        sf.WriteLine("サムネイルの高さ" & "＝" & intThumbnailHeight.ToString)
        sf.WriteLine("サムネイルの横幅" & "＝" & intThumbnailWidth.ToString)

        sf.WriteLine("リストビューの背景色" & "＝" & strForm3TextBox9)
        sf.WriteLine("サムネイル余白の背景色" & "＝" & strForm3TextBox10)
        sf.WriteLine("サムネイルの選択項目の枠の色" & "＝" & strForm3TextBox11)
        sf.WriteLine("画像表示ウィンドウの背景色" & "＝" & strForm3TextBox12)

        sf.WriteLine("自動再生の時間間隔" & "＝" & intForm1Timer2Interval.ToString)
        ' Boolean.ToString writes "True" or "False".
        sf.WriteLine("ファイル名を表示するならチェック" & "＝" & flagForm3CheckBox1.ToString)
        sf.WriteLine("最後まで行ったら最初から再生する" & "＝" & flagForm3CheckBox2.ToString)

        sf.WriteLine("設定ファイルを作成する" & "＝" & flagForm3CheckBox4.ToString)
        sf.WriteLine("画像をウィンドウのサイズに合わせる" & "＝" & flagForm3CheckBox5.ToString)


        ' Closing the writer flushes the buffered lines to disk before True is returned.
        sf.Close()

        Return True

    End Function

    ''' <summary>
    ''' Same dialog flow for the text color of the selected item, writing into TextBox2.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles Button8.Click


        Dim cd As New ColorDialog()
        cd.Color = colorThumbnailVirtualSelectedFontColor
        Dim cust(15) As Integer
        cust = {&H33, &H66, &H99, &HCC, &H3300, &H3333, &H3366, &H3399, &H33CC, &H6600, &H6633, &H6666, &H6699, &H66CC, &H9900, &H9933}
        cd.AllowFullOpen = True
        cd.SolidColorOnly = False
        cd.CustomColors = cust
        If cd.ShowDialog() = DialogResult.OK Then
            Dim colorTemp As Drawing.Color
            colorTemp = cd.Color
            TextBox2.Text = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        End If
    End Sub


    ''' <summary>
    ''' Same dialog flow for the thumbnail item text color, writing into TextBox13.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles Button9.Click

        Dim cd As New ColorDialog()
        cd.Color = colorThumbnailVirtualFontColor
        Dim cust(15) As Integer
        cust = {&H33, &H66, &H99, &HCC, &H3300, &H3333, &H3366, &H3399, &H33CC, &H6600, &H6633, &H6666, &H6699, &H66CC, &H9900, &H9933}
        cd.AllowFullOpen = True
        cd.SolidColorOnly = False
        cd.CustomColors = cust
        If cd.ShowDialog() = DialogResult.OK Then
            Dim colorTemp As Drawing.Color
            colorTemp = cd.Color
            TextBox13.Text = String.Format("#{0:X2}{1:X2}{2:X2}", colorTemp.R, colorTemp.G, colorTemp.B)
        End If
    End Sub


    ''' <summary>
    ''' This runs for both Button1 and Cancel: it clears flagForm3Open and disposes f3.
    ''' </summary>
    Private Sub Form3_FormClosed(sender As Object, _
                                    e As FormClosedEventArgs) Handles MyBase.FormClosed
        flagForm3Open = False
        f3.Dispose()
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles Button10.Click

        ' The browser is rooted at My Computer and has no new-folder button. A path is written to
        ' TextBox14 only when the user confirms with OK.
        Dim fbd = New FolderBrowserDialog()
        fbd.Description = "フォルダを指定してください。"
        fbd.RootFolder = System.Environment.SpecialFolder.MyComputer
        Dim p = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        fbd.ShowNewFolderButton = False
        If fbd.ShowDialog(Me) = DialogResult.OK Then
            TextBox14.Text = fbd.SelectedPath
        End If

    End Sub


    ''' <summary>
    ''' Creates a new ToolTip and attaches hints to the field labels and to TextBox14. Label15 and
    ''' TextBox14 share one text. The delays are in milliseconds: a tip appears after 40 ms and
    ''' stays for 20 s, and ShowAlways shows tips even when the form is inactive.
    ''' </summary>
    Private Sub FuncToolTipSetting()

        'ToolTip1のプロパティ設定
        Me.ToolTip1 = New ToolTip()
        '表示遅延時間
        Me.ToolTip1.InitialDelay = 40
        '遅延表示時間
        Me.ToolTip1.ReshowDelay = 1000
        '表示時間
        Me.ToolTip1.AutoPopDelay = 20000
        'コントロールの非アクティブ時でもヒントを表示する
        Me.ToolTip1.ShowAlways = True

        'Label1
        Me.ToolTip1.SetToolTip(Me.Label1, "画像を表示しているウィンドウの画像表示領域ではない余白の部分でマウスを長押ししていると左長押しで前の画像、" & vbCrLf &
                                            "右長押しで次の画像が次々に表示されます。その時の画像の切り替え間隔を指定します")

        'Label2
        Me.ToolTip1.SetToolTip(Me.Label2, "画像を表示しているウィンドウの画像表示領域でマウスホイールを動かすか、画像を表示しているウィンドウの上部中央にマウスカーソルを" & vbCrLf &
                                            "もってくると拡大縮小などのマークが表示された小ウィンドウが表示されるので、そのマークをクリックして表示画像の拡大縮小が出来ます。" & vbCrLf &
                                            "その時の一回の拡大縮小でどのくらい大きさを変更するかを指定します")

        'Label3
        Me.ToolTip1.SetToolTip(Me.Label3, "画像を表示しているウィンドウでマウスを長押しして、長押しの処理を始めるまでの時間を指定します")

        'Label4
        Me.ToolTip1.SetToolTip(Me.Label4, "サムネイルを表示しているウィンドウでの上のサムネイル画像と下のサムネイル画像のスペース間隔を指定します")

        'Label5
        Me.ToolTip1.SetToolTip(Me.Label5, "サムネイルを表示しているウィンドウでの左のサムネイル画像と右のサムネイル画像のスペース間隔を指定します")

        'Label6
        Me.ToolTip1.SetToolTip(Me.Label6, "サムネイルを表示しているウィンドウでのサムネイル画像の高さを指定します")

        'Label7
        Me.ToolTip1.SetToolTip(Me.Label7, "サムネイルを表示しているウィンドウでのサムネイル画像の横幅を指定します")

        'Label8
        Me.ToolTip1.SetToolTip(Me.Label8, "スライドショーの画像の切り替え時間間隔を指定します")

        'Label9
        Me.ToolTip1.SetToolTip(Me.Label9, "サムネイル表示領域の背景色を指定します")

        'Label10
        Me.ToolTip1.SetToolTip(Me.Label10, "サムネイル画像の余白部分の色を指定します")

        'Label14
        Me.ToolTip1.SetToolTip(Me.Label14, "サムネイル画像の下に表示される画像ファイル名のフォント色を指定します")

        'Label11
        Me.ToolTip1.SetToolTip(Me.Label11, "仮想モードでサムネイルを表示した時の選択サムネイル画像の枠の色を指定します")

        'Label13
        Me.ToolTip1.SetToolTip(Me.Label13, "仮想モードでサムネイルを表示した時の選択サムネイル画像の文字の色を指定します")

        'Label12
        Me.ToolTip1.SetToolTip(Me.Label12, "画像表示ウィンドウの背景色を指定します")

        'Label15
        Me.ToolTip1.SetToolTip(Me.Label15, "アプリケーション起動時に表示するディレクトリと、「カレントディレクトリに移動する」 ボタンを押したときに移動するディレクトリを指定します")
        'TextBox14
        Me.ToolTip1.SetToolTip(Me.TextBox14, "アプリケーション起動時に表示するディレクトリと、「カレントディレクトリに移動する」 ボタンを押したときに移動するディレクトリを指定します")

    End Sub

End Class
