/*
 * Checks the core library directly: setting properties along a dotted path from strings, the
 * schema validator's error message, the error answer a request gets when nothing answers, and
 * invoice XML built from a dataset. Utils.Initparams runs before and after each test, so settings
 * a test changes, such as the base address, don't reach the next one. The two invoice tests share
 * SampleInvoice and Generate. SampleInvoice fills a DataSet through the get_invoice_datas stored
 * procedure. Generate turns that DataSet into XML with the basic dictionary, requires it to pass
 * the schema, and parses it for the assertions.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using OnlineSzamla;
using Xunit;

namespace OnlineSzamla.Tests
{
  /// <summary>The rules of the core library that the program and the dialogs rest on.</summary>
  public class CoreTests : IDisposable
  {
    /// <summary>
    /// The invoice-data namespace, joined with local names to find elements such as lineNumber and
    /// summaryByVatRate in the generated XML.
    /// </summary>
    private static readonly XNamespace data = Ns.Data;

    public CoreTests()
    {
      // xUnit makes a new instance for each test, so this runs before every test and each starts
      // from freshly loaded settings.
      Utils.Initparams();
    }

    public void Dispose()
    {
      // Runs again after each test, so the changed base address of the transport test does not
      // carry into later test classes.
      Utils.Initparams();
    }

    [Fact]
    public void SetPropertyEx_CreatesTheObjectsOnThePathAndConvertsStrings()
    {
      SzlaQueryInvoiceDigestrequest request = new SzlaQueryInvoiceDigestrequest();
      // Creates invoiceQueryParams and additionalQueryParams on the way down, and reads the string
      // "1" as the enum's numeric value, which the assertion shows is CASH; the matching Specified
      // flag is set as well.
      Utils.SetPropertyEx(request, "invoiceQueryParams.additionalQueryParams.paymentMethod", "1", true);
      Assert.Equal(PaymentMethodType.CASH, request.invoiceQueryParams.additionalQueryParams.paymentMethod);
      Assert.True(request.invoiceQueryParams.additionalQueryParams.paymentMethodSpecified);
      // An enum name is accepted too, and in lower case: "card" becomes CARD.
      Utils.SetPropertyEx(request, "invoiceQueryParams.additionalQueryParams.paymentMethod", "card", true);
      Assert.Equal(PaymentMethodType.CARD, request.invoiceQueryParams.additionalQueryParams.paymentMethod);
      // A date string is converted to DateTime at the end of a path three objects deep.
      Utils.SetPropertyEx(request, "invoiceQueryParams.mandatoryQueryParams.invoiceIssueDate.dateTo", "2020-11-11", true);
      Assert.Equal(new DateTime(2020, 11, 11), request.invoiceQueryParams.mandatoryQueryParams.invoiceIssueDate.dateTo);
      Utils.SetPropertyEx(request, "page", "3", true);
      Assert.Equal(3, request.page);
    }

    [Fact]
    public void Validation_ReportsMalformedXmlWithItsLine()
    {
      // The second line of the input holds only an unclosed tag, so the message begins with that
      // line number, 2, followed by ". sor".
      Assert.StartsWith("2. sor", Utils.XsdXmlStringSchemaValidate("<?xml version=\"1.0\"?>\n<", Utils.XSDFilePath));
    }

    [Fact]
    public void NoAnswer_GivesAnErrorAnswerHoldingTheTransportError()
    {
      // Points requests at a port where nothing listens, so Send fails before any answer arrives;
      // Dispose restores the address.
      Utils.Settings.BaseAddress = "http://127.0.0.1:1/";
      SzlaQueryTaxpayer request = new SzlaQueryTaxpayer();
      request.SetTaxNumber("12345678");
      request.Send(request.GenXML());
      // No answer was read, yet writeErrorMessages still yields exactly one message, with the
      // TRANSPORT_ERROR prefix, and the history ends with the operation name and ERROR.
      Assert.Null(request.response);
      Assert.StartsWith("TRANSPORT_ERROR: ", Utils.writeErrorMessages(request).Single().Value);
      Assert.EndsWith(" queryTaxpayer ERROR" + Environment.NewLine, Utils.History);
    }

    /// <summary>The sample invoice as frmGenXML's MSSQL source reads it from the SQL Server stand-in.</summary>
    private static DataSet SampleInvoice()
    {
      // The adapter fills one table per result set: table 0 holds the row with the ceredeti,
      // lmodnomaster and nmodindex columns, and table 1 holds the unitofmeasure column.
      using (SqlConnection connection = new SqlConnection(Utils.Settings.ConnectionString))
      {
        SqlCommand command = new SqlCommand("get_invoice_datas", connection) { CommandType = CommandType.StoredProcedure };
        command.Parameters.AddWithValue("@id", 1);
        command.Parameters.AddWithValue("@szamlaszam", "SZ-2026-0001");
        DataSet ds = new DataSet();
        new SqlDataAdapter(command).Fill(ds);
        return ds;
      }
    }

    /// <summary>
    /// Loads the basic dictionary from the output folder and builds the XML for the given
    /// operation; the test fails unless the validator returns "XML OK", so every invoice assertion
    /// reads schema-valid output.
    /// </summary>
    private static XDocument Generate(DataSet ds, ManageInvoiceOperationType operation)
    {
      InvoiceData generator = new InvoiceData();
      generator.LoadInvoiceDictionary(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InvoiceDefs/alap_dict.xml"));
      string xml = generator.CreateInvoiceXML(ds, operation);
      Assert.Equal("XML OK", Utils.XsdXmlStringSchemaValidate(xml, Utils.XSDFilePath));
      return XDocument.Parse(xml);
    }

    [Fact]
    public void CreateInvoiceXML_RepeatsLinesAndRatesPerRow()
    {
      XDocument invoice = Generate(SampleInvoice(), ManageInvoiceOperationType.CREATE);
      // The sample's line table yields lineNumber 1 and 2, and its two rates yield two
      // summaryByVatRate groups, in row order.
      Assert.Equal(new[] { "1", "2" }, invoice.Descendants(data + "lineNumber").Select(e => e.Value));
      Assert.Equal(new[] { "0.27", "0.05" }, invoice.Descendants(data + "summaryByVatRate").Select(e => e.Element(data + "vatRate").Value));
      Assert.Equal("250000", invoice.Descendants(data + "invoiceNetAmountHUF").Single().Value);
      Assert.Equal("12345678", invoice.Descendants(XName.Get("taxpayerId", Ns.Base)).First().Value);
      // A CREATE built from this data carries no invoiceReference.
      Assert.Empty(invoice.Descendants(data + "invoiceReference"));
    }

    [Fact]
    public void CreateInvoiceXML_ReferenceOnlyForAModification_MissingColumnLeftOut()
    {
      DataSet ds = SampleInvoice();
      // Fills the header row's reference fields so that the MODIFY output includes an
      // originalInvoiceNumber with this value.
      ds.Tables[0].Rows[0]["ceredeti"] = "SZ-2026-0000";
      ds.Tables[0].Rows[0]["lmodnomaster"] = 0;
      ds.Tables[0].Rows[0]["nmodindex"] = 1;
      // With the column gone, the generator leaves unitOfMeasure out instead of failing, and
      // Generate's schema check still passes.
      ds.Tables[1].Columns.Remove("unitofmeasure");
      XDocument invoice = Generate(ds, ManageInvoiceOperationType.MODIFY);
      Assert.Equal("SZ-2026-0000", invoice.Descendants(data + "originalInvoiceNumber").Single().Value);
      Assert.Empty(invoice.Descendants(data + "unitOfMeasure"));
    }
  }
}
