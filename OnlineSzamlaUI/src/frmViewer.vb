' Shows XML invoice files and XSD schemas as a tree, and turns a chosen subtree into a path
' dictionary that can be edited and saved. An XML file is walked node by node into TreeView1, and
' each text leaf is folded into its parent's label. A schema file is compiled together with
' common.xsd and invoiceBase.xsd, and its global elements are expanded through ProcessElement,
' ProcessSchemaObject and the choice and sequence helpers. Right-clicking a node selects it, and
' dictionary generation walks that node's leaves into the shared DataTable dt as unique dotted
' paths with an empty field name. The table is shown on the second tab, where field names are
' typed in; the toolbar buttons change meaning with the selected tab and read or write either the
' tree or the table.
Imports System.Xml
Imports System.Xml.Schema
Imports System.IO
Imports System.Drawing
Imports System.Text

Public Class frmViewer
    ''' <summary>
    ''' Scratch buffer shared by GetParent and iterateNode for the dotted path being built. Both
    ''' reset it to empty after each row, so one path never leaks into the next.
    ''' </summary>
    Private nodepath As String = String.Empty
    ''' <summary>
    ''' Dictionary table bound to DataGridView1. It holds one row per unique qualified path, and the
    ''' second column is the field name the user types in.
    ''' </summary>
    Private dt As New DataTable
    ''' <summary>
    ''' Node that was selected before a right-click moved the selection to the clicked node.
    ''' </summary>
    Private m_OldSelectNode As TreeNode
    Dim dictnamefield As String = String.Empty

    ''' <summary>
    ''' Setting this loads the named dictionary file straight into dt and switches the form to the
    ''' dictionary tab. The value cannot be read back.
    ''' </summary>
    Public WriteOnly Property dictname() As String
        Set(ByVal value As String)
            dictnamefield = value

            GetSzotarXml(dictnamefield)
        End Set
    End Property

    ''' <summary>
    ''' Xml fájl struktúra nézegetés
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dt.Columns.Add("QualifyedPath", GetType(String))
        dt.Columns.Add("FieldName", GetType(String))

        ' The table name is what WriteXml uses for the row elements and what ReadXml matches when
        ' a saved dictionary is loaded back.
        dt.TableName = "InvoiceDictionary"

    End Sub

    ''' <summary>
    ''' Fills TreeView1 from a file. A name containing ITreeView is treated as a tree saved earlier
    ''' by TreeViewSerializer; any other file is parsed as XML and rebuilt from its document element
    ''' down. Load and parse errors are shown in a message box instead of being thrown.
    ''' </summary>
    Private Sub XMLTreeDisplay(ByVal XMLFileName)
        Try
            TabPage1.Text = "XML szerkezet"

            Me.Cursor = Cursors.WaitCursor

            If XMLFileName.ToString.Contains("ITreeView") = True Then
                TreeView1.Nodes.Clear()

                Dim tvs As New TreeViewSerializer
                tvs.LoadXmlFileInTreeView(TreeView1, XMLFileName)
            Else
                Dim doc As New System.Xml.XmlDocument
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched while loading.
                doc.XmlResolver = Nothing

                doc.Load(XMLFileName)

                TreeView1.Nodes.Clear()
                TreeView1.Nodes.Add(New TreeNode(doc.DocumentElement.Name))

                Dim tNode As TreeNode = TreeView1.Nodes(0)

                addTreeNode(doc.DocumentElement, tNode)
            End If


            TreeView1.ExpandAll()
            ' Binding may raise DataSourceChanged, which sets the first column to 800. The widths
            ' set right after binding come last and win.
            DataGridView1.DataSource = dt
            DataGridView1.Columns(0).Width = 400
            DataGridView1.Columns(1).Width = 100

        Catch xmlEx As XmlException
            MessageBox.Show(xmlEx.Message)

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            ' Restores the cursor on both the success path and the error paths.
            Me.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Mirrors xmlNode's children under treeNode recursively. A node with no children, such as a
    ''' text node, is not kept as its own tree node: its trimmed OuterXml is appended to the
    ''' parent's label and the node removed. For example,
    ''' &lt;invoiceNumber&gt;A1&lt;/invoiceNumber&gt; ends up as a single leaf labelled
    ''' "invoiceNumber : A1".
    ''' </summary>
    Private Sub addTreeNode(ByVal xmlNode As XmlNode, _
    ByVal treeNode As TreeNode)
        Dim xNode As XmlNode
        Dim tNode As TreeNode


        If xmlNode.HasChildNodes Then

            Dim xNodeList As XmlNodeList = xmlNode.ChildNodes
            Dim x As Integer
            For x = 0 To xNodeList.Count - 1
                xNode = xmlNode.ChildNodes(x)
                treeNode.Nodes.Add(New TreeNode(xNode.Name))
                ' The node just added is the last one: leaves added before it have been removed.
                tNode = treeNode.Nodes(treeNode.Nodes.Count - 1)
                addTreeNode(xNode, tNode)
            Next

        Else

            treeNode.Parent.Text &= " : " & xmlNode.OuterXml.Trim
            treeNode.Remove()

        End If

    End Sub

    ''' <summary>
    ''' Builds a dotted path by climbing from xmlnode toward the nearest ancestor named Invoice,
    ''' prepending each name, and adds the path to dt if it is not already there. For example,
    ''' supplierName under header under Invoice gives "supplierName", then "header.supplierName",
    ''' and that row is added when Invoice is reached.
    ''' </summary>
    Public Sub GetParent(ByVal xmlnode As XmlNode)


        If xmlnode.Name = "Invoice" Then

            Dim dup As Boolean = (From c As System.Data.DataRow In dt Where c.Field(Of String)("QualifyedPath").Equals(nodepath)).Count > 0
            If Not dup Then
                dt.Rows.Add(nodepath, "")
            End If
            nodepath = String.Empty
        Else
            ' IIf joins with a dot only when something is already collected, so the first name has
            ' no leading dot.
            nodepath = xmlnode.Name + IIf(String.IsNullOrEmpty(nodepath), nodepath, "." & nodepath)
            GetParent(xmlnode.ParentNode)
        End If


    End Sub

    ''' <summary>
    ''' Opens either an XML file or a schema. Any name ending in XML, in any letter case, goes to
    ''' the XML tree; every other choice is treated as XSD.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click

        Dim dlg As New OpenFileDialog
        dlg.Title = "Open XML Document"
        dlg.Filter = "XSD fájl (*.xsd)|*.xsd| XML fájl(*.xml)|*.xml"

        dlg.FileName = Application.StartupPath & "\\..\\..\\example.xml"
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If dlg.FileName.ToUpper.EndsWith("XML") Then
                XMLTreeDisplay(dlg.FileName)
            Else
                XSDTreeDisplay(dlg.FileName)
            End If

        End If

    End Sub

    Private Sub frmViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Width = 1024

    End Sub

    ''' <summary>
    ''' Lists, on the console, each element whose type is restricted from ENUMTYPE in test.xsd, read
    ''' from the working directory, together with its allowed values. The element name is taken two
    ''' levels above the restriction (restriction, then simpleType, then element), and each value
    ''' comes from a child's value attribute.
    ''' </summary>
    Private Sub ReadXSD()
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing

        doc.Load("test.xsd")

        Dim nsm As New XmlNamespaceManager(doc.NameTable)
        nsm.AddNamespace("xsd", "http://www.w3.org/2001/XMLSchema")
        Dim enumerationNodes As XmlNodeList = doc.SelectNodes("//xsd:restriction[@base=""ENUMTYPE""]", nsm)
        For Each restriction As XmlNode In enumerationNodes
            Console.WriteLine("Element " & restriction.ParentNode.ParentNode.Attributes.GetNamedItem("name").Value)
            For Each child As XmlNode In restriction.ChildNodes
                Console.WriteLine("  " & child.Attributes.GetNamedItem("value").Value)
            Next child
        Next restriction
    End Sub

    ''' <summary>
    ''' Writes to the console the enumeration values of a simple type whose content is a
    ''' restriction. Complex types, lists, unions and non-enumeration facets produce no output.
    ''' </summary>
    Public Sub ListEnumerations(ByVal schemaType As XmlSchemaType)
        ' Make sure the schema type is a simple type.
        If TypeOf schemaType Is XmlSchemaSimpleType Then
            Dim simpleType As XmlSchemaSimpleType = CType(schemaType, XmlSchemaSimpleType)

            ' Make sure the simple type contains a restriction.
            If TypeOf simpleType.Content Is XmlSchemaSimpleTypeRestriction Then
                Dim simpleRestriction As XmlSchemaSimpleTypeRestriction = CType(simpleType.Content, XmlSchemaSimpleTypeRestriction)

                ' Loop through all of the enumeration values of the restriction list.
                Dim facetEnum As XmlSchemaObjectEnumerator = simpleRestriction.Facets.GetEnumerator()
                Do While facetEnum.MoveNext()
                    Dim facet As XmlSchemaFacet = CType(facetEnum.Current, XmlSchemaFacet)

                    If TypeOf facet Is XmlSchemaEnumerationFacet Then
                        Dim enumerationFacet As XmlSchemaEnumerationFacet = CType(facet, XmlSchemaEnumerationFacet)

                        Console.WriteLine("Enumeration value is ""{0}""", enumerationFacet.Value)

                    End If
                Loop
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compiles the chosen schema together with common.xsd and invoiceBase.xsd, taken from the
    ''' folder of Utils.XSDFilePath, so that types they define resolve. It then adds one root node
    ''' per schema in the set, labelled with that schema's file name, and expands its global
    ''' elements beneath it.
    ''' </summary>
    Public Sub XSDTreeDisplay(ByVal XSDFilename As String)
        TabPage1.Text = "XSD szerkezet"

        Dim schemaset As New XmlSchemaSet

        ' With a handler attached, compile problems are reported through ValidationCallback as
        ' message boxes rather than thrown.
        AddHandler schemaset.ValidationEventHandler, AddressOf ValidationCallback

        schemaset.Add(Nothing, IO.Path.Combine(IO.Path.GetDirectoryName(OnlineSzamla.Utils.XSDFilePath), "common.xsd"))
        schemaset.Add(Nothing, IO.Path.Combine(IO.Path.GetDirectoryName(OnlineSzamla.Utils.XSDFilePath), "invoiceBase.xsd"))
        schemaset.Add(Nothing, XSDFilename)
        schemaset.Compile()

        TreeView1.Nodes.Clear()

        For Each schema As XmlSchema In schemaset.Schemas
            Dim url As New System.Uri(schema.SourceUri)
            Dim RootNode As New TreeNode(IO.Path.GetFileName(url.LocalPath))
            TreeView1.Nodes.Add(RootNode)

            TraverseSOM(schema, RootNode)

        Next
    End Sub

    Private Sub ValidationCallback(ByVal sender As Object, ByVal args As ValidationEventArgs)
        If args.Severity = XmlSeverityType.Warning Then
            MessageBox.Show("WARNING: " & args.Message)
        ElseIf args.Severity = XmlSeverityType.Error Then
            MessageBox.Show("ERROR: " & args.Message)
        End If
    End Sub

    ''' <summary>
    ''' Only the schema's global elements are starting points. Nested content is reached through
    ''' ProcessElement.
    ''' </summary>
    Private Sub TraverseSOM(ByVal Schema As XmlSchema, ByVal tnode As TreeNode)
        'loop through the global elements in this schema
        For Each baseElement As XmlSchemaElement In Schema.Elements.Values
            ProcessElement(baseElement, tnode)
        Next
        TreeView1.ExpandAll()
    End Sub

    ''' <summary>
    ''' Adds one tree node for elem and, for a complex type, recurses into its content. Annotation
    ''' text goes into Tag and the tooltip. Optional elements (MinOccurs 0) get the tree font in
    ''' Regular style. A written maxOccurs attribute adds "[]" to the label, and color, which is red
    ''' for members of a choice, tints the label when it is given.
    ''' </summary>
    Private Sub ProcessElement(ByVal elem As XmlSchemaElement, ByVal treenode As TreeNode, Optional ByVal color As Color = Nothing)

        ' Only an exact XmlSchemaComplexType takes this branch; every other element type is cast
        ' to a simple type below.
        If elem.ElementSchemaType.GetType Is GetType(XmlSchemaComplexType) Then
            'get the complexType definition
            Dim ComplexElement As XmlSchemaComplexType
            ComplexElement = elem.ElementSchemaType

            'add the element node to the tree
            Dim tnElement As New TreeNode(elem.Name)
            If Not elem.Annotation Is Nothing Then
                tnElement.Tag = getAnnotation(elem.Annotation)
                tnElement.ToolTipText = tnElement.Tag
            End If
            If elem.MinOccurs = 0 Then
                tnElement.NodeFont = New Drawing.Font(TreeView1.Font, FontStyle.Regular)
            End If
            If Not color.IsEmpty Then tnElement.ForeColor = color
            ' MaxOccursString is set only when the schema writes maxOccurs on the element, so "[]"
            ' marks any explicit maxOccurs.
            If Not elem.MaxOccursString Is Nothing Then
                tnElement.Text &= "[]"
            End If

            treenode.Nodes.Add(tnElement)

            'start processing the children
            'start with the child elements collections
            ProcessSchemaObject(ComplexElement.ContentTypeParticle, tnElement)
        Else
            Dim SimpleElement As XmlSchemaSimpleType = elem.ElementSchemaType

            'add the element node to the tree
            Dim tnElement As New TreeNode(elem.Name)
            If Not elem.Annotation Is Nothing Then
                tnElement.Tag = getAnnotation(elem.Annotation)
                tnElement.ToolTipText = tnElement.Tag
            End If
            ' The tooltip gets the base type in brackets, then the default value if there is one,
            ' then one line per facet. For example, a documented string element with minLength 1
            ' reads "Invoice number", then "[string]", then "MinLength:1".
            Dim xsr As XmlSchemaSimpleTypeRestriction = TryCast(SimpleElement.Content, XmlSchemaSimpleTypeRestriction)
            If Not xsr Is Nothing Then
                ' For an anySimpleType base, the built-in runtime datatype class name is shown
                ' instead, with its Datatype_ prefix removed.
                If xsr.BaseTypeName.Name = "anySimpleType" Then
                    tnElement.ToolTipText &= "[" & elem.ElementType.GetType().Name.Replace("Datatype_", "") & "]"
                Else
                    tnElement.ToolTipText &= "[" & xsr.BaseTypeName.Name & "]"
                End If

                If Not elem.DefaultValue Is Nothing Then
                    tnElement.ToolTipText &= " : " & elem.DefaultValue & vbCrLf
                Else
                    tnElement.ToolTipText &= vbCrLf
                End If

                tnElement.ToolTipText &= getRestriction(xsr.Facets)
            End If


            If elem.MinOccurs = 0 Then
                tnElement.NodeFont = New Drawing.Font(TreeView1.Font, FontStyle.Regular)
            End If
            If Not color.IsEmpty Then tnElement.ForeColor = color
            If Not elem.MaxOccursString Is Nothing Then
                tnElement.Text &= "[]"
            End If
            treenode.Nodes.Add(tnElement)
        End If
    End Sub


    ''' <summary>
    ''' Dispatches on the exact runtime type; any other particle kind adds nothing to the tree. Only
    ''' elements receive color, so a sequence nested in a choice starts uncoloured again.
    ''' </summary>
    Private Sub ProcessSchemaObject(ByVal obj As XmlSchemaObject, ByVal treenode As TreeNode, Optional ByVal color As Color = Nothing)
        'if this object is an element, send it off to ProcessElement()
        If obj.GetType Is GetType(XmlSchemaElement) Then
            ProcessElement(obj, treenode, color)
        End If
        'if this object is a choice, send it off to ProcessChoice()
        If obj.GetType Is GetType(XmlSchemaChoice) Then
            ProcessChoice(obj, treenode)
        End If
        'if this object is a sequence, send it off to ProcessSequence()
        If obj.GetType Is GetType(XmlSchemaSequence) Then
            ProcessSequence(obj, treenode)
        End If
    End Sub

    ''' <summary>
    ''' Each alternative of a choice is drawn in red so that mutually exclusive elements stand out.
    ''' </summary>
    Private Sub ProcessChoice(ByVal choice As XmlSchemaChoice, ByVal treenode As TreeNode)
        ProcessItemCollection(choice.Items, treenode, Color.Red)
    End Sub

    Private Sub ProcessItemCollection(ByVal objs As XmlSchemaObjectCollection, ByVal treenode As TreeNode, Optional ByVal color As Color = Nothing)
        Dim obj As XmlSchemaObject
        For Each obj In objs
            ProcessSchemaObject(obj, treenode, color)
        Next
    End Sub

    Private Sub ProcessSequence(ByVal sequence As XmlSchemaSequence, ByVal treenode As TreeNode)
        ProcessItemCollection(sequence.Items, treenode)
    End Sub

    ''' <summary>
    ''' Joins the inner text of every documentation markup node, each followed by a line break.
    ''' Appinfo items are skipped, and an annotation with no documentation gives an empty string.
    ''' </summary>
    Private Function getAnnotation(ByVal Annotation As XmlSchemaAnnotation) As String
        Dim sResult As String = String.Empty
        For Each doc As XmlSchemaDocumentation In Annotation.Items.OfType(Of XmlSchemaDocumentation)()
            For Each un As XmlNode In doc.Markup
                sResult &= un.InnerText & vbCrLf
            Next
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Enumeration facets give their bare value per line. Any other facet gives its class name
    ''' without the XmlSchema prefix and Facet suffix, then its value; for example, a max length of
    ''' 50 becomes "MaxLength:50".
    ''' </summary>
    Private Function getRestriction(ByVal facets As XmlSchemaObjectCollection) As String
        Dim sResult As String = String.Empty
        For Each o As XmlSchemaObject In facets
            If o.GetType Is GetType(XmlSchemaEnumerationFacet) Then
                sResult &= CType(o, XmlSchemaEnumerationFacet).Value & vbCrLf
            Else
                sResult &= o.GetType().Name.Replace("XmlSchema", "").Replace("Facet", "") & ":"
                sResult &= CType(o, XmlSchemaFacet).Value.ToString & vbCrLf
            End If
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Builds a raw node-type view of the document: each node is labelled by its kind, and its
    ''' attributes are added before its children. Cases with an empty body keep the node name as the
    ''' label, for example "#text" for text nodes, because VB Select Case does not fall through.
    ''' </summary>
    Private Sub ConvertXmlNodeToTreeNode(ByVal xmlNode As XmlNode, ByVal treenodes As TreeNodeCollection)

        Dim tnode As TreeNode

        tnode = treenodes.Add(xmlNode.Name)

        Select Case xmlNode.NodeType
            Case XmlNodeType.ProcessingInstruction
            Case XmlNodeType.XmlDeclaration
                tnode.Text = "<?" & xmlNode.Name & " " & xmlNode.Value & "?>"
            Case XmlNodeType.Element
                tnode.Text = "<" & xmlNode.Name & ">"
            Case XmlNodeType.Attribute
                tnode.Text = "ATTRIBUTE: " & xmlNode.Name
            Case XmlNodeType.Text
            Case XmlNodeType.CDATA
                tnode.Text = xmlNode.Value
            Case XmlNodeType.Comment
                tnode.Text = "<!--" & xmlNode.Value & "-->"
            Case XmlNodeType.EntityReference
            Case XmlNodeType.Entity
        End Select

        If Not (xmlNode.Attributes Is Nothing) Then
            For Each attr As XmlAttribute In xmlNode.Attributes
                ConvertXmlNodeToTreeNode(attr, tnode.Nodes)
            Next
        End If

        For Each xNode As XmlNode In xmlNode.ChildNodes
            ConvertXmlNodeToTreeNode(xNode, tnode.Nodes)
        Next
    End Sub


    ''' <summary>
    ''' On the tree tab this loads a saved tree; on the dictionary tab it loads a dictionary file
    ''' into dt after an optional overwrite prompt. The file name must end in lowercase xml for
    ''' anything to be loaded.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click

        If TabControl1.SelectedTab Is TabPage1 Then
            OpenFileDialog1.Title = "Treeview XML kiválasztása"
            OpenFileDialog1.Filter = "XML fájl(*.xml)|*.xml"
            OpenFileDialog1.FileName = Application.StartupPath & "\ITreeView.xml"
            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If OpenFileDialog1.FileName.EndsWith("xml") Then
                    Me.TreeView1.Nodes.Clear()
                    Dim tvs As New TreeViewSerializer
                    tvs.DeserializeTreeView(Me.TreeView1, OpenFileDialog1.FileName)
                End If
            End If
        Else
            ' The prompt appears only when rows exist, and answering No leaves the current rows
            ' untouched.
            If dt.Rows.Count > 0 AndAlso MessageBox.Show("Felülírja a beolvasott szótár adatokat?", "", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            dt.Rows.Clear()

            OpenFileDialog1.Title = "Szótár XML kiválasztása"
            OpenFileDialog1.Filter = "XML fájl(*.xml)|*.xml"
            OpenFileDialog1.FileName = Application.StartupPath & "\ISzotar.xml"
            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If OpenFileDialog1.FileName.EndsWith("xml") Then
                    GetSzotarXml(OpenFileDialog1.FileName)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' ReadXml adds the file's rows to dt, matched on the table name. The form then switches to the
    ''' dictionary tab, which leaves only saving enabled.
    ''' </summary>
    Private Sub GetSzotarXml(ByVal filename As String)
        dt.ReadXml(filename)
        Me.DataGridView1.DataSource = dt
        Me.TabControl1.SelectedTab = Me.TabPage2
        ' These assignments follow the tab switch, so they override the button states just set by
        ' the SelectedIndexChanged handler.
        Me.ToolStripButton1.Enabled = False
        Me.ToolStripButton2.Enabled = False
        Me.ToolStripButton3.Enabled = True
    End Sub

    ''' <summary>
    ''' On the tree tab this saves the tree through TreeViewSerializer; otherwise it saves dt. The
    ''' overwrite prompt checks only ISzotar.xsd and ISzotar.xml under InvoiceDefs in the startup
    ''' folder, whatever path is then chosen in the dialog.
    ''' </summary>
    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        If TabControl1.SelectedTab Is TabPage1 Then
            SaveFileDialog1.Filter = "XML fájl|*.xml"
            SaveFileDialog1.Title = "Treeview fájl mentése"
            SaveFileDialog1.FileName = Application.StartupPath & "\ITreeView.xml"
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim tvs As New TreeViewSerializer
                tvs.SerializeTreeView(Me.TreeView1, SaveFileDialog1.FileName)
            End If
        Else

            If System.IO.File.Exists(Application.StartupPath & "\InvoiceDefs\ISzotar.xsd") OrElse System.IO.File.Exists(Application.StartupPath & "\InvoiceDefs\ISzotar.xml") Then
                If MessageBox.Show("Felülírja a mentett szótár adatokat?", "", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            SaveFileDialog1.Filter = "XML fájl|*.xml"
            SaveFileDialog1.Title = "Szótár fájl mentése"
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The schema is written next to the data by swapping .xml for .xsd, so dict.xml
                ' gets dict.xsd beside it.
                dt.WriteXmlSchema(SaveFileDialog1.FileName.Replace(".xml", ".xsd"), True)
                dt.WriteXml(SaveFileDialog1.FileName, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right-click selects the node under the pointer before opening the context menu, because
    ''' every menu action works on SelectedNode.
    ''' </summary>
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim p As New Point(e.X, e.Y)
            Dim n As TreeNode = TreeView1.GetNodeAt(p)
            If Not n Is Nothing Then
                ' Copy, generate and the separator below them are hidden for leaves and for
                ' schema-file root nodes.
                If n.Text.ToLower.Contains(".xsd") OrElse n.GetNodeCount(False) = 0 Then
                    NodeMásolásToolStripMenuItem.Visible = False
                    SzótárGenerálásToolStripMenuItem.Visible = False
                    ToolStripSeparator2.Visible = False
                Else
                    NodeMásolásToolStripMenuItem.Visible = True
                    SzótárGenerálásToolStripMenuItem.Visible = True
                    ToolStripSeparator2.Visible = True
                End If
                ' The previous selection is stored before it is replaced by the clicked node.
                m_OldSelectNode = TreeView1.SelectedNode
                TreeView1.SelectedNode = n
                ContextMenuStrip1.Show(TreeView1, p)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces TreeView2's content with a copy of the selected subtree; the clone carries the
    ''' child nodes.
    ''' </summary>
    Private Sub NodeMásolásToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NodeMásolásToolStripMenuItem.Click
        Dim t As TreeNode = CType(TreeView1.SelectedNode.Clone, TreeNode)

        TreeView2.Nodes.Clear()
        TreeView2.Nodes.Add(t)
        TreeView2.ExpandAll()
    End Sub

    Private Sub NodeTörlésToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NodeTörlésToolStripMenuItem.Click
        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        TreeView1.SelectedNode.Remove()
    End Sub

#Region " Szótár generálás "
    ''' <summary>
    ''' Rebuilds dt from the leaves under the selected node after an optional overwrite prompt, then
    ''' shows the result on the dictionary tab.
    ''' </summary>
    Private Sub SzótárGenerálásToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SzótárGenerálásToolStripMenuItem.Click
        If dt.Rows.Count > 0 AndAlso MessageBox.Show("Felülírja az eddigi szótár adatokat?", "", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If
        dt.Rows.Clear()

        If TreeView1.SelectedNode Is Nothing Then Exit Sub

        nodepath = String.Empty

        iterateNode(TreeView1.SelectedNode)

        Me.DataGridView1.DataSource = dt
        Me.TabControl1.SelectedTab = Me.TabPage2
    End Sub

    ''' <summary>
    ''' Descends to every leaf below treeNode and adds each leaf's path once. The path starts at the
    ''' selected node: for leaf InvoiceData\invoice\invoiceHead\invoiceNumber : A1 with invoice
    ''' selected, the first ".invoice." sits at index 11, so the text from index 12 is kept, then
    ''' everything from " : " on is cut, leaving "invoice.invoiceHead.invoiceNumber".
    ''' </summary>
    Private Sub iterateNode(ByVal treeNode As TreeNode)

        If treeNode.GetNodeCount(False) > 0 Then
            For Each tnode As TreeNode In treeNode.Nodes
                iterateNode(tnode)
            Next
        Else
            nodepath = treeNode.FullPath.Replace("\", ".")

            ' When the selected node is the tree root, the dotted pattern is not found, and -1 + 1
            ' keeps the full path from index 0.
            nodepath = nodepath.Substring(nodepath.IndexOf("." & TreeView1.SelectedNode.Text & ".") + 1)
            If nodepath.IndexOf(" : ") > 0 Then
                nodepath = Strings.Left(nodepath, nodepath.IndexOf(" : "))
            End If

            ' Paths stay unique: a leaf whose path is already present adds no second row.
            Dim dup As Boolean = (From c As System.Data.DataRow In dt Where c.Field(Of String)("QualifyedPath").Equals(nodepath)).Count > 0
            If Not dup Then
                dt.Rows.Add(nodepath, "")
            End If
            nodepath = String.Empty

        End If


    End Sub
#End Region

    ''' <summary>
    ''' Toolbar buttons follow the tab. The tree tab enables all three; the dictionary tab disables
    ''' opening and enables saving only when dt has rows.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedTab Is TabPage1 Then
            Me.ToolStripButton1.Enabled = True
            Me.ToolStripButton2.Enabled = True
            Me.ToolStripButton3.Enabled = True
        End If
        If TabControl1.SelectedTab Is TabPage2 Then
            Me.ToolStripButton1.Enabled = False
            Me.ToolStripButton2.Enabled = True
            If dt.Rows.Count > 0 Then
                Me.ToolStripButton3.Enabled = True
            Else
                Me.ToolStripButton3.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The path column is read-only, and only the field-name column can be edited in the grid.
    ''' </summary>
    Private Sub DataGridView1_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.DataSourceChanged
        Me.DataGridView1.Columns(0).Width = 800
        Me.DataGridView1.Columns(1).Width = 100
        Me.DataGridView1.Columns(0).ReadOnly = True
        Me.DataGridView1.Columns(1).ReadOnly = False
    End Sub

    Private Sub MindetÖsszecsukToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MindetÖsszecsukToolStripMenuItem.Click
        Me.TreeView1.CollapseAll()
    End Sub

    Private Sub MindetKinyitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MindetKinyitToolStripMenuItem.Click
        Me.TreeView1.ExpandAll()
    End Sub

    Private Sub KiválaszottÖsszecsukToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KiválaszottÖsszecsukToolStripMenuItem.Click
        ' Acts on the node selected by the last right-click.
        Me.TreeView1.SelectedNode.Collapse()
    End Sub

    Private Sub KiválasztottKinyitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KiválasztottKinyitToolStripMenuItem.Click
        Me.TreeView1.SelectedNode.ExpandAll()
    End Sub

    ''' <summary>
    ''' Opens a print preview of TreeView1 titled "Structure".
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click


        Dim printhelper As New PrintHelper
        printhelper.PrintPreviewTree(TreeView1, "Structure")

    End Sub
End Class
