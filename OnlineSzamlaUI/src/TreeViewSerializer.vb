Imports System.Xml

''' <summary>
''' Saves a tree's nodes (text, tooltip, nesting) as XML and loads such a file back.
''' </summary>
Public Class TreeViewSerializer

    ''' <summary>
    ''' Each node becomes a "node" element with text and tooltip attributes, and child nodes are
    ''' nested inside it under the root "TreeView" element; Save overwrites an existing file.
    ''' </summary>
    Public Sub SerializeTreeView(ByVal treeView As TreeView, ByVal fileName As String)
        Dim doc As New XmlDocument
        doc.AppendChild(doc.CreateElement("TreeView"))
        SaveNodes(treeView.Nodes, doc.DocumentElement)
        doc.Save(fileName)
    End Sub

    Private Sub SaveNodes(ByVal nodes As TreeNodeCollection, ByVal parent As XmlElement)
        For Each node As TreeNode In nodes
            Dim element As XmlElement = parent.OwnerDocument.CreateElement("node")
            element.SetAttribute("text", node.Text)
            element.SetAttribute("tooltip", node.ToolTipText)
            parent.AppendChild(element)
            SaveNodes(node.Nodes, element)
        Next
    End Sub

    Public Sub DeserializeTreeView(ByVal treeView As TreeView, ByVal fileName As String)
        Dim doc As New XmlDocument
        doc.Load(fileName)
        treeView.BeginUpdate()
        ' Loaded nodes are added after any nodes already in the tree, because the tree is not
        ' cleared; BeginUpdate and EndUpdate hold back redrawing until all nodes are added.
        LoadNodes(doc.DocumentElement, treeView.Nodes)
        treeView.EndUpdate()
    End Sub

    Private Sub LoadNodes(ByVal parent As XmlElement, ByVal nodes As TreeNodeCollection)
        ' "node" matches only direct child elements, so the nesting is rebuilt one level at a
        ' time; a missing attribute gives an empty string.
        For Each element As XmlElement In parent.SelectNodes("node")
            Dim node As TreeNode = nodes.Add(element.GetAttribute("text"))
            node.ToolTipText = element.GetAttribute("tooltip")
            LoadNodes(element, node.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Loads a saved tree file, as frmViewer does for the files named ITreeView.
    ''' </summary>
    Public Sub LoadXmlFileInTreeView(ByVal treeView As TreeView, ByVal fileName As String)
        DeserializeTreeView(treeView, fileName)
    End Sub

End Class
