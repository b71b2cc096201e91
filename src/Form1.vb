' Main window of an image folder browser. The drive and directory lists pick a folder, and its
' files are shown in ListView3, ListView1 or ListView2, chosen by the shared flagForm3RadioButton
' value (1, 2 or 3). Opening an image sends its name to the second form f2, which is created on
' first use and tracked by flagForm2Open. Load runs a fixed chain of setup helpers and then checks
' the command line to see whether a file should be shown at once. Handlers share module-level
' state such as strCurrentFolderPath, appSettings, intDirListBox1CurrentIndex and
' arrDirListBox1FolderPathCollection.
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each tooltip gets its own object so every control can keep separate text; they are created
    ''' here and configured later by FuncToolTipSetting during Load.
    ''' </summary>
    Private ToolTip1 As ToolTip = New ToolTip()
    Private ToolTipSlideShowBegin As ToolTip = New ToolTip()
    Private ToolTipSlideShowStop As ToolTip = New ToolTip()
    Private ToolTipComboBox1 As ToolTip = New ToolTip()
    Private ToolTipButton2 As ToolTip = New ToolTip()
    Private ToolTipComboBox2 As ToolTip = New ToolTip()
    Private oldDrive As String
    Private oldDirListBox1Path As String
    Dim flagSettingsConfigNoCreate As Boolean = False
    Private dtForm1Maximized As Date
    Private flagForm1Maximized As Boolean = False
    Private intPictureBoxMoveCount As Integer = 0
    ''' <summary>
    ''' Set during Load only when a file came from the command line and the saved CheckBox2 setting
    ''' is on; in that case the file is not opened in f2 at startup.
    ''' </summary>
    Private flagDragAndDropFile As Boolean = False
    ''' <summary>
    ''' Public so the command-line reader can store the starting file, which Load then passes to
    ''' f2.ShowPicture.
    ''' </summary>
    Public strBeginFileName As String

    Private m_lastsubitem As ListViewItem.ListViewSubItem

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents 終了XToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents フォルダを開くOToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 設定SToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents お気に入りリストToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents Timer6 As System.Windows.Forms.Timer
    Friend WithEvents BackgdW As System.ComponentModel.BackgroundWorker
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents SplitContainer4 As SplitContainer
    Friend WithEvents ListBox2 As ListBox
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents DirListBox1 As Microsoft.VisualBasic.Compatibility.VB6.DirListBox
    Friend WithEvents DriveListBox1 As Microsoft.VisualBasic.Compatibility.VB6.DriveListBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents ListView3 As ListView
    Friend WithEvents ListView2 As ListView
    Friend WithEvents ListView1 As ListView
    Friend WithEvents Label1 As Label
    Friend WithEvents PictureBox2 As PictureBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FuncRecieveCommandLineArgs2()
        FuncInitializecBackgroundWorker()
        FuncInitializeListImageList()
        ' Timer7 starts before the icon and bookmark images are prepared, so its Tick handler may
        ' run once the message loop begins, after Load returns.
        Timer7.Enabled = True


        FuncIconLoder()

        FuncTransparencyBookmarkImage()
        FuncForm1FirstLoadSetting()


        PictureBox2.Anchor = AnchorStyles.None
        PictureBox2.Margin = New Padding(0, 0, 0, 0)
        ' A Top of -40 places the bookmark picture above the visible area of its panel until it is
        ' moved or shown.
        PictureBox2.Top = -40
        ' Clone gives PictureBox2 its own Image object, so disposing or changing the shared
        ' imgBookmark2 does not affect what this box shows.
        PictureBox2.Image = CType(imgBookmark2.Clone, Image)


        PictureBox1.Margin = New Padding(0, 0, 0, 0)
        PictureBox1.MinimumSize = New System.Drawing.Size(220, 45)

        SplitContainer4.Panel2.Controls.Add(PictureBox2)
        SplitContainer1.Margin = New Padding(0, 0, 0, 0)
        SplitContainer2.Margin = New Padding(0, 0, 0, 0)
        SplitContainer3.Margin = New Padding(0, 0, 0, 0)
        SplitContainer4.Margin = New Padding(0, 0, 0, 0)
        SplitContainer1.Padding = New Padding(0, 0, 0, 0)
        SplitContainer2.Padding = New Padding(0, 0, 0, 0)
        SplitContainer3.Padding = New Padding(0, 0, 0, 0)
        SplitContainer4.Padding = New Padding(0, 0, 0, 0)
        SplitContainer3.SplitterWidth = 1
        ' The left pane gets one fifth of the form width; for a form 1000 pixels wide the splitter
        ' sits at 200.
        SplitContainer1.SplitterDistance = CInt(Me.Width / 5)
        SplitContainer3.Panel1.Controls.Add(DriveListBox1)
        SplitContainer3.Panel1.Controls.Add(DirListBox1)

        ListBox1.Visible = False
        ListBox2.Visible = False
        PictureBox1.Visible = False
        PictureBox2.Visible = False
        Button2.Text = "サムネイル作成を中止する"
        ListView1.BackColor = colorListView1And2BackColor
        ListView2.BackColor = colorListView1And2BackColor
        ListView1.ForeColor = colorThumbnailVirtualFontColor
        ListView1.MultiSelect = False
        ListView2.MultiSelect = False
        ListView3.MultiSelect = False

        DriveListBox1.Padding = New Padding(0, 0, 0, 0)
        DriveListBox1.Margin = New Padding(0, 0, 0, 0)
        DriveListBox1.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom

        DirListBox1.Padding = New Padding(0, 0, 0, 0)
        DirListBox1.Margin = New Padding(0, 0, 0, 0)

        Button4.Anchor = AnchorStyles.Top
        CheckBox1.Text = "お気に入りリストを表示する"
        CheckBox2.Text = "内部ウィンドウで画像を開く"
        ListView1.HideSelection = False
        ListView2.HideSelection = False
        ListView3.HideSelection = False
        ListView3.FullRowSelect = True
        Button2.Enabled = False
        Timer2.Enabled = False
        ' The slideshow timer stays off until the start button is pressed; its interval comes from
        ' the shared setting, in milliseconds.
        Timer2.Interval = intSlideShowInterval

        TreeView1.LabelEdit = True
        TreeView1.AllowDrop = True
        TreeView1.ShowNodeToolTips = True

        Button3.Text = "開始"
        Button4.Text = "停止"


        ' Cancellation must be enabled before CancelAsync is used on this worker, or that call
        ' throws.
        backgroundWorkerForCreatCache.WorkerSupportsCancellation = True

        AddHandler backgroundWorkerForCreatCache.DoWork, AddressOf backgroundWorkerForCreatCache_DoWork
        AddHandler backgroundWorkerForCreatCache.RunWorkerCompleted, AddressOf backgroundWorkerForCreatCache1_RunWorkerCompleted

        Timer1.Interval = 800
        Timer1.Enabled = False
        FuncflagThumbnailNoAllFalse()
        Me.Icon = imgPc_folder
        Me.Text = strCurrentFolderPath

        ComboBox1.Items.Add("サムネイルを利用しない")
        ComboBox1.Items.Add("通常モードのサムネイル")
        ComboBox1.Items.Add("仮想モードのサムネイル")

        ' The thumbnail mode is restored from settings before the command line is checked, because
        ' the branch below may override it.
        ComboBox1.SelectedIndex = appSettings.intForm1ComboBox1

        '並べ替えの選択項目
        ComboBox2.Items.Add("０．並べ替えしない")
        ComboBox2.Items.Add("１．単語の短さを最優先、次に文字コードの小さい順")
        ComboBox2.Items.Add("２．１を逆さまにする")
        ComboBox2.Items.Add("３．文字コードの小さい順を最優先、次に単語の短い順")
        ComboBox2.Items.Add("４．３を逆さまにする")
        ComboBox2.Items.Add("５．ファイルサイズの大きい順")
        ComboBox2.Items.Add("６．ファイルサイズの小さい順")
        ComboBox2.Items.Add("７．作成日時の新しい順")
        ComboBox2.Items.Add("８．作成日時の古い順")
        ComboBox2.Items.Add("９．更新日時の新しい順")
        ComboBox2.Items.Add("１０．更新日時の古い順")

        ' Sorting always starts at item 0, which means no sorting, whatever was chosen in the last
        ' session.
        ComboBox2.SelectedIndex = 0

        ' With a command-line file there are two paths: if the saved CheckBox2 setting is on, only
        ' the flag is set; otherwise f2 is opened if needed, ComboBox1 is forced to index 2, and
        ' the file is shown at once.
        If FuncRecieveCommandLineArgs() = True Then

            If appSettings.flagForm1CheckBox2 = True Then
                flagDragAndDropFile = True
            Else
                If flagForm2Open = False Then
                    FuncCreateForm2Instance()
                    f2.Show()
                    flagForm2Open = True
                End If
                ComboBox1.SelectedIndex = 2
                f2.ShowPicture(strBeginFileName)
            End If
        Else
            ComboBox1.SelectedIndex = appSettings.intForm1ComboBox1
        End If


        ' These helpers depend on the ComboBox1 index set above, so they must run after the
        ' command-line branch.
        FuncInitializationPictureBoxOnForm1()
        FuncCheckComboBoxAndSetFlag()
        FuncSetListView1Or2()


        FunkToolStripStatusLabel1_FileNum()
        FuncListViewSizeAutoChange(Me)

        FuncinItializationTreeView()
        FuncInitializationContextMenuStripForm1()


        FuncSplitContainer3AutoSizeChange()


        ' The drag and label-edit handlers are attached by code rather than Handles, so they exist
        ' only after Load reaches this point.
        AddHandler TreeView1.BeforeLabelEdit, AddressOf TreeView1_BeforeLabelEdit
        AddHandler TreeView1.ItemDrag, AddressOf TreeView1_ItemDrag
        AddHandler TreeView1.DragOver, AddressOf TreeView1_DragOver
        AddHandler TreeView1.DragDrop, AddressOf TreeView1_DragDrop
        FuncToolTipSetting()
        ' The index and the saved folder path list form the baseline that Button1_Click_1 compares
        ' against to decide whether a jump changed the selection.
        intDirListBox1CurrentIndex = Me.DirListBox1.SelectedIndex
        FuncDirListBoxFoldersPathSave()
    End Sub


    Private Sub ListBox2_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox2.MouseDoubleClick

        ' Double-clicking a file name selects the same row in the active list view and shows the
        ' file in f2.
        If ListBox2.SelectedItem <> Nothing Then
            Dim strFileName As String

            strFileName = ListBox2.SelectedItem.ToString
            ' The ListBox2 index is used directly as the list view index, so both lists must hold
            ' the same files in the same order.
            If flagForm3RadioButton = 2 Then
                ListView1.Items.Item(ListBox2.SelectedIndex).Focused = True
                ListView1.Items.Item(ListBox2.SelectedIndex).Selected = True
            ElseIf flagForm3RadioButton = 3 Then
                ListView2.Items.Item(ListBox2.SelectedIndex).Focused = True
                ListView2.Items.Item(ListBox2.SelectedIndex).Selected = True
            End If

            If flagForm2Open = False Then
                FuncCreateForm2Instance()
                f2.Show()
                flagForm2Open = True
            End If

            f2.ShowPicture(strFileName)

        End If

    End Sub
    ''' <summary>
    ''' Jumps the drive and directory lists to the folder saved as the current directory in
    ''' settings.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strFolderPath As String
        Dim trimedPath As String
        Dim strOldSelectedFolderPath As String
        If System.IO.Directory.Exists(appSettings.strCurrentDirectoryPathButton1Click) = True Then
            strFolderPath = appSettings.strCurrentDirectoryPathButton1Click
            ' GetPathRoot yields the drive part of the path, which is what the drive list expects.
            trimedPath = System.IO.Path.GetPathRoot(strFolderPath)
            strOldSelectedFolderPath = ""
            ' It is filled only when the list box index still matches the one saved last time, so
            ' the check below can tell whether this jump left the selected folder unchanged.
            If intDirListBox1CurrentIndex = DirListBox1.SelectedIndex Then
                strOldSelectedFolderPath = CStr(arrDirListBox1FolderPathCollection(intDirListBox1CurrentIndex))
            End If


            DriveListBox1.Drive = trimedPath
            DirListBox1.Path = strFolderPath

            ' The index and path list are refreshed after the jump so the comparison below uses
            ' the new state.
            intDirListBox1CurrentIndex = DirListBox1.SelectedIndex
            FuncDirListBoxFoldersPathSave()
            ' The list view is redrawn here only when the folder at the new index matches the one
            ' selected before; for example, if index 2 held the same folder before and after the
            ' jump, FuncBeforeRedrawListView2 runs in mode 1 and the status text becomes folder.
            If strOldSelectedFolderPath = arrDirListBox1FolderPathCollection(intDirListBox1CurrentIndex) Then
                strCurrentFolderPath = strFolderPath
                flagBookMarkListOpen = False
                FuncBeforeRedrawListView2(1, strFolderPath, "", Nothing, Nothing)
                strStatusBarTextFolderOrList = "フォルダ"
            End If

        Else
            If MessageBox.Show("「カレントディレクトリ」に指定してあるパス" & System.Environment.NewLine & appSettings.strCurrentDirectoryPathButton1Click & System.Environment.NewLine & "が開けません" & System.Environment.NewLine & "実行ファイルがあるディレクトリを「カレントディレクトリ」に設定していいですか", "確認", MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.OK Then
                appSettings.strCurrentDirectoryPathButton1Click = System.Windows.Forms.Application.StartupPath
                ' After the path is replaced with the program's startup folder, the handler calls
                ' itself once more; this repeats only if that folder is also missing and the user
                ' confirms again.
                Button1_Click_1(sender, e)
            End If
        End If

    End Sub
    Private Sub 終了ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 終了XToolStripMenuItem.Click
        Me.Close()
    End Sub
    Private Sub フォルダを開くToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles フォルダを開くOToolStripMenuItem.Click

        ' A disabled start button means a slideshow is running, so it is stopped before the dialog
        ' opens.
        If Button3.Enabled = False Then
            Button4_Click(sender, e)
        End If


        Dim fbd As New FolderBrowserDialog
        fbd.Description = "フォルダを指定してください。"
        fbd.RootFolder = System.Environment.SpecialFolder.MyComputer
        Dim DesktopPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
        fbd.ShowNewFolderButton = True

        If fbd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

            ' The previous path is kept so other code can return to it if the new folder cannot be
            ' used.
            strOldCurrentFolderPath = strCurrentFolderPath
            strCurrentFolderPath = fbd.SelectedPath
            Try
                DriveListBox1.Drive = (fbd.SelectedPath)
                DirListBox1.Path = fbd.SelectedPath
                strCurrentFolderPath = (fbd.SelectedPath)
            Catch ex As Exception
                MessageBox.Show("指定されたパスを開くことができませんでした" & Environment.NewLine & _
                                "カレントディレクトリに移動します", _
                                "エラー", _
                                MessageBoxButtons.OK)


                strCurrentFolderPath = System.Windows.Forms.Application.StartupPath
                strOldCurrentFolderPath = strCurrentFolderPath
                DirListBox1.Path = strCurrentFolderPath
                DriveListBox1.Drive = strCurrentFolderPath
            End Try

            ' The saved index and path list are refreshed so the next Button1 jump compares
            ' against this folder.
            intDirListBox1CurrentIndex = DirListBox1.SelectedIndex
            FuncDirListBoxFoldersPathSave()

            ' Hiding and then showing the active list view makes it redraw with the new folder's
            ' contents.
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
        Me.Text = strCurrentFolderPath
    End Sub

    Private Sub ListBox2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox2.KeyDown

    End Sub

    Private Sub ListBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox1.KeyDown
        ' Enter opens the selected subfolder by joining it to the current path with a backslash,
        ' for example a folder Photos plus Trip gives Photos\Trip.
        If e.KeyCode = Keys.Enter Then
            If ListBox1.SelectedItem <> Nothing Then
                Dim strSubFolderName As String
                strOldCurrentFolderPath = strCurrentFolderPath
                strSubFolderName = ListBox1.SelectedItem.ToString
                strCurrentFolderPath = strCurrentFolderPath & "\" & strSubFolderName
                ' When FuncAddListBox returns False for the new folder, the previous path is
                ' restored and the list is filled again from it, so the box never stays empty
                ' after a failed move.
                If FuncAddListBox(strCurrentFolderPath) = False Then
                    strCurrentFolderPath = strOldCurrentFolderPath
                    FuncAddListBox(strCurrentFolderPath)

                End If
                Me.Text = strCurrentFolderPath
            End If
        End If
    End Sub
    Private Sub 設定SToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 設定SToolStripMenuItem.Click
        ' The slideshow is stopped first so it does not keep changing images while the modal
        ' settings dialog is open.
        If Button3.Enabled = False Then
            Button4_Click(sender, e)
        End If

        FuncCreateForm3Instance()

        ' ShowDialog with Me as owner blocks this handler until the settings form closes.
        f3.ShowDialog(Me)


    End Sub

End Class
