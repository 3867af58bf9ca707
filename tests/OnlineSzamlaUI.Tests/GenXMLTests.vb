''' <summary>
''' frmGenXML's workflow as the example opens it, against the stand-ins.
''' </summary>
Public Class GenXMLTests
    Inherits FormTests

    ''' <summary>
    ''' The form as the example opens it: data and settings in the folder, the sample dictionary in
    ''' its InvoiceDefs, the data source chosen by its index (0 MSSQL, 2 CSV, 3 XML).
    ''' </summary>
    Private Shared Function Open(ByVal number As String, ByVal source As Integer, Optional ByVal data As String = Nothing) As OnlineSzamlaUI.frmGenXML
        Dim form As New OnlineSzamlaUI.frmGenXML(number, If(data, Folder))
        ' Points the form's dictionary folder at the tests' InvoiceDefs folder, ending with a
        ' separator as Folder does, so the sample dictionary is the one the form finds.
        form.invoiceDefsPath = Folder & "InvoiceDefs" & Path.DirectorySeparatorChar
        ' Show is not modal, so the test goes on at once with the form on screen, and its controls
        ' take input as a user's would.
        form.Show()
        ' Setting SelectedIndex raises the combo's SelectedIndexChanged event, just as a user's
        ' choice would.
        CType([Get](form, "DataSourceComboBox"), ComboBox).SelectedIndex = source
        Return form
    End Function

    ''' <summary>The row counts of the header, line and VAT grids.</summary>
    Private Shared Function Rows(ByVal form As Form) As Integer()
        ' Each DataSource is cast to DataTable, so this throws if a grid is unbound; the order is
        ' header, lines, VAT, which the {1, 2, 2} and {0, 0, 0} expectations follow.
        Return {"DataGridView1", "DataGridView2", "DataGridView3"}.Select(Function(g) CType(CType([Get](form, g), DataGridView).DataSource, DataTable).Rows.Count).ToArray()
    End Function

    Private Shared Function Text(ByVal form As Form, ByVal box As String) As String
        ' Going through Control lets one helper read TextBoxes and RichTextBoxes alike.
        Return CType([Get](form, box), Control).Text
    End Function

    <Fact>
    Public Sub Read_FromMssqlCsvAndXml_GeneratesAValidInvoice()
        Using form As Form = Open("SZ-2026-0001", 0)
            ' MSSQL twice: reading again shows the invoice once.
            For Each source As Integer In {0, 0, 2, 3}
                CType([Get](form, "DataSourceComboBox"), ComboBox).SelectedIndex = source
                ' Drive returns the message boxes' texts, so an empty list means reading showed no
                ' message at all.
                Assert.Empty(Drive(Sub() Click(form, "BeolvasButton_Click")))
                ' The sample has one header, two lines and two VAT rows; getting {1, 2, 2} again
                ' on the second MSSQL read shows a new read replaces the grids' rows rather than
                ' adding to them.
                Assert.Equal({1, 2, 2}, Rows(form))

                Click(form, "GeneralButton_Click")
                Dim xml As String = Text(form, "RichTextBox2")
                Assert.Contains("<invoiceNumber>SZ-2026-0001</invoiceNumber>", xml)
                ' Splitting on "<line>" gives one piece more than there are occurrences, so 3
                ' means exactly two line elements, one per line row.
                Assert.Equal(3, xml.Split({"<line>"}, StringSplitOptions.None).Length)
                Assert.Equal({"XML OK"}, Drive(Sub() Click(form, "EllenorButton_Click")))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Tarolas_WritesTheGeneratedXml()
        Dim file As String = NewFolder() & "SZ-2026-0001.XML"
        Using form As Form = Open("SZ-2026-0001", 2)
            Click(form, "BeolvasButton_Click")
            Click(form, "GeneralButton_Click")
            ' The save dialog is answered with the new file's path and OK.
            Drive(Sub() Click(form, "TarolButton_Click"), {file})
            ' The file must hold the generated text plus exactly one trailing newline.
            Assert.Equal(Text(form, "RichTextBox2") & Environment.NewLine, IO.File.ReadAllText(file))
        End Using
    End Sub

    <Fact>
    Public Sub Kuldes_StatuszDone_LekerdezesReturnsTheInvoice()
        ' The only test that sends the sample invoice: the service takes each invoice number once.
        Using form As Form = Open("SZ-2026-0001", 3)
            Click(form, "BeolvasButton_Click")
            Click(form, "GeneralButton_Click")
            Assert.Equal({"XML OK"}, Drive(Sub() Click(form, "EllenorButton_Click")))

            Click(form, "KuldesButton_Click")
            ' Sending puts the transaction id into TextBox1, and the service's reply in
            ' RichTextBox4 must carry that same id.
            Assert.Contains("<transactionId>" & Text(form, "TextBox1") & "</transactionId>", Text(form, "RichTextBox4"))
            Click(form, "StatusButton_Click")
            Assert.Contains("<invoiceStatus>DONE</invoiceStatus>", Text(form, "RichTextBox4"))

            CType([Get](form, "TextBox3"), TextBox).Text = "SZ-2026-0001"
            Click(form, "LekerdezButton_Click")
            Assert.Contains("<invoiceDataResult>", Text(form, "RichTextBox4"))
            ' Besides the reply, the query is expected to leave the invoice in szamla.xml in the
            ' temp folder.
            Assert.Contains("<invoiceNumber>SZ-2026-0001</invoiceNumber>", IO.File.ReadAllText(Path.Combine(Path.GetTempPath(), "szamla.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub SaveXML_StoresARowInTheDatabase()
        ' A fresh number each run keeps the LIKE query below to this run's rows even when the
        ' table holds rows from earlier runs.
        Dim number As String = "MENTES-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using form As OnlineSzamlaUI.frmGenXML = Open("SZ-2026-0001", 0)
            ' Per the check below, the stored text loses the declaration and the namespace
            ' attribute, which leaves it equal to the second call's text.
            form.SaveXML("<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<InvoiceData xmlns=""http://schemas.nav.gov.hu/OSA/3.0/data""><invoiceNumber>" & number & "</invoiceNumber></InvoiceData>", "CREATE", "OK")
            ' Text without a declaration and without a space is stored as it is.
            form.SaveXML("<InvoiceData><invoiceNumber>" & number & "</invoiceNumber></InvoiceData>", "MODIFY", "OK")

            ' The form's own Connection is used, so the check reads the same database the form
            ' wrote to.
            Using connection As SqlClient.SqlConnection = form.Connection, command As New SqlClient.SqlCommand("select operation, result, direction, xmlstring from navxml where xmlstring like @number", connection)
                command.Parameters.AddWithValue("@number", "%" & number & "%")
                connection.Open()
                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    ' There is no ORDER BY; the test expects the rows back in insertion order,
                    ' CREATE first.
                    For Each operation As String In {"CREATE", "MODIFY"}
                        Assert.True(reader.Read())
                        ' GetString reads all four columns as text; a NULL in any of them would
                        ' throw here.
                        Assert.Equal({operation, "OK", "O", "<InvoiceData><invoiceNumber>" & number & "</invoiceNumber></InvoiceData>"}, Enumerable.Range(0, 4).Select(Function(i) reader.GetString(i)))
                    Next
                    ' Exactly two rows: neither call may store more than one.
                    Assert.False(reader.Read())
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UnknownDocumentNumber_ReadsNoRows()
        Using form As Form = Open("SZ-2026-9999", 0)
            For Each source As Integer In {0, 2, 3}
                CType([Get](form, "DataSourceComboBox"), ComboBox).SelectedIndex = source
                Assert.Empty(Drive(Sub() Click(form, "BeolvasButton_Click")))
                ' An unknown number must still leave bound, empty tables, since Rows fails on a
                ' grid with no DataTable.
                Assert.Equal({0, 0, 0}, Rows(form))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Beallitas_OkSavesTheChange_CancelLeavesTheFile()
        Dim data As String = NewFolder()
        Dim config As String = data & "OnlineSzamla.config"
        ' The settings are copied into a fresh folder so saving never touches the shared copy the
        ' other tests read.
        IO.File.Copy(Folder & "OnlineSzamla.config", config)
        Dim saved As String = Nothing
        Using form As Form = Open("SZ-2026-0001", 2, data)
            For Each choice As String In {"OK", "Mégsem"}
                ' Button4 opens the settings dialog, which Drive hands to the answer below.
                Drive(Sub() Click(form, "Button4_Click"), answer:=
                    Sub(dialog)
                        ' Changes SmtpTo on the object the PropertyGrid edits, to an address named
                        ' after the button about to be pressed.
                        CType(dialog.Controls.OfType(Of PropertyGrid)().Single().SelectedObject, OnlineSzamla.AppSettings).SmtpTo = choice & "@example.hu"
                        ' Presses the one button whose caption is the choice: OK first, then the
                        ' cancel button.
                        dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = choice).PerformClick()
                    End Sub)
                ' saved is taken only after the OK round, so it holds the file as OK wrote it.
                If saved Is Nothing Then saved = IO.File.ReadAllText(config)
            Next
        End Using
        ' The cancel round must leave the file byte for byte as it was after OK.
        Assert.Equal(saved, IO.File.ReadAllText(config))
        ' A fresh AppSettings loaded from the file shows that the OK round's value is the one
        ' kept.
        Assert.Equal("OK@example.hu", New OnlineSzamla.AppSettings().Load(config).SmtpTo)
    End Sub
End Class
