Imports System.Xml

''' <summary>
''' Saves the favourites tree to an XML file and loads it back: a TreeView element holding node
''' elements with the attributes text, imageindex, tooltiptext, name and tag, nested as the tree is.
''' </summary>
Public Class clsTree

    Public Sub SerializeTreeView(ByVal treeView As TreeView, ByVal fileName As String)
        Try
            Dim xs As New XmlWriterSettings
            xs.Encoding = System.Text.Encoding.Unicode
            xs.Indent = True
            Using xw As XmlWriter = XmlWriter.Create(fileName, xs)
                xw.WriteStartElement("TreeView")
                For Each nd As TreeNode In treeView.Nodes
                    WriteNode(xw, nd)
                Next
                xw.WriteEndElement()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub WriteNode(ByVal xw As XmlWriter, ByVal nd As TreeNode)
        xw.WriteStartElement("node")
        xw.WriteAttributeString("text", nd.Text)
        xw.WriteAttributeString("imageindex", nd.ImageIndex.ToString(Globalization.CultureInfo.InvariantCulture))
        xw.WriteAttributeString("tooltiptext", nd.ToolTipText)
        xw.WriteAttributeString("name", nd.Name)
        If nd.Tag IsNot Nothing Then xw.WriteAttributeString("tag", nd.Tag.ToString())
        For Each child As TreeNode In nd.Nodes
            WriteNode(xw, child)
        Next
        xw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Returns False, leaving the TreeView as it was, when the file is missing, unreadable or not
    ''' of this format.
    ''' </summary>
    Public Function DeserializeTreeView(ByVal treeView As TreeView, ByVal fileName As String) As Boolean
        Try
            Dim doc As New XmlDocument
            doc.Load(fileName)
            If doc.DocumentElement.Name <> "TreeView" Then Return False
            Dim roots As New List(Of TreeNode)
            For Each el As XmlElement In doc.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                roots.Add(ReadNode(el))
            Next
            If roots.Count = 0 Then Return False
            ' The root's Tag names the list that new favourites go to. A file saved after that
            ' list was deleted names none, so the first list takes its place.
            Dim root As TreeNode = roots(0)
            Dim firstList As TreeNode = root.Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) n.ImageIndex = 3)
            If firstList IsNot Nothing AndAlso (root.Tag Is Nothing OrElse root.Tag.ToString() = "" OrElse root.Nodes.Find(root.Tag.ToString(), True).Length = 0) Then
                root.Tag = firstList.Name
            End If
            treeView.BeginUpdate()
            treeView.Nodes.Clear()
            treeView.Nodes.AddRange(roots.ToArray())
            treeView.EndUpdate()
            treeView.TopNode = roots(0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function ReadNode(ByVal el As XmlElement) As TreeNode
        If el.Name <> "node" Then Throw New XmlException(el.Name)
        Dim nd As New TreeNode(el.GetAttribute("text"))
        nd.ImageIndex = Integer.Parse(el.GetAttribute("imageindex"), Globalization.CultureInfo.InvariantCulture)
        nd.SelectedImageIndex = nd.ImageIndex
        nd.ToolTipText = el.GetAttribute("tooltiptext")
        nd.Name = el.GetAttribute("name")
        If el.HasAttribute("tag") Then nd.Tag = el.GetAttribute("tag")
        For Each child As XmlElement In el.ChildNodes.OfType(Of XmlElement)()
            nd.Nodes.Add(ReadNode(child))
        Next
        Return nd
    End Function

End Class
