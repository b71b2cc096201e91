Partial Class Form1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.フォルダを開くOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.設定SToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.お気に入りリストToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.お気に入りリストを新規作成するToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.お気に入りリストを読み込むToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.お気に入りリストを場所を指定して読み込むToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.お気に入りリストを保存するToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.お気に入りリストを上書き保存するToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.お気に入りリストを場所を指定して保存するToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ヘルプHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ヘルプYToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.バージョン情報ZToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.終了XToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer5 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer6 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer7 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer8 = New System.Windows.Forms.Timer(Me.components)
        Me.ForTestTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BackgdW = New System.ComponentModel.BackgroundWorker()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Me.DriveListBox1 = New Microsoft.VisualBasic.Compatibility.VB6.DriveListBox()
        Me.DirListBox1 = New Microsoft.VisualBasic.Compatibility.VB6.DirListBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        ' The form is laid out from the outside in, so each SplitContainer has its final size
        ' before its SplitterDistance is set.
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.フォルダを開くOToolStripMenuItem, Me.設定SToolStripMenuItem, Me.お気に入りリストToolStripMenuItem, Me.ヘルプHToolStripMenuItem, Me.終了XToolStripMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.フォルダを開くOToolStripMenuItem.Text = "フォルダを開く(&O)"
        Me.設定SToolStripMenuItem.Text = "設定(&S)"
        Me.お気に入りリストToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.お気に入りリストを新規作成するToolStripMenuItem, Me.お気に入りリストを読み込むToolStripMenuItem, Me.お気に入りリストを場所を指定して読み込むToolStripMenuItem, Me.お気に入りリストを保存するToolStripMenuItem, Me.お気に入りリストを上書き保存するToolStripMenuItem, Me.お気に入りリストを場所を指定して保存するToolStripMenuItem})
        Me.お気に入りリストToolStripMenuItem.Text = "お気に入りリスト"
        Me.お気に入りリストを新規作成するToolStripMenuItem.Text = "お気に入りリストを新規作成する"
        Me.お気に入りリストを読み込むToolStripMenuItem.Text = "お気に入りリストを読み込む"
        Me.お気に入りリストを場所を指定して読み込むToolStripMenuItem.Text = "お気に入りリストを場所を指定して読み込む"
        Me.お気に入りリストを保存するToolStripMenuItem.Text = "お気に入りリストを保存する"
        Me.お気に入りリストを上書き保存するToolStripMenuItem.Text = "お気に入りリストを上書き保存する"
        Me.お気に入りリストを場所を指定して保存するToolStripMenuItem.Text = "お気に入りリストを場所を指定して保存する"
        Me.ヘルプHToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ヘルプYToolStripMenuItem, Me.ToolStripMenuItem1, Me.バージョン情報ZToolStripMenuItem})
        Me.ヘルプHToolStripMenuItem.Text = "ヘルプ(&H)"
        Me.ヘルプYToolStripMenuItem.Text = "ヘルプ(&Y)"
        Me.バージョン情報ZToolStripMenuItem.Text = "バージョン情報(&Z)"
        Me.終了XToolStripMenuItem.Text = "終了(&X)"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'Timer6: the long-press delay, intTimeToLongPush's default until the settings dialog sets it.
        '
        Me.Timer6.Interval = 500
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.SplitterDistance = 200
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Name = "SplitContainer3"
        ' The resize handler has already fixed Panel2 at its empty size; it is freed so that the
        ' splitter leaves Panel2 the 180 px the buttons need, then fixed again.
        Me.SplitContainer3.FixedPanel = System.Windows.Forms.FixedPanel.None
        Me.SplitContainer3.SplitterDistance = Me.SplitContainer3.Height - 180
        Me.SplitContainer3.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer3.Panel1.Controls.Add(Me.DriveListBox1)
        Me.SplitContainer3.Panel1.Controls.Add(Me.DirListBox1)
        Me.SplitContainer3.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button1, Me.ComboBox1, Me.Button2, Me.Button3, Me.Button4, Me.ComboBox2, Me.CheckBox1, Me.CheckBox2})
        Me.Button1.Text = "カレントディレクトリ"
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.SplitterDistance = 200
        Me.SplitContainer2.Panel1.Controls.Add(Me.TreeView1)
        Me.SplitContainer2.Panel2.Controls.Add(Me.SplitContainer4)
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'SplitContainer4
        '
        Me.SplitContainer4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer4.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer4.Name = "SplitContainer4"
        Me.SplitContainer4.SplitterDistance = 257
        Me.SplitContainer4.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ListView1, Me.ListView2, Me.ListView3, Me.ListBox1, Me.ListBox2})
        Me.SplitContainer4.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox2, Me.Label1, Me.PictureBox1})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.Visible = False
        Me.ListBox2.Visible = False
        Me.PictureBox1.Size = New System.Drawing.Size(576, 252)
        Me.PictureBox1.TabStop = False
        Me.PictureBox2.Size = New System.Drawing.Size(210, 40)
        Me.PictureBox2.TabStop = False
        Me.Label1.Visible = False
        '
        'Form1
        '
        Me.AllowDrop = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents お気に入りリストを保存するToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents お気に入りリストを場所を指定して保存するToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents お気に入りリストを読み込むToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents お気に入りリストを場所を指定して読み込むToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ForTestTimer As Timer
    Friend WithEvents お気に入りリストを上書き保存するToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents お気に入りリストを新規作成するToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer7 As Timer
    Friend WithEvents ヘルプHToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ヘルプYToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents バージョン情報ZToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer8 As Timer
End Class
