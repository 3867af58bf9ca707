' Loads one invoice, found by the document number typed in TextBox2, from one of four sources into
' three tables (header, lines, VAT summary): a SQL Server stored procedure, Visual FoxPro tables
' over OLE DB, semicolon-separated CSV files, or a DataSet XML file. The tables are kept in the
' shared DataSet ds and shown in three grids. Generating reads the operation from the header row,
' loads a dictionary picked from the *_dict.xml files, and turns ds into invoice XML in
' RichTextBox2, which the store, check and send steps all read. Sending exchanges a token first,
' and the returned transaction id feeds the status query. The handlers enable the next button in
' that order: read, generate, store and check, send, status.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.IO

Imports OnlineSzamla

Public Class frmGenXML
    ''' <summary>
    ''' Header table; each reader replaces it, and ShowInvoiceTables adds it to ds first so it
    ''' becomes ds.Tables(0), the table GeneralButton_Click reads mkod and cszlatit from.
    ''' </summary>
    Private dtSzamla As DataTable = New DataTable
    ''' <summary>
    ''' Invoice line table, always at ds.Tables(1).
    ''' </summary>
    Private dtTetel As DataTable = New DataTable
    ''' <summary>
    ''' VAT summary table, always at ds.Tables(2).
    ''' </summary>
    Private dtAfa As DataTable = New DataTable
    ''' <summary>
    ''' Shared DataSet handed whole to CreateInvoiceXML; every reader clears it before refilling so
    ''' the three tables keep their positions.
    ''' </summary>
    Private ds As New DataSet
    Private m_id As Integer = 0
    Private currentszla As New OnlineSzamla.InvoiceData
    ''' <summary>
    ''' Folder prefix for the VFP data source, the CSV and XML files and OnlineSzamla.config. It is
    ''' joined to file names directly, so it must end with a separator, as in "C:\data\" &amp;
    ''' "szamla.csv".
    ''' </summary>
    Private datapath As String = String.Empty

    ''' <summary>
    ''' The combo box index and the enum value are used interchangeably: fillDatasSources adds the
    ''' names by value and BeolvasButton_Click compares SelectedIndex with these values, so the
    ''' members must stay consecutive from 0 in this order.
    ''' </summary>
    Public Enum InvoiceDataSourceType
        MSSQL   ' .NET adatforrás
        VFP     ' Foxpro adatforrás
        CSV     ' CSV adatforrás
        XML     ' XML formátumban érkező adatforrás
    End Enum

    ''' <summary>
    ''' Set by the constructors and the property; BeolvasButton_Click dispatches on the combo box
    ''' selection instead.
    ''' </summary>
    Private _invoiceDataSource As InvoiceDataSourceType

    Public WriteOnly Property invoiceDataSource() As InvoiceDataSourceType
        Set(value As InvoiceDataSourceType)
            _invoiceDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' The dictionary list is filled only in Load, so a value set after Load changes only the path
    ''' GeneralButton_Click loads from. It must end with a separator.
    ''' </summary>
    Public WriteOnly Property invoiceDefsPath() As String
        Set(value As String)
            _invoiceDefsPath = value
        End Set
    End Property

    Private _invoiceDefsPath As String = "C:\XML\"
    ''' <summary>
    ''' Lists the source types and preselects MSSQL, index 0.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        fillDatasSources()
        _invoiceDataSource = InvoiceDataSourceType.MSSQL
    End Sub

    Private Sub fillDatasSources()
        DataSourceComboBox.Items.Clear()
        ' GetName is called with the integer I, which finds a name only because the values run 0
        ' to 3 without gaps.
        For I As Integer = 0 To [Enum].GetNames(GetType(InvoiceDataSourceType)).Length - 1
            DataSourceComboBox.Items.Add([Enum].GetName(GetType(InvoiceDataSourceType), I))
        Next I
        DataSourceComboBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Setting TextBox2.Text raises TextChanged, which enables the read button when the number is
    ''' not empty. fillDatasSources is not called here.
    ''' </summary>
    Public Sub New(ByVal csorszam As String)
        InitializeComponent()
        TextBox2.Text = csorszam
    End Sub

    ''' <summary>
    ''' The path becomes datapath, and VFP is preselected by index 1, its enum value.
    ''' </summary>
    Public Sub New(ByVal csorszam As String, ByVal path As String)
        InitializeComponent()
        TextBox2.Text = csorszam
        datapath = path
        _invoiceDataSource = InvoiceDataSourceType.VFP
        DataSourceComboBox.SelectedIndex = _invoiceDataSource
    End Sub

    ''' <summary>
    ''' TabPage2 is removed here and added back by GeneralButton_Click, so the generated XML tab
    ''' appears only after generation.
    ''' </summary>
    Private Sub frmGenXML_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OperationComboBox.SelectedIndex = 0

        getInvoicedefs(_invoiceDefsPath)

        ' With no dictionary files the dictionary box is disabled, and ShowInvoiceTables then
        ' keeps the generate button off.
        If (SzotarComboBox.Items.Count = 0) Then
            SzotarComboBox.Enabled = False
        Else
            SzotarComboBox.SelectedIndex = 0
        End If

        SplitContainer1.SplitterDistance = 120

        TabControl1.TabPages.Remove(TabPage2)

        If Utils.tesztUsed Then
            Me.Text = Me.Text & " - [Teszt üzemben]"
        End If
    End Sub

    ''' <summary>
    ''' Adds each dictionary file name without its extension, so "C:\XML\szamla_dict.xml" is listed
    ''' as "szamla_dict"; GeneralButton_Click rebuilds the path by adding the folder and ".xml". A
    ''' missing folder makes Directory.GetFiles throw out of Load.
    ''' </summary>
    Private Sub getInvoicedefs(ByVal filepath As String)
        Dim settingsfiles As String() = Directory.GetFiles(filepath, "*_dict.xml")

        For Each settingsfile As String In settingsfiles
            SzotarComboBox.Items.Add(System.IO.Path.GetFileNameWithoutExtension(settingsfile))
        Next
    End Sub

    ''' <summary>
    ''' Számlaadatok lekérdezése
    ''' </summary>
    Private Sub GetSQLInvoice()
        Dim SQLstring As String = String.Empty

        SQLstring = "Select id from szamla where csorszam = @csorszam"

        ' CMD puts the command on a new, unopened connection, which is opened and closed here.
        Dim command As SqlCommand = CMD(SQLstring, CommandType.Text, {New SqlParameter("@csorszam", TextBox2.Text.Trim())})

        ' An unknown number keeps id 0, so no earlier or other invoice is read for it.
        m_id = 0
        Try
            command.Connection.Open()
            ' ExecuteScalar returns Nothing when no row matches, so m_id stays 0; otherwise the
            ' query runs a second time to take the value.
            If (command.ExecuteScalar IsNot Nothing) Then
                m_id = command.ExecuteScalar
            End If
        Catch ex As Exception
            ' After an error here the method still goes on to the stored procedure with m_id 0.
            MessageBox.Show("Message: " & ex.Message & vbNewLine & "Error Source: " & ex.Source & vbNewLine & "Location: " & ex.TargetSite.ToString() & vbNewLine & "Error Stack Trace: " & ex.StackTrace, "Exception Information", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                command.Connection.Close()
            Catch ex As Exception
            End Try
        End Try

        ' Upper bound 1 gives two elements, @id and @szamlaszam.
        Dim prms(1) As SqlParameter
        prms(0) = New SqlParameter("@id", SqlDbType.Int)
        prms(0).Value = m_id

        prms(1) = New SqlParameter("@szamlaszam", SqlDbType.VarChar)
        prms(1).Value = TextBox2.Text.Trim()

        command = CMD("get_invoice_datas", CommandType.StoredProcedure, prms)
        Dim da As New SqlDataAdapter(command)
        ' Fill appends rows to tables of the same names, so a second read would double the invoice.
        ds.Tables.Clear()

        Try
            command.Connection.Open()
            ' Each result set of the procedure becomes its own table in ds, in the order returned.
            da.Fill(ds)
        Catch ex As Exception
            MessageBox.Show("Message: " & ex.Message & vbNewLine & "Error Source: " & ex.Source & vbNewLine & "Location: " & ex.TargetSite.ToString() & vbNewLine & "Error Stack Trace: " & ex.StackTrace, "Exception Information", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On failure the grids and the tables keep their earlier contents.
            Return
        Finally
            Try
                command.Connection.Close()
            Catch ex As Exception
            End Try
        End Try

        ' ds.Tables(2) throws when the procedure returns fewer than three result sets.
        dtSzamla = ds.Tables(0)
        dtTetel = ds.Tables(1)
        dtAfa = ds.Tables(2)

        DataGridView1.DataSource = ds.Tables(0)
        DataGridView2.DataSource = ds.Tables(1)
        DataGridView3.DataSource = ds.Tables(2)
    End Sub

    ''' <summary>
    ''' Számlaadatok V F P Lekérdezése
    ''' </summary>
    Private Sub GetVFPInvoice(ByVal csorszam As String)
        ' Opens datapath as a FoxPro data source through the VFPOLEDB provider. The three queries
        ' below share this connection and one adapter.
        Dim VFPConnection As New OleDbConnection("Provider=VFPOLEDB;Data Source=" & datapath & ";")

        ' 1. Fejadatok SELECT
        ds.Tables.Clear()
        ' New tables are needed because Fill appends rows, and the old ones would otherwise
        ' collect the lines of earlier reads.
        dtSzamla = New DataTable
        dtTetel = New DataTable
        dtAfa = New DataTable

        Dim SQLstring As String = String.Empty
        ' "from szamla, sajat" has no join condition, so each szamla row is paired with every
        ' sajat row, which adds the issuer's own columns to the header.
        SQLstring = "select szamla.*, sajat.* , "
        ' The tax numbers are split by position: for "12345678-2-42", characters 1 to 8 give
        ' "12345678", the 10th gives "2" and the last two give "42".
        SQLstring += "left(csadoszam,8) AS cstaxpayerid, substr(csadoszam,10,1) AS cstaxvatcode, right(csadoszam,2) as cstaxcountrycode,"
        SQLstring += "left(cadoszam,8) AS cvtaxpayerid, substr(cadoszam,10,1) AS cvtaxvatcode, right(cadoszam,2) as cvtaxcountrycode, "

        ' The FoxPro char field is padded, so forints are stored as 'Ft ' and become HUF. Other
        ' currencies keep their code and use deviza and devizaafa for the invoice-currency
        ' amounts, while the HUF columns always come from osszeg and aossz. For osszeg 12700 and
        ' aossz 2700, the net is 10000.
        SQLstring += " IIF(cdeviza='Ft ','HUF',cdeviza) as currencycode, "
        SQLstring += "  IIF(cdeviza='Ft ',szamla.osszeg, szamla.deviza) as invoicegrossamount, "
        SQLstring += "  szamla.osszeg AS invoicegrossamountHUF,  "
        SQLstring += "  aossz AS ftafa,  "
        SQLstring += " IIF(cdeviza='Ft ',szamla.osszeg-szamla.aossz, szamla.deviza-szamla.devizaafa) as invoicenetamount, "
        SQLstring += " szamla.osszeg-szamla.aossz AS  invoicenetamountHUF, "
        SQLstring += " IIF(cdeviza='Ft ',szamla.aossz, szamla.devizaafa) as invoicevatamount, "
        SQLstring += " szamla.aossz as invoicevatamountHUF "
        SQLstring += "from szamla, sajat "
        SQLstring += "  where szamla.csorszam = ?"

        Dim VFPCommand As New OleDbCommand(SQLstring, VFPConnection)
        ' OLE DB uses positional ? placeholders, so the parameter name is ignored and only the
        ' order of the added values counts.
        VFPCommand.Parameters.AddWithValue("csorszam", csorszam)

        ' Create a OleDbDataAdapter.
        Dim DataAdapter As OleDbDataAdapter
        DataAdapter = New OleDbDataAdapter(VFPCommand)

        ' Fill the DataTable.
        DataAdapter.Fill(dtSzamla)

        ' 2. Tétel adatok SELECT
        SQLstring = "select tetel.*, ROUND(afakulcs.kulcs/100,2) AS tetelkulcs, left(mtetelnev,250) as linedescription, "
        SQLstring += " nmenny as mennyiseg, cegyseg as egyseg,"
        SQLstring += " nertek as lineNetAmountHUF,"
        SQLstring += " nafaertek as lineVatAmountHUF,"
        SQLstring += " nfizet as lineGrossAmountNormalHUF,"
        SQLstring += "IIF(ccikksz='ELŐLEG', .T., .F.) as advanceindicator,"
        SQLstring += ".T. AS lineexpressionindicator, nav_unit.navenum AS unitofmeasure "
        ' The outer joins keep lines that have no matching rate, unit or NAV unit, leaving nulls
        ' in those columns.
        SQLstring += "FROM tetel LEFT OUTER JOIN "
        SQLstring += "[afakulcs] ON tetel.nafa = afakulcs.id "
        SQLstring += "left outer join egyseg on egyseg.egyseg = tetel.cegyseg "
        SQLstring += "left join nav_unit on egyseg.nav_ertek = nav_unit.ertek "
        SQLstring += "  where tetel.csorszam = ?"

        ' Bind the DataAdapter to a SELECT command.
        VFPCommand = New OleDbCommand(SQLstring, VFPConnection)
        VFPCommand.Parameters.AddWithValue("csorszam", csorszam)
        ' The same adapter is reused by swapping its SelectCommand.
        DataAdapter.SelectCommand = VFPCommand

        ' Fill the DataTable.
        DataAdapter.Fill(dtTetel)

        ' FONTOS!! a 6 ÁFA jelenti a 27% ÁFÁt!
        For Each lent As DataRow In dtTetel.Rows
            If CInt(lent("nafa")) = 6 Then
                lent("nafa") = 3
            End If
            If CInt(lent("nafa")) = 7 Then
                lent("nafa") = 6
            End If
        Next


        ' 3. ÁFA összesítő tábla VFP
        SQLstring = "SELECT tetel.csorszam, afakulcs.navid as nafa, SUM(tetel.nertek) AS afaalap, SUM(tetel.nafaertek) AS afaertek, SUM(tetel.nfizet) AS nfizet, "
        SQLstring += " SUM(tetel.nertek) AS vatratenetamounthuf, "
        SQLstring += " SUM(tetel.nafaertek) AS vatratevatamounthuf, "
        SQLstring += " ROUND(afakulcs.kulcs/100,2) AS kulcs, afakulcs.megnevezes "
        SQLstring += "FROM tetel LEFT OUTER JOIN "
        SQLstring += "[afakulcs] ON tetel.nafa = afakulcs.id "
        SQLstring += "  where tetel.csorszam = ?"
        SQLstring += " GROUP BY tetel.csorszam, afakulcs.navid, afakulcs. kulcs, afakulcs.megnevezes "

        VFPCommand = New OleDbCommand(SQLstring, VFPConnection)
        VFPCommand.Parameters.AddWithValue("csorszam", csorszam)
        DataAdapter.SelectCommand = VFPCommand
        DataAdapter.Fill(dtAfa)

        ' Adatbázis feltöltése.
        ShowInvoiceTables()
    End Sub

    ''' <summary>
    ''' Számlaadatok CSV-ből: szamla.csv, tetel.csv and afa.csv in datapath. The first line holds the
    ''' column names, fields are separated by semicolons, and only the rows of the typed document
    ''' number are kept.
    ''' </summary>
    Private Sub GetCSVInvoice()
        ds.Tables.Clear()
        dtSzamla = ReadCSV("szamla.csv")
        dtTetel = ReadCSV("tetel.csv")
        dtAfa = ReadCSV("afa.csv")
        ShowInvoiceTables()
    End Sub

    ''' <summary>
    ''' The table is named after the file, for example "szamla". All columns are strings and values
    ''' are split on every ';' with no quoting. A file without a csorszam column, an empty file, or
    ''' a row with too few or too many fields raises an exception.
    ''' </summary>
    Private Function ReadCSV(ByVal filename As String) As DataTable
        Dim table As New DataTable(Path.GetFileNameWithoutExtension(filename))
        Dim lines As String() = File.ReadAllLines(datapath & filename)
        For Each name As String In lines(0).Split(";"c)
            table.Columns.Add(name)
        Next
        For i As Integer = 1 To lines.Length - 1
            Dim fields As String() = lines(i).Split(";"c)
            If fields(table.Columns("csorszam").Ordinal) = TextBox2.Text.Trim() Then table.Rows.Add(fields)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Számlaadatok XML-ből: the DataSet file named after the document number in datapath (written by
    ''' DataSet.WriteXml with its schema), holding the header, line and VAT tables in that order. With
    ''' no such file the three tables stay empty.
    ''' </summary>
    Private Sub GetXMLInvoice()
        ' A "/" in the number is replaced, so "A/15" is read from datapath & "A_15.xml".
        Dim filename As String = datapath & TextBox2.Text.Trim().Replace("/", "_") & ".xml"
        ds.Tables.Clear()
        dtSzamla = New DataTable
        dtTetel = New DataTable
        dtAfa = New DataTable
        If File.Exists(filename) Then
            Dim read As New DataSet
            read.ReadXml(filename)
            ' Copies are taken because a DataTable can belong to only one DataSet, and the
            ' originals still belong to read.
            dtSzamla = read.Tables(0).Copy()
            dtTetel = read.Tables(1).Copy()
            dtAfa = read.Tables(2).Copy()
        End If
        ShowInvoiceTables()
    End Sub

    ''' <summary>
    ''' The tables must already be out of every other DataSet, which is why each caller clears ds or
    ''' creates new tables before this call.
    ''' </summary>
    Private Sub ShowInvoiceTables()
        ds.Tables.Add(dtSzamla)
        ds.Tables.Add(dtTetel)
        ds.Tables.Add(dtAfa)

        DataGridView1.DataSource = dtSzamla
        DataGridView2.DataSource = dtTetel
        DataGridView3.DataSource = dtAfa

        ' Generation needs a dictionary, so the button stays off when none is listed.
        GeneralButton.Enabled = SzotarComboBox.Items.Count > 0
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        ' sender.text is resolved late, on the TextBox that raised the event.
        BeolvasButton.Enabled = Not String.IsNullOrEmpty(sender.text)
    End Sub

    ''' <summary>
    ''' Számla adatok beolvasása
    ''' </summary>
    Private Sub BeolvasButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeolvasButton.Click
        ' Set before reading, so a failed SQL read still leaves generation enabled.
        GeneralButton.Enabled = SzotarComboBox.Items.Count > 0

        ' XML is the Else branch, so any index other than 0 to 2, including -1 with nothing
        ' selected, reads the XML file.
        Select Case (DataSourceComboBox.SelectedIndex)
            Case InvoiceDataSourceType.MSSQL
                GetSQLInvoice()
            Case InvoiceDataSourceType.VFP
                ' VFP gets the untrimmed text, while the other readers trim it, so spaces around
                ' the number matter here.
                GetVFPInvoice(TextBox2.Text)
            Case InvoiceDataSourceType.CSV
                GetCSVInvoice()
            Case Else
                GetXMLInvoice()
        End Select
    End Sub

    ''' <summary>
    ''' Számla adamodell XML generálása 
    ''' </summary>
    Private Sub GeneralButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GeneralButton.Click
        ' CREATE is the default. mkod "SS" sets STORNO, and a title containing "MÓDOSÍTÓ" then
        ' sets MODIFY, which wins when both hold. With no header row, Rows(0) throws.
        Dim operation As ManageInvoiceOperationType = ManageInvoiceOperationType.CREATE

        If (ds.Tables(0).Rows(0).Item("mkod") = "SS") Then ' Storno operáció
            operation = ManageInvoiceOperationType.STORNO
        End If

        If (ds.Tables(0).Rows(0).Item("cszlatit").ToString.ToUpper.Contains("MÓDOSÍTÓ")) Then
            operation = ManageInvoiceOperationType.MODIFY
        End If

        If Not TabControl1.TabPages.Contains(TabPage2) Then
            TabControl1.TabPages.Add(TabPage2)
        End If

        TabControl1.SelectedTab = TabPage2

        ' The dictionary path is rebuilt from the listed name, for example "C:\XML\" &
        ' "szamla_dict" & ".xml".
        currentszla.LoadInvoiceDictionary(_invoiceDefsPath & SzotarComboBox.Text & ".xml")

        ' The result goes to RichTextBox2, which the store, check and send handlers read.
        RichTextBox2.Text = currentszla.CreateInvoiceXML(ds, operation)

        TarolButton.Enabled = True
        EllenorButton.Enabled = True

    End Sub

    ''' <summary>
    ''' Generált számla mentése XML-be
    ''' </summary>
    Private Sub TarolButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TarolButton.Click
        SaveFileDialog1.Filter = "XML fájl|*.xml"
        SaveFileDialog1.Title = "Számla XML fájl mentése"
        ' The suggested name follows the number: "a/15" becomes "A_15.XML".
        SaveFileDialog1.FileName = TextBox2.Text.Trim().Replace("/", "_").ToUpper() + ".XML"

        Dim sw As IO.StreamWriter

        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' False means an existing file is overwritten, not appended to.
            sw = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
            sw.WriteLine(RichTextBox2.Text)
            sw.Close()
        End If
    End Sub

    Private Sub LoadFile(ByVal filename As String)
        ' Replaces the text in RichTextBox1 with the whole file content.
        Me.RichTextBox1.Text = System.IO.File.ReadAllText(filename)
    End Sub

    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim filename As String = String.Empty

        ' With no dictionary listed, an empty name is passed to ShowViewer.
        If Me.SzotarComboBox.Items.Count > 0 Then
            filename = _invoiceDefsPath & Me.SzotarComboBox.Text & ".xml"
        End If

        UIUtils.ShowViewer(filename)
    End Sub

    Private Sub SplitContainer1_Panel1_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles SplitContainer1.Panel1.Paint

    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        ' Initparams runs both before and after the settings dialog, with datapath's
        ' OnlineSzamla.config when datapath is set and with no argument otherwise.
        If (String.IsNullOrEmpty(datapath)) Then
            OnlineSzamla.Utils.Initparams()
            UIUtils.Settings("")
            OnlineSzamla.Utils.Initparams()
        Else
            OnlineSzamla.Utils.Initparams(datapath & "OnlineSzamla.config")
            UIUtils.Settings(datapath & "OnlineSzamla.config")
            OnlineSzamla.Utils.Initparams(datapath & "OnlineSzamla.config")
        End If
    End Sub

    Private Sub EllenorButton_Click(sender As System.Object, e As System.EventArgs) Handles EllenorButton.Click
        Dim valstring As String = OnlineSzamla.Utils.XsdXmlStringSchemaValidate(RichTextBox2.Text, Utils.XSDFilePath)

        ' Only the exact text "XML OK" counts as valid; any other text is shown as the error list
        ' in TabPage3, and sending stays disabled.
        If valstring = "XML OK" Then
            MessageBox.Show(valstring)
            KuldesButton.Enabled = True
        Else
            If Not TabControl1.TabPages.Contains(TabPage3) Then
                TabControl1.TabPages.Add(TabPage3)
            End If

            RichTextBox3.Text = valstring
            TabControl1.SelectedTab = TabPage3
        End If
    End Sub

    Private Sub KuldesButton_Click(sender As System.Object, e As System.EventArgs) Handles KuldesButton.Click
        If Not TabControl1.TabPages.Contains(TabPage3) Then
            TabControl1.TabPages.Add(TabPage3)
        End If

        TabControl1.SelectedTab = TabPage3
        ' The operation sent comes from OperationComboBox (index 0 from Load), not from the one
        ' GeneralButton_Click picked from the header.
        manageInvoice(RichTextBox2.Text, CType(OperationComboBox.SelectedIndex, OnlineSzamla.ManageInvoiceOperationType))
        StatusButton.Enabled = True
    End Sub

    ''' <summary>
    ''' A NAV számla előállító webservice hívása
    ''' </summary>
    Private Sub manageInvoice(ByVal XMLString As String, ByVal operation As ManageInvoiceOperationType)
        ' A token is needed before the invoice request. tokenExchange has already shown its own
        ' error response when it returns Nothing.
        Dim strToken As String = tokenExchange()
        Dim str As String

        If String.IsNullOrEmpty(strToken) Then
            Return
        End If

        Dim szlaClass As New OnlineSzamla.SzlaManageInvoiceRequest
        szlaClass.AddSzamlaXML(XMLString, operation)

        szlaClass.exchangeToken = strToken
        str = szlaClass.GenXML()
        ' The full request is shown before sending, so it stays visible even when the call fails.
        RichTextBox3.Text = Utils.PrettyXML(str)

        szlaClass.Send(str) ' A számla beküldés

        If Not String.IsNullOrEmpty(szlaClass.response) Then
            RichTextBox4.Text = XDocument.Parse(szlaClass.response).ToString ' XML parsolása és formázása!
            ' TextBox1 feeds StatusButton_Click, which queries this transaction.
            TextBox1.Text = szlaClass.Transaction.transactionId

        Else
            ' XDocument.Parse throws on an empty or non-XML error response, and nothing catches it
            ' here.
            RichTextBox4.Text = XDocument.Parse(szlaClass.errorresponse).ToString ' XML parsolása és formázása!
        End If

    End Sub

    ''' <summary>
    ''' Számlalekérdezés potenciálisan hosszú ideig tart
    ''' </summary>
    Private Sub queryInvoiceStatus(ByVal tranzakcioID As String)
        ' The whole query is in one Try, so a parse or send error shows a message box instead of
        ' leaving the handler.
        Try
            Dim szlaClass As New SzlaQueryTransactionStatus
            szlaClass.SetTransactionID(tranzakcioID)

            ' XML előállítása
            Dim strXML As String = szlaClass.GenXML()
            Dim xml As XDocument = XDocument.Parse(strXML)
            RichTextBox3.Text = xml.ToString

            ' A lekérdezés
            szlaClass.Send(strXML)

            ' XML feltöltése
            If Not String.IsNullOrEmpty(szlaClass.response) Then
                xml = XDocument.Parse(szlaClass.response)
                RichTextBox4.Text = xml.ToString

                ' Return skips the error branch below.
                Return
            End If

            ' Hiba!
            xml = XDocument.Parse(szlaClass.errorresponse)
            RichTextBox4.Text = xml.ToString
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Helyi hibaüzenet InvoiceQueryRequest", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Tokencsere
    ''' </summary>
    Private Function tokenExchange() As String
        ' Shows the request in RichTextBox3 and the response in RichTextBox4. On success the
        ' decoded token also replaces the header grid's data source.
        Dim szlaClass As New SzlaTokenExchangeRequest
        Dim strXML As String
        Dim xml As XDocument

        strXML = szlaClass.GenXML()
        xml = XDocument.Parse(strXML)
        RichTextBox3.Text = xml.ToString

        szlaClass.Send(strXML)

        If Not String.IsNullOrEmpty(szlaClass.response) Then
            xml = XDocument.Parse(szlaClass.response)
            RichTextBox4.Text = xml.ToString

            Dim cStringItems As CStringItem() = {New CStringItem(szlaClass.decodedExchangeToken)}

            DataGridView1.DataSource = cStringItems
            Return szlaClass.decodedExchangeToken
        Else
            xml = XDocument.Parse(szlaClass.errorresponse)
            RichTextBox4.Text = xml.ToString
            ' Nothing signals failure; manageInvoice checks it with IsNullOrEmpty.
            Return Nothing
        End If
    End Function

    Private Sub QueryInvoiceData()
        Dim szlaClass As New SzlaQueryInvoiceDataRequest
        Dim direction As InvoiceDirectionType = InvoiceDirectionType.OUTBOUND
        Dim strXML As String
        Dim xml As XDocument

        ' Adatok feltöltése
        Utils.SetPropertyEx(szlaClass, "invoiceNumberQuery.invoiceNumber", TextBox3.Text.Trim, True)
        Utils.SetPropertyEx(szlaClass, "invoiceNumberQuery.invoiceDirection", direction, True)

        ' XML generálása, konverziói..
        strXML = szlaClass.GenXML()
        xml = XDocument.Parse(strXML)
        RichTextBox3.Text = xml.ToString

        ' A számlaadat lekérdezése
        szlaClass.Send(strXML)

        If Not String.IsNullOrEmpty(szlaClass.response) Then
            xml = XDocument.Parse(szlaClass.response)
            RichTextBox4.Text = xml.ToString

            ' másolat készítése
            If (szlaClass.InvoiceData IsNot Nothing) Then
                Dim sw As IO.StreamWriter
                ' The copy always goes to szamla.xml in the temp folder, overwriting the copy from
                ' the previous query.
                sw = My.Computer.FileSystem.OpenTextFileWriter(My.Computer.FileSystem.SpecialDirectories.Temp & "\szamla.xml", False)
                sw.WriteLine(szlaClass.invoiceXML)
                sw.Close()
            End If

            ' a válasz feldolgozása
            Dim response As InvoiceDataResultType = szlaClass.InvoiceData?.invoiceDataResult
            If response IsNot Nothing Then
                ' The grid shows four audit values: user, insert date, transaction id and the
                ' source name.
                Dim cStringItems As CStringItem() = {New CStringItem(response.auditData.insCusUser), New CStringItem(response.auditData.insdate),
                                             New CStringItem(response.auditData.transactionId), New CStringItem(System.Enum.GetName(GetType(SourceType), response.auditData.source))}
                DataGridView1.DataSource = cStringItems
            End If
        Else
            xml = XDocument.Parse(szlaClass.errorresponse)
            RichTextBox4.Text = xml.ToString
            DataGridView1.DataSource = Utils.writeErrorMessages(szlaClass)
        End If
    End Sub

    Private Sub StatusButton_Click(sender As System.Object, e As System.EventArgs) Handles StatusButton.Click
        If Not TabControl1.TabPages.Contains(TabPage3) Then
            TabControl1.TabPages.Add(TabPage3)
        End If

        TabControl1.SelectedTab = TabPage3
        queryInvoiceStatus(TextBox1.Text)
    End Sub

    Private Sub LekerdezButton_Click(sender As System.Object, e As System.EventArgs) Handles LekerdezButton.Click
        If Not TabControl1.TabPages.Contains(TabPage3) Then
            TabControl1.TabPages.Add(TabPage3)
        End If

        TabControl1.SelectedTab = TabPage3
        QueryInvoiceData()
        StatusButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Stores a sent or received XML through insertNAVXML under a new GUID, always with szamla_id
    ''' 0. A missing result is stored as DBNull, and the direction defaults to "O".
    ''' </summary>
    Public Sub SaveXML(ByVal XMLstring As String, ByVal operation As String, Optional ByVal operationresult As String = Nothing, Optional ByVal direction As String = "O")
        Dim requestid As String = Guid.NewGuid().ToString()
        Dim dtu As Date = Utils.utcDate ' A UTC idő vagy idő zóna beállítástól függően lehet az időzónához igazított idő!
        Dim szamla_id As Integer = 0

        ' Drops everything up to the end of the XML declaration, so "<?xml version=\"1.0\"?> <a/>"
        ' becomes "<a/>".
        If XMLstring.IndexOf("?>") >= 0 Then
            XMLstring = XMLstring.Substring(XMLstring.IndexOf("?>") + 2).Trim
        End If

        ' This removes the text from the first space of the first tag up to its '>', which drops the
        ' root element's attributes when the root tag comes first. For example, <InvoiceData xmlns="x">
        ' becomes <InvoiceData>, and a first tag without a space stays as it is.
        Dim space As Integer = XMLstring.IndexOf(" ", 0, XMLstring.IndexOf(">"))
        If space >= 0 Then XMLstring = XMLstring.Remove(space, XMLstring.IndexOf(">") - space)

        ' Connection returns a new connection each time, and Using closes it after the insert.
        Using connection As SqlConnection = Me.Connection
            connection.Open()
            Using command = New SqlCommand
                command.Connection = connection
                command.CommandType = CommandType.StoredProcedure
                command.CommandText = "insertNAVXML"
                command.Parameters.AddWithValue("@requestid", requestid)
                command.Parameters.AddWithValue("@szamla_id", szamla_id)
                command.Parameters.AddWithValue("@dtu", dtu)
                command.Parameters.AddWithValue("@operation", operation)
                command.Parameters.AddWithValue("@result", If(operationresult Is Nothing, DBNull.Value, operationresult))
                command.Parameters.AddWithValue("@XMLstring", XMLstring)
                command.Parameters.AddWithValue("@Direction", direction)

                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Parancs inicializálása
    ''' </summary>
    Private Function CMD(ByVal strSQL As String, ByVal CMDType As CommandType, Optional ByVal inPA() As SqlParameter = Nothing) As SqlCommand
        ' Builds the command on a new, unopened connection and adds the given parameters. Callers
        ' open and close it, and any exception here returns Nothing.
        Try
            'create a new command

            Dim _CMD As New SqlCommand(strSQL)

            'set command type

            _CMD.CommandType = CMDType

            _CMD.Connection = Connection

            If Not (inPA Is Nothing) Then 'Add the parameters

                For Each p As SqlParameter In inPA

                    _CMD.Parameters.Add(p)

                Next

            End If

            Return _CMD

        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Each Get creates a new SqlConnection from the configured connection string, so every caller
    ''' owns its connection and must close it.
    ''' </summary>
    Public ReadOnly Property Connection() As SqlConnection
        Get
            Return New SqlConnection(Utils.Settings.ConnectionString)
        End Get
    End Property
End Class
