''' <summary>
''' frmViewer, frmQueryParams and UIUtils as the example opens them.
''' </summary>
Public Class ViewerTests
    Inherits FormTests

    ''' <summary>The sample invoice's XML as the generator writes it with the given dictionary.</summary>
    Private Shared Function Generate(ByVal dictionary As String) As String
        Dim data As New DataSet
        ' The same sample data feeds every call, so two results can differ only through the
        ' dictionary.
        data.ReadXml(Folder & "SZ-2026-0001.xml")
        Dim generator As New OnlineSzamla.InvoiceData
        generator.LoadInvoiceDictionary(dictionary)
        ' Only the CREATE operation is used, matching the operation the generator form's output is
        ' compared against.
        Return generator.CreateInvoiceXML(data, OnlineSzamla.ManageInvoiceOperationType.CREATE)
    End Function

    ''' <summary>The sample invoice generated with the sample dictionary, saved as Tárolás saves it.</summary>
    Private Shared Function SampleInvoice() As String
        Dim file As String = NewFolder() & "SZ-2026-0001.XML"
        ' WriteAllText writes UTF-8 without a byte order mark.
        IO.File.WriteAllText(file, Generate(Folder & "InvoiceDefs/alap_dict.xml"))
        Return file
    End Function

    ''' <summary>Every node as its path and tooltip, in tree order.</summary>
    Private Shared Function Nodes(ByVal list As TreeNodeCollection) As List(Of String)
        Dim all As New List(Of String)
        For Each node As TreeNode In list
            ' FullPath joins node texts with the tree's PathSeparator, a backslash by default, as
            ' the paths asserted below show.
            all.Add(node.FullPath & " | " & node.ToolTipText)
            ' Recursing before the next sibling gives depth-first pre-order, the order the tree
            ' shows.
            all.AddRange(Nodes(node.Nodes))
        Next
        Return all
    End Function

    <Fact>
    Public Sub Viewer_LoadsSchemaAndInvoiceIntoTrees()
        Using viewer As New OnlineSzamlaUI.frmViewer
            viewer.Show()
            ' Assigning the Object from [Get] straight to a TreeView relies on Option Strict being
            ' off.
            Dim tree As TreeView = [Get](viewer, "TreeView1")

            ' The open button's dialog gets the schema path; an empty result means no message box
            ' was shown.
            Assert.Empty(Drive(Sub() Click(viewer, "ToolStripButton1_Click"), {OnlineSzamla.Utils.XSDFilePath}))
            ' Root texts are sorted first, so the order in which the schema files are added does
            ' not matter.
            Assert.Equal({"common.xsd", "invoiceBase.xsd", "invoiceData.xsd"}, tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(t) t))
            ' A repeating element shows as its name plus "[]", as with line[] here; the tooltip
            ' part of each entry is cut off before comparing.
            Assert.Contains("invoiceData.xsd\InvoiceData\invoiceMain\invoice\invoiceLines\line[]\lineNumber", Nodes(tree.Nodes).Select(Function(n) n.Split("|"c)(0).Trim()))

            ' Opening an XML invoice with the same button replaces the schema tree with a single
            ' InvoiceData root.
            Assert.Empty(Drive(Sub() Click(viewer, "ToolStripButton1_Click"), {SampleInvoice()}))
            Assert.Equal("InvoiceData", tree.Nodes(0).Text)
            Assert.Equal("invoiceNumber : SZ-2026-0001", tree.Nodes(0).Nodes(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Viewer_ShowsEmptyElementsListTypesAndAppinfo()
        Dim folder As String = NewFolder()
        ' a is an empty element and b holds text, so both kinds of child are met.
        IO.File.WriteAllText(folder & "mixed.xml", "<InvoiceData><a/><b>1</b></InvoiceData>")
        ' The element carries an appinfo and a documentation annotation and has a list type, so
        ' the test can check which annotation reaches the tooltip.
        IO.File.WriteAllText(folder & "list.xsd", "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" targetNamespace=""urn:proba""><xs:element name=""codes"">" &
            "<xs:annotation><xs:appinfo>belső</xs:appinfo><xs:documentation>Kódok</xs:documentation></xs:annotation>" &
            "<xs:simpleType><xs:list itemType=""xs:string""/></xs:simpleType></xs:element></xs:schema>")
        Using viewer As New OnlineSzamlaUI.frmViewer
            viewer.Show()
            Dim tree As TreeView = [Get](viewer, "TreeView1")
            Assert.Empty(Drive(Sub() Click(viewer, "ToolStripButton1_Click"), {folder & "mixed.xml"}))
            ' Expected: the empty element shows as markup in its parent's text, b becomes a child
            ' with its value, and neither node has a tooltip.
            Assert.Equal({"InvoiceData : <a /> | ", "InvoiceData : <a />\b : 1 | "}, Nodes(tree.Nodes))

            ' XSDTreeDisplay is public, so the schema is loaded without a file dialog.
            viewer.XSDTreeDisplay(folder & "list.xsd")
            ' The tooltip is the documentation text followed by CRLF; the appinfo text must not
            ' appear.
            Assert.Contains("list.xsd\codes | Kódok" & vbCrLf, Nodes(tree.Nodes))
        End Using
    End Sub

    <Fact>
    Public Sub Viewer_NodeTorles_RemovesANestedNodeWithItsSubtree()
        Using viewer As New OnlineSzamlaUI.frmViewer
            viewer.Show()
            Drive(Sub() Click(viewer, "ToolStripButton1_Click"), {SampleInvoice()})
            Dim tree As TreeView = [Get](viewer, "TreeView1")
            Dim before As List(Of String) = Nodes(tree.Nodes)
            ' The path is taken from the flattened list, then walked below to reach the real node.
            Dim gross As String = before.First(Function(n) n.Split("|"c)(0).Trim().EndsWith("\summaryGrossData")).Split("|"c)(0).Trim()
            Dim node As TreeNode = tree.Nodes(0)
            ' Skip(1) drops the root's own name, since the walk starts at the root node.
            For Each name As String In gross.Split("\"c).Skip(1)
                node = node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
            Next
            ' The parent is kept so the test can check afterwards that it is still in the tree.
            Dim parent As TreeNode = node.Parent
            tree.SelectedNode = node

            Click(viewer, "NodeTörlésToolStripMenuItem_Click")
            ' Every entry under the removed path goes, and all others remain in the same order.
            Assert.Equal(before.Where(Function(n) Not n.StartsWith(gross)), Nodes(tree.Nodes))
            Assert.Same(tree, parent.TreeView)
        End Using
    End Sub

    <Fact>
    Public Sub Viewer_DictionaryFromInvoiceNode_SavedAndLoadedServesTheGenerator()
        Dim sample As New DataSet
        sample.ReadXml(Folder & "InvoiceDefs/alap_dict.xml")
        ' A new invoice has no reference to an original one, so its tree has none of those paths.
        Dim expected As DataRow() = sample.Tables(0).Rows.Cast(Of DataRow)().Where(Function(r) Not r(0).ToString().Contains("invoiceReference")).ToArray()
        Dim file As String = NewFolder() & "ISzotar.xml"

        Using viewer As New OnlineSzamlaUI.frmViewer
            viewer.Show()
            ' XMLTreeDisplay is not public, so it is reached by reflection.
            [Call](viewer, "XMLTreeDisplay", SampleInvoice())
            Dim tree As TreeView = [Get](viewer, "TreeView1")
            ' The root is selected so the dictionary is built from the whole invoice tree.
            tree.SelectedNode = tree.Nodes(0)
            Click(viewer, "SzótárGenerálásToolStripMenuItem_Click")

            Dim dt As DataTable = [Get](viewer, "dt")
            ' One row per path, in the sample dictionary's order minus the invoiceReference rows.
            Assert.Equal(expected.Select(Function(r) r(0)), dt.Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
            ' The user types the field names into the grid.
            For i As Integer = 0 To expected.Length - 1
                ' Field names are copied by index, which is sound only because the order was just
                ' asserted equal.
                dt.Rows(i)("FieldName") = expected(i)("FieldName")
            Next
            Assert.Empty(Drive(Sub() Click(viewer, "ToolStripButton3_Click"), {file}))
        End Using

        ' ShowViewer opens a viewer on the file; Single below finds it because the first viewer
        ' was disposed by its Using.
        OnlineSzamla.UIUtils.ShowViewer(file)
        Using loaded As Form = Application.OpenForms.OfType(Of OnlineSzamlaUI.frmViewer)().Single()
            Dim dt As DataTable = [Get](loaded, "dt")
            Assert.Equal(expected.Select(Function(r) r(1)), dt.Rows.Cast(Of DataRow)().Select(Function(r) r(1)))
        End Using
        ' Generating with the saved dictionary must give the very same XML as with the sample one.
        Assert.Equal(Generate(Folder & "InvoiceDefs/alap_dict.xml"), Generate(file))
    End Sub

    <Fact>
    Public Sub Viewer_TreeSavedAndLoadedBack()
        Dim file As String = NewFolder() & "ITreeView.xml"
        Using viewer As New OnlineSzamlaUI.frmViewer
            viewer.Show()
            viewer.XSDTreeDisplay(OnlineSzamla.Utils.XSDFilePath)
            Dim tree As TreeView = [Get](viewer, "TreeView1")
            Dim saved As List(Of String) = Nodes(tree.Nodes)

            Drive(Sub() Click(viewer, "ToolStripButton3_Click"), {file})
            tree.Nodes.Clear()
            ' Clearing first proves the nodes come from the file, not from the tree already shown.
            Drive(Sub() Click(viewer, "ToolStripButton2_Click"), {file})
            Assert.Equal(saved, Nodes(tree.Nodes))

            ' Opened as an XML file, a file named ITreeView is read as a saved tree too.
            Drive(Sub() Click(viewer, "ToolStripButton1_Click"), {file})
            ' The tree is rebuilt from the saved file, not shown as the file's raw XML.
            Assert.Equal(saved, Nodes(tree.Nodes))
        End Using
    End Sub

    <Fact>
    Public Sub Viewer_PrintPreviewOfTheTree()
        Using viewer As New OnlineSzamlaUI.frmViewer
            viewer.Show()
            viewer.XSDTreeDisplay(OnlineSzamla.Utils.XSDFilePath)
            ' preview is assigned inside the action so it outlives Drive and is disposed by the
            ' Using below.
            Dim preview As PrintPreviewDialog = Nothing
            Dim shown As List(Of String) = Drive(
                Sub()
                    Click(viewer, "ToolStripMenuItem2_Click")
                    preview = Application.OpenForms.OfType(Of PrintPreviewDialog)().Single()
                    ' Refreshing lays the pages out, which is when Mono shows its no-printer
                    ' message box, read by Drive.
                    preview.PrintPreviewControl.Refresh()
                End Sub)
            Using preview
                Assert.Equal("Structure", preview.Document.DocumentName)
                If Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
                    ' Mono lays pages out only for an installed printer (CUPS); without one it says so.
                    Assert.Equal({"No printers are installed."}, shown)
                Else
                    Assert.Empty(shown)
                    ' page_infos is a private field of Mono's PrintPreviewControl; more than one
                    ' entry means the tree took more than one page.
                    Assert.True(CType([Get](preview.PrintPreviewControl, "page_infos"), Array).Length > 1)
                End If
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub QueryParams_ReturnsTheRowsValues_DateIncluded()
        Using query As New OnlineSzamlaUI.frmQueryParams
            query.Show()
            ' RadioButton2 switches the form to taking query conditions.
            CType([Get](query, "RadioButton2"), RadioButton).Checked = True
            Dim grid As DataGridView = [Get](query, "DataGridView1")
            Dim combo As ComboBox = [Get](query, "ComboBox1")
            For Each name As String In {"queryParams.customerTaxNumber", "queryParams.currency"}
                ' Each condition is chosen by its XML name; Button1 then appends it as a grid row
                ' after the ones already there.
                combo.SelectedValue = name
                Click(query, "Button1_Click")
            Next
            ' The currency row goes again, the tax number is typed, the start date is picked.
            grid.CurrentCell = grid.Rows(4).Cells(0)
            Click(query, "Button2_Click")
            grid.Rows(3).Cells(1).Value = "87654321"
            grid.CurrentCell = grid.Rows(1).Cells(1)
            grid.BeginEdit(True)
            ' The date is set on the calendar editing control and EndEdit commits it to cell 1 of
            ' row 1, the start date.
            CType(grid.EditingControl, OnlineSzamlaUI.CalendarEditingControl).Value = New Date(2026, 12, 1)
            grid.EndEdit()

            Click(query, "Button3_Click")
            Assert.Equal(DialogResult.OK, query.DialogResult)
            Assert.Equal({"page", "queryParams.invoiceIssueDateFrom", "queryParams.invoiceIssueDateTo", "queryParams.customerTaxNumber"}, query.RetParams.Select(Function(p) p.XMLname))
            ' Dates are cut to the day, since the end date defaults to today and may carry a time.
            Assert.Equal({1, New Date(2026, 12, 1), Date.Today, "87654321"}, query.RetParams.Select(Function(p) If(TypeOf p.Value Is Date, CDate(p.Value).Date, p.Value)))
        End Using
    End Sub

    <Fact>
    Public Sub QueryParams_EnumConditionOffersItsOwnValues()
        Using query As New OnlineSzamlaUI.frmQueryParams
            query.Show()
            CType([Get](query, "RadioButton2"), RadioButton).Checked = True
            CType([Get](query, "ComboBox1"), ComboBox).SelectedValue = "queryParams.paymentMethod"
            Click(query, "Button1_Click")
            Dim grid As DataGridView = [Get](query, "DataGridView1")
            ' Row 3 is the first condition added after the three rows the form starts with, as in
            ' the test above.
            Assert.Equal({"TRANSFER", "CASH", "CARD", "VOUCHER", "OTHER"}, CType(grid.Rows(3).Cells(1), DataGridViewComboBoxCell).Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub FileViewer_ShowsTheFile()
        Dim file As String = SampleInvoice()
        ' FileViewer opens a window titled with the file's path, which is how it is found below.
        OnlineSzamla.UIUtils.FileViewer(file)
        Using window As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = file)
            ' CRs are stripped on both sides because the RichTextBox's line endings may differ
            ' from the file's.
            Assert.Equal(IO.File.ReadAllText(file).Replace(vbCr, ""), window.Controls.OfType(Of RichTextBox)().Single().Text.Replace(vbCr, ""))
        End Using
    End Sub
End Class
