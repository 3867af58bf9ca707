/*
 * A Windows Forms test client for an online invoice service, built on request classes from the
 * OnlineSzamla namespace. Each tab gathers input, and most buttons share one click handler that
 * picks the operation by the button's caption. A typical operation fills a request object,
 * generates its XML, shows that XML in the left pane and sends it. It then shows the response, or
 * the error response when the response is empty, in the right pane, and puts a summary in the grid
 * below. Invoice and annulment submissions first call tokenExchange and send only when it returns
 * a token. All operations share the two panes and the grid, so each one overwrites what the last
 * one showed.
 */
using System;
using OnlineSzamla;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Collections.Generic;
using System.Xml.Linq;
using System.Xml.Serialization;
using System.Xml.Schema;
using teszt_c.Properties;

namespace teszt_c
{
	/// <summary>
	/// The main window: designer-created controls, plus the handlers that turn their values into
	/// service requests and display the results.
	/// </summary>
	public class Main : System.Windows.Forms.Form
	{
		#region Components
		/// <summary>
		/// Three-row layout: the tab strip on top, the request and response panes in the middle,
		/// and the result grid spanning both columns at the bottom.
		/// </summary>
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		/// <summary>
		/// Left pane. It holds the generated request XML, the Utils.History text on the Version
		/// tab, or the result of the "3rd Check" validation.
		/// </summary>
		private System.Windows.Forms.RichTextBox richTextBox1;
		/// <summary>
		/// Right pane. It holds the indented response XML, the error response, or the result of the
		/// "Check" validation.
		/// </summary>
		private System.Windows.Forms.RichTextBox richTextBox2;
		/// <summary>
		/// Result grid. Each operation binds a new array to DataSource, and an operation that binds
		/// nothing leaves the previous rows in place.
		/// </summary>
		private System.Windows.Forms.DataGridView dataGridView1;
		private System.Windows.Forms.TabControl tabControlMain;
		private System.Windows.Forms.TabPage TabPage_cd_ic_id;
		private System.Windows.Forms.TabPage tabPage_te;
		private System.Windows.Forms.TabPage tabPage_version;
		private System.Windows.Forms.TabPage TabPage_qsm;
		private System.Windows.Forms.TabPage tabPage_ts;
		/// <summary>
		/// Used in file mode by button6_Click and limited to .xml files.
		/// </summary>
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		/// <summary>
		/// Used in folder mode by button6_Click.
		/// </summary>
		private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
		private System.Windows.Forms.TabPage tabPage_ma_mi;
		private System.Windows.Forms.Button button11;
		private System.Windows.Forms.TabPage TabPage_id;
		private System.Windows.Forms.TabPage tabPage_qt;
    private Button Button10;
    private Button Check3rdButton;
    private Button CheckButton;
    internal Button Button7;
    internal RadioButton RadioButton2;
    internal RadioButton radioButton1;
    private Button button6;
    /// <summary>
    /// Holds either a file path or a folder path, depending on the radio buttons. The submit,
    /// validate and preview actions all read it as typed.
    /// </summary>
    private TextBox xmlFileTextBox;
    private TabControl tabControl_ma_mi;
    private TabPage tabPage1;
    private TabPage tabPage2;
    /// <summary>
    /// Operation list for manageInvoice. Its designer style is DropDownList, so only the three
    /// listed items can be chosen.
    /// </summary>
    private ComboBox comboBox1;
    private Button button1;
    internal TextBox qiAvailablePageTextBox;
    internal TextBox qiCurrentPageTextBox;
    internal Label label12;
    internal Label label13;
    internal Button invoiceButton;
    /// <summary>
    /// Optional supplier tax number for the chain digest, check and data queries. The designer
    /// creates it disabled.
    /// </summary>
    private TextBox SupAdoszamTextBox;
    private Label Label14;
    /// <summary>
    /// Page number for queryInvoiceChainDigest. The designer creates it disabled at value 1, so the
    /// page sent is 1 unless the control is enabled and changed.
    /// </summary>
    internal NumericUpDown indexNumericUpDown;
    internal Label label15;
    /// <summary>
    /// Direction shared by the chain digest, check and data queries. Its style is not DropDownList,
    /// so typed text gives SelectedIndex -1, which these queries read as INBOUND.
    /// </summary>
    internal ComboBox DirectionComboBox;
    internal TextBox szamlaszamTextBox;
    internal Label label16;
    private TabControl TabControl_cd_ic_id;
    private TabPage tabPage3;
    private TabPage tabPage4;
    private TabPage tabPage5;
    internal TextBox textBox7;
    private Button Button13;
    private Button Button12;
    private Button button14;
    internal TabControl TabControl_params;
    internal TabPage tabPage7;
    /// <summary>
    /// End of the issue-date range for queryInvoiceDigest.
    /// </summary>
    internal DateTimePicker igDateTimePicker;
    /// <summary>
    /// Start of the issue-date range for queryInvoiceDigest.
    /// </summary>
    internal DateTimePicker tolDateTimePicker;
    internal Label label17;
    internal Label label18;
    internal TabPage tabPage8;
    internal TabPage TabPage17;
    internal TabPage TabPage18;
    internal Label label19;
    /// <summary>
    /// Direction for queryInvoiceDigest, read as OUTBOUND only at index 0.
    /// </summary>
    internal ComboBox DirectionComboBox2;
    /// <summary>
    /// Shows availablePage from the last successful invoice digest query.
    /// </summary>
    internal TextBox TextBox9;
    /// <summary>
    /// Shows currentPage from the last successful invoice digest query.
    /// </summary>
    internal TextBox TextBox10;
    internal Label label20;
    internal Label label21;
    internal NumericUpDown IndexNumericUpDown2;
    internal Label label22;
    private Button button15;
    private TabPage TabPage_tl;
    internal TextBox qtlAvailablePageTextBox;
    internal TextBox qtlCurrentpageTextBox;
    internal Label label23;
    internal Label label24;
    internal DateTimePicker TolDateTimePickerQtl;
    internal DateTimePicker IgDateTimePickerQtl;
    internal Label label25;
    internal Label label26;
    internal NumericUpDown IndexNumericUpDown3;
    internal Label label27;
    private Button Button17;
    /// <summary>
    /// When checked, queryTransactionStatus saves the request and response to temp files and mails
    /// them.
    /// </summary>
    internal CheckBox TrackingCheckBox;
    private CheckBox OriginalRequestcheckBox;
    /// <summary>
    /// Serves as both input and output: it is the transaction id that queryTransactionStatus sends,
    /// and the result message of several queries is written into it.
    /// </summary>
    private TextBox textBox2;
    private Label label2;
    private Button button2;
    /// <summary>
    /// Tax number sent by queryTaxPayer.
    /// </summary>
    private TextBox textBox4;
    private Label label4;
    private Button button4;
    private Button button3;
    internal Button Button9;
    internal Label Label6;
    internal Label Label5;
    internal Label Label3;
    private Button ServiceMetricsbutton;
    /// <summary>
    /// Passed to manageInvoice as the compressed flag.
    /// </summary>
    internal CheckBox GZIPCheckBox;
    /// <summary>
    /// This first instance only serves to call Load; the constructor replaces it with Load's
    /// result, which Button9_Click later passes to the settings dialog.
    /// </summary>
    AppSettings xsettings = new AppSettings();
		/// <summary>
		/// Shown in Label3 on the Version tab.
		/// </summary>
		string version = "Verzió:3.11";
		string creator = "VALVATRA";
		string created = "2020.11.11";
		/// <summary>
		/// Designer container that Dispose releases. Dispose checks it for null before disposing.
		/// </summary>
		private System.ComponentModel.IContainer components = null;



		#endregion
		/// <summary>
		/// Builds the controls, puts the version text into the Version tab labels and presets the
		/// combo selections, then loads the settings and initialises Utils.
		/// </summary>
		public Main()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			Label3.Text = version;
			Label5.Text = creator;
			Label6.Text = created;

			// Selects CREATE so the cast in manageInvoice never sees -1 from an empty selection.
			comboBox1.SelectedIndex = 0;

			// Settings must be loaded before Utils.Initparams reads them.
			xsettings = xsettings.Load();
			Utils.Initparams();
			// Runs after Initparams, in the order the constructor keeps.
			Utils.initUSer();
			// The "3rd Check" button is offered only when Utils.testToolUsing is set.
			if (!Utils.testToolUsing)
			{
				Check3rdButton.Visible = false;
			}
			// Index 0 is read as OUTBOUND and any other index as INBOUND by every query below.
			// Preselecting it keeps the first query from defaulting to INBOUND through -1.
			DirectionComboBox.SelectedIndex = 0;
			DirectionComboBox2.SelectedIndex = 0;
    }

    /// <summary>
    /// Browses for the input of the submit actions. In file mode it opens a file dialog, and
    /// otherwise a folder dialog.
    /// </summary>
    private void button6_Click(object sender, System.EventArgs e)
    {
      // The box is cleared before the dialog opens, so cancelling leaves it empty instead of
      // showing the previous path.
      xmlFileTextBox.Text = "";
      if (radioButton1.Checked)
      {
        openFileDialog1.Filter = "XML fájlok|*.xml";
        openFileDialog1.Title = "XML fájl";
        if (openFileDialog1.ShowDialog() == DialogResult.OK)
        {
          xmlFileTextBox.Text = openFileDialog1.FileName;
        }
      }
      else
      {
        folderBrowserDialog1.Description = "Válassza ki az XML fájlok könyvtárát";
        // Without the new-folder button, only a folder that already exists can be picked.
        folderBrowserDialog1.ShowNewFolderButton = false;
        if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
        {
          xmlFileTextBox.Text = folderBrowserDialog1.SelectedPath;
        }
      }
    }

