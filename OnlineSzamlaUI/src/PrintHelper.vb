Imports System.Drawing.Printing

''' <summary>
''' Print preview of a tree: the title, then every node on its own line, indented by its level.
''' </summary>
Public Class PrintHelper
    ''' <summary>
    ''' The lines list holds the tree flattened in display order, and nextLine is the first line not
    ''' yet printed; both are kept across PrintPage calls.
    ''' </summary>
    Private lines As New List(Of String)
    Private title As String
    Private nextLine As Integer

    Public Sub PrintPreviewTree(ByVal treeView As TreeView, ByVal title As String)
        Me.title = title
        lines.Clear()
        AddLines(treeView.Nodes, 0)

        Dim document As New PrintDocument
        document.DocumentName = title
        ' Each print run, such as the preview and then a print from it, starts again at the first
        ' line; without this reset a second run would print only the title.
        AddHandler document.BeginPrint, Sub(sender, e) nextLine = 0
        AddHandler document.PrintPage, AddressOf PrintPage

        Dim preview As New PrintPreviewDialog
        preview.Document = document
        ' Show is not modal, so this method returns while the preview stays open.
        preview.Show()
    End Sub

    Private Sub AddLines(ByVal nodes As TreeNodeCollection, ByVal level As Integer)
        For Each node As TreeNode In nodes
            ' Each level adds four spaces, and the monospace font keeps the indents aligned.
            lines.Add(New String(" "c, level * 4) & node.Text)
            AddLines(node.Nodes, level + 1)
        Next
    End Sub

    Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim top As Single = e.MarginBounds.Top
        Using titleFont As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold), lineFont As New Font(FontFamily.GenericMonospace, 9)
            e.Graphics.DrawString(title, titleFont, Brushes.Black, e.MarginBounds.Left, top)
            top += titleFont.GetHeight(e.Graphics) * 2
            ' A line is drawn only if it fits fully above the bottom margin; otherwise it waits
            ' for the next page, which repeats the title.
            While nextLine < lines.Count AndAlso top + lineFont.GetHeight(e.Graphics) < e.MarginBounds.Bottom
                e.Graphics.DrawString(lines(nextLine), lineFont, Brushes.Black, e.MarginBounds.Left, top)
                top += lineFont.GetHeight(e.Graphics)
                nextLine += 1
            End While
        End Using
        ' Setting this to True makes the document call PrintPage again for another page.
        e.HasMorePages = nextLine < lines.Count
    End Sub
End Class
