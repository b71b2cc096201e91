' Stand-in for the VB6 DirListBox and DriveListBox of Microsoft.VisualBasic.Compatibility, which is
' not on this machine: only the members the viewer calls, working on this machine's file system.
Namespace VB6

    ''' <summary>
    ''' Lists the folders from the root down to Path, then Path's subfolders. DirList numbers them as
    ''' VB6 did: -1 is Path, -2 its parent and so on up to the root, 0 to n-1 the subfolders.
    ''' </summary>
    Public Class DirListBox
        Inherits ListBox

        Public Event Change As EventHandler

        Private ReadOnly rows As New List(Of String)
        Private intPathRow As Integer = -1

        Public Sub New()
            Path = Environment.CurrentDirectory
        End Sub

        Public Property Path As String
            Get
                If intPathRow < 0 Then Return ""
                Return rows(intPathRow)
            End Get
            Set(value As String)
                Dim strFull As String = IO.Path.GetFullPath(value)
                If strFull.Length > IO.Path.GetPathRoot(strFull).Length Then strFull = strFull.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
                ' Throws for a folder that does not exist or cannot be read, before anything changes.
                Dim subFolders As String() = IO.Directory.GetDirectories(strFull)
                Array.Sort(subFolders, StringComparer.OrdinalIgnoreCase)
                Dim changed As Boolean = (strFull <> Path)
                Dim chain As New List(Of String)
                Dim d As IO.DirectoryInfo = New IO.DirectoryInfo(strFull)
                While d IsNot Nothing
                    chain.Insert(0, d.FullName)
                    d = d.Parent
                End While
                rows.Clear()
                rows.AddRange(chain)
                rows.AddRange(subFolders)
                intPathRow = chain.Count - 1
                BeginUpdate()
                Items.Clear()
                For i As Integer = 0 To rows.Count - 1
                    Dim name As String = IO.Path.GetFileName(rows(i))
                    Items.Add(If(name = "", rows(i), name))
                Next
                EndUpdate()
                SelectedIndex = intPathRow
                If changed Then RaiseEvent Change(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property DirListIndex As Integer
            Get
                If SelectedIndex < 0 Then Return -1
                Return SelectedIndex - intPathRow - 1
            End Get
        End Property

        Public Function DirList(ByVal index As Integer) As String
            Dim row As Integer = index + intPathRow + 1
            If row < 0 OrElse row >= rows.Count Then Return ""
            Return rows(row)
        End Function

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            If SelectedIndex >= 0 Then Path = DirList(DirListIndex)
            MyBase.OnDoubleClick(e)
        End Sub
    End Class

    ''' <summary>Lists this machine's drives; Drive is the selected one.</summary>
    Public Class DriveListBox
        Inherits ComboBox

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            For Each drv As IO.DriveInfo In IO.DriveInfo.GetDrives()
                Items.Add(drv.Name)
            Next
            Drive = Environment.CurrentDirectory
        End Sub

        ''' <summary>Setting a drive or any path selects the drive that holds it.</summary>
        Public Property Drive As String
            Get
                If SelectedItem Is Nothing Then Return ""
                Return SelectedItem.ToString()
            End Get
            Set(value As String)
                Dim strFull As String = IO.Path.GetFullPath(value)
                Dim best As Integer = -1
                For i As Integer = 0 To Items.Count - 1
                    Dim root As String = Items(i).ToString()
                    If IsUnder(strFull, root) AndAlso (best < 0 OrElse root.Length > Items(best).ToString().Length) Then best = i
                Next
                If best >= 0 Then SelectedIndex = best
            End Set
        End Property

        Private Shared Function IsUnder(ByVal strFull As String, ByVal root As String) As Boolean
            Dim r As String = root.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
            If r = "" Then Return True
            Return String.Equals(strFull, r, StringComparison.OrdinalIgnoreCase) OrElse
                strFull.StartsWith(r & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

End Namespace
