''' <summary>
''' Exercises picture display in two places: the Form2 viewer opened by double-clicking a row, and
''' the inner pane of the main window when CheckBox2 is on. Most tests share ThreePictures, which
''' returns ListBox2's full paths so a window title, Label1 or the selected index can be compared
''' with a file. Clicks, keys and drops are sent by Fire to the controls' protected On handlers.
''' Wheel notches and Shift+Ctrl+Left go through XInput commands, and timed behaviour such as long
''' presses and the slide show is awaited with WaitFor.
''' </summary>
Public Class PictureTests
    ''' <summary>Opens a folder of three pictures, the last a JPEG, in the detail view, with the inner pane off.</summary>
    Private Function ThreePictures() As String()
        Start()
        Ui(Sub() Main.CheckBox2.Checked = False)
        Dim dir As String = MakeFolder("p0.png", "p1.png", "p2.jpg")
        ' ComboBox2 is set before the folder is opened, so the listing is built in that view; rows
        ' of ListView3 line up with ListBox2's entries, as DoubleClickRow(n) shows files(n).
        Ui(Sub() Main.ComboBox2.SelectedIndex = 3)
        OpenFolder(dir)
        Return Ui(Function() Main.ListBox2.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
    End Function

    ''' <summary>
    ''' Selects one row of ListView3 and fires a left double click on the list, which opens that
    ''' row's picture in Form2 or, with CheckBox2 on, in the inner pane.
    ''' </summary>
    Private Sub DoubleClickRow(ByVal index As Integer)
        Ui(Sub() Main.ListView3.Items(index).Selected = True)
        Fire(Main.ListView3, "OnMouseDoubleClick", Mouse(MouseButtons.Left))
    End Sub

    ''' <summary>
    ''' Calls the control's OnKeyDown directly, so the key reaches that control whichever one holds
    ''' the focus.
    ''' </summary>
    Private Sub Key(ByVal target As Control, ByVal k As Keys)
        Fire(target, "OnKeyDown", New KeyEventArgs(k))
    End Sub

    <Fact>
    Public Sub ListDoubleClickShowsThePictureInForm2AndArrowKeysPageToTheEnds()
        Dim files As String() = ThreePictures()
        DoubleClickRow(0)
        Assert.Equal(files(0), Ui(Function() f2.Text))
        Assert.True(Ui(Function() f2.Visible))
        ' From the first of three pictures, two Right presses reach the last and the third leaves
        ' it there; paging stops at the ends instead of wrapping, and ListBox2's selection
        ' follows.
        For i As Integer = 1 To 3
            Key(f2, Keys.Right)
        Next
        Assert.Equal(files(2), Ui(Function() f2.Text))
        Assert.Equal(2, Ui(Function() Main.ListBox2.SelectedIndex))
        ' Likewise, three Left presses end on the first picture, index 0.
        For i As Integer = 1 To 3
            Key(f2, Keys.Left)
        Next
        Assert.Equal(files(0), Ui(Function() f2.Text))
        Assert.Equal(0, Ui(Function() Main.ListBox2.SelectedIndex))
    End Sub

    <Fact>
    Public Sub AnUndecodableFileShowsTheErrorPictureAndItsMessage()
        Start()
        Ui(Sub() Main.CheckBox2.Checked = False)
        Dim dir As String = MakeFolder()
        ' Text written under a .png name cannot be decoded; the viewer shows one message and puts
        ' imgError in Form2, whose size is the check.
        File.WriteAllText(Path.Combine(dir, "bad.png"), "not a picture")
        OpenFolder(dir)
        Dim msgs As List(Of String) = AnswerAll(Sub() DoubleClickRow(0))
        Assert.Equal({"ファイルを開けません"}, msgs)
        Assert.Equal(imgError.Size, Ui(Function() f2.PictureBox1.Image.Size))
    End Sub

    <Fact>
    Public Sub Form2ZoomsWithinItsLimitsRotatesAndGoesFullScreen()
        ThreePictures()
        ' flagForm3CheckBox5 is off here, whereas the resize test turns it on to have the picture
        ' refitted to the window.
        Ui(Sub() appSettings.flagForm3CheckBox5 = False)
        DoubleClickRow(2)
        Dim w0 As Integer = Ui(Function() f2.PictureBox1.Width)
        Key(f2, Keys.Up)
        ' Up scales the width by zoomAmount, rounded; for a width of 400 and a zoomAmount of 1.1
        ' it becomes 440, and the tolerance of 2 allows for rounding.
        Assert.Equal(CInt(w0 * appSettings.zoomAmount), Ui(Function() f2.PictureBox1.Width), 2)
        ' A wheel notch over the picture, which Mono hands to the window with the focus.
        Dim w1 As Integer = Ui(Function() f2.PictureBox1.Width)
        ' flagZoomIn makes the notch zoom in; button 4 is a wheel-up notch under X.
        Ui(Sub() flagZoomIn = True)
        XInput("mousemove " & Centre(f2.Panel1) & " click 4")
        Assert.Equal(CInt(w1 * appSettings.zoomAmount), Ui(Function() f2.PictureBox1.Width))
        ' Sixty Down presses reach the lower limit from here, after which one more leaves the size
        ' unchanged; at that limit the height is still at least intMinPictureBoxHeight.
        For i As Integer = 1 To 60
            Key(f2, Keys.Down)
        Next
        Dim least As Size = Ui(Function() f2.PictureBox1.Size)
        Key(f2, Keys.Down)
        Assert.Equal(least, Ui(Function() f2.PictureBox1.Size))
        Assert.True(least.Width < w0 AndAlso least.Height >= intMinPictureBoxHeight)

        Dim before As Size = Ui(Function() f2.PictureBox1.Image.Size)
        ' R turns the picture a quarter turn, so the image's width and height swap.
        Key(f2, Keys.R)
        Assert.Equal(New Size(before.Height, before.Width), Ui(Function() f2.PictureBox1.Image.Size))

        ' Leaving full screen needs a window manager to report the maximized state; Xvfb has none.
        Key(f2, Keys.Space)
        ' Space switches Form2 to full screen, seen as its border being removed.
        Assert.Equal(FormBorderStyle.None, Ui(Function() f2.FormBorderStyle))
    End Sub

    <Fact>
    Public Sub AnAnimatedGifKeepsItsFramesInForm2AndRotates()
        Start()
        Ui(Sub() Main.CheckBox2.Checked = False)
        Dim dir As String = MakeFolder()
        ' A looping 16x8 GIF of two frames, red then blue, 0.4 s each; each pixel is coded as LZW clear + colour.
        Dim gif As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("GIF89a"))
        gif.AddRange({16, 0, 8, 0, &H80, 0, 0, 255, 0, 0, 0, 0, 255, &H21, &HFF, 11})
        gif.AddRange(Text.Encoding.ASCII.GetBytes("NETSCAPE2.0"))
        gif.AddRange({3, 1, 0, 0, 0})
        For Each pixels As Byte() In {New Byte() {4, &H41, &H10}, New Byte() {&HC, &HC3, &H30}}
            gif.AddRange({&H21, &HF9, 4, 0, 40, 0, 0, 0, &H2C, 0, 0, 0, 0, 16, 0, 8, 0, 0, 2, 97})
            For i As Integer = 1 To 32
                gif.AddRange(pixels)
            Next
            gif.AddRange({5, 0})
        Next
        gif.Add(&H3B)
        File.WriteAllBytes(Path.Combine(dir, "a.gif"), gif.ToArray())
        Ui(Sub() Main.ComboBox2.SelectedIndex = 3)
        OpenFolder(dir)
        DoubleClickRow(0)
        ' Counting frames along the time dimension shows Form2 keeps both frames, and after R the
        ' 16x8 picture reads 8x16.
        Assert.Equal(2, Ui(Function() f2.PictureBox1.Image.GetFrameCount(Imaging.FrameDimension.Time)))
        Key(f2, Keys.R)
        Assert.Equal(New Size(8, 16), Ui(Function() f2.PictureBox1.Image.Size))
    End Sub

    <Fact>
    Public Sub ResizingForm2WithFitOnRefitsThePicture()
        ThreePictures()
        ' With flagForm3CheckBox5 on, Form2 refits the picture to its client area after a resize;
        ' Pump lets that handling run before the sizes are compared.
        Ui(Sub() appSettings.flagForm3CheckBox5 = True)
        DoubleClickRow(0)
        Ui(Sub() f2.Size = New Size(500, 400))
        Pump()
        Assert.Equal(Ui(Function() f2.ClientSize), Ui(Function() f2.PictureBox1.Size))
    End Sub

    <Fact>
    Public Sub InnerPaneShowsThePictureAndClicksPage()
        Dim files As String() = ThreePictures()
        Ui(Sub() Main.CheckBox2.Checked = True)
        Assert.False(Ui(Function() flagForm2Open))
        ' With the inner pane on, the double-clicked picture goes to PictureBox1 and its path to
        ' Label1.
        DoubleClickRow(1)
        Assert.Equal(files(1), Ui(Function() Main.Label1.Text))
        Assert.True(Ui(Function() Main.PictureBox1.Visible))
        ' Releasing the right button steps forward and the left steps back: from 1, right gives 2,
        ' then two lefts give 0.
        Fire(Main.PictureBox1, "OnMouseUp", Mouse(MouseButtons.Right))
        Assert.Equal(files(2), Ui(Function() Main.Label1.Text))
        Fire(Main.PictureBox1, "OnMouseUp", Mouse(MouseButtons.Left))
        Fire(Main.PictureBox1, "OnMouseUp", Mouse(MouseButtons.Left))
        Assert.Equal(files(0), Ui(Function() Main.Label1.Text))
    End Sub

    <Fact>
    Public Sub LongLeftPressBesideTheInnerPictureStepsBack()
        ThreePictures()
        Ui(Sub() Main.CheckBox2.Checked = True)
        DoubleClickRow(2)
        ' The cursor is moved to the screen corner, off the picture, so the held left button is a
        ' press beside it; held on the last picture, repeated steps back must reach index 0 within
        ' five seconds.
        Ui(Sub() Cursor.Position = New Point(0, 0))
        Fire(Main.PictureBox1, "OnMouseDown", Mouse(MouseButtons.Left))
        Dim stepped As Boolean = WaitFor(Function() Main.ListBox2.SelectedIndex = 0, 5000)
        ' The button is released before the result is asserted, so the press does not stay held if
        ' the wait failed; Button3 is enabled again afterwards.
        Fire(Main.PictureBox1, "OnMouseUp", Mouse(MouseButtons.Left))
        Assert.True(stepped)
        Assert.True(Ui(Function() Main.Button3.Enabled))
    End Sub

    <Fact>
    Public Sub APictureDroppedOnEitherWindowIsShown()
        Dim files As String() = ThreePictures()
        ' Builds a drop carrying a single file path in the FileDrop format, with Copy as both the
        ' allowed and the chosen effect.
        Dim drop As Func(Of String, DragEventArgs) = Function(f) New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {f}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        ' A file dropped on the main window opens in Form2, and one dropped on Form2 replaces its
        ' picture; each time the title becomes the file's path.
        Fire(Main, "OnDragDrop", drop(files(1)))
        Assert.Equal(files(1), Ui(Function() f2.Text))
        Fire(f2, "OnDragDrop", drop(files(2)))
        Assert.Equal(files(2), Ui(Function() f2.Text))
    End Sub

    <Fact>
    Public Sub SlideShowStepsLoopsWhenSetAndStops()
        Dim files As String() = ThreePictures()
        ' A 200 ms interval and flagForm3CheckBox2 on make the show loop: started from 0, it
        ' reaches the last picture and then wraps back to 0.
        Ui(Sub()
               appSettings.intForm1Timer2Interval = 200
               appSettings.flagForm3CheckBox2 = True
               Main.ListBox2.SelectedIndex = 0
           End Sub)
        Ui(Sub() Main.Button3.PerformClick())
        Assert.True(WaitFor(Function() Main.ListBox2.SelectedIndex = 2, 5000))
        Assert.True(WaitFor(Function() Main.ListBox2.SelectedIndex = 0, 5000))
        ' While the show runs, Button3 stays disabled; Button4 stops Timer2 and enables Button3
        ' and ComboBox1 again.
        Assert.False(Ui(Function() Main.Button3.Enabled))
        Ui(Sub() Main.Button4.PerformClick())
        Assert.False(Ui(Function() Main.Timer2.Enabled))
        Assert.True(Ui(Function() Main.Button3.Enabled AndAlso Main.ComboBox1.Enabled))
    End Sub

    <Fact>
    Public Sub TheInnerToolbarAndKeysZoomRotateAndAddTheFavourite()
        ' A new window, with no picture shown in it yet.
        Start()
        Quit()
        Dim files As String() = ThreePictures()
        ' The rotate zone pressed before any picture is shown does nothing.
        Assert.Null(Ui(Function() Main.PictureBox1.Image))
        ' PictureBox2 acts on the x position of the press: 20 zooms in, 140 rotates and 180 adds
        ' the shown picture to the favourites; here 140 is pressed with no image and must not
        ' fail.
        Fire(Main.PictureBox2, "OnMouseDown", Mouse(MouseButtons.Left, 140))
        Ui(Sub() Main.CheckBox2.Checked = True)
        DoubleClickRow(2)
        Dim w0 As Integer = Ui(Function() Main.PictureBox1.Width)
        Fire(Main.PictureBox2, "OnMouseDown", Mouse(MouseButtons.Left, 20))
        Assert.True(Ui(Function() Main.PictureBox1.Width) > w0)
        ' Down on the main window zooms the inner picture back out, to within 2 px of the width
        ' before.
        Key(Main, Keys.Down)
        Assert.Equal(w0, Ui(Function() Main.PictureBox1.Width), 2)
        Dim before As Size = Ui(Function() Main.PictureBox1.Image.Size)
        Fire(Main.PictureBox2, "OnMouseDown", Mouse(MouseButtons.Left, 140))
        Assert.Equal(New Size(before.Height, before.Width), Ui(Function() Main.PictureBox1.Image.Size))
        ' The favourite press may show messages, so its handler is invoked inside AnswerAll; the
        ' new entry is the last node of ndBookMarkList, with the picture's path as its tooltip.
        AnswerAll(Sub() Main.PictureBox2.GetType().GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main.PictureBox2, {Mouse(MouseButtons.Left, 180)}))
        Assert.Equal(files(2), Ui(Function() ndBookMarkList.LastNode.ToolTipText))
    End Sub

    <Fact>
    Public Sub TheWheelAndShiftCtrlArrowsReachTheInnerPictureWhileTheListHasTheFocus()
        ThreePictures()
        Ui(Sub() Main.CheckBox2.Checked = True)
        DoubleClickRow(2)
        Ui(Sub()
               ' The list is given the focus, so the checks show the wheel and Shift+Ctrl+Arrow
               ' reaching the picture anyway.
               Main.ListView3.Focus()
               flagZoomIn = True
           End Sub)
        Dim w0 As Integer = Ui(Function() Main.PictureBox1.Width)
        ' One wheel-up notch over the picture scales its width by zoomAmount.
        XInput("mousemove " & Centre(Main.PictureBox1) & " click 4")
        Assert.Equal(CInt(w0 * appSettings.zoomAmount), Ui(Function() Main.PictureBox1.Width))
        ' A notch over the list, here near its right edge, is the list's own.
        XInput("mousemove " & Centre(Main.ListView3) & " mousemove_relative " & Ui(Function() Main.ListView3.Width \ 2 - 10) & " 0 click 5 click 5")
        Assert.Equal(CInt(w0 * appSettings.zoomAmount), Ui(Function() Main.PictureBox1.Width))
        Dim left As Integer = Ui(Function() Main.PictureBox1.Left)
        ' Shift+Ctrl+Left moves the inner picture 10 px to the left.
        XInput("key shift+ctrl+Left")
        Assert.Equal(left - 10, Ui(Function() Main.PictureBox1.Left))
    End Sub

    <Fact>
    Public Sub ALongPressOnTheInnerPictureDragsIt()
        ThreePictures()
        Ui(Sub()
               Main.CheckBox2.Checked = True
               appSettings.flagForm3CheckBox5 = True
           End Sub)
        DoubleClickRow(0)
        ' The cursor is put on the picture's centre so the later move can be given as an offset
        ' from it.
        Dim start As Point = Ui(Function() Main.PictureBox1.PointToScreen(New Point(Main.PictureBox1.Width \ 2, Main.PictureBox1.Height \ 2)))
        Ui(Sub() Cursor.Position = start)
        Dim at As Point = Ui(Function() Main.PictureBox1.Location)
        Fire(Main.PictureBox1, "OnMouseDown", Mouse(MouseButtons.Left))
        ' Holding the left button long enough turns the cursor into a hand, which marks the start
        ' of the drag.
        Assert.True(WaitFor(Function() Main.PictureBox1.Cursor Is Cursors.Hand, 5000))
        ' Moving the cursor by (30, 20) and releasing moves the picture by the same amount, from
        ' (x, y) to (x+30, y+20).
        Ui(Sub() Cursor.Position = New Point(start.X + 30, start.Y + 20))
        Fire(Main.PictureBox1, "OnMouseMove", Mouse(MouseButtons.Left))
        Fire(Main.PictureBox1, "OnMouseUp", Mouse(MouseButtons.Left))
        Assert.Equal(New Point(at.X + 30, at.Y + 20), Ui(Function() Main.PictureBox1.Location))
        ' Moved so that the wide picture's top is just below the pane, it is pulled back in.
        Dim paneHeight As Integer = Ui(Function() Main.SplitContainer4.Panel2.Height)
        ' ImageRectangleFromSizeMode gives where the image is drawn inside the box, so Top plus
        ' its Y is the image's own top edge; for a pane of 300 and a Y of 40, Top is set to 255
        ' and the edge sits at 295.
        Ui(Sub() Main.PictureBox1.Top = paneHeight - 5 - ImageRectangleFromSizeMode(Main.PictureBox1).Y)
        ' Firing OnLocationChanged runs the handling that pulls the picture back, leaving its top
        ' edge higher than where it was set.
        Fire(Main.PictureBox1, "OnLocationChanged", EventArgs.Empty)
        Assert.True(Ui(Function() Main.PictureBox1.Top + ImageRectangleFromSizeMode(Main.PictureBox1).Y) < paneHeight - 5)
    End Sub
End Class
