Partial Class Form1
    Inherits System.Windows.Forms.Form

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
