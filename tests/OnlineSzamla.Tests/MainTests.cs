/*
 * Drives the main window through its own event handlers and checks what ends up in its text boxes,
 * grid and dialogs after calls to the configured service and database. Each test gets a freshly
 * shown Main. Dispose closes it and reloads settings, so a changed password or other option does
 * not leak into the next test. Samples copies sample invoices under new numbers, and Samples.Send
 * and Samples.Status call the service directly to prepare data or confirm a result. Forms.Click
 * closes any modal window a handler opens and returns its text, which several tests assert.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using OnlineSzamla;
using Xunit;

namespace OnlineSzamla.Tests
{
  /// <summary>The program's operations, tab by tab, through Main's own handlers against the stand-ins.</summary>
  public class MainTests : IDisposable
  {
    /// <summary>
    /// A new form for each test, since xUnit creates a new instance per test method.
    /// </summary>
    private readonly teszt_c.Main main = new teszt_c.Main();

    public MainTests()
    {
      // Show raises Load, so whatever the form sets up on load is in place before a test reads it.
      main.Show();
    }

    public void Dispose()
    {
      main.Dispose();
      Utils.Initparams();
    }

    /// <summary>
    /// Reads the Text of any control reached by its field name, public or not.
    /// </summary>
    private string Text(string box)
    {
      return Forms.Get<Control>(main, box).Text;
    }

    /// <summary>
    /// Casts the grid's data source to CStringItem[], the form the grid takes when it lists plain
    /// values such as transaction ids or messages; any other source type throws
    /// InvalidCastException.
    /// </summary>
    private string[] GridItems()
    {
      return ((CStringItem[])Forms.Get<DataGridView>(main, "dataGridView1").DataSource).Select(i => i.Value).ToArray();
    }

    [Fact]
    public void Start_LoadsSettingsAndShowsVersion()
    {
      Assert.Equal("Verzió:3.11", Text("Label3"));
      Assert.Equal("VALVATRA", Text("Label5"));
      Assert.True(Forms.Get<Button>(main, "Check3rdButton").Visible);
      Assert.Equal("tesztuser01", Utils.Settings.Login);
    }

    [Fact]
    public void ManageInvoice_FromFile_CreateModifyStorno()
    {
      // A new number for each run, so the create, the modification and the storno here form their
      // own chain.
      string number = Samples.Number();
      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = Samples.Invoice(number);
      Forms.Click(main, "button1");
      // Single fails unless the handler listed exactly one transaction id.
      string created = GridItems().Single();
      Assert.Contains("<transactionId>" + created + "</transactionId>", Text("richTextBox2"));

      // The modification sample contains INV-2026-0001 both as its reference and inside its own
      // number, INV-2026-0001-M1; replacing it gives number-M1, which refers to the invoice just
      // created.
      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = Samples.Write("INV-2026-0001-M1.xml", "INV-2026-0001", number);
      // Picks the second operation of the list for the modification and the third, below, for the
      // storno.
      Forms.Get<ComboBox>(main, "comboBox1").SelectedIndex = 1;
      Forms.Click(main, "button1");
      string modified = GridItems().Single();

      // Order of the pairs matters: the longer INV-2026-0001-M1 is replaced first, giving
      // number-S1, before the shorter text is replaced; reversed, it would become number-M1 again.
      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = Samples.Write("INV-2026-0001-M1.xml", "INV-2026-0001-M1", number + "-S1", "INV-2026-0001", number);
      Forms.Get<ComboBox>(main, "comboBox1").SelectedIndex = 2;
      Forms.Click(main, "button1");
      string storno = GridItems().Single();

      // Status is checked only after all three sends; each transaction holds one invoice, and each
      // must reach DONE.
      Assert.Equal(new[] { InvoiceStatusType.DONE }, Samples.Status(created));
      Assert.Equal(new[] { InvoiceStatusType.DONE }, Samples.Status(modified));
      Assert.Equal(new[] { InvoiceStatusType.DONE }, Samples.Status(storno));
    }

    [Fact]
    public void ManageInvoice_FromFolderGzipped_OneOperationPerFile()
    {
      // Places two invoices with different numbers in one folder: the first one's own temp folder,
      // plus a copy of the second named second.xml.
      string first = Samples.Invoice(Samples.Number());
      File.Copy(Samples.Invoice(Samples.Number()), Path.Combine(Path.GetDirectoryName(first), "second.xml"));
      // RadioButton2 takes the text box as a folder and GZIPCheckBox sends compressed; both files
      // go in one transaction, so one id is listed with two DONE results.
      Forms.Get<RadioButton>(main, "RadioButton2").Checked = true;
      Forms.Get<CheckBox>(main, "GZIPCheckBox").Checked = true;
      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = Path.GetDirectoryName(first);
      Forms.Click(main, "button1");
      Assert.Equal(new[] { InvoiceStatusType.DONE, InvoiceStatusType.DONE }, Samples.Status(GridItems().Single()));
    }

    [Fact]
    public void ManageAnnulment_AnnulsASentInvoice()
    {
      string number = Samples.Number();
      // Sends the invoice directly first. The annulment sample refers to INV-2026-0002, and
      // replacing that text with the new number points the annulment at this invoice.
      Samples.Send(Samples.Invoice(number), ManageInvoiceOperationType.CREATE, false);
      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = Samples.Write("ANNUL-INV-2026-0002.xml", "INV-2026-0002", number);
      Forms.Click(main, "button11");
      Assert.Equal(new[] { InvoiceStatusType.DONE }, Samples.Status(GridItems().Single()));
    }

    [Fact]
    public void CheckButtons_ValidateTheChosenFile()
    {
      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = Path.Combine(Samples.Folder, "invoices/INV-2026-0001.xml");
      // CheckButton writes its result to richTextBox2 and Check3rdButton writes to richTextBox1,
      // as the assertions read them.
      Forms.Click(main, "CheckButton", "CheckButton_Click");
      Forms.Click(main, "Check3rdButton", "Check3rdButton_Click");
      Assert.Equal("XML OK", Text("richTextBox2"));
      Assert.Equal("XML OK", Text("richTextBox1"));

      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = Samples.Write("invoices/INV-2026-0001.xml", "HUF<", "huf<");
      Forms.Click(main, "CheckButton", "CheckButton_Click");
      Forms.Click(main, "Check3rdButton", "Check3rdButton_Click");
      Assert.StartsWith("47. sor", Text("richTextBox2"));
      Assert.Contains("currencyCode", Text("richTextBox2"));
      Assert.StartsWith("47. sor", Text("richTextBox1"));
    }

    [Fact]
    public void PreviewAndXsdButtons_OpenTheirWindows()
    {
      string file = Path.Combine(Samples.Folder, "invoices/INV-2026-0001.xml");
      Forms.Get<TextBox>(main, "xmlFileTextBox").Text = file;
      // The two buttons leave two windows open, one titled with the file path whose first control
      // holds the file's text, and a frmViewer; both are closed here so they don't outlive the
      // test.
      Forms.Click(main, "Button10", "Button10_Click");
      Forms.Click(main, "Button7", "Button7_Click");
      Form viewer = Application.OpenForms.Cast<Form>().Single(f => f.Text == file);
      Assert.Contains("INV-2026-0001", viewer.Controls[0].Text);
      Application.OpenForms.Cast<Form>().Single(f => f is OnlineSzamlaUI.frmViewer).Close();
      viewer.Close();
    }

    [Fact]
    public void InvoiceQueries_CheckDataAndChain()
    {
      string number = Samples.Number();
      // The invoice is sent compressed and its modification plain, which gives a chain of two
      // invoices for the chain query below.
      Samples.Send(Samples.Invoice(number), ManageInvoiceOperationType.CREATE, true);
      Samples.Send(Samples.Write("INV-2026-0001-M1.xml", "INV-2026-0001", number), ManageInvoiceOperationType.MODIFY, false);
      Forms.Get<TextBox>(main, "szamlaszamTextBox").Text = number;

      // Button12 reports the check result in a message box, which Forms.Click closes and returns.
      Assert.Equal(new[] { "Beküldött számla" }, Forms.Click(main, "Button12"));
      // button14 lists the audit data in the grid, with the user first and the source fourth, and
      // writes the invoice to szamla.xml in the temp folder, which invoiceButton then opens.
      Forms.Click(main, "button14");
      string[] audit = GridItems();
      Assert.Equal("tesztuser01", audit[0]);
      Assert.Equal("MGM", audit[3]);
      Assert.Contains("<invoiceNumber>" + number + "</invoiceNumber>", File.ReadAllText(Path.GetTempPath() + "\\szamla.xml"));
      Forms.Click(main, "invoiceButton", "invoiceButton_Click");
      Application.OpenForms.Cast<Form>().Single(f => f.Text.EndsWith("szamla.xml")).Close();

      // Splitting on the tag gives one more piece than there are tags, so the count of 2 stands
      // for the create and the modify in the chain.
      Forms.Click(main, "Button13");
      Assert.Equal("1", Text("qiCurrentPageTextBox"));
      Assert.Equal(2, Text("richTextBox2").Split(new[] { "<invoiceChainElement>" }, StringSplitOptions.None).Length - 1);

      // An unknown number gives the not-found message instead.
      Forms.Get<TextBox>(main, "szamlaszamTextBox").Text = number + "X";
      Assert.Equal(new[] { "Számla nem található" }, Forms.Click(main, "Button12"));
    }

    [Fact]
    public void InvoiceDigest_FindsTheInvoicesOfTheConditions()
    {
      // A random day out of about 5000 makes it unlikely that another run's invoice shares the
      // date, which Single below depends on.
      DateTime day = new DateTime(2011, 1, 1).AddDays(new Random().Next(5000));
      string number = Samples.Number();
      // The issue date is matched together with the following "<", so only the element text is
      // replaced with the random day.
      Samples.Send(Samples.Write("invoices/INV-2026-0001.xml", "INV-2026-0001", number, "2026-12-01<", day.ToString("yyyy-MM-dd<")), ManageInvoiceOperationType.CREATE, false);
      // The pickers differ only in the hour, with From later than To, and the invoice is still
      // found, so only their date part counts.
      Forms.Get<DateTimePicker>(main, "tolDateTimePicker").Value = day.AddHours(15);
      Forms.Get<DateTimePicker>(main, "igDateTimePicker").Value = day.AddHours(8);
      Forms.Click(main, "button15");
      Assert.Equal(number, ((InvoiceDigestType[])Forms.Get<DataGridView>(main, "dataGridView1").DataSource).Single().invoiceNumber);
      // Both page boxes read 1 for a single result.
      Assert.Equal("1", Text("TextBox10"));
      Assert.Equal("1", Text("TextBox9"));
    }

    [Fact]
    public void TransactionList_ShowsTheTransactionsOfTheRange()
    {
      // From is set just before the send and To a day later, so the range holds the new
      // transaction; other transactions may fall in it too, hence Contains.
      Forms.Get<DateTimePicker>(main, "TolDateTimePickerQtl").Value = DateTime.Now.AddSeconds(-1);
      string id = Samples.Send(Samples.Invoice(Samples.Number()), ManageInvoiceOperationType.CREATE, false);
      Forms.Get<DateTimePicker>(main, "IgDateTimePickerQtl").Value = DateTime.Now.AddDays(1);
      Forms.Click(main, "Button17");
      Assert.Equal("1", Text("qtlCurrentpageTextBox"));
      Assert.Contains(((TransactionType[])Forms.Get<DataGridView>(main, "dataGridView1").DataSource), t => t.transactionId == id);
    }

    [Fact]
    public void TransactionStatus_WithTracking_MailsRequestAndResponse()
    {
      string id = Samples.Send(Samples.Invoice(Samples.Number()), ManageInvoiceOperationType.CREATE, false);
      // Mails arrive as files in this folder; counting before and after shows that exactly one new
      // mail is written.
      string mails = Path.Combine(Samples.Folder, "../../stubs/mail/new");
      int before = Directory.GetFiles(mails).Length;
      Forms.Get<TextBox>(main, "textBox2").Text = id;
      Forms.Get<CheckBox>(main, "TrackingCheckBox").Checked = true;
      // With tracking on, button2 announces two attachments, and the newest mail file carries the
      // request and the response as request.xml and response.xml.
      Assert.Equal(new[] { "2 csatolmány küldése" }, Forms.Click(main, "button2"));
      Assert.Equal(InvoiceStatusType.DONE, ((ProcessingResultType[])Forms.Get<DataGridView>(main, "dataGridView1").DataSource).Single().invoiceStatus);
      string mail = File.ReadAllText(Directory.GetFiles(mails).OrderBy(File.GetLastWriteTime).Last());
      Assert.Equal(before + 1, Directory.GetFiles(mails).Length);
      Assert.Contains("filename=request.xml", mail);
      Assert.Contains("filename=response.xml", mail);
    }

    [Fact]
    public void TaxpayerTokenAndMetricsTabs_ShowTheAnswers()
    {
      Forms.Get<TextBox>(main, "textBox4").Text = "87654321";
      // A valid tax number gives the valid message and a grid row with the taxpayer's name; the
      // second number gives the invalid message.
      Assert.Equal(new[] { "Érvényes adószám" }, Forms.Click(main, "button4"));
      Assert.Equal("Vevő Bt.", ((TaxpayerDataType[])Forms.Get<DataGridView>(main, "dataGridView1").DataSource).Single().taxpayerName);
      Forms.Get<TextBox>(main, "textBox4").Text = "11111111";
      Assert.Equal(new[] { "Érvénytelen adószám" }, Forms.Click(main, "button4"));

      // button3 runs a token exchange and lists the decoded token, 32 upper-case hex digits.
      Forms.Click(main, "button3");
      Assert.Matches("^[0-9A-F]{32}$", GridItems().Single());

      Forms.Click(main, "ServiceMetricsbutton", "ServiceMetricsbutton_Click");
      Assert.Contains("TOKEN_EXCHANGE_REQUEST_COUNT", Text("richTextBox2"));
    }

    [Fact]
    public void VersionTab_ShowsHistoryAndOpensSettings()
    {
      // A token exchange first, so the history shown on the version tab has an entry to check.
      Forms.Click(main, "button3");
      TabControl tabs = Forms.Get<TabControl>(main, "tabControlMain");
      tabs.SelectedTab = Forms.Get<TabPage>(main, "tabPage_version");
      Assert.Contains("tokenExchange OK", Text("richTextBox1"));
      // Button9 opens a settings dialog titled with the settings file path.
      Assert.Equal(new[] { "Beállítások - " + Utils.Settings.FilePath }, Forms.Click(main, "Button9", "Button9_Click"));
    }

    [Fact]
    public void WrongPassword_ShowsTheErrorAnswerAndItsMessages()
    {
      // initUSer applies the changed password, and the service then answers with a
      // GeneralErrorResponse whose message is listed in the grid under INVALID_SECURITY_USER.
      Utils.Settings.Password = "rossz";
      Utils.initUSer();
      Forms.Get<TextBox>(main, "szamlaszamTextBox").Text = "INV-2026-0001";
      Forms.Click(main, "Button12");
      Assert.Contains("GeneralErrorResponse", Text("richTextBox2"));
      Assert.StartsWith("INVALID_SECURITY_USER: ", GridItems().Single());
    }
  }
}
