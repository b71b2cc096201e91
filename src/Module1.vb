' Holds the shared state of an image viewer and the helpers that fill its file list and thumbnail
' views; the forms read and write these module fields directly as globals. Folder loads are
' carried by classDrawThumbnail requests: FuncBeforeRedrawListView2 queues them,
' FuncBeforeRedrawListView clears the lists and starts the BackCollectFilePath worker with one,
' FuncReadFileListAndCreateClassAndListBox2Add builds fileListArrayList and ListBox2, and
' FuncRedrawListView shows the result. flagForm3RadioButton picks the view: 1 is the details list
' ListView3, 2 is the plain ListView1 thumbnail view, and 3 is the virtual, owner-drawn ListView2.
' FuncCancelFuncThumbnailBegin stops and rebuilds the background workers before a new load starts.
' Values from config.txt and the images embedded in the assembly are loaded into fields here.
Imports System.IO
Imports System.Runtime.InteropServices

Module Module1
    ' appSettings comes first: Form2 reads it while its constructor sizes the window.
    Public appSettings As New Settings
    ''' <summary>
    ''' Created when the module initializes, after appSettings. FuncCreateForm2Instance replaces
    ''' this instance with a fresh one and sets its timer intervals again.
    ''' </summary>
    Public f2 As New Form2()
    Public f3 As New Form3()
    Public flagForm2Open As Boolean = False
    Public strCurrentFolderPath As String
    Public strOldCurrentFolderPath As String
    Public flagMouseLongDown As Boolean = False
    Public flagFuncPreviousImage As Boolean = False
    Public flagFuncNextImage As Boolean = False
    Public flagTimer2 As Boolean = False
    Public flagTimer3 As Boolean = False
    ''' <summary>
    ''' Default repeat interval in milliseconds. FuncReadSettingFile overwrites this field, but
    ''' FuncCreateForm2Instance takes its timer intervals from appSettings instead.
    ''' </summary>
    Public intTimer2and3Interval As Integer = 600
    Public zoomAmount As Double = 1.05
    Public flagZoomOut As Boolean = False
    Public flagZoomIn As Boolean = False
    Public flagMouseDownLeftOrRight As Integer = 0
    ''' <summary>
    ''' Default long-press time in milliseconds, also overwritten by FuncReadSettingFile. Form2's
    ''' Timer1 and Timer4 take their value from appSettings.intTimeToLongPush.
    ''' </summary>
    Public intTimeToLongPush As Integer = 500
    Public flagCursorOnImage As Boolean = False

    Public differentX As Integer
    Public differentY As Integer
    Public flagForm3Open = False
    Public intThumbnailTopPadding As Integer = 20
    Public intThumbnailLeftPadding As Integer = 20
    Public intThumbnailHeight As Integer = 80
    Public intThumbnailWidth As Integer = 100
    Public oldintThumbnailTopPadding As Integer
    Public oldintThumbnailLeftPadding As Integer
    Public oldintThumbnailHeight As Integer
    Public oldintThumbnailWidth As Integer
    Public intSlideShowInterval As Integer = 900
    Public intForm1Timer2_TickCount As Integer = 0
    Public intForm1Timer2Interval As Integer = 800
    Public flagForm3CheckBox1 As Boolean = True
    Public flagForm3CheckBox2 As Boolean = False
    Public oldFlagForm3CheckBox1 As Boolean
    Public oldFlagForm3CheckBox2 As Boolean
    Public flagForm3CheckBox4 As Boolean = True
    Public flagForm3CheckBox5 As Boolean
    ''' <summary>
    ''' Emptied at the start of every folder load, both in FuncAddListBox and in
    ''' FuncBeforeRedrawListView.
    ''' </summary>
    Public fileDictionary As New Dictionary(Of String, String)
    Public sorted As System.Linq.IOrderedEnumerable(Of System.Collections.Generic.KeyValuePair(Of String, String))
    Public Property OutputEncoding As System.Text.Encoding
    Public strForm3TextBox9 As String
    Public strForm3TextBox10 As String
    Public strForm3TextBox11 As String
    Public strForm3TextBox12 As String
    Public strForm3TextBox2 As String
    Public strForm3TextBox13 As String
    Public centerYform2 As Integer
    Public centerXform2 As Integer
    Public zoomNum As Integer
    Public flagCreateCache As Boolean = False
    Public flagPictureBox2_MouseDown As Boolean = False
    Public flagPictureClickOpenOutside As Boolean = False
    Public flagDirectryListBoxChangeOnOutsidePictureClick As Boolean = False

    ''' <summary>
    ''' All four colors start with the same default. FuncReadSettingFile replaces them with the
    ''' colors parsed from config.txt.
    ''' </summary>
    Public colorListView1And2BackColor As Color = Color.FromArgb(122, 22, 22)
    Public colorThumbnaiMargin As Color = Color.FromArgb(122, 22, 22)
    Public colorThumbnaiSelectedBorderColor As Color = Color.FromArgb(122, 22, 22)
    Public colorPictureBoxAndForm2BackColor As Color = Color.FromArgb(122, 22, 22)
    Public colorThumbnailVirtualSelectedFontColor As Color = Color.FromArgb(200, 200, 200)
    Public colorThumbnailVirtualFontColor As Color = Color.FromArgb(255, 255, 255)
    ''' <summary>
    ''' Computed only once, when the module initializes, from the default Form2 instance. The Double
    ''' produced by / is rounded into an Integer, so later resizing does not change these two
    ''' values.
    ''' </summary>
    Public form2HeightHalf As Integer = Form2.Height / 2
    Public form2WidthHarlf As Integer = Form2.Width / 2

    Public flagMargin As Boolean = False
    Public flagPictureBox1_LocationChanged As Boolean = False
    Public flagForm3RadioButton As Integer = 2

    Public imageList2 As New ImageList
    Public arrDirListBox1FolderPathCollection As New ArrayList
    Public intDirListBox1CurrentIndex As Integer = 0
    ''' <summary>
    ''' This word is inserted into the file-count message that FunkToolStripStatusLabel1_FileNum
    ''' writes to the status bar.
    ''' </summary>
    Public strStatusBarTextFolderOrList As String = "フォルダ"
    Public flagForm1_Shown As Boolean = False
    Public flagListView2DrawVirtualMode As Boolean = False

    ''' <summary>
    ''' FuncBeginDrawListView3Item reads these widths each time it rebuilds the six ListView3
    ''' columns, since ListView.Clear removes the columns too.
    ''' </summary>
    Public intListView3ColumnsFileNameWidth As Integer = 100
    Public intListView3ColumnsPathWidth As Integer = 100
    Public intListView3ColumnsExtensionWidth As Integer = 50
    Public intListView3ColumnsSizeWidth As Integer = 80
    Public intListView3ColumnsCreateTimeWidth As Integer = 100
    Public intListView3ColumnsUpdateWidth As Integer = 100

    Public intMaxFileNum As Integer = 100000
    ''' <summary>
    ''' The upper bound is intMaxFileNum + 10, so the array has 100011 slots, indexes 0 to 100010.
    ''' FuncflagThumbnailNoAllFalse resets indexes 0 through 100009.
    ''' </summary>
    Public flagThumbnailNo(intMaxFileNum + 10) As Boolean

    ''' <summary>
    ''' The limits scale with the primary screen. For example, a 1920×1080 screen gives a maximum of
    ''' 12960 pixels high and 19200 pixels wide.
    ''' </summary>
    Public intMaxPictureBoxHeight As Integer = Screen.PrimaryScreen.Bounds.Height * 12
    Public intMaxPictureBoxWidth As Integer = Screen.PrimaryScreen.Bounds.Width * 10

    Public intMinPictureBoxHeight As Integer = 100
    Public intMinPictureBoxWidth As Integer = 100
    Public flagStartUp As Boolean = False

    ''' <summary>
    ''' FuncBeforeRedrawListView2 only puts requests into this queue; it never starts them.
    ''' </summary>
    Public queClassDrawThumbnail As New Queue(Of classDrawThumbnail)
    Public flagVirtualThumbnailStartStop As Boolean = False

    ' &H1000 = 4096
    Public Const LVM_FIRST As Integer = &H1000

    ' LVM_SETICONSPACING = (LVM_FIRST + 53)
    Public Const LVM_SETICONSPACING As Integer = LVM_FIRST + 53

    ' //  wParam	- cx
    ' //  lParam	- cy
    ' //  Returns nothing
    Private Declare Function SendMessage Lib "user32.dll" _
                           Alias "SendMessageA" _
                           (ByVal hwnd As Integer, _
                            ByVal msg As Integer, _
                            ByVal wParam As Integer, _
                            ByVal lParam As Param) As Integer

    <DllImport("User32.dll", EntryPoint:="ListViewSetIconSpacing")>
    Private Sub ListViewSetIconSpacing(ByVal hwnd As IntPtr, ByVal cx As Int32, ByVal cy As Int32)
    End Sub

    ''' <summary>
    ''' With explicit layout this is a 4-byte value: LoWord occupies bytes 0–1 and HiWord bytes 2–3.
    ''' Passed by value as lParam, it packs cx into the low word and cy into the high word, which is
    ''' the form LVM_SETICONSPACING expects. Assigning a value above 32767 to either field raises an
    ''' OverflowException.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)>
    Public Structure Param
        <FieldOffset(0)> _
        Public LoWord As Int16

        <FieldOffset(2)> _
        Public HiWord As Int16
    End Structure

    Public Const WM_MEASUREITEM As Integer = 44


    ' ListView limits the spacing between icons to a minimum value of 4 pixels in each direction.
    '
    ' There is a one pixel gridline surrounding each item so the minimum spacing between each icon 
    ' is actually 6 pixels in each direction.

    Public myAssembly As Reflection.Assembly
    ''' <summary>
    ''' Each image with a "2" suffix is decoded a second time from the same resource, so it is a
    ''' separate Bitmap. This matters because FuncPictureBox2Translucent disposes the bitmap it
    ''' receives; a shared instance would be disposed out from under the other variable.
    ''' </summary>
    Public imgBookmark As Bitmap
    Public imgBookmark2 As Bitmap
    Public imgBookmark_hurt As Bitmap
    Public imgBookmark_hurt2 As Bitmap
    Public imgBookmark_left As Bitmap
    Public imgBookmark_left2 As Bitmap
    Public imgBookmark_minus As Bitmap
    Public imgBookmark_minus2 As Bitmap
    Public imgBookmark_plus As Bitmap
    Public imgBookmark_plus2 As Bitmap
    Public imgBookmark_right As Bitmap
    Public imgBookmark_right2 As Bitmap
    Public imgError As Bitmap
    Public imgFile As Bitmap
    Public imgFolder As Bitmap
    Public imgFolder2 As Bitmap
    Public imgPc_folder As Icon
    Public imgSeg0 As Bitmap
    Public imgSeg1 As Bitmap
    Public imgSeg2 As Bitmap
    Public imgSeg3 As Bitmap
    Public imgSeg4 As Bitmap
    Public imgSeg5 As Bitmap
    Public imgSeg6 As Bitmap
    Public imgSeg7 As Bitmap
    Public imgSeg8 As Bitmap
    Public imgSeg9 As Bitmap
    Public imgWait As Bitmap
    ''' <summary>
    ''' Set by FuncCreateForm2Instance from the instance it has just created.
    ''' </summary>
    Public form2HashCode As String
    Public strBookMarkFileName As String
    Public strBookMarkFavoriteName As String
    Public strStartUpFolderPath As String
    Public strStartUpFilePath As String
    Public strVirtualThumbnailBegin As String
    Public preWindowState As FormWindowState
    ''' <summary>
    ''' FuncIconLoder replaces this placeholder with the embedded help-file stream.
    ''' </summary>
    Public objHelpFile = New Object
    Public flagBookMarkChange As Boolean = False

    Public dblTreeViewDoubleClickTotalMilliSeconde As Double = 0

    ''' <summary>
    ''' Replaces f2 with a new Form2 and copies the repeat and long-press intervals from appSettings
    ''' onto its four timers. It does not show the form.
    ''' </summary>
    Public Sub FuncCreateForm2Instance()
        f2 = New Form2()
        f2.Timer2.Interval = appSettings.intTimer2and3Interval
        f2.Timer3.Interval = appSettings.intTimer2and3Interval
        f2.Timer1.Interval = appSettings.intTimeToLongPush
        f2.Timer4.Interval = appSettings.intTimeToLongPush
        form2HashCode = f2.GetHashCode.ToString

    End Sub

    Public Sub FuncCreateForm3Instance()
        f3 = New Form3()

    End Sub

    ''' <summary>
    ''' No return type is declared, so the Integer count comes back boxed as an Object.
    ''' </summary>
    Public Function FunkGetForm1ListBox2Count()
        Return Form1.ListBox2.Items.Count
    End Function


    ''' <summary>
    ''' FuncAddListBox only starts the background file collection and always returns True. The view
    ''' set-up below therefore runs right away, while ListBox2 may still be empty or filling.
    ''' </summary>
    Public Function FuncAddListBoxAndDrawThumbnail() As Boolean

        ' Records which folder this thumbnail pass belongs to, before anything else can change
        ' strCurrentFolderPath.
        strVirtualThumbnailBegin = strCurrentFolderPath

        If FuncAddListBox(strCurrentFolderPath) = False Then
            strCurrentFolderPath = strOldCurrentFolderPath
            FuncAddListBox(strCurrentFolderPath)
        ElseIf flagForm3RadioButton = 1 Then
            Form1.ListView3.Visible = True
            Form1.ListView1.Visible = False
            Form1.ListView2.Visible = False
            FuncBeginDrawListView3Item()
        ElseIf flagForm3RadioButton = 2 Then
            Form1.ListBox2.Visible = False
            Form1.ListView1.Visible = True

            Form1.ListView1.Items.Clear()
            Form1.ListView1.Clear()
            Form1.ListView2.Clear()
            imageList2.Images.Clear()

            imagelist1c.ImageSize = New System.Drawing.Size(appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            Form1.ListView1.LargeImageList = imagelist1c
            ' Any exception raised while switching VirtualMode off is swallowed, so the layout
            ' steps below still run.
            Try
                Form1.ListView1.VirtualMode = False
            Catch ex As Exception

            End Try

            Form1.ListView1.OwnerDraw = False
            Dim count As Integer = Form1.ListBox2.Items.Count

            ' ListView1 is placed 10 px to the right of ListBox1 and leaves 10 px free on the
            ' right. For example, with a client width of 800 and ListBox1 at Left 5, Width 200:
            ' Left = 215 and Width = 800 − 200 − 5 − 20 = 575, so the list ends at 790.
            Form1.ListView1.Left = Form1.ListBox1.Left + Form1.ListBox1.Width + 10

            Form1.ListView1.Width = Form1.ClientSize.Width - Form1.ListBox1.Width - Form1.ListBox1.Left - 20
            If Form1.ListView1.Items.Count <> 0 Then
                Form1.ListView1.Items.Item(0).Focused = True
                Form1.ListView1.Items.Item(0).Selected = True
                Form1.ListView1.EnsureVisible(0)
                Form1.ListBox2.SetSelected(0, True)
            End If

        ElseIf flagForm3RadioButton = 3 Then
            Form1.ListBox2.Visible = False
            Form1.ListView2.Visible = True

            '初期化
            Form1.ListView2.Clear()
            imageList2.Images.Clear()
            imageList2.ImageSize = New System.Drawing.Size(appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            Form1.ListView2.LargeImageList = imageList2
            Form1.ListView2.VirtualMode = True
            Form1.ListView2.OwnerDraw = True

            If Form1.ListView2.Items.Count > 0 Then
                Form1.ListView2.Items.Item(0).Focused = True
                Form1.ListView2.Items.Item(0).Selected = True
                Form1.ListView2.EnsureVisible(0)
                Form1.ListBox2.SetSelected(0, True)

            End If

        End If

        ' The title bar shows the folder path after the mode set-up.
        Form1.Text = strCurrentFolderPath
        FunkToolStripStatusLabel1_FileNum()
        Return True

    End Function
    ''' <summary>
    ''' Although cs is declared Optional, it is read on the first line, so the caller must pass a
    ''' non-Nothing request; FuncRedrawListView checks this before calling. Unlike
    ''' FuncAddListBoxAndDrawThumbnail, this method starts no file collection. It expects ListBox2
    ''' and fileListArrayList to be filled already, and it leaves the window title alone.
    ''' </summary>
    Public Function FuncAddListBoxAndDrawThumbnail2(
                    Optional cs As classDrawThumbnail = Nothing) As Boolean

        strVirtualThumbnailBegin = cs.strCurrentFolderPath

        If flagForm3RadioButton = 1 Then
            Form1.ListView3.Visible = True
            Form1.ListView1.Visible = False
            Form1.ListView2.Visible = False
            FuncBeginDrawListView3Item()
        ElseIf flagForm3RadioButton = 2 Then
            Form1.ListBox2.Visible = False
            Form1.ListView1.Visible = True
            Form1.ListView1.Items.Clear()
            Form1.ListView1.Clear()
            ' Clears ListView2 through FuncClearListView2, which switches virtual mode off first.
            FuncClearListView2()
            imageList2.Images.Clear()

            imagelist1c.ImageSize = New System.Drawing.Size(appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            Form1.ListView1.LargeImageList = imagelist1c
            Try
                Form1.ListView1.VirtualMode = False
            Catch ex As Exception

            End Try

            Form1.ListView1.OwnerDraw = False

            ' Thumbnail drawing for ListView1 is started only when there are files listed; an
            ' empty folder just leaves an empty list.
            If Form1.ListBox2.Items.Count > 0 Then
                FuncThumbnailBegin(cs)
            End If

            Form1.ListView1.Left = Form1.ListBox1.Left + Form1.ListBox1.Width + 10

            Form1.ListView1.Width = Form1.ClientSize.Width - Form1.ListBox1.Width - Form1.ListBox1.Left - 20
            If Form1.ListView1.Items.Count <> 0 Then
                Form1.ListView1.Items.Item(0).Focused = True
                Form1.ListView1.Items.Item(0).Selected = True
                Form1.ListView1.EnsureVisible(0)
                Form1.ListBox2.SetSelected(0, True)
            End If

        ElseIf flagForm3RadioButton = 3 Then
            Form1.ListBox2.Visible = False
            Form1.ListView2.Visible = True

            '初期化
            FuncClearListView2()
            Form1.ListView2.VirtualMode = True
            Form1.ListView2.OwnerDraw = True

            FuncVirtualThumbnailBegin(cs)

            If Form1.ListView2.Items.Count > 0 Then
                Form1.ListView2.Items.Item(0).Focused = True
                Form1.ListView2.Items.Item(0).Selected = True
                Form1.ListView2.EnsureVisible(0)
                Form1.ListBox2.SetSelected(0, True)

            End If

        End If

        FunkToolStripStatusLabel1_FileNum()
        Return True

    End Function


    ''' <summary>
    ''' Always returns True. The real work runs in BackCollectFilePath, which receives the folder
    ''' path as a String here, whereas FuncBeforeRedrawListView passes it a classDrawThumbnail.
    ''' RunWorkerAsync throws if the worker is still busy, because no IsBusy check is made here.
    ''' </summary>
    Public Function FuncAddListBox(currentDirectryStr As String) As Boolean

        Form1.ListBox1.Items.Clear()
        Form1.ListBox2.Items.Clear()
        fileDictionary.Clear()
        ' A bare drive such as "C:" has length 2 and becomes "C:\". In .NET, "C:" alone means the
        ' current directory on that drive, not its root.
        If currentDirectryStr.Length = 2 Then
            currentDirectryStr = currentDirectryStr + "\"
        End If

        Form1.ToolStripStatusLabel1.Text = "サムネイル作成を開始しました"
        ' Repaints the form at once, so the status text appears before the worker starts.
        Form1.Update()

        BackCollectFilePath.RunWorkerAsync(currentDirectryStr)
        Return True

    End Function

    ''' <summary>
    ''' Returns the text after the last dot, without the dot and in its original case. For example,
    ''' "b.png": LastIndexOf = 1 and len = 5 − 1 − 1 = 3, giving "png". With no dot, LastIndexOf is
    ''' −1 and the whole string comes back.
    ''' </summary>
    Public Function FuncGetExtension(ByVal str As String) As String
        Dim len As Integer
        len = str.LastIndexOf(".")
        len = str.Length - len - 1
        Return Right(str, len)
    End Function
    ''' <summary>
    ''' For "C:\a\b.png", LastIndexOf = 4 and len = 10 - 4 - 1 = 5, so "b.png". A path without a
    ''' backslash or slash is returned whole. Nothing returns a fixed marker string instead of throwing.
    ''' </summary>
    Public Function FuncGetEndName(ByRef str As String) As String
        Dim len As Integer

        If str Is Nothing Then
            Return "nofile_nofile_nofile2023"
        End If

        ' Math.Max takes whichever separator comes last. For "C:\a/b.png", that is the "/" at
        ' index 4, which gives "b.png".
        len = Math.Max(str.LastIndexOf("\"), str.LastIndexOf("/"))
        len = str.Length - len - 1
        Return Right(str, len)
    End Function

    ''' <summary>
    ''' Cuts at the last backslash, so "C:\a\b.png" gives "C:\a". The path must contain a backslash;
    ''' with none, Substring is given −1 and throws.
    ''' </summary>
    Public Function FuncRemoveEndName(ByVal str As String) As String
        Dim len As Integer
        len = str.LastIndexOf("\")
        Return str.Substring(0, len)
    End Function


    ''' <summary>
    ''' Picks the image list with index cs.intListImageList from listImageList2, sizes it, and
    ''' attaches it to ListView2. It then clears the per-index thumbnail flags, applies icon
    ''' spacing, and fills thumbnail1 with the imgWait placeholder for each entry of jpgFiles.
    ''' Setting VirtualListSize last tells ListView2 how many items, 0 to jpgFiles.Count − 1, it can
    ''' request. thumbnail1 must have at least jpgFiles.Count slots.
    ''' </summary>
    Public Sub FuncVirtualThumbnailBegin(cs As classDrawThumbnail)
        listImageList2(cs.intListImageList).ImageSize = New System.Drawing.Size(appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)

        'イメージリストをLargeImageListに設定する。
        Form1.ListView2.LargeImageList = listImageList2(cs.intListImageList)

        FuncflagThumbnailNoAllFalse()
        FuncSetThumbnailSpacing()

        '準備
        strVirtualThumbnailBegin = cs.strCurrentFolderPath

        For iNo As Integer = 0 To jpgFiles.Count - 1
            thumbnail1(iNo) = imgWait
        Next
        Form1.ListView2.VirtualListSize = jpgFiles.Count

    End Sub

    ''' <summary>
    ''' Maps the combo index to a mode: index 0 → 1, 1 → 2, 2 → 3. With no selection, SelectedIndex
    ''' is −1, which gives 0; no mode branch in this module matches 0, so the views are left
    ''' unchanged.
    ''' </summary>
    Public Function FuncCheckComboBoxAndSetFlag() As Integer
        flagForm3RadioButton = Form1.ComboBox1.SelectedIndex + 1
        Return flagForm3RadioButton

    End Function

    ''' <summary>
    ''' Always returns −1. Only mode 3 also invalidates ListView2, which forces the owner-drawn list
    ''' to repaint.
    ''' </summary>
    Public Function FuncSetListView1Or2() As Integer

        If flagForm3RadioButton = 1 Then
            Form1.ListView1.Visible = False
            Form1.ListView2.Visible = False
            Form1.ListView3.Visible = True
        ElseIf flagForm3RadioButton = 2 Then
            Form1.ListView1.Visible = True
            Form1.ListView2.Visible = False
            Form1.ListView3.Visible = False
        ElseIf flagForm3RadioButton = 3 Then
            Form1.ListView1.Visible = False
            Form1.ListView2.Visible = True
            Form1.ListView3.Visible = False
            Form1.ListView2.Invalidate()
        End If

        Return -1

    End Function

    ''' <summary>
    ''' ListBox2 is selected first, and this throws if index is outside ListBox2. The view is only
    ''' changed when it has more items than index; for example, index 5 with 3 items returns False
    ''' and leaves only ListBox2 selected. EnsureVisible uses ListBox2.SelectedIndex, which equals
    ''' index when ListBox2 holds a single selection.
    ''' </summary>
    Public Function FuncSetListView1Selected(index As Integer) As Boolean
        Form1.ListBox2.SetSelected(index, True)
        If Form1.ListView1.Items.Count > index Then
            Form1.ListView1.Items.Item(index).Focused = True
            Form1.ListView1.Items.Item(index).Selected = True
            Form1.ListView1.EnsureVisible(Form1.ListBox2.SelectedIndex)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Works like FuncSetListView1Selected, but for ListView2. In virtual mode, Items.Count is the
    ''' VirtualListSize.
    ''' </summary>
    Public Function FuncSetListView2Selected(index As Integer) As Boolean
        Form1.ListBox2.SetSelected(index, True)
        If Form1.ListView2.Items.Count > index Then
            Form1.ListView2.Items.Item(index).Focused = True
            Form1.ListView2.Items.Item(index).Selected = True
            Form1.ListView2.EnsureVisible(Form1.ListBox2.SelectedIndex)
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Works like FuncSetListView1Selected, but for the details list ListView3.
    ''' </summary>
    Public Function FuncSetListView3Selected(index As Integer) As Boolean
        Form1.ListBox2.SetSelected(index, True)
        If Form1.ListView3.Items.Count > index Then
            Form1.ListView3.Items.Item(index).Focused = True
            Form1.ListView3.Items.Item(index).Selected = True
            Form1.ListView3.EnsureVisible(Form1.ListBox2.SelectedIndex)
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' CheckBox1 collapses or restores the tree panel, and CheckBox2 collapses or restores the
    ''' picture panel. Label1 is hidden along with the picture panel, but it is not made visible
    ''' again when the panel is restored.
    ''' </summary>
    Public Function FuncListViewSizeAutoChange(ByRef obj As Form1) As Boolean

        If (obj.CheckBox1.Checked = False) Then
            obj.TreeView1.Visible = False
            obj.SplitContainer2.Panel1Collapsed = True
        ElseIf (obj.CheckBox1.Checked = True) Then
            obj.TreeView1.Visible = True
            obj.SplitContainer2.Panel1Collapsed = False
        End If

        '基になった元の処理
        If (obj.CheckBox2.Checked = False) Then
            obj.PictureBox1.Visible = False
            obj.PictureBox2.Visible = False
            obj.Label1.Visible = False
            obj.SplitContainer4.Panel2Collapsed = True
        ElseIf (obj.CheckBox2.Checked = True) Then
            obj.PictureBox1.Visible = True
            obj.PictureBox2.Visible = True
            obj.SplitContainer4.Panel2Collapsed = False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Builds the status message from the current word for folder or list and ListBox2's item
    ''' count, so it is only accurate after ListBox2 has been filled.
    ''' </summary>
    Public Function FunkToolStripStatusLabel1_FileNum() As Boolean
        Dim lenFileListBox2 As Integer
        Dim str As String
        lenFileListBox2 = Form1.ListBox2.Items.Count
        str = "現在の" & strStatusBarTextFolderOrList & "の対応画像ファイル数は" & lenFileListBox2.ToString & "です"
        Form1.ToolStripStatusLabel1.Text = str

        Return True

    End Function

    ''' <summary>
    ''' The spacing is thumbnail size plus padding. With the defaults, cx = 100 + 20 = 120 and cy =
    ''' 80 + 20 = 100. The same spacing is sent to both thumbnail lists, and each part must fit in
    ''' an Int16.
    ''' </summary>
    Public Function FuncSetThumbnailSpacing() As Boolean

        Dim setPadding As New Param
        setPadding.LoWord = appSettings.intThumbnailWidth + appSettings.intThumbnailLeftPadding
        setPadding.HiWord = appSettings.intThumbnailHeight + appSettings.intThumbnailTopPadding
        SendMessage(Form1.ListView1.Handle, LVM_SETICONSPACING, 0, setPadding)
        SendMessage(Form1.ListView2.Handle, LVM_SETICONSPACING, 0, setPadding)

        Return True

    End Function

    Public Function FuncClearListView1() As Boolean

        Form1.ListView1.Clear()
        Return True

    End Function

    Public Function FuncClearListView2() As Boolean

        ' A list in virtual mode cannot be cleared under Mono, so it leaves that mode first.
        Form1.ListView2.VirtualMode = False
        Form1.ListView2.Clear()
        Return True

    End Function

    ''' <summary>
    ''' Resets indexes 0 through intMaxFileNum + 9, which is 0 to 100009 with the defaults.
    ''' </summary>
    Public Sub FuncflagThumbnailNoAllFalse()

        For i As Integer = 0 To intMaxFileNum + 9
            flagThumbnailNo(i) = False
        Next


    End Sub

    ''' <summary>
    ''' Blocks the UI thread for at least 700 ms, 200 ms plus 500 ms, so that running workers have
    ''' time to see their cancellation requests. The strPath argument is not read.
    ''' </summary>
    Public Function FuncCancelFuncThumbnailBegin(Optional ByRef strPath As String = "") As Boolean

        ' CancelAsync only asks the worker to stop. It is usually still busy right after, so the
        ' next check replaces it with a fresh worker wired to the same Form1 handlers, and that
        ' new worker can be started at once.
        If BackCollectFilePath.IsBusy = True Then
            BackCollectFilePath.CancelAsync()
        End If
        If BackCollectFilePath.IsBusy = True Then
            BackCollectFilePath.Dispose()
            BackCollectFilePath = New System.ComponentModel.BackgroundWorker
            BackCollectFilePath.WorkerSupportsCancellation = True
            AddHandler BackCollectFilePath.DoWork, AddressOf Form1.BackCollectFilePath_DoWork
            AddHandler BackCollectFilePath.RunWorkerCompleted, AddressOf Form1.BackCollectFilePath_RunWorkerCompleted
        End If

        Form1.Timer1.Enabled = False

        If Back0.IsBusy = True Then
            Back0.CancelAsync()
        End If
        If Back1.IsBusy = True Then
            Back1.CancelAsync()
        End If
        If Back2.IsBusy = True Then
            Back2.CancelAsync()
        End If
        If Back3.IsBusy = True Then
            Back3.CancelAsync()
        End If
        If Back4.IsBusy = True Then
            Back4.CancelAsync()
        End If


        ' flag0 to flag4 are cleared right after their workers are asked to cancel.
        flag0 = False
        flag1 = False
        flag2 = False
        flag3 = False
        flag4 = False

        Threading.Thread.Sleep(200)

        ' Re-enables the folder list and Button1 as soon as the first wait is over.
        Form1.ListBox1.Enabled = True
        Form1.Button1.Enabled = True


        ' Each BackAddListView worker may still be Nothing here, so cancellation is only requested
        ' for those that exist.
        If BackAddListView0 IsNot Nothing AndAlso BackAddListView0.IsBusy Then
            BackAddListView0.CancelAsync()
        End If
        If BackAddListView1 IsNot Nothing AndAlso BackAddListView1.IsBusy Then
            BackAddListView1.CancelAsync()
        End If
        If BackAddListView2 IsNot Nothing AndAlso BackAddListView2.IsBusy Then
            BackAddListView2.CancelAsync()
        End If

        If BackAddListView3 IsNot Nothing AndAlso BackAddListView3.IsBusy Then
            BackAddListView3.CancelAsync()
        End If

        If BackAddListView4 IsNot Nothing AndAlso BackAddListView4.IsBusy Then
            BackAddListView4.CancelAsync()
        End If


        Threading.Thread.Sleep(500)

        ' After the waits, a Back worker is replaced if it still reports busy or if its own flag
        ' says it is busy. The flag covers work that the IsBusy check alone may not catch.
        If Back0.IsBusy = True OrElse flagBack0Busy Then
            Back0.Dispose()
            flagBack0Busy = False
            Back0 = New System.ComponentModel.BackgroundWorker
            Back0.WorkerSupportsCancellation = True
            AddHandler Back0.DoWork, AddressOf Form1.Back0_DoWork
            AddHandler Back0.RunWorkerCompleted, AddressOf Form1.Back0_RunWorkerCompleted
        End If

        If Back1.IsBusy = True OrElse flagBack1Busy Then
            Back1.Dispose()
            flagBack1Busy = False
            Back1 = New System.ComponentModel.BackgroundWorker
            Back1.WorkerSupportsCancellation = True
            AddHandler Back1.DoWork, AddressOf Form1.Back1_DoWork
            AddHandler Back1.RunWorkerCompleted, AddressOf Form1.Back1_RunWorkerCompleted
        End If

        If Back2.IsBusy = True OrElse flagBack2Busy Then
            Back2.Dispose()
            flagBack2Busy = False
            Back2 = New System.ComponentModel.BackgroundWorker
            Back2.WorkerSupportsCancellation = True
            AddHandler Back2.DoWork, AddressOf Form1.Back2_DoWork
            AddHandler Back2.RunWorkerCompleted, AddressOf Form1.Back2_RunWorkerCompleted
        End If

        If Back3.IsBusy = True OrElse flagBack3Busy Then
            Back3.Dispose()
            flagBack3Busy = False
            Back3 = New System.ComponentModel.BackgroundWorker
            Back3.WorkerSupportsCancellation = True
            AddHandler Back3.DoWork, AddressOf Form1.Back3_DoWork
            AddHandler Back3.RunWorkerCompleted, AddressOf Form1.Back3_RunWorkerCompleted
        End If

        If Back4.IsBusy = True OrElse flagBack4Busy Then
            Back4.Dispose()
            flagBack4Busy = False
            Back4 = New System.ComponentModel.BackgroundWorker
            Back4.WorkerSupportsCancellation = True
            AddHandler Back4.DoWork, AddressOf Form1.Back4_DoWork
            AddHandler Back4.RunWorkerCompleted, AddressOf Form1.Back4_RunWorkerCompleted
        End If

        ' All the busy flags are cleared, whether or not their workers were replaced.
        flagBack0Busy = False
        flagBack1Busy = False
        flagBack2Busy = False
        flagBack3Busy = False
        flagBack4Busy = False

        ' These checks read IsBusy without testing for Nothing, so all five BackAddListView
        ' workers must exist by the time this point is reached.
        If BackAddListView0.IsBusy = True OrElse flag0BeginAddListView = True Then
            BackAddListView0.Dispose()
            flag0BeginAddListView = False
            BackAddListView0 = New System.ComponentModel.BackgroundWorker
            BackAddListView0.WorkerSupportsCancellation = True
            AddHandler BackAddListView0.DoWork, AddressOf Form1.BackAddListView0_DoWork
            AddHandler BackAddListView0.RunWorkerCompleted, AddressOf Form1.BackAddListView0_RunWorkerCompleted
        End If

        If BackAddListView1.IsBusy = True OrElse flag1BeginAddListView = True Then
            BackAddListView1.Dispose()
            flag1BeginAddListView = False
            BackAddListView1 = New System.ComponentModel.BackgroundWorker
            BackAddListView1.WorkerSupportsCancellation = True
            AddHandler BackAddListView1.DoWork, AddressOf Form1.BackAddListView1_DoWork
            AddHandler BackAddListView1.RunWorkerCompleted, AddressOf Form1.BackAddListView1_RunWorkerCompleted
        End If

        If BackAddListView2.IsBusy = True OrElse flag2BeginAddListView = True Then
            BackAddListView2.Dispose()
            flag2BeginAddListView = False
            BackAddListView2 = New System.ComponentModel.BackgroundWorker
            BackAddListView2.WorkerSupportsCancellation = True
            AddHandler BackAddListView2.DoWork, AddressOf Form1.BackAddListView2_DoWork
            AddHandler BackAddListView2.RunWorkerCompleted, AddressOf Form1.BackAddListView2_RunWorkerCompleted
        End If

        If BackAddListView3.IsBusy = True OrElse flag3BeginAddListView = True Then
            BackAddListView3.Dispose()
            flag3BeginAddListView = False
            BackAddListView3 = New System.ComponentModel.BackgroundWorker
            BackAddListView3.WorkerSupportsCancellation = True
            AddHandler BackAddListView3.DoWork, AddressOf Form1.BackAddListView3_DoWork
            AddHandler BackAddListView3.RunWorkerCompleted, AddressOf Form1.BackAddListView3_RunWorkerCompleted
        End If

        If BackAddListView4.IsBusy = True OrElse flag4BeginAddListView = True Then
            BackAddListView4.Dispose()
            flag4BeginAddListView = False
            BackAddListView4 = New System.ComponentModel.BackgroundWorker
            BackAddListView4.WorkerSupportsCancellation = True
            AddHandler BackAddListView4.DoWork, AddressOf Form1.BackAddListView4_DoWork
            AddHandler BackAddListView4.RunWorkerCompleted, AddressOf Form1.BackAddListView4_RunWorkerCompleted
        End If


        ' Clears the add-to-list flags last, after every worker has been cancelled or replaced.
        flag0AddListView = False
        flag1AddListView = False
        flag2AddListView = False
        flag3AddListView = False
        flag4AddListView = False

        Return True

    End Function

    ''' <summary>
    ''' Shows the file selected in ListBox2. When CheckBox2 is checked (the in-window picture panel
    ''' is visible), the module's ShowPicture is used; otherwise the picture goes to the separate
    ''' window f2. With no selection, Nothing is passed on.
    ''' </summary>
    Public Function FuncCurrentIndexShowPicture() As Boolean

        Dim strTarget As String
        strTarget = Form1.ListBox2.SelectedItem

        If Form1.CheckBox2.Checked Then
            ShowPicture(strTarget)
        Else
            f2.ShowPicture(strTarget)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns False only when cs is Nothing. Otherwise it clears the thumbnail flags and adopts
    ''' the request's folder as current. It then rebuilds the chosen view through
    ''' FuncAddListBoxAndDrawThumbnail2 and sets the views' visibility for the mode.
    ''' </summary>
    Public Function FuncRedrawListView(Optional cs As classDrawThumbnail = Nothing) As Boolean
        If cs Is Nothing Then Return False

        FuncflagThumbnailNoAllFalse()
        strCurrentFolderPath = cs.strCurrentFolderPath
        FuncAddListBoxAndDrawThumbnail2(cs)
        FuncSetListView1Or2()
        Return True

    End Function


    ''' <summary>
    ''' The mode is read from the combo box first, so the later view set-up uses the current choice.
    ''' Returns False without starting anything when the folder is missing or BackCollectFilePath is
    ''' busy; in both cases the lists have already been cleared.
    ''' </summary>
    Public Function FuncBeforeRedrawListView(cs As classDrawThumbnail) As Boolean

        FuncCheckComboBoxAndSetFlag()


        Form1.ListBox1.Items.Clear()
        Form1.ListBox2.Items.Clear()
        fileDictionary.Clear()
        ' The "C:" → "C:\" fix is written back into cs before Directory.Exists, so every later
        ' reader of the request sees the root path.
        If cs.strCurrentFolderPath.Length = 2 Then
            cs.strCurrentFolderPath = cs.strCurrentFolderPath + "\"
        End If
        If Directory.Exists(cs.strCurrentFolderPath) = False Then
            MessageBox.Show(cs.strCurrentFolderPath + "を開けません")
            Return False
        End If


        Form1.ToolStripStatusLabel1.Text = "サムネイル作成を開始しました"
        Form1.Update()

        ' The title depends on intNum: 1 shows the path, 2 shows the parent name and then the
        ' path, and 3 shows the list label and the node text. For 3, cs.nd must be set.
        If cs.intNum = 1 Then
            Form1.Text = cs.strCurrentFolderPath
        ElseIf cs.intNum = 2 Then
            Form1.Text = cs.ndParentName & "  " & cs.strCurrentFolderPath
        ElseIf cs.intNum = 3 Then
            Form1.Text = "リスト" & "  " & cs.nd.Text
        End If

        imagelist1c.Images.Clear()

        ' The worker receives the whole classDrawThumbnail request as its argument.
        If BackCollectFilePath.IsBusy = False Then
            BackCollectFilePath.RunWorkerAsync(cs)
            Form1.Button2.Enabled = True
        Else
            Return False
        End If


        Return True

    End Function

    ''' <summary>
    ''' Given a ready request, this only queues it; no running work is cancelled. Without one, it
    ''' cancels running work first, then builds a new request from the arguments that were given.
    ''' −1, "" and Nothing mean "not given", and those fields keep the class defaults. Always
    ''' returns True.
    ''' </summary>
    Public Function FuncBeforeRedrawListView2(Optional intNum As Integer = -1,
               Optional strPath As String = "",
               Optional ndParentName As String = "",
               Optional nd As TreeNode = Nothing,
               Optional cs As classDrawThumbnail = Nothing) As Boolean

        If cs IsNot Nothing Then
            queClassDrawThumbnail.Enqueue(cs)
            Return True
        End If

        Form1.ToolStripStatusLabel1.Text = ""
        Dim dummyFalse As String = ""

        '直前のバックグラウンド処理を中止させ終了を待つ
        FuncCancelFuncThumbnailBegin(dummyFalse)

        Dim csx As New classDrawThumbnail
        If intNum <> -1 Then csx.intNum = intNum
        If ndParentName <> "" Then csx.ndParentName = ndParentName
        If nd IsNot Nothing Then csx.nd = nd
        If strPath <> "" Then csx.strCurrentFolderPath = strPath

        queClassDrawThumbnail.Enqueue(csx)
        Return True

    End Function

    ''' <summary>
    ''' When no bookmark list is open, fileListArrayList is rebuilt from the picture files directly
    ''' in the folder, not its subfolders. A bookmark list keeps its existing entries and is only
    ''' sorted and shown. After the loop, position i in ListBox2 matches fileListArrayList item i,
    ''' and that item stores i as its index.
    ''' </summary>
    Public Function FuncReadFileListAndCreateClassAndListBox2Add(currentDirectryStr As String) As Boolean

        Form1.ToolStripStatusLabel1.Text = "サムネイル作成を開始しました"
        Form1.Update()

        Dim strCreateTime As String

        Dim year1 As String
        Dim month1 As String
        Dim day1 As String
        Dim hour1 As String
        Dim minute1 As String
        Dim second1 As String

        Dim strLastWriteTime As String

        Dim year2 As String
        Dim month2 As String
        Dim day2 As String
        Dim hour2 As String
        Dim minute2 As String
        Dim second2 As String

        If flagBookMarkListOpen = False Then
            fileListArrayList.Clear()
            Console.WriteLine("並び替え前")

            For Each strFile As String In Directory.GetFiles(currentDirectryStr, "*", SearchOption.TopDirectoryOnly)
                'ファイル名とフォルダ名を取得する
                Dim strEndName As String = FuncGetEndName(strFile)
                Dim strExt As String = Path.GetExtension(strFile).ToLower

                '画像ファイルならリストにファイル情報を追加する
                If FuncDiscriminationPicFileExtension(strExt) Then
                    Dim fi As New System.IO.FileInfo(strFile)

                    ' The time is written as a 14-digit yyyyMMddHHmmss string, with each part
                    ' zero-padded (for example, month 3 becomes "03"). That keeps text order the
                    ' same as time order and gives FuncBeginDrawListView3Item fixed offsets to
                    ' slice.
                    year1 = fi.CreationTime.Year.ToString("0000")
                    month1 = fi.CreationTime.Month.ToString("00")
                    day1 = fi.CreationTime.Day.ToString("00")
                    hour1 = fi.CreationTime.Hour.ToString("00")
                    minute1 = fi.CreationTime.Minute.ToString("00")
                    second1 = fi.CreationTime.Second.ToString("00")
                    strCreateTime = year1 & month1 & day1 & hour1 & minute1 & second1


                    year2 = fi.LastWriteTime.Year.ToString("0000")
                    month2 = fi.LastWriteTime.Month.ToString("00")
                    day2 = fi.LastWriteTime.Day.ToString("00")
                    hour2 = fi.LastWriteTime.Hour.ToString("00")
                    minute2 = fi.LastWriteTime.Minute.ToString("00")
                    second2 = fi.LastWriteTime.Second.ToString("00")
                    strLastWriteTime = year2 & month2 & day2 & hour2 & minute2 & second2

                    '作成日時　最終更新性日時
                    fileListArrayList.Add(
                              New FileListClass(strFile, strEndName, strEndName, CInt(fi.Length),
                                              FuncGetExtension(strEndName), strCreateTime,
                                              strLastWriteTime, -1))
                End If
            Next strFile

        End If

        ' ArrayList.Sort relies on the FileListClass items' own comparison, and that comparison
        ' decides the order for each sort pattern.
        If flagSortPettern <> FileSortPettern.sortNone Then
            fileListArrayList.Sort()
        End If

        ' The reversed patterns reuse the ascending sort and then reverse it.
        If flagSortPettern = FileSortPettern.sortShortFirstReversed Or
           flagSortPettern = FileSortPettern.sortCodeOrderReversed Then
            ' The list is passed ByRef, so fileListArrayList ends up pointing at the reversed
            ' copy.
            FuncReverseFileListArrayList(fileListArrayList)
        End If

        Dim index As Integer = 0
        For Each file As FileListClass In fileListArrayList
            file.indexNoSet(index)
            Form1.ListBox2.Items.Add(file.fullFileName)
            index += 1
        Next
        If Form1.ListBox2.Items.Count > 0 Then
            ' The first file is selected, so any code that follows the ListBox2 selection starts
            ' at index 0.
            Form1.ListBox2.SelectedIndex = 0
        End If


        Return True

    End Function

    ''' <summary>
    ''' Copies the items in reverse order, so [a, b, c] becomes [c, b, a]. It then clears the
    ''' original ArrayList object, which empties any other reference to it too, and points the ByRef
    ''' variable at the copy. The return value comes back as an Object.
    ''' </summary>
    Public Function FuncReverseFileListArrayList(ByRef fileListArrayList2 As ArrayList)

        Dim fileListArrayList3 As New ArrayList
        For i As Integer = fileListArrayList2.Count - 1 To 0 Step -1
            fileListArrayList3.Add(fileListArrayList2.Item(i))
        Next
        fileListArrayList2.Clear()
        fileListArrayList2 = fileListArrayList3

        Return True

    End Function

    Public Function FuncDirListBoxSizeAutoChange(ByRef obj As Form1) As Boolean


        Return True
    End Function

    ''' <summary>
    ''' ListView.Clear also removes the columns, so they are added again on every call. Subitems
    ''' must be added in the same order as the columns: path, type, size, created time, updated
    ''' time.
    ''' </summary>
    Public Function FuncBeginDrawListView3Item() As Boolean

        Form1.ListView3.Clear()
        Form1.ListView3.ShowItemToolTips = True

        With Form1.ListView3
            .View = System.Windows.Forms.View.Details

            Dim cFileName As ColumnHeader = .Columns.Add("ファイル名", intListView3ColumnsFileNameWidth, HorizontalAlignment.Left)
            Dim cPath As ColumnHeader = .Columns.Add("パス", intListView3ColumnsPathWidth, HorizontalAlignment.Left)
            Dim cExtension As ColumnHeader = .Columns.Add("種類", intListView3ColumnsExtensionWidth, HorizontalAlignment.Left)
            Dim cSize As ColumnHeader = .Columns.Add("サイズ", intListView3ColumnsSizeWidth, HorizontalAlignment.Left)
            Dim cCreateTime As ColumnHeader = .Columns.Add("作成日時", intListView3ColumnsCreateTimeWidth, HorizontalAlignment.Left)
            Dim cUpdate As ColumnHeader = .Columns.Add("更新日時", intListView3ColumnsUpdateWidth, HorizontalAlignment.Left)

            Dim n As Integer = 0
            For Each file As FileListClass In fileListArrayList
                ' Items(n) refers to the item just added. This holds because the list was cleared
                ' first and n counts up with each add.
                .Items.Add(file.fileName, n)
                .Items(n).SubItems.Add(file.fullFileName)
                .Items(n).SubItems.Add(file.extension)
                .Items(n).SubItems.Add(file.fileSize)

                Dim strCreateTime As String

                ' The stored yyyyMMddHHmmss text is reshaped into yyyy/MM/dd HH:mm:ss. Each stamp
                ' must be at least 14 characters long, or Substring throws.
                Dim year1 As String = file.fileCreateTime.Substring(0, 4)
                Dim month1 As String = file.fileCreateTime.Substring(4, 2)
                Dim day1 As String = file.fileCreateTime.Substring(6, 2)
                Dim hour1 As String = file.fileCreateTime.Substring(8, 2)
                Dim minute1 As String = file.fileCreateTime.Substring(10, 2)
                Dim second1 As String = file.fileCreateTime.Substring(12, 2)
                strCreateTime = year1 & "/" & month1 & "/" & day1 & " " & hour1 & ":" & minute1 & ":" & second1


                Dim strLastWriteTime As String
                Dim year2 As String = file.fileLastWriteTime.Substring(0, 4)
                Dim month2 As String = file.fileLastWriteTime.Substring(4, 2)
                Dim day2 As String = file.fileLastWriteTime.Substring(6, 2)
                Dim hour2 As String = file.fileLastWriteTime.Substring(8, 2)
                Dim minute2 As String = file.fileLastWriteTime.Substring(10, 2)
                Dim second2 As String = file.fileLastWriteTime.Substring(12, 2)
                strLastWriteTime = year2 & "/" & month2 & "/" & day2 & " " & hour2 & ":" & minute2 & ":" & second2

                .Items(n).SubItems.Add(strCreateTime)
                .Items(n).SubItems.Add(strLastWriteTime)
                n += 1
            Next

        End With

        Return True

    End Function


    ''' <summary>
    ''' Returns False when config.txt does not exist next to the executable. The file is read as
    ''' Shift_JIS, and each line is split at the full-width "＝" into a key and a value. A line
    ''' without "＝", including a blank line, throws on arrstr(1), and a key that appears twice makes
    ''' Hashtable.Add throw. Text after a second "＝" is dropped.
    ''' </summary>
    Public Function FuncReadSettingFile() As Boolean

        Dim config As String = Application.StartupPath + "\config.txt"

        If File.Exists(config) = False Then
            Return False
        End If

        Dim str As String = ""
        Dim hashTable As New Hashtable

        Using sr As New StreamReader(config, System.Text.Encoding.GetEncoding("Shift_JIS"))
            str = sr.ReadLine()
            While str IsNot Nothing
                Dim arrstr As String() = str.Split("＝"c)
                hashTable.Add(arrstr(0), arrstr(1))
                str = sr.ReadLine()
            End While
        End Using

        ' A missing key yields Nothing, which converts to 0 or False. Boolean values must be text
        ' that converts to a Boolean, such as "True", or the assignment throws. These lines write
        ' the module fields, not appSettings.
        intTimer2and3Interval = hashTable("マウス長押時の次の画像への間隔")
        zoomAmount = hashTable("拡大縮小の倍率")
        intTimeToLongPush = hashTable("長押し判定時間")
        strForm3TextBox9 = hashTable("リストビューの背景色")
        strForm3TextBox10 = hashTable("サムネイル余白の背景色")
        strForm3TextBox11 = hashTable("サムネイルの選択項目の枠の色")
        strForm3TextBox12 = hashTable("画像表示ウィンドウの背景色")
        intForm1Timer2Interval = hashTable("自動再生の時間間隔")
        flagForm3CheckBox1 = hashTable("ファイル名を表示するならチェック")
        flagForm3CheckBox2 = hashTable("最後まで行ったら最初から再生する")
        flagCreateCache = hashTable("キャッシュを作成する")
        flagForm3CheckBox4 = hashTable("設定ファイルを作成する")
        flagForm3CheckBox5 = hashTable("画像をウィンドウのサイズに合わせる")

        Dim argb As Color
        ' FromHtml accepts forms such as "#FF0000" or a color name. The list colors are applied to
        ' Form1 at once; the picture window gets its color only while it is open.
        argb = ColorTranslator.FromHtml(strForm3TextBox9)
        colorListView1And2BackColor = argb
        Form1.ListView1.BackColor = colorListView1And2BackColor
        Form1.ListView2.BackColor = colorListView1And2BackColor

        argb = ColorTranslator.FromHtml(strForm3TextBox10)
        colorThumbnaiMargin = argb

        argb = ColorTranslator.FromHtml(strForm3TextBox11)
        colorThumbnaiSelectedBorderColor = argb

        argb = ColorTranslator.FromHtml(strForm3TextBox12)
        colorPictureBoxAndForm2BackColor = argb

        If flagForm2Open = True Then
            f2.PictureBox1.BackColor = colorPictureBoxAndForm2BackColor
        End If

        If flagForm2Open = True Then
            f2.BackColor = colorPictureBoxAndForm2BackColor
        End If

        Form1.PictureBox1.BackColor = colorPictureBoxAndForm2BackColor

        Return True

    End Function

    ''' <summary>
    ''' Each resource is named as the assembly name followed by "." and the file name. If a resource
    ''' is missing, GetManifestResourceStream returns Nothing and constructing the Bitmap or Icon
    ''' throws. Call this before FuncTransparencyBookmarkImage, which needs these bitmaps.
    ''' </summary>
    Public Function FuncIconLoder()

        myAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim strTmp As String = My.Application.Info.AssemblyName

        imgBookmark = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark.png"))
        imgBookmark2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark.png"))
        imgBookmark_hurt = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_hurt.png"))
        imgBookmark_hurt2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_hurt.png"))
        imgBookmark_left = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_left.png"))
        imgBookmark_left2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_left.png"))
        imgBookmark_minus = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_minus.png"))
        imgBookmark_minus2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_minus.png"))
        imgBookmark_plus = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_plus.png"))
        imgBookmark_plus2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_plus.png"))
        imgBookmark_right = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_right.png"))
        imgBookmark_right2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".bookmark_right.png"))
        imgError = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".error.jpg"))
        imgFile = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".file.jpeg"))
        imgFolder = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".folder.png"))
        imgFolder2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".folder2.ico"))
        imgPc_folder = New Icon(myAssembly.GetManifestResourceStream(strTmp & ".pc_folder.ico"))
        imgSeg0 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".root.png"))
        imgSeg1 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".file.jpeg"))
        imgSeg2 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".free_folder.png"))
        imgSeg3 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".free_list.jpeg"))
        imgSeg4 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".4.png"))
        imgSeg5 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".5.png"))
        imgSeg6 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".6.png"))
        imgSeg7 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".7.png"))
        imgSeg8 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".8.png"))
        imgSeg9 = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".9.png"))
        imgWait = New Bitmap(myAssembly.GetManifestResourceStream(strTmp & ".sozai_cman_jp_20230114183923.gif"))
        ' The help stream is kept open in objHelpFile; it is not copied or read here.
        objHelpFile = myAssembly.GetManifestResourceStream(strTmp & ".test.chm")

        Return True

    End Function

    ''' <summary>
    ''' Compares the exact text, including the leading dot and letter case, so callers must pass a
    ''' lowercased extension with its dot. For example, ".png" returns True, while "png" and ".webp"
    ''' return False.
    ''' </summary>
    Public Function FuncDiscriminationPicFileExtension(ByRef str As String) As Boolean

        Select Case str
            Case ".png"
                Return True
            Case ".jpg"
                Return True
            Case ".jpeg"
                Return True
            Case ".bmp"
                Return True
            Case ".gif"
                Return True
            Case ".tiff"
                Return True
            Case ".ico"
                Return True
            Case ".tif"
                Return True

            Case Else
                Return False

        End Select

        '*.jpeg	JPEG
        '*.jpg	JPEG
        '*.png	ポータブルネットワークグラフィックス形式
        '*.bmp	Windowsビットマップ形式
        '*.gif	グラフィックインターチェンジフォーマット
        '*.tiff	タグ付き画像ファイル形式

    End Function


    ''' <summary>
    ''' Replaces each of the twelve bookmark bitmaps with a copy at 40 % opacity. Calling this a
    ''' second time compounds the effect: 0.4 × 0.4 = 0.16.
    ''' </summary>
    Public Sub FuncTransparencyBookmarkImage()

        FuncPictureBox2Translucent(imgBookmark2)
        FuncPictureBox2Translucent(imgBookmark_hurt2)
        FuncPictureBox2Translucent(imgBookmark_left2)
        FuncPictureBox2Translucent(imgBookmark_minus2)
        FuncPictureBox2Translucent(imgBookmark_plus2)
        FuncPictureBox2Translucent(imgBookmark_right2)
        FuncPictureBox2Translucent(imgBookmark)
        FuncPictureBox2Translucent(imgBookmark_hurt)
        FuncPictureBox2Translucent(imgBookmark_left)
        FuncPictureBox2Translucent(imgBookmark_minus)
        FuncPictureBox2Translucent(imgBookmark_plus)
        FuncPictureBox2Translucent(imgBookmark_right)

    End Sub
    ''' <summary>
    ''' The color matrix keeps red, green and blue unchanged and scales alpha by 0.4, so a fully
    ''' opaque pixel (alpha 255) becomes alpha 102. The source is drawn into a new bitmap of the
    ''' same size; then the source is disposed and the ByRef variable is pointed at the new one. Any
    ''' other reference to the old bitmap is left holding a disposed image.
    ''' </summary>
    Private Sub FuncPictureBox2Translucent(ByRef img As Bitmap)

        'Bitmapを作成
        Dim bmp2 As New Bitmap(img.Width, img.Height)
        'bmp2の作成元のGraphics
        Dim g As Graphics = Graphics.FromImage(bmp2)
        'ColorMatrixオブジェクトの作成
        Dim clrMtx As New System.Drawing.Imaging.ColorMatrix()
        clrMtx.Matrix00 = 1.0F
        clrMtx.Matrix11 = 1.0F
        clrMtx.Matrix22 = 1.0F
        clrMtx.Matrix33 = 0.4F 'アルファ値
        clrMtx.Matrix44 = 1.0F
        Dim ia As New System.Drawing.Imaging.ImageAttributes()
        ia.SetColorMatrix(clrMtx)
        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height), 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, ia)

        'リソースを解放する
        img.Dispose()
        g.Dispose()
        ia.Dispose()

        img = bmp2


    End Sub

End Module