    /// <summary>
    /// Routes every operation button by its caption, upper-cased, so changing a button's Text in
    /// the designer silently disconnects it. Captions compare case-insensitively, so
    /// "queryTaxPayer" matches "QUERYTAXPAYER". Any other caption does nothing.
    /// </summary>
    private void button1_Click(object sender, System.EventArgs e)
    {
      // The cast requires sender to be a Button. InitializeComponent attaches this handler only to
      // buttons.
      Button b = (Button)sender;
      switch (b.Text.ToUpper())
      {
        case "MANAGEANNULMENT":
        {
          manageAnnulment(xmlFileTextBox.Text);
          break;
        }
        case "MANAGEINVOICE":
        {
          // The combo index is cast straight to ManageInvoiceOperationType. The item order CREATE,
          // MODIFY, STORNO must therefore stay in step with the enum's numeric values, or the
          // wrong operation is sent.
          manageInvoice(xmlFileTextBox.Text, (ManageInvoiceOperationType)comboBox1.SelectedIndex, GZIPCheckBox.Checked);
          break;
        }
        case "QUERYINVOICECHAINDIGEST":
        {
          queryInvoiceChainDigest();
          break;
        }
        case "QUERYINVOICECHECK":
        {
          queryInvoiceCheck();
          break;
        }
        case "QUERYINVOICEDATA":
        {
          queryInvoiceData();
          break;
        }
        case "QUERYINVOICEDIGEST":
        {
          queryInvoiceDigest();
          break;
        }
        case "QUERYTRANSACTIONLIST":
        {
          queryTransactionList();
          break;
        }
        case "QUERYTRANSACTIONSTATUS":
        {
          // Reads textBox2, which queryInvoiceCheck, queryTaxPayer and queryTransactionStatus may
          // have filled with a result message since the id was typed.
          queryTransactionStatus(textBox2.Text);
          break;
        }
        case "TOKENEXCHANGE":
        {
          // The token returned here is not used. The call only shows the exchange in the panes and
          // the grid.
          tokenExchange();
          break;
        }
        case "QUERYTAXPAYER":
        {
          queryTaxPayer(textBox4.Text);
          break;
        }

      }
    }
    /// <summary>
    /// Annuls the invoices in one XML file, or in every XML of a folder, depending on radioButton1.
    /// A fresh exchange token is fetched first, and the call stops without sending if that fails.
    /// </summary>
    private void manageAnnulment(string XMLfile)
    {
      // tokenExchange fills both text boxes and the grid. On success, this method's own output
      // replaces them.
      string token = tokenExchange();
      if (string.IsNullOrEmpty(token)) return;
      SzlaManageAnnulmentRequest request = new SzlaManageAnnulmentRequest();
      if (radioButton1.Checked)
      {
        // File mode: one XML file at the path.
        request.AddSzamlaXmlfromFile(XMLfile);
      }
      else
      {
        // Folder mode: the path is treated as a directory of XML files.
        request.AddSzamlaXmlfromDirectory(XMLfile);
      }
      // The token is attached after the invoices are added and before GenXML, so it ends up in the
      // generated request.
      request.exchangeToken = token;
      // The generated request is not written to richTextBox1, so that pane still shows the token
      // exchange request.
      string xml = request.GenXML();
      request.Send(xml);
      // An empty response means the service answered with an error. In that case errorresponse is
      // parsed and shown instead.
      if (!string.IsNullOrEmpty(request.response))
      {
        // On success, the grid shows one row with the transaction id. That id is the value
        // queryTransactionStatus expects in textBox2.
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        CStringItem[] cStringItems = new CStringItem[] { new CStringItem(request.Transaction.transactionId) };
        dataGridView1.DataSource = cStringItems;
      }
      else
      {
        // XDocument.Parse throws when errorresponse is not well-formed XML, so the grid is then
        // not updated.
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();
 
        dataGridView1.DataSource = OnlineSzamla.Utils.writeErrorMessages(request);
    }
    }
    /// <summary>
    /// Same flow as manageAnnulment, but it also passes the operation as an int and whether each
    /// invoice is GZIP-compressed.
    /// </summary>
    private void manageInvoice(string XMLfile, ManageInvoiceOperationType operation, bool compressed)
    {
      string token = tokenExchange();
      if (string.IsNullOrEmpty(token)) return;
      SzlaManageInvoiceRequest request = new SzlaManageInvoiceRequest();
      if (radioButton1.Checked)
      {
        // The enum goes back to its number here. For example, MODIFY at index 1 becomes
        // (ManageInvoiceOperationType)1 and is passed as 1.
        request.AddSzamlaXmlfromFile(XMLfile,(int)operation, compressed);
      }
      else
      {
        request.AddSzamlaXmlfromDirectory(XMLfile, (int)operation, compressed);
      }
      // As in manageAnnulment, the token is set after the invoices are added and before GenXML.
      request.exchangeToken = token;
      string xml = request.GenXML();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        CStringItem[] cStringItems = new CStringItem[] { new CStringItem(request.Transaction.transactionId) };
        dataGridView1.DataSource = cStringItems;
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();
 
        dataGridView1.DataSource = OnlineSzamla.Utils.writeErrorMessages(request);
      }
    }
    /// <summary>
    /// Queries one page of an invoice chain. The page comes from indexNumericUpDown, whose minimum
    /// is 1.
    /// </summary>
    private void queryInvoiceChainDigest()
    {
      SzlaQueryInvoiceChainDigestRequest request = new SzlaQueryInvoiceChainDigestRequest();
      request.page = (int)indexNumericUpDown.Value;
      var dir = DirectionComboBox.SelectedIndex == 0 ? InvoiceDirectionType.OUTBOUND : InvoiceDirectionType.INBOUND;
      // The dotted path names a nested property of the request, here invoiceNumber inside
      // invoiceChainQuery.
      Utils.SetPropertyEx(request, "invoiceChainQuery.invoiceNumber", szamlaszamTextBox.Text, true);
      Utils.SetPropertyEx(request, "invoiceChainQuery.invoiceDirection", dir, true);
      // The supplier tax number is set only when it is typed, so an empty box leaves the element
      // out of the request.
      if (!string.IsNullOrEmpty(SupAdoszamTextBox.Text))
      {
        Utils.SetPropertyEx(request, "invoiceChainQuery.supplierTaxNumber", SupAdoszamTextBox.Text, true);
      }
      // The request is shown before it is sent, so it stays visible even when sending fails.
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        // The page counters change only on success, and the grid is not rebound on this path, so
        // it keeps the previous operation's rows.
        qiCurrentPageTextBox.Text = request.currentPage.ToString();
        qiAvailablePageTextBox.Text = request.availablePage.ToString();
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();

        dataGridView1.DataSource = OnlineSzamla.Utils.writeErrorMessages(request);
      }
    }

    /// <summary>
    /// Asks whether an invoice with the given number and direction is known to the service, and
    /// reports the answer in a message box.
    /// </summary>
    private void queryInvoiceCheck()
    {
      SzlaQueryInvoiceCheckRequest request = new SzlaQueryInvoiceCheckRequest();
      var dir = DirectionComboBox.SelectedIndex == 0 ? InvoiceDirectionType.OUTBOUND : InvoiceDirectionType.INBOUND;
      Utils.SetPropertyEx(request, "invoiceNumberQuery.invoiceNumber", szamlaszamTextBox.Text, true);
      Utils.SetPropertyEx(request, "invoiceNumberQuery.invoiceDirection", dir, true);
      if (!string.IsNullOrEmpty(SupAdoszamTextBox.Text))
      {
        Utils.SetPropertyEx(request, "invoiceNumberQuery.supplierTaxNumber", SupAdoszamTextBox.Text, true);
      }
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        // The null-coalescing keeps textBox2 unchanged when the result has no message.
        textBox2.Text = request.CheckInvoice.result.message ?? textBox2.Text;
        // The message box is modal, so the handler waits until it is closed.
        if (request.isFoundInvoice)
        {
          MessageBox.Show("Beküldött számla");
        }
        else
        {
          MessageBox.Show("Számla nem található");
        }
        
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();
        dataGridView1.DataSource = OnlineSzamla.Utils.writeErrorMessages(request);
      }
    }
    /// <summary>
    /// Fetches one invoice by number and direction, saves its XML for the Invoice button and lists
    /// its audit data.
    /// </summary>
    private void queryInvoiceData()
    {
      SzlaQueryInvoiceDataRequest request = new SzlaQueryInvoiceDataRequest();
      var dir = DirectionComboBox.SelectedIndex == 0 ? InvoiceDirectionType.OUTBOUND : InvoiceDirectionType.INBOUND;
      Utils.SetPropertyEx(request, "invoiceNumberQuery.invoiceNumber", szamlaszamTextBox.Text, true);
      Utils.SetPropertyEx(request, "invoiceNumberQuery.invoiceDirection", dir, true);
      if (!string.IsNullOrEmpty(SupAdoszamTextBox.Text))
      {
        Utils.SetPropertyEx(request, "invoiceNumberQuery.supplierTaxNumber", SupAdoszamTextBox.Text, true);
      }
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        // When invoice data comes back, the invoice XML is written to szamla.xml in the temp
        // folder. invoiceButton is enabled only then, because it opens that same file. Each
        // successful query overwrites the file.
        if (request.InvoiceData != null)
        {
          InvoiceDataResultType p = request.InvoiceData.invoiceDataResult;
          if (p != null)
          {
            File.WriteAllText(Path.GetTempPath() + "\\szamla.xml", Utils.PrettyXML(request.invoiceXML));
            invoiceButton.Enabled = true;
            // The grid shows the audit data as four rows, in this order: user, insert date,
            // transaction id, source name.
            CStringItem[] cStringItems = new CStringItem[] {
                new CStringItem(p.auditData.insCusUser)
                ,new CStringItem(p.auditData.insdate.ToString())
                ,new CStringItem(p.auditData.transactionId)
                ,new CStringItem(Enum.GetName(typeof(SourceType),p.auditData.source))
              };
            dataGridView1.DataSource = cStringItems;
          }
        }
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();
        dataGridView1.DataSource = OnlineSzamla.Utils.writeErrorMessages(request);
      }
    }

    /// <summary>
    /// Mandatory dates come from the pickers. The additional and relational filters are fixed
    /// values, and the net amount is given twice to form a range from 200000 to 300000 HUF.
    /// Example: an invoice of 250000 HUF net passes both GTE and LTE.
    /// </summary>
    private void queryInvoiceDigest()
    {
      SzlaQueryInvoiceDigestrequest request = new SzlaQueryInvoiceDigestrequest();
      // Convert.ToInt32 turns the decimal from the up-down control into an int. Its minimum of 1
      // keeps the page at 1 or above.
      Utils.SetPropertyEx(request, "page", Convert.ToInt32(IndexNumericUpDown2.Value), true);
      // This is a top-level property, so the path has no dot, unlike the nested paths in the other
      // queries.
      Utils.SetPropertyEx(request, "invoiceDirection", DirectionComboBox2.SelectedIndex == 0 ? InvoiceDirectionType.OUTBOUND : InvoiceDirectionType.INBOUND, true);
      // Dates are sent as yyyy-MM-dd, so the time part of the pickers is dropped. For example,
      // 2020-11-11 15:40 becomes 2020-11-11.
      request.AddParam("mandatoryQueryParams.invoiceIssueDate.dateFrom", tolDateTimePicker.Value.ToString("yyyy-MM-dd"), null);
      request.AddParam("mandatoryQueryParams.invoiceIssueDate.dateTo", igDateTimePicker.Value.ToString("yyyy-MM-dd"), null);
      // Additional parameters pass null as the operator. Only the relational ones below carry EQ,
      // GTE or LTE.
      request.AddParam("additionalQueryParams.paymentMethod", PaymentMethodType.TRANSFER.ToString(), null);
      request.AddParam("additionalQueryParams.currency", "HUF", null);
      // The delivery date is a fixed value that the pickers do not change.
      request.AddParam("relationalQueryParams.invoiceDelivery", "2020-01-15", QueryOperatorType.EQ.ToString());
      request.AddParam("relationalQueryParams.invoiceNetAmountHUF", "200000", QueryOperatorType.GTE.ToString());
      request.AddParam("relationalQueryParams.invoiceNetAmountHUF", "300000", QueryOperatorType.LTE.ToString());
      // SetParams must run after every AddParam and before GenXML, or the collected filters are
      // not in the XML.
      request.SetParams();
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        TextBox10.Text = request.currentPage.ToString();
        TextBox9.Text = request.availablePage.ToString();
        // A null array leaves the grid bound to whatever it showed before.
        InvoiceDigestType[] invoiceDigestTypes = request.getDigestListArray();
        if (invoiceDigestTypes != null)
        {
          dataGridView1.DataSource = invoiceDigestTypes;
        }
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();

        dataGridView1.DataSource = OnlineSzamla.Utils.writeErrorMessages(request);
      }
    }
    /// <summary>
    /// Lists transactions by insert time. TolDateTimePickerQtl is the start and IgDateTimePickerQtl
    /// is the end.
    /// </summary>
    private void queryTransactionList()
    {
      SzlaQueryTransactionList request = new SzlaQueryTransactionList();
      // The cast drops the decimal part. The up-down control holds whole numbers from 1 upward.
      request.page = (int)IndexNumericUpDown3.Value;
      DateTime igdt = IgDateTimePickerQtl.Value;
      DateTime todt = TolDateTimePickerQtl.Value;
      // The round trip through a string with millisecond precision drops any finer ticks.
      // SpecifyKind then labels the picker's local clock time as UTC without shifting it. For
      // example, a local 10:30 is sent as 10:30Z.
      Utils.SetPropertyEx(request, "insDate.dateTimeFrom", DateTime.SpecifyKind(DateTime.Parse(todt.ToString("yyyy-MM-ddTHH:mm:ss.fff")), DateTimeKind.Utc), true);
      Utils.SetPropertyEx(request, "insDate.dateTimeTo",DateTime.SpecifyKind(DateTime.Parse(igdt.ToString("yyyy-MM-ddTHH:mm:ss.fff")), DateTimeKind.Utc), true);
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        qtlCurrentpageTextBox.Text = request.currentPage.ToString();
        qtlAvailablePageTextBox.Text = request.availablePage.ToString();
        // The transaction list is bound to the grid only when the service reports at least one
        // page.
        if (request.availablePage > 0)
        {
          // With zero available pages, the grid keeps its previous rows.
          dataGridView1.DataSource = request.transaction;
        }
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();
        dataGridView1.DataSource = Utils.writeErrorMessages(request);
      }
    }
    /// <summary>
    /// When e-mail tracking is on, the request is saved to request.xml in the temp folder before
    /// sending. The response is saved to response.xml after, and both are mailed as attachments.
    /// </summary>
    private void queryTransactionStatus(string tranzakcioID)
    {
      // Collects the paths of the temp files to mail when tracking is on.
      List<string> attachments = new List<string>();
      SzlaQueryTransactionStatus request = new SzlaQueryTransactionStatus();
      request.SetTransactionID(tranzakcioID);
      // Asks the service to include the original request in the status answer.
      request.returnOriginalRequest = OriginalRequestcheckBox.Checked;
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      if (TrackingCheckBox.Checked)
      {
        // This writes the indented copy shown in richTextBox1, not the raw xml string that is
        // sent.
        File.WriteAllText(Path.GetTempPath() + "\\request.xml", richTextBox1.Text);
        attachments.Add(Path.GetTempPath() + "\\request.xml");
      }
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        // The message and processing results are shown only when funcCode is OK.
        if (request.InvoiceStatus.result.funcCode == FunctionCodeType.OK)
        {
          if (request.InvoiceStatus.result.message != null) textBox2.Text = request.InvoiceStatus.result.message;
          if (request.InvoiceStatus.processingResults != null)
          {
            dataGridView1.DataSource = request.getProcessingResultArray();
          }
        }
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();

        dataGridView1.DataSource = Utils.writeErrorMessages(request);
      }
      if (TrackingCheckBox.Checked)
      {
        // richTextBox2 holds either the response or the error response at this point, so a failed
        // call is mailed too.
        File.WriteAllText(Path.GetTempPath() + "\\response.xml", richTextBox2.Text);
        attachments.Add(Path.GetTempPath() + "\\response.xml");
      }
      if (TrackingCheckBox.Checked)
      {
        // Nothing is mailed when no attachment was collected.
        if (attachments.Count > 0)
        {
          // MessageBox.Show is modal, so the mail goes out only after the user closes this box.
          MessageBox.Show(attachments.Count.ToString() + " csatolmány küldése");
          SendMail(attachments);
        }
      }

    }
    /// <summary>
    /// Checks a tax number with the service, reports validity in a message box and lists the
    /// taxpayer data when it is valid.
    /// </summary>
    private void queryTaxPayer(string taxNumber)
    {
      SzlaQueryTaxpayer request = new SzlaQueryTaxpayer();
      // The text is passed as typed, with no trimming or format check here.
      request.SetTaxNumber(taxNumber);
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        // As in queryInvoiceCheck, a null message leaves textBox2 as it was.
        textBox2.Text = request.TaxPayer.result.message ?? textBox2.Text;
        // The grid is filled only for a valid tax number. An invalid one only shows a message.
        if (request.isValidTaxpayer)
        {
          MessageBox.Show("Érvényes adószám");
          dataGridView1.DataSource = request.getTaxPayerDatasArray();
        }
        else
        {
          MessageBox.Show("Érvénytelen adószám");
        }

      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();
        dataGridView1.DataSource = Utils.writeErrorMessages(request);
      }
    }
    /// <summary>
    /// Returns the decoded exchange token, which is also shown in the grid. On error it returns
    /// null, and callers treat null or empty as "do not send".
    /// </summary>
    private string tokenExchange()
    {
      // The token request needs no input from the form. GenXML builds it entirely from the request
      // object.
      SzlaTokenExchangeRequest request = new SzlaTokenExchangeRequest();
      string xml = request.GenXML();
      XDocument req = XDocument.Parse(xml);
      richTextBox1.Text = req.ToString();
      request.Send(xml);
      if (!string.IsNullOrEmpty(request.response))
      {
        XDocument t = XDocument.Parse(request.response);
        richTextBox2.Text = t.ToString();
        // The decoded token is shown as a single grid row before it is returned.
        CStringItem[] cStringItems = new CStringItem[] { new CStringItem(request.decodedExchangeToken) };
        dataGridView1.DataSource = cStringItems;
        return request.decodedExchangeToken;
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(request.errorresponse).ToString();
 
        dataGridView1.DataSource = OnlineSzamla.Utils.writeErrorMessages(request);
        return null;
      }

    }
    /// <summary>
    /// Sends the given files in one message through SMTPEmail.
    /// </summary>
    private void SendMail(List<string>attachments)
    {
      // Builds a message with the constructor flag set to true, adds each path as an attachment,
      // then sends it.
      SMTPEmail email = new SMTPEmail(true);
      email.AddAttachments(attachments);
      email.Send();
    }

    /// <summary>
    /// Switching tabs clears both XML panes so output from another operation does not linger. The
    /// Version tab reuses the request pane to show Utils.History.
    /// </summary>
    private void tabControlMain_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Clearing happens on every tab change, including the change to the Version tab, whose
			// text is then written over the empty pane.
			richTextBox1.Text = "";
			richTextBox2.Text = "";
      // The sender is always tabControlMain, the only control wired to this handler.
      TabPage tp = ((TabControl)sender).SelectedTab;
			if (tp == tabPage_version)
			{
				richTextBox1.Text = Utils.History;
			}
		}

    /// <summary>
    /// Opens the viewer with an empty argument. The button shows the xsd image.
    /// </summary>
    private void Button7_Click(object sender, EventArgs e)
    {
        UIUtils.ShowViewer("");
    }

    private void CheckButton_Click(object sender, EventArgs e)
    {
      // Schema validation of the selected file against Utils.XSDFilePath. The result goes to the
      // response pane.
      richTextBox2.Text = Utils.XsdXmlSchemaValidate(xmlFileTextBox.Text, Utils.XSDFilePath);
    }

    /// <summary>
    /// Visible only when Utils.testToolUsing is set. Unlike CheckButton, it writes its result to
    /// the request pane.
    /// </summary>
    private void Check3rdButton_Click(object sender, EventArgs e)
    {
      // Uses the same path and schema as CheckButton, but calls XsdXmlValidate instead of
      // XsdXmlSchemaValidate.
      richTextBox1.Text = Utils.XsdXmlValidate(xmlFileTextBox.Text, Utils.XSDFilePath);
    }

    private void Button9_Click(object sender, EventArgs e)
    {
      // Parameters are re-initialised after the settings dialog so changes take effect without a
      // restart.
      UIUtils.Settings(xsettings);
      Utils.Initparams(); 
    }

    /// <summary>
    /// Previews whatever path is in xmlFileTextBox. In folder mode, that is a directory path.
    /// </summary>
    private void Button10_Click(object sender, EventArgs e)
    {
      UIUtils.FileViewer(xmlFileTextBox.Text);
    }

    private void invoiceButton_Click(object sender, EventArgs e)
    {
      // Opens the file written by the last successful queryInvoiceData.
      UIUtils.FileViewer(Path.GetTempPath()+"\\szamla.xml");
    }
    /// <summary>
    /// Calls the service metrics endpoint and shows the response, or the parsed error response when
    /// the response is empty.
    /// </summary>
    private void ServiceMetricsbutton_Click(object sender, EventArgs e)
    {
      GetMetrics metrics = new GetMetrics();
      SendRequestEventArgs args = new SendRequestEventArgs();
      // The uri is left empty here; GetMetrics.Send receives it as given.
      args.uri = "";
      // Unlike the other requests, GetMetrics.Send takes event args rather than a generated XML
      // string, and no request XML is shown.
      metrics.Send(args);
      if (!string.IsNullOrEmpty(metrics.response))
      {
        XDocument t = XDocument.Parse(metrics.response);
        richTextBox2.Text = t.ToString();
      }
      else
      {
        richTextBox2.Text = XDocument.Parse(metrics.errorresponse).ToString();
      }
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Releases designer-created components only on explicit disposal, then lets the base form
    /// clean up.
    /// </summary>
    protected override void Dispose( bool disposing )
		{
			if (disposing && components != null) 
			{
				components.Dispose();
			}
			// The base form is disposed whether or not components existed.
			base.Dispose( disposing );
		}

    /// <summary>
    /// Designer code. The table rows are fixed at 135 pixels for the tabs and 118 for the grid, and
    /// the panes take the rest. Every operation button except ServiceMetrics is wired to
    /// button1_Click, so each caption here must match a case there. The up-down controls start at 1
    /// with a minimum of 1, and radioButton1 starts checked, so file mode is the default.
    /// </summary>
    private void InitializeComponent()
    {
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.richTextBox1 = new System.Windows.Forms.RichTextBox();
      this.richTextBox2 = new System.Windows.Forms.RichTextBox();
      this.dataGridView1 = new System.Windows.Forms.DataGridView();
      this.tabControlMain = new System.Windows.Forms.TabControl();
      this.tabPage_ma_mi = new System.Windows.Forms.TabPage();
      this.Button10 = new System.Windows.Forms.Button();
      this.Check3rdButton = new System.Windows.Forms.Button();
      this.CheckButton = new System.Windows.Forms.Button();
      this.Button7 = new System.Windows.Forms.Button();
      this.RadioButton2 = new System.Windows.Forms.RadioButton();
      this.radioButton1 = new System.Windows.Forms.RadioButton();
      this.button6 = new System.Windows.Forms.Button();
      this.xmlFileTextBox = new System.Windows.Forms.TextBox();
      this.tabControl_ma_mi = new System.Windows.Forms.TabControl();
      this.tabPage1 = new System.Windows.Forms.TabPage();
      this.textBox7 = new System.Windows.Forms.TextBox();
      this.button11 = new System.Windows.Forms.Button();
      this.tabPage2 = new System.Windows.Forms.TabPage();
      this.GZIPCheckBox = new System.Windows.Forms.CheckBox();
      this.comboBox1 = new System.Windows.Forms.ComboBox();
      this.button1 = new System.Windows.Forms.Button();
      this.TabPage_cd_ic_id = new System.Windows.Forms.TabPage();
      this.qiAvailablePageTextBox = new System.Windows.Forms.TextBox();
      this.qiCurrentPageTextBox = new System.Windows.Forms.TextBox();
      this.label12 = new System.Windows.Forms.Label();
      this.label13 = new System.Windows.Forms.Label();
      this.invoiceButton = new System.Windows.Forms.Button();
      this.SupAdoszamTextBox = new System.Windows.Forms.TextBox();
      this.Label14 = new System.Windows.Forms.Label();
      this.indexNumericUpDown = new System.Windows.Forms.NumericUpDown();
      this.label15 = new System.Windows.Forms.Label();
      this.DirectionComboBox = new System.Windows.Forms.ComboBox();
      this.szamlaszamTextBox = new System.Windows.Forms.TextBox();
      this.label16 = new System.Windows.Forms.Label();
      this.TabControl_cd_ic_id = new System.Windows.Forms.TabControl();
      this.tabPage3 = new System.Windows.Forms.TabPage();
      this.Button13 = new System.Windows.Forms.Button();
      this.tabPage4 = new System.Windows.Forms.TabPage();
      this.Button12 = new System.Windows.Forms.Button();
      this.tabPage5 = new System.Windows.Forms.TabPage();
      this.button14 = new System.Windows.Forms.Button();
      this.TabPage_id = new System.Windows.Forms.TabPage();
      this.TabControl_params = new System.Windows.Forms.TabControl();
      this.tabPage7 = new System.Windows.Forms.TabPage();
      this.igDateTimePicker = new System.Windows.Forms.DateTimePicker();
      this.tolDateTimePicker = new System.Windows.Forms.DateTimePicker();
      this.label17 = new System.Windows.Forms.Label();
      this.label18 = new System.Windows.Forms.Label();
      this.tabPage8 = new System.Windows.Forms.TabPage();
      this.TabPage17 = new System.Windows.Forms.TabPage();
      this.TabPage18 = new System.Windows.Forms.TabPage();
      this.label19 = new System.Windows.Forms.Label();
      this.DirectionComboBox2 = new System.Windows.Forms.ComboBox();
      this.TextBox9 = new System.Windows.Forms.TextBox();
      this.TextBox10 = new System.Windows.Forms.TextBox();
      this.label20 = new System.Windows.Forms.Label();
      this.label21 = new System.Windows.Forms.Label();
      this.IndexNumericUpDown2 = new System.Windows.Forms.NumericUpDown();
      this.label22 = new System.Windows.Forms.Label();
      this.button15 = new System.Windows.Forms.Button();
      this.TabPage_tl = new System.Windows.Forms.TabPage();
      this.qtlAvailablePageTextBox = new System.Windows.Forms.TextBox();
      this.qtlCurrentpageTextBox = new System.Windows.Forms.TextBox();
      this.label23 = new System.Windows.Forms.Label();
      this.label24 = new System.Windows.Forms.Label();
      this.TolDateTimePickerQtl = new System.Windows.Forms.DateTimePicker();
      this.IgDateTimePickerQtl = new System.Windows.Forms.DateTimePicker();
      this.label25 = new System.Windows.Forms.Label();
      this.label26 = new System.Windows.Forms.Label();
      this.IndexNumericUpDown3 = new System.Windows.Forms.NumericUpDown();
      this.label27 = new System.Windows.Forms.Label();
      this.Button17 = new System.Windows.Forms.Button();
      this.tabPage_ts = new System.Windows.Forms.TabPage();
      this.TrackingCheckBox = new System.Windows.Forms.CheckBox();
      this.OriginalRequestcheckBox = new System.Windows.Forms.CheckBox();
      this.textBox2 = new System.Windows.Forms.TextBox();
      this.label2 = new System.Windows.Forms.Label();
      this.button2 = new System.Windows.Forms.Button();
      this.tabPage_qt = new System.Windows.Forms.TabPage();
      this.textBox4 = new System.Windows.Forms.TextBox();
      this.label4 = new System.Windows.Forms.Label();
      this.button4 = new System.Windows.Forms.Button();
      this.tabPage_te = new System.Windows.Forms.TabPage();
      this.button3 = new System.Windows.Forms.Button();
      this.TabPage_qsm = new System.Windows.Forms.TabPage();
      this.ServiceMetricsbutton = new System.Windows.Forms.Button();
      this.tabPage_version = new System.Windows.Forms.TabPage();
      this.Button9 = new System.Windows.Forms.Button();
      this.Label6 = new System.Windows.Forms.Label();
      this.Label5 = new System.Windows.Forms.Label();
      this.Label3 = new System.Windows.Forms.Label();
      this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
      this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
      this.tableLayoutPanel1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
      this.tabControlMain.SuspendLayout();
      this.tabPage_ma_mi.SuspendLayout();
      this.tabControl_ma_mi.SuspendLayout();
      this.tabPage1.SuspendLayout();
      this.tabPage2.SuspendLayout();
      this.TabPage_cd_ic_id.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.indexNumericUpDown)).BeginInit();
      this.TabControl_cd_ic_id.SuspendLayout();
      this.tabPage3.SuspendLayout();
      this.tabPage4.SuspendLayout();
      this.tabPage5.SuspendLayout();
      this.TabPage_id.SuspendLayout();
      this.TabControl_params.SuspendLayout();
      this.tabPage7.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.IndexNumericUpDown2)).BeginInit();
      this.TabPage_tl.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.IndexNumericUpDown3)).BeginInit();
      this.tabPage_ts.SuspendLayout();
      this.tabPage_qt.SuspendLayout();
      this.tabPage_te.SuspendLayout();
      this.TabPage_qsm.SuspendLayout();
      this.tabPage_version.SuspendLayout();
      this.SuspendLayout();
      // 
      // tableLayoutPanel1
      // 
      this.tableLayoutPanel1.ColumnCount = 2;
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
      this.tableLayoutPanel1.Controls.Add(this.richTextBox1, 0, 1);
      this.tableLayoutPanel1.Controls.Add(this.richTextBox2, 1, 1);
      this.tableLayoutPanel1.Controls.Add(this.dataGridView1, 0, 2);
      this.tableLayoutPanel1.Controls.Add(this.tabControlMain, 0, 0);
      this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 3;
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 135F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 118F));
      this.tableLayoutPanel1.Size = new System.Drawing.Size(1184, 511);
      this.tableLayoutPanel1.TabIndex = 0;
      // 
      // richTextBox1
      // 
      this.richTextBox1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.richTextBox1.Location = new System.Drawing.Point(3, 138);
      this.richTextBox1.Name = "richTextBox1";
      this.richTextBox1.Size = new System.Drawing.Size(586, 252);
      this.richTextBox1.TabIndex = 0;
      this.richTextBox1.Text = "";
      // 
      // richTextBox2
      // 
      this.richTextBox2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.richTextBox2.Location = new System.Drawing.Point(595, 138);
      this.richTextBox2.Name = "richTextBox2";
      this.richTextBox2.Size = new System.Drawing.Size(586, 252);
      this.richTextBox2.TabIndex = 1;
      this.richTextBox2.Text = "";
      // 
      // dataGridView1
      // 
      this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
      this.tableLayoutPanel1.SetColumnSpan(this.dataGridView1, 2);
      this.dataGridView1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.dataGridView1.Location = new System.Drawing.Point(3, 396);
      this.dataGridView1.Name = "dataGridView1";
      this.dataGridView1.Size = new System.Drawing.Size(1178, 112);
      this.dataGridView1.TabIndex = 2;
      // 
      // tabControlMain
      // 
      this.tableLayoutPanel1.SetColumnSpan(this.tabControlMain, 2);
      this.tabControlMain.Controls.Add(this.tabPage_ma_mi);
      this.tabControlMain.Controls.Add(this.TabPage_cd_ic_id);
      this.tabControlMain.Controls.Add(this.TabPage_id);
      this.tabControlMain.Controls.Add(this.TabPage_tl);
      this.tabControlMain.Controls.Add(this.tabPage_ts);
      this.tabControlMain.Controls.Add(this.tabPage_qt);
      this.tabControlMain.Controls.Add(this.tabPage_te);
      this.tabControlMain.Controls.Add(this.TabPage_qsm);
      this.tabControlMain.Controls.Add(this.tabPage_version);
      this.tabControlMain.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tabControlMain.Location = new System.Drawing.Point(3, 3);
      this.tabControlMain.Name = "tabControlMain";
      this.tabControlMain.SelectedIndex = 0;
      this.tabControlMain.Size = new System.Drawing.Size(1178, 129);
      this.tabControlMain.TabIndex = 3;
      this.tabControlMain.SelectedIndexChanged += new System.EventHandler(this.tabControlMain_SelectedIndexChanged);
      // 
      // tabPage_ma_mi
      // 
      this.tabPage_ma_mi.Controls.Add(this.Button10);
      this.tabPage_ma_mi.Controls.Add(this.Check3rdButton);
      this.tabPage_ma_mi.Controls.Add(this.CheckButton);
      this.tabPage_ma_mi.Controls.Add(this.Button7);
      this.tabPage_ma_mi.Controls.Add(this.RadioButton2);
      this.tabPage_ma_mi.Controls.Add(this.radioButton1);
      this.tabPage_ma_mi.Controls.Add(this.button6);
      this.tabPage_ma_mi.Controls.Add(this.xmlFileTextBox);
      this.tabPage_ma_mi.Controls.Add(this.tabControl_ma_mi);
      this.tabPage_ma_mi.Location = new System.Drawing.Point(4, 22);
      this.tabPage_ma_mi.Name = "tabPage_ma_mi";
      this.tabPage_ma_mi.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage_ma_mi.Size = new System.Drawing.Size(1170, 103);
      this.tabPage_ma_mi.TabIndex = 6;
      this.tabPage_ma_mi.Text = "manageAnnulment/invoice";
      this.tabPage_ma_mi.UseVisualStyleBackColor = true;
      // 
      // Button10
      // 
      this.Button10.Image = global::teszt_c.Properties.Resources.Actions_document_preview_icon;
      this.Button10.Location = new System.Drawing.Point(875, 37);
      this.Button10.Name = "Button10";
      this.Button10.Size = new System.Drawing.Size(39, 34);
      this.Button10.TabIndex = 25;
      this.Button10.Text = "...";
      this.Button10.UseVisualStyleBackColor = true;
      this.Button10.Click += new System.EventHandler(this.Button10_Click);
      // 
      // Check3rdButton
      // 
      this.Check3rdButton.Location = new System.Drawing.Point(919, 55);
      this.Check3rdButton.Name = "Check3rdButton";
      this.Check3rdButton.Size = new System.Drawing.Size(48, 34);
      this.Check3rdButton.TabIndex = 24;
      this.Check3rdButton.Text = "3rd Check";
      this.Check3rdButton.UseVisualStyleBackColor = true;
      this.Check3rdButton.Click += new System.EventHandler(this.Check3rdButton_Click);
      // 
      // CheckButton
      // 
      this.CheckButton.Location = new System.Drawing.Point(919, 16);
      this.CheckButton.Name = "CheckButton";
      this.CheckButton.Size = new System.Drawing.Size(48, 34);
      this.CheckButton.TabIndex = 23;
      this.CheckButton.Text = "Check";
      this.CheckButton.UseVisualStyleBackColor = true;
      this.CheckButton.Click += new System.EventHandler(this.CheckButton_Click);
      // 
      // Button7
      // 
      this.Button7.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.Button7.Image = global::teszt_c.Properties.Resources.xsd;
      this.Button7.Location = new System.Drawing.Point(1092, 21);
      this.Button7.Name = "Button7";
      this.Button7.Size = new System.Drawing.Size(62, 62);
      this.Button7.TabIndex = 22;
      this.Button7.UseVisualStyleBackColor = true;
      this.Button7.Click += new System.EventHandler(this.Button7_Click);
      // 
      // RadioButton2
      // 
      this.RadioButton2.AutoSize = true;
      this.RadioButton2.Location = new System.Drawing.Point(390, 60);
      this.RadioButton2.Name = "RadioButton2";
      this.RadioButton2.Size = new System.Drawing.Size(91, 17);
      this.RadioButton2.TabIndex = 21;
      this.RadioButton2.Text = "XML könyvtár";
      this.RadioButton2.UseVisualStyleBackColor = true;
      // 
      // radioButton1
      // 
      this.radioButton1.AutoSize = true;
      this.radioButton1.Checked = true;
      this.radioButton1.Location = new System.Drawing.Point(391, 35);
      this.radioButton1.Name = "radioButton1";
      this.radioButton1.Size = new System.Drawing.Size(63, 17);
      this.radioButton1.TabIndex = 20;
      this.radioButton1.TabStop = true;
      this.radioButton1.Text = "XML fájl";
      this.radioButton1.UseVisualStyleBackColor = true;
      // 
      // button6
      // 
      this.button6.Location = new System.Drawing.Point(830, 44);
      this.button6.Name = "button6";
      this.button6.Size = new System.Drawing.Size(39, 23);
      this.button6.TabIndex = 19;
      this.button6.Text = "...";
      this.button6.UseVisualStyleBackColor = true;
      this.button6.Click += new System.EventHandler(this.button6_Click);
      // 
      // xmlFileTextBox
      // 
      this.xmlFileTextBox.Location = new System.Drawing.Point(490, 45);
      this.xmlFileTextBox.Name = "xmlFileTextBox";
      this.xmlFileTextBox.Size = new System.Drawing.Size(334, 20);
      this.xmlFileTextBox.TabIndex = 18;
      // 
      // tabControl_ma_mi
      // 
      this.tabControl_ma_mi.Controls.Add(this.tabPage1);
      this.tabControl_ma_mi.Controls.Add(this.tabPage2);
      this.tabControl_ma_mi.Location = new System.Drawing.Point(6, 7);
      this.tabControl_ma_mi.Name = "tabControl_ma_mi";
      this.tabControl_ma_mi.SelectedIndex = 0;
      this.tabControl_ma_mi.Size = new System.Drawing.Size(363, 93);
      this.tabControl_ma_mi.TabIndex = 17;
      // 
      // tabPage1
      // 
      this.tabPage1.Controls.Add(this.textBox7);
      this.tabPage1.Controls.Add(this.button11);
      this.tabPage1.Location = new System.Drawing.Point(4, 22);
      this.tabPage1.Name = "tabPage1";
      this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage1.Size = new System.Drawing.Size(355, 67);
      this.tabPage1.TabIndex = 0;
      this.tabPage1.Text = "manageAnnulment";
      this.tabPage1.UseVisualStyleBackColor = true;
      // 
      // textBox7
      // 
      this.textBox7.Location = new System.Drawing.Point(151, 27);
      this.textBox7.Name = "textBox7";
      this.textBox7.ReadOnly = true;
      this.textBox7.Size = new System.Drawing.Size(100, 20);
      this.textBox7.TabIndex = 13;
      this.textBox7.Text = "ANNUL";
      // 
      // button11
      // 
      this.button11.Location = new System.Drawing.Point(16, 24);
      this.button11.Name = "button11";
      this.button11.Size = new System.Drawing.Size(107, 23);
      this.button11.TabIndex = 12;
      this.button11.Text = "manageAnnulment";
      this.button11.UseVisualStyleBackColor = true;
      this.button11.Click += new System.EventHandler(this.button1_Click);
      // 
      // tabPage2
      // 
      this.tabPage2.Controls.Add(this.GZIPCheckBox);
      this.tabPage2.Controls.Add(this.comboBox1);
      this.tabPage2.Controls.Add(this.button1);
      this.tabPage2.Location = new System.Drawing.Point(4, 22);
      this.tabPage2.Name = "tabPage2";
      this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage2.Size = new System.Drawing.Size(355, 67);
      this.tabPage2.TabIndex = 1;
      this.tabPage2.Text = "manageInvoice";
      this.tabPage2.UseVisualStyleBackColor = true;
      // 
      // GZIPCheckBox
      // 
      this.GZIPCheckBox.AutoSize = true;
      this.GZIPCheckBox.Location = new System.Drawing.Point(269, 25);
      this.GZIPCheckBox.Name = "GZIPCheckBox";
      this.GZIPCheckBox.Size = new System.Drawing.Size(51, 17);
      this.GZIPCheckBox.TabIndex = 9;
      this.GZIPCheckBox.Text = "GZIP";
      this.GZIPCheckBox.UseVisualStyleBackColor = true;
      // 
      // comboBox1
      // 
      this.comboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.comboBox1.FormattingEnabled = true;
      this.comboBox1.Items.AddRange(new object[] {
            "CREATE",
            "MODIFY",
            "STORNO"});
      this.comboBox1.Location = new System.Drawing.Point(127, 23);
      this.comboBox1.Name = "comboBox1";
      this.comboBox1.Size = new System.Drawing.Size(121, 21);
      this.comboBox1.TabIndex = 8;
      // 
      // button1
      // 
      this.button1.Location = new System.Drawing.Point(16, 23);
      this.button1.Name = "button1";
      this.button1.Size = new System.Drawing.Size(100, 23);
      this.button1.TabIndex = 4;
      this.button1.Text = "manageInvoice";
      this.button1.UseVisualStyleBackColor = true;
      this.button1.Click += new System.EventHandler(this.button1_Click);
      // 
      // TabPage_cd_ic_id
      // 
      this.TabPage_cd_ic_id.Controls.Add(this.qiAvailablePageTextBox);
      this.TabPage_cd_ic_id.Controls.Add(this.qiCurrentPageTextBox);
      this.TabPage_cd_ic_id.Controls.Add(this.label12);
      this.TabPage_cd_ic_id.Controls.Add(this.label13);
      this.TabPage_cd_ic_id.Controls.Add(this.invoiceButton);
      this.TabPage_cd_ic_id.Controls.Add(this.SupAdoszamTextBox);
      this.TabPage_cd_ic_id.Controls.Add(this.Label14);
      this.TabPage_cd_ic_id.Controls.Add(this.indexNumericUpDown);
      this.TabPage_cd_ic_id.Controls.Add(this.label15);
      this.TabPage_cd_ic_id.Controls.Add(this.DirectionComboBox);
      this.TabPage_cd_ic_id.Controls.Add(this.szamlaszamTextBox);
      this.TabPage_cd_ic_id.Controls.Add(this.label16);
      this.TabPage_cd_ic_id.Controls.Add(this.TabControl_cd_ic_id);
      this.TabPage_cd_ic_id.Location = new System.Drawing.Point(4, 22);
      this.TabPage_cd_ic_id.Name = "TabPage_cd_ic_id";
      this.TabPage_cd_ic_id.Padding = new System.Windows.Forms.Padding(3);
      this.TabPage_cd_ic_id.Size = new System.Drawing.Size(1170, 103);
      this.TabPage_cd_ic_id.TabIndex = 0;
      this.TabPage_cd_ic_id.Text = "queryInvoiceChainDigest/queryInvoiceCheck/queryInvoiceData";
      this.TabPage_cd_ic_id.UseVisualStyleBackColor = true;
      // 
      // qiAvailablePageTextBox
      // 
      this.qiAvailablePageTextBox.Location = new System.Drawing.Point(1087, 64);
      this.qiAvailablePageTextBox.Name = "qiAvailablePageTextBox";
      this.qiAvailablePageTextBox.ReadOnly = true;
      this.qiAvailablePageTextBox.Size = new System.Drawing.Size(52, 20);
      this.qiAvailablePageTextBox.TabIndex = 48;
      // 
      // qiCurrentPageTextBox
      // 
      this.qiCurrentPageTextBox.Location = new System.Drawing.Point(1087, 25);
      this.qiCurrentPageTextBox.Name = "qiCurrentPageTextBox";
      this.qiCurrentPageTextBox.ReadOnly = true;
      this.qiCurrentPageTextBox.Size = new System.Drawing.Size(52, 20);
      this.qiCurrentPageTextBox.TabIndex = 47;
      // 
      // label12
      // 
      this.label12.AutoSize = true;
      this.label12.Location = new System.Drawing.Point(1004, 67);
      this.label12.Name = "label12";
      this.label12.Size = new System.Drawing.Size(77, 13);
      this.label12.TabIndex = 46;
      this.label12.Text = "availablePage:";
      // 
      // label13
      // 
      this.label13.AutoSize = true;
      this.label13.Location = new System.Drawing.Point(1010, 28);
      this.label13.Name = "label13";
      this.label13.Size = new System.Drawing.Size(71, 13);
      this.label13.TabIndex = 45;
      this.label13.Text = "cuurentPage:";
      // 
      // invoiceButton
      // 
      this.invoiceButton.Location = new System.Drawing.Point(904, 62);
      this.invoiceButton.Name = "invoiceButton";
      this.invoiceButton.Size = new System.Drawing.Size(87, 23);
      this.invoiceButton.TabIndex = 44;
      this.invoiceButton.Text = "Invoice";
      this.invoiceButton.UseVisualStyleBackColor = true;
      this.invoiceButton.Click += new System.EventHandler(this.invoiceButton_Click);
      // 
      // SupAdoszamTextBox
      // 
      this.SupAdoszamTextBox.Enabled = false;
      this.SupAdoszamTextBox.Location = new System.Drawing.Point(761, 47);
      this.SupAdoszamTextBox.Name = "SupAdoszamTextBox";
      this.SupAdoszamTextBox.Size = new System.Drawing.Size(108, 20);
      this.SupAdoszamTextBox.TabIndex = 43;
      // 
      // Label14
      // 
      this.Label14.AutoSize = true;
      this.Label14.Location = new System.Drawing.Point(702, 51);
      this.Label14.Name = "Label14";
      this.Label14.Size = new System.Drawing.Size(53, 13);
      this.Label14.TabIndex = 42;
      this.Label14.Text = "Adószám:";
      // 
      // indexNumericUpDown
      // 
      this.indexNumericUpDown.Enabled = false;
      this.indexNumericUpDown.Location = new System.Drawing.Point(941, 25);
      this.indexNumericUpDown.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.indexNumericUpDown.Name = "indexNumericUpDown";
      this.indexNumericUpDown.Size = new System.Drawing.Size(50, 20);
      this.indexNumericUpDown.TabIndex = 41;
      this.indexNumericUpDown.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
      // 
      // label15
      // 
      this.label15.AutoSize = true;
      this.label15.Location = new System.Drawing.Point(872, 29);
      this.label15.Name = "label15";
      this.label15.Size = new System.Drawing.Size(64, 13);
      this.label15.TabIndex = 40;
      this.label15.Text = "BatchIndex:";
      // 
      // DirectionComboBox
      // 
      this.DirectionComboBox.FormattingEnabled = true;
      this.DirectionComboBox.Items.AddRange(new object[] {
            "Kibocsátott számla",
            "Befogadott számla"});
      this.DirectionComboBox.Location = new System.Drawing.Point(561, 48);
      this.DirectionComboBox.Name = "DirectionComboBox";
      this.DirectionComboBox.Size = new System.Drawing.Size(127, 21);
      this.DirectionComboBox.TabIndex = 39;
      // 
      // szamlaszamTextBox
      // 
      this.szamlaszamTextBox.Location = new System.Drawing.Point(450, 48);
      this.szamlaszamTextBox.Name = "szamlaszamTextBox";
      this.szamlaszamTextBox.Size = new System.Drawing.Size(100, 20);
      this.szamlaszamTextBox.TabIndex = 38;
      // 
      // label16
      // 
      this.label16.AutoSize = true;
      this.label16.Location = new System.Drawing.Point(370, 50);
      this.label16.Name = "label16";
      this.label16.Size = new System.Drawing.Size(77, 13);
      this.label16.TabIndex = 37;
      this.label16.Text = "Számla száma:";
      // 
      // TabControl_cd_ic_id
      // 
      this.TabControl_cd_ic_id.Controls.Add(this.tabPage3);
      this.TabControl_cd_ic_id.Controls.Add(this.tabPage4);
      this.TabControl_cd_ic_id.Controls.Add(this.tabPage5);
      this.TabControl_cd_ic_id.Location = new System.Drawing.Point(5, 3);
      this.TabControl_cd_ic_id.Name = "TabControl_cd_ic_id";
      this.TabControl_cd_ic_id.SelectedIndex = 0;
      this.TabControl_cd_ic_id.Size = new System.Drawing.Size(347, 100);
      this.TabControl_cd_ic_id.TabIndex = 0;
      // 
      // tabPage3
      // 
      this.tabPage3.Controls.Add(this.Button13);
      this.tabPage3.Location = new System.Drawing.Point(4, 22);
      this.tabPage3.Name = "tabPage3";
      this.tabPage3.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage3.Size = new System.Drawing.Size(339, 74);
      this.tabPage3.TabIndex = 0;
      this.tabPage3.Text = "queryInvoiceChainDigest";
      this.tabPage3.UseVisualStyleBackColor = true;
      // 
      // Button13
      // 
      this.Button13.Location = new System.Drawing.Point(100, 26);
      this.Button13.Name = "Button13";
      this.Button13.Size = new System.Drawing.Size(138, 23);
      this.Button13.TabIndex = 17;
      this.Button13.Text = "queryInvoiceChainDigest";
      this.Button13.UseVisualStyleBackColor = true;
      this.Button13.Click += new System.EventHandler(this.button1_Click);
      // 
      // tabPage4
      // 
      this.tabPage4.Controls.Add(this.Button12);
      this.tabPage4.Location = new System.Drawing.Point(4, 22);
      this.tabPage4.Name = "tabPage4";
      this.tabPage4.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage4.Size = new System.Drawing.Size(339, 74);
      this.tabPage4.TabIndex = 1;
      this.tabPage4.Text = "queryInvoiceCheck";
      this.tabPage4.UseVisualStyleBackColor = true;
      // 
      // Button12
      // 
      this.Button12.Location = new System.Drawing.Point(115, 26);
      this.Button12.Name = "Button12";
      this.Button12.Size = new System.Drawing.Size(108, 23);
      this.Button12.TabIndex = 10;
      this.Button12.Text = "queryInvoiceCheck";
      this.Button12.UseVisualStyleBackColor = true;
      this.Button12.Click += new System.EventHandler(this.button1_Click);
      // 
      // tabPage5
      // 
      this.tabPage5.Controls.Add(this.button14);
      this.tabPage5.Location = new System.Drawing.Point(4, 22);
      this.tabPage5.Name = "tabPage5";
      this.tabPage5.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage5.Size = new System.Drawing.Size(339, 74);
      this.tabPage5.TabIndex = 2;
      this.tabPage5.Text = "queryInvoiceData";
      this.tabPage5.UseVisualStyleBackColor = true;
      // 
      // button14
      // 
      this.button14.Location = new System.Drawing.Point(119, 26);
      this.button14.Name = "button14";
      this.button14.Size = new System.Drawing.Size(100, 23);
      this.button14.TabIndex = 5;
      this.button14.Text = "queryInvoiceData";
      this.button14.UseVisualStyleBackColor = true;
      this.button14.Click += new System.EventHandler(this.button1_Click);
      // 
      // TabPage_id
      // 
      this.TabPage_id.Controls.Add(this.TabControl_params);
      this.TabPage_id.Controls.Add(this.label19);
      this.TabPage_id.Controls.Add(this.DirectionComboBox2);
      this.TabPage_id.Controls.Add(this.TextBox9);
      this.TabPage_id.Controls.Add(this.TextBox10);
      this.TabPage_id.Controls.Add(this.label20);
      this.TabPage_id.Controls.Add(this.label21);
      this.TabPage_id.Controls.Add(this.IndexNumericUpDown2);
      this.TabPage_id.Controls.Add(this.label22);
      this.TabPage_id.Controls.Add(this.button15);
      this.TabPage_id.Location = new System.Drawing.Point(4, 22);
      this.TabPage_id.Name = "TabPage_id";
      this.TabPage_id.Padding = new System.Windows.Forms.Padding(3);
      this.TabPage_id.Size = new System.Drawing.Size(1170, 103);
      this.TabPage_id.TabIndex = 7;
      this.TabPage_id.Text = "queryInvoiceDigest";
      this.TabPage_id.UseVisualStyleBackColor = true;
      // 
      // TabControl_params
      // 
      this.TabControl_params.Controls.Add(this.tabPage7);
      this.TabControl_params.Controls.Add(this.tabPage8);
      this.TabControl_params.Controls.Add(this.TabPage17);
      this.TabControl_params.Controls.Add(this.TabPage18);
      this.TabControl_params.Location = new System.Drawing.Point(139, 2);
      this.TabControl_params.Name = "TabControl_params";
      this.TabControl_params.SelectedIndex = 0;
      this.TabControl_params.Size = new System.Drawing.Size(345, 100);
      this.TabControl_params.TabIndex = 53;
      // 
      // tabPage7
      // 
      this.tabPage7.Controls.Add(this.igDateTimePicker);
      this.tabPage7.Controls.Add(this.tolDateTimePicker);
      this.tabPage7.Controls.Add(this.label17);
      this.tabPage7.Controls.Add(this.label18);
      this.tabPage7.Location = new System.Drawing.Point(4, 22);
      this.tabPage7.Name = "tabPage7";
      this.tabPage7.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage7.Size = new System.Drawing.Size(337, 74);
      this.tabPage7.TabIndex = 0;
      this.tabPage7.Text = "mandatory";
      this.tabPage7.UseVisualStyleBackColor = true;
      // 
      // igDateTimePicker
      // 
      this.igDateTimePicker.Location = new System.Drawing.Point(75, 42);
      this.igDateTimePicker.Name = "igDateTimePicker";
      this.igDateTimePicker.Size = new System.Drawing.Size(130, 20);
      this.igDateTimePicker.TabIndex = 38;
      // 
      // tolDateTimePicker
      // 
      this.tolDateTimePicker.Location = new System.Drawing.Point(75, 8);
      this.tolDateTimePicker.Name = "tolDateTimePicker";
      this.tolDateTimePicker.Size = new System.Drawing.Size(130, 20);
      this.tolDateTimePicker.TabIndex = 39;
      // 
      // label17
      // 
      this.label17.AutoSize = true;
      this.label17.Location = new System.Drawing.Point(48, 46);
      this.label17.Name = "label17";
      this.label17.Size = new System.Drawing.Size(21, 13);
      this.label17.TabIndex = 36;
      this.label17.Text = "-ig:";
      // 
      // label18
      // 
      this.label18.AutoSize = true;
      this.label18.Location = new System.Drawing.Point(18, 10);
      this.label18.Name = "label18";
      this.label18.Size = new System.Drawing.Size(51, 13);
      this.label18.TabIndex = 37;
      this.label18.Text = "Kelte -tól:";
      // 
      // tabPage8
      // 
      this.tabPage8.Location = new System.Drawing.Point(4, 22);
      this.tabPage8.Name = "tabPage8";
      this.tabPage8.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage8.Size = new System.Drawing.Size(337, 74);
      this.tabPage8.TabIndex = 1;
      this.tabPage8.Text = "additional";
      this.tabPage8.UseVisualStyleBackColor = true;
      // 
      // TabPage17
      // 
      this.TabPage17.Location = new System.Drawing.Point(4, 22);
      this.TabPage17.Name = "TabPage17";
      this.TabPage17.Padding = new System.Windows.Forms.Padding(3);
      this.TabPage17.Size = new System.Drawing.Size(337, 74);
      this.TabPage17.TabIndex = 2;
      this.TabPage17.Text = "relational";
      this.TabPage17.UseVisualStyleBackColor = true;
      // 
      // TabPage18
      // 
      this.TabPage18.Location = new System.Drawing.Point(4, 22);
      this.TabPage18.Name = "TabPage18";
      this.TabPage18.Padding = new System.Windows.Forms.Padding(3);
      this.TabPage18.Size = new System.Drawing.Size(337, 74);
      this.TabPage18.TabIndex = 3;
      this.TabPage18.Text = "transaction";
      this.TabPage18.UseVisualStyleBackColor = true;
      // 
      // label19
      // 
      this.label19.AutoSize = true;
      this.label19.Location = new System.Drawing.Point(653, 61);
      this.label19.Name = "label19";
      this.label19.Size = new System.Drawing.Size(33, 13);
      this.label19.TabIndex = 52;
      this.label19.Text = "Irány:";
      // 
      // DirectionComboBox2
      // 
      this.DirectionComboBox2.FormattingEnabled = true;
      this.DirectionComboBox2.Items.AddRange(new object[] {
            "Kibocsátott számla",
            "Befogadott számla"});
      this.DirectionComboBox2.Location = new System.Drawing.Point(703, 58);
      this.DirectionComboBox2.Name = "DirectionComboBox2";
      this.DirectionComboBox2.Size = new System.Drawing.Size(127, 21);
      this.DirectionComboBox2.TabIndex = 51;
      // 
      // TextBox9
      // 
      this.TextBox9.Location = new System.Drawing.Point(938, 55);
      this.TextBox9.Name = "TextBox9";
      this.TextBox9.ReadOnly = true;
      this.TextBox9.Size = new System.Drawing.Size(52, 20);
      this.TextBox9.TabIndex = 50;
      // 
      // TextBox10
      // 
      this.TextBox10.Location = new System.Drawing.Point(938, 16);
      this.TextBox10.Name = "TextBox10";
      this.TextBox10.ReadOnly = true;
      this.TextBox10.Size = new System.Drawing.Size(52, 20);
      this.TextBox10.TabIndex = 49;
      // 
      // label20
      // 
      this.label20.AutoSize = true;
      this.label20.Location = new System.Drawing.Point(855, 58);
      this.label20.Name = "label20";
      this.label20.Size = new System.Drawing.Size(77, 13);
      this.label20.TabIndex = 48;
      this.label20.Text = "availablePage:";
      // 
      // label21
      // 
      this.label21.AutoSize = true;
      this.label21.Location = new System.Drawing.Point(861, 19);
      this.label21.Name = "label21";
      this.label21.Size = new System.Drawing.Size(71, 13);
      this.label21.TabIndex = 47;
      this.label21.Text = "cuurentPage:";
      // 
      // IndexNumericUpDown2
      // 
      this.IndexNumericUpDown2.Location = new System.Drawing.Point(703, 22);
      this.IndexNumericUpDown2.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.IndexNumericUpDown2.Name = "IndexNumericUpDown2";
      this.IndexNumericUpDown2.Size = new System.Drawing.Size(50, 20);
      this.IndexNumericUpDown2.TabIndex = 46;
      this.IndexNumericUpDown2.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
      // 
      // label22
      // 
      this.label22.AutoSize = true;
      this.label22.Location = new System.Drawing.Point(634, 26);
      this.label22.Name = "label22";
      this.label22.Size = new System.Drawing.Size(61, 13);
      this.label22.TabIndex = 45;
      this.label22.Text = "Lap száma:";
      // 
      // button15
      // 
      this.button15.Location = new System.Drawing.Point(14, 32);
      this.button15.Name = "button15";
      this.button15.Size = new System.Drawing.Size(110, 23);
      this.button15.TabIndex = 44;
      this.button15.Text = "queryInvoiceDigest";
      this.button15.UseVisualStyleBackColor = true;
      this.button15.Click += new System.EventHandler(this.button1_Click);
      // 
      // TabPage_tl
      // 
      this.TabPage_tl.Controls.Add(this.qtlAvailablePageTextBox);
      this.TabPage_tl.Controls.Add(this.qtlCurrentpageTextBox);
      this.TabPage_tl.Controls.Add(this.label23);
      this.TabPage_tl.Controls.Add(this.label24);
      this.TabPage_tl.Controls.Add(this.TolDateTimePickerQtl);
      this.TabPage_tl.Controls.Add(this.IgDateTimePickerQtl);
      this.TabPage_tl.Controls.Add(this.label25);
      this.TabPage_tl.Controls.Add(this.label26);
      this.TabPage_tl.Controls.Add(this.IndexNumericUpDown3);
      this.TabPage_tl.Controls.Add(this.label27);
      this.TabPage_tl.Controls.Add(this.Button17);
      this.TabPage_tl.Location = new System.Drawing.Point(4, 22);
      this.TabPage_tl.Name = "TabPage_tl";
      this.TabPage_tl.Size = new System.Drawing.Size(1170, 103);
      this.TabPage_tl.TabIndex = 9;
      this.TabPage_tl.Text = "queryTransactionList";
      this.TabPage_tl.UseVisualStyleBackColor = true;
      // 
      // qtlAvailablePageTextBox
      // 
      this.qtlAvailablePageTextBox.Location = new System.Drawing.Point(623, 62);
      this.qtlAvailablePageTextBox.Name = "qtlAvailablePageTextBox";
      this.qtlAvailablePageTextBox.ReadOnly = true;
      this.qtlAvailablePageTextBox.Size = new System.Drawing.Size(52, 20);
      this.qtlAvailablePageTextBox.TabIndex = 61;
      // 
      // qtlCurrentpageTextBox
      // 
      this.qtlCurrentpageTextBox.Location = new System.Drawing.Point(623, 23);
      this.qtlCurrentpageTextBox.Name = "qtlCurrentpageTextBox";
      this.qtlCurrentpageTextBox.ReadOnly = true;
      this.qtlCurrentpageTextBox.Size = new System.Drawing.Size(52, 20);
      this.qtlCurrentpageTextBox.TabIndex = 60;
      // 
      // label23
      // 
      this.label23.AutoSize = true;
      this.label23.Location = new System.Drawing.Point(540, 65);
      this.label23.Name = "label23";
      this.label23.Size = new System.Drawing.Size(77, 13);
      this.label23.TabIndex = 59;
      this.label23.Text = "availablePage:";
      // 
      // label24
      // 
      this.label24.AutoSize = true;
      this.label24.Location = new System.Drawing.Point(546, 26);
      this.label24.Name = "label24";
      this.label24.Size = new System.Drawing.Size(71, 13);
      this.label24.TabIndex = 58;
      this.label24.Text = "cuurentPage:";
      // 
      // TolDateTimePickerQtl
      // 
      this.TolDateTimePickerQtl.CustomFormat = "";
      this.TolDateTimePickerQtl.Location = new System.Drawing.Point(223, 20);
      this.TolDateTimePickerQtl.Name = "TolDateTimePickerQtl";
      this.TolDateTimePickerQtl.Size = new System.Drawing.Size(130, 20);
      this.TolDateTimePickerQtl.TabIndex = 57;
      // 
      // IgDateTimePickerQtl
      // 
      this.IgDateTimePickerQtl.Location = new System.Drawing.Point(223, 54);
      this.IgDateTimePickerQtl.Name = "IgDateTimePickerQtl";
      this.IgDateTimePickerQtl.Size = new System.Drawing.Size(130, 20);
      this.IgDateTimePickerQtl.TabIndex = 56;
      // 
      // label25
      // 
      this.label25.AutoSize = true;
      this.label25.Location = new System.Drawing.Point(166, 22);
      this.label25.Name = "label25";
      this.label25.Size = new System.Drawing.Size(51, 13);
      this.label25.TabIndex = 55;
      this.label25.Text = "Kelte -tól:";
      // 
      // label26
      // 
      this.label26.AutoSize = true;
      this.label26.Location = new System.Drawing.Point(196, 58);
      this.label26.Name = "label26";
      this.label26.Size = new System.Drawing.Size(21, 13);
      this.label26.TabIndex = 54;
      this.label26.Text = "-ig:";
      // 
      // IndexNumericUpDown3
      // 
      this.IndexNumericUpDown3.Location = new System.Drawing.Point(466, 36);
      this.IndexNumericUpDown3.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.IndexNumericUpDown3.Name = "IndexNumericUpDown3";
      this.IndexNumericUpDown3.Size = new System.Drawing.Size(50, 20);
      this.IndexNumericUpDown3.TabIndex = 53;
      this.IndexNumericUpDown3.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
      // 
      // label27
      // 
      this.label27.AutoSize = true;
      this.label27.Location = new System.Drawing.Point(397, 40);
      this.label27.Name = "label27";
      this.label27.Size = new System.Drawing.Size(61, 13);
      this.label27.TabIndex = 52;
      this.label27.Text = "Lap száma:";
      // 
      // Button17
      // 
      this.Button17.Location = new System.Drawing.Point(17, 33);
      this.Button17.Name = "Button17";
      this.Button17.Size = new System.Drawing.Size(110, 23);
      this.Button17.TabIndex = 51;
      this.Button17.Text = "queryTransactionList";
      this.Button17.UseVisualStyleBackColor = true;
      this.Button17.Click += new System.EventHandler(this.button1_Click);
      // 
      // tabPage_ts
      // 
      this.tabPage_ts.Controls.Add(this.TrackingCheckBox);
      this.tabPage_ts.Controls.Add(this.OriginalRequestcheckBox);
      this.tabPage_ts.Controls.Add(this.textBox2);
      this.tabPage_ts.Controls.Add(this.label2);
      this.tabPage_ts.Controls.Add(this.button2);
      this.tabPage_ts.Location = new System.Drawing.Point(4, 22);
      this.tabPage_ts.Name = "tabPage_ts";
      this.tabPage_ts.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage_ts.Size = new System.Drawing.Size(1170, 103);
      this.tabPage_ts.TabIndex = 4;
      this.tabPage_ts.Text = "queryTransactionStatus";
      this.tabPage_ts.UseVisualStyleBackColor = true;
      // 
      // TrackingCheckBox
      // 
      this.TrackingCheckBox.AutoSize = true;
      this.TrackingCheckBox.Location = new System.Drawing.Point(511, 42);
      this.TrackingCheckBox.Name = "TrackingCheckBox";
      this.TrackingCheckBox.Size = new System.Drawing.Size(95, 17);
      this.TrackingCheckBox.TabIndex = 14;
      this.TrackingCheckBox.Text = "E-mail követés";
      this.TrackingCheckBox.UseVisualStyleBackColor = true;
      // 
      // OriginalRequestcheckBox
      // 
      this.OriginalRequestcheckBox.AutoSize = true;
      this.OriginalRequestcheckBox.Location = new System.Drawing.Point(393, 42);
      this.OriginalRequestcheckBox.Name = "OriginalRequestcheckBox";
      this.OriginalRequestcheckBox.Size = new System.Drawing.Size(101, 17);
      this.OriginalRequestcheckBox.TabIndex = 13;
      this.OriginalRequestcheckBox.Text = "OriginalRequest";
      this.OriginalRequestcheckBox.UseVisualStyleBackColor = true;
      // 
      // textBox2
      // 
      this.textBox2.Location = new System.Drawing.Point(257, 40);
      this.textBox2.Name = "textBox2";
      this.textBox2.Size = new System.Drawing.Size(118, 20);
      this.textBox2.TabIndex = 12;
      // 
      // label2
      // 
      this.label2.AutoSize = true;
      this.label2.Location = new System.Drawing.Point(168, 44);
      this.label2.Name = "label2";
      this.label2.Size = new System.Drawing.Size(77, 13);
      this.label2.TabIndex = 11;
      this.label2.Text = "Tranzakció ID:";
      // 
      // button2
      // 
      this.button2.Location = new System.Drawing.Point(35, 39);
      this.button2.Name = "button2";
      this.button2.Size = new System.Drawing.Size(120, 23);
      this.button2.TabIndex = 10;
      this.button2.Text = "queryTransactionStatus";
      this.button2.UseVisualStyleBackColor = true;
      this.button2.Click += new System.EventHandler(this.button1_Click);
      // 
      // tabPage_qt
      // 
      this.tabPage_qt.Controls.Add(this.textBox4);
      this.tabPage_qt.Controls.Add(this.label4);
      this.tabPage_qt.Controls.Add(this.button4);
      this.tabPage_qt.Location = new System.Drawing.Point(4, 22);
      this.tabPage_qt.Name = "tabPage_qt";
      this.tabPage_qt.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage_qt.Size = new System.Drawing.Size(1170, 103);
      this.tabPage_qt.TabIndex = 8;
      this.tabPage_qt.Text = "queryTaxPayer";
      this.tabPage_qt.UseVisualStyleBackColor = true;
      // 
      // textBox4
      // 
      this.textBox4.Location = new System.Drawing.Point(234, 49);
      this.textBox4.Name = "textBox4";
      this.textBox4.Size = new System.Drawing.Size(100, 20);
      this.textBox4.TabIndex = 8;
      // 
      // label4
      // 
      this.label4.AutoSize = true;
      this.label4.Location = new System.Drawing.Point(145, 50);
      this.label4.Name = "label4";
      this.label4.Size = new System.Drawing.Size(53, 13);
      this.label4.TabIndex = 7;
      this.label4.Text = "Adószám:";
      // 
      // button4
      // 
      this.button4.Location = new System.Drawing.Point(32, 43);
      this.button4.Name = "button4";
      this.button4.Size = new System.Drawing.Size(100, 23);
      this.button4.TabIndex = 6;
      this.button4.Text = "queryTaxPayer";
      this.button4.UseVisualStyleBackColor = true;
      this.button4.Click += new System.EventHandler(this.button1_Click);
      // 
      // tabPage_te
      // 
      this.tabPage_te.Controls.Add(this.button3);
      this.tabPage_te.Location = new System.Drawing.Point(4, 22);
      this.tabPage_te.Name = "tabPage_te";
      this.tabPage_te.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage_te.Size = new System.Drawing.Size(1170, 103);
      this.tabPage_te.TabIndex = 1;
      this.tabPage_te.Text = "tokenExchange";
      this.tabPage_te.UseVisualStyleBackColor = true;
      // 
      // button3
      // 
      this.button3.Location = new System.Drawing.Point(25, 40);
      this.button3.Name = "button3";
      this.button3.Size = new System.Drawing.Size(100, 23);
      this.button3.TabIndex = 4;
      this.button3.Text = "tokenExchange";
      this.button3.UseVisualStyleBackColor = true;
      this.button3.Click += new System.EventHandler(this.button1_Click);
      // 
      // TabPage_qsm
      // 
      this.TabPage_qsm.Controls.Add(this.ServiceMetricsbutton);
      this.TabPage_qsm.Location = new System.Drawing.Point(4, 22);
      this.TabPage_qsm.Name = "TabPage_qsm";
      this.TabPage_qsm.Padding = new System.Windows.Forms.Padding(3);
      this.TabPage_qsm.Size = new System.Drawing.Size(1170, 103);
      this.TabPage_qsm.TabIndex = 3;
      this.TabPage_qsm.Text = "queryServiceMetrics";
      this.TabPage_qsm.UseVisualStyleBackColor = true;
      // 
      // ServiceMetricsbutton
      // 
      this.ServiceMetricsbutton.Location = new System.Drawing.Point(1031, 40);
      this.ServiceMetricsbutton.Name = "ServiceMetricsbutton";
      this.ServiceMetricsbutton.Size = new System.Drawing.Size(75, 23);
      this.ServiceMetricsbutton.TabIndex = 0;
      this.ServiceMetricsbutton.Text = "ServiceMetrics";
      this.ServiceMetricsbutton.UseVisualStyleBackColor = true;
      this.ServiceMetricsbutton.Click += new System.EventHandler(this.ServiceMetricsbutton_Click);
      // 
      // tabPage_version
      // 
      this.tabPage_version.Controls.Add(this.Button9);
      this.tabPage_version.Controls.Add(this.Label6);
      this.tabPage_version.Controls.Add(this.Label5);
      this.tabPage_version.Controls.Add(this.Label3);
      this.tabPage_version.Location = new System.Drawing.Point(4, 22);
      this.tabPage_version.Name = "tabPage_version";
      this.tabPage_version.Padding = new System.Windows.Forms.Padding(3);
      this.tabPage_version.Size = new System.Drawing.Size(1170, 103);
      this.tabPage_version.TabIndex = 2;
      this.tabPage_version.Text = "Version";
      this.tabPage_version.UseVisualStyleBackColor = true;
      // 
      // Button9
      // 
      this.Button9.Location = new System.Drawing.Point(284, 38);
      this.Button9.Name = "Button9";
      this.Button9.Size = new System.Drawing.Size(75, 23);
      this.Button9.TabIndex = 10;
      this.Button9.Text = "Beállítások";
      this.Button9.UseVisualStyleBackColor = true;
      this.Button9.Click += new System.EventHandler(this.Button9_Click);
      // 
      // Label6
      // 
      this.Label6.AutoSize = true;
      this.Label6.Location = new System.Drawing.Point(32, 68);
      this.Label6.Name = "Label6";
      this.Label6.Size = new System.Drawing.Size(39, 13);
      this.Label6.TabIndex = 9;
      this.Label6.Text = "Label6";
      // 
      // Label5
      // 
      this.Label5.AutoSize = true;
      this.Label5.Location = new System.Drawing.Point(32, 43);
      this.Label5.Name = "Label5";
      this.Label5.Size = new System.Drawing.Size(39, 13);
      this.Label5.TabIndex = 8;
      this.Label5.Text = "Label5";
      // 
      // Label3
      // 
      this.Label3.AutoSize = true;
      this.Label3.Location = new System.Drawing.Point(32, 18);
      this.Label3.Name = "Label3";
      this.Label3.Size = new System.Drawing.Size(39, 13);
      this.Label3.TabIndex = 7;
      this.Label3.Text = "Label3";
      // 
      // openFileDialog1
      // 
      this.openFileDialog1.FileName = "openFileDialog1";
      // 
      // Main
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(1184, 511);
      this.Controls.Add(this.tableLayoutPanel1);
      this.Name = "Main";
      this.Text = "Onlineszamla példaprogram C# .NET";
      this.tableLayoutPanel1.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
      this.tabControlMain.ResumeLayout(false);
      this.tabPage_ma_mi.ResumeLayout(false);
      this.tabPage_ma_mi.PerformLayout();
      this.tabControl_ma_mi.ResumeLayout(false);
      this.tabPage1.ResumeLayout(false);
      this.tabPage1.PerformLayout();
      this.tabPage2.ResumeLayout(false);
      this.tabPage2.PerformLayout();
      this.TabPage_cd_ic_id.ResumeLayout(false);
      this.TabPage_cd_ic_id.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.indexNumericUpDown)).EndInit();
      this.TabControl_cd_ic_id.ResumeLayout(false);
      this.tabPage3.ResumeLayout(false);
      this.tabPage4.ResumeLayout(false);
      this.tabPage5.ResumeLayout(false);
      this.TabPage_id.ResumeLayout(false);
      this.TabPage_id.PerformLayout();
      this.TabControl_params.ResumeLayout(false);
      this.tabPage7.ResumeLayout(false);
      this.tabPage7.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.IndexNumericUpDown2)).EndInit();
      this.TabPage_tl.ResumeLayout(false);
      this.TabPage_tl.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.IndexNumericUpDown3)).EndInit();
      this.tabPage_ts.ResumeLayout(false);
      this.tabPage_ts.PerformLayout();
      this.tabPage_qt.ResumeLayout(false);
      this.tabPage_qt.PerformLayout();
      this.tabPage_te.ResumeLayout(false);
      this.TabPage_qsm.ResumeLayout(false);
      this.tabPage_version.ResumeLayout(false);
      this.tabPage_version.PerformLayout();
      this.ResumeLayout(false);

    }
    #endregion

  }
}
