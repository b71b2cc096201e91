''' <summary>
''' One listing request. intNum: 0 repeats the last request, 1 a folder, 2 a favourites folder,
''' 3 a favourites list (nd). The thumbnail workers add their items to items.
''' </summary>
Public Class classDrawThumbnail
    Public strCurrentFolderPath As String = ""
    Public intListImageList As Integer = 0
    Public items As New List(Of ListViewItem)
    Public intNum As Integer = 0
    Public nd As TreeNode
    Public ndParentName As String = ""
    Public flagBookMarkListOpen As Boolean = False

    ''' <summary>
    ''' Each add-to-list worker gets its own copy with its own empty items list; nd stays the same
    ''' live node.
    ''' </summary>
    Public Function Clone() As classDrawThumbnail
        Dim cdt As classDrawThumbnail = CType(Me.MemberwiseClone(), classDrawThumbnail)
        cdt.items = New List(Of ListViewItem)
        Return cdt
    End Function
End Class
