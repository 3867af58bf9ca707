/*
 * Builds each request class's XML without sending it, and compares the part after software with
 * the element order the service expects. It also feeds each class a hand-written answer through
 * its non-public ReadResponse and checks the members callers read. Body keeps the root's name and
 * the elements after software, and strips the API namespace declaration from them. AssertSigned
 * recomputes the password hash as SHA-512, and the signature as BouncyCastle SHA3-512 over request
 * id, UTC timestamp, a fixed string and the operation digests. Answer takes the response root name
 * from the class's XmlRoot attribute, so one helper serves every request class.
 */
using System;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;
using OnlineSzamla;
using Org.BouncyCastle.Crypto.Digests;
using Xunit;

namespace OnlineSzamla.Tests
{
  /// <summary>
  /// Each operation class's request as the service's interface lays it out, and its answer read
  /// into the members that Main.cs and frmGenXML use; answers written here.
  /// </summary>
  public class RequestTests
  {
    /// <summary>
    /// Namespace of requestId, timestamp, passwordHash and requestSignature.
    /// </summary>
    private static readonly XNamespace common = Ns.Common;

    public RequestTests()
    {
      // Reloads settings before each test, since AssertSigned expects the configured credentials.
      Utils.Initparams();
    }

    /// <summary>The root's name, then the operation's own elements, after software.</summary>
    private static string Body(XElement request)
    {
      // Example: <X><a/><software/><b>1</b></X> gives "X:<b>1</b>". Each serialized child repeats
      // the API xmlns, which Replace removes. With no software element, SkipWhile skips everything
      // and only "X:" remains.
      return request.Name.LocalName + ":" + string.Concat(request.Elements().SkipWhile(e => e.Name.LocalName != "software").Skip(1)
        .Select(e => e.ToString(SaveOptions.DisableFormatting))).Replace(" xmlns=\"" + Ns.Api + "\"", "");
    }

    private static string Body(SzlaRequest request)
    {
      return Body(XElement.Parse(request.GenXML()));
    }

    /// <summary>Feeds the request an answer of the service with the given elements after the result.</summary>
    private static void Answer(SzlaRequest request, string elements)
    {
      // A class whose root is QueryTaxpayerRequest gives QueryTaxpayerResponse; Single throws if
      // the attribute is missing.
      string root = request.GetType().GetCustomAttributes(typeof(XmlRootAttribute), false).Cast<XmlRootAttribute>().Single().ElementName.Replace("Request", "Response");
      // Every answer starts with a result whose funcCode is OK, followed by the test's own
      // elements.
      string xml = "<" + root + " xmlns=\"" + Ns.Api + "\" xmlns:common=\"" + Ns.Common + "\" xmlns:base=\"" + Ns.Base + "\">"
        + "<common:result><common:funcCode>OK</common:funcCode></common:result>" + elements + "</" + root + ">";
      // ReadResponse is non-public, so it is called through reflection; anything it throws arrives
      // wrapped in TargetInvocationException.
      request.GetType().GetMethod("ReadResponse", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(request, new object[] { xml });
    }

    /// <summary>
    /// SHA3-512 gives 64 bytes, so the buffer fits exactly, and the result is 128 upper-case hex
    /// digits.
    /// </summary>
    private static string Sha3(string text)
    {
      byte[] input = Encoding.UTF8.GetBytes(text), hash = new byte[64];
      Sha3Digest digest = new Sha3Digest(512);
      digest.BlockUpdate(input, 0, input.Length);
      digest.DoFinal(hash, 0);
      return string.Concat(hash.Select(b => b.ToString("X2")));
    }

    /// <summary>The password hash and the signature, computed here from the stand-ins' settings.</summary>
    private static void AssertSigned(XElement request, string digests)
    {
      string id = request.Descendants(common + "requestId").Single().Value;
      // The timestamp is parsed and adjusted to UTC so the yyyyMMddHHmmss part of the signature
      // matches whatever zone the request writes.
      DateTime time = DateTime.Parse(request.Descendants(common + "timestamp").Single().Value, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal);
      string password = string.Concat(SHA512.Create().ComputeHash(Encoding.UTF8.GetBytes("Jelszo123")).Select(b => b.ToString("X2")));
      Assert.Equal(password, request.Descendants(common + "passwordHash").Single().Value);
      // The signature hashes request id, timestamp, the fixed string and the concatenated
      // operation digests; requests without operations pass an empty string.
      Assert.Equal(Sha3(id + time.ToString("yyyyMMddHHmmss") + "ce-8f5e-215119fa7dd621DLMRHRLH2S" + digests), request.Descendants(common + "requestSignature").Single().Value);
    }

    private static byte[] Gzip(byte[] data)
    {
      // The stream is read only after the GZipStream is disposed, because the gzip trailer is
      // written on dispose.
      MemoryStream packed = new MemoryStream();
      using (GZipStream gzip = new GZipStream(packed, CompressionMode.Compress)) gzip.Write(data, 0, data.Length);
      return packed.ToArray();
    }

    [Fact]
    public void ManageRequests_AreSignedWithTheirOperationsDigests()
    {
      string file = Path.Combine(Samples.Folder, "invoices/INV-2026-0001.xml");
      SzlaManageInvoiceRequest invoices = new SzlaManageInvoiceRequest { exchangeToken = "T1" };
      // Both operations use the same file with compression on; their indexes follow the order of
      // adding, 1 then 2.
      invoices.AddSzamlaXmlfromFile(file, (int)ManageInvoiceOperationType.MODIFY, true);
      invoices.AddSzamlaXmlfromFile(file, (int)ManageInvoiceOperationType.STORNO, true);
      XElement request = XElement.Parse(invoices.GenXML());
      // The base64 payloads are taken from the output so the expected layout can include them;
      // their content is checked on its own below.
      string[] data = request.Descendants(XName.Get("invoiceData", Ns.Api)).Select(e => e.Value).ToArray();
      Assert.Equal("ManageInvoiceRequest:<exchangeToken>T1</exchangeToken><invoiceOperations><compressedContent>true</compressedContent>"
        + "<invoiceOperation><index>1</index><invoiceOperation>MODIFY</invoiceOperation><invoiceData>" + data[0] + "</invoiceData></invoiceOperation>"
        + "<invoiceOperation><index>2</index><invoiceOperation>STORNO</invoiceOperation><invoiceData>" + data[1] + "</invoiceData></invoiceOperation>"
        + "</invoiceOperations>", Body(request));
      // Unpacking the first payload gives back the file's text, so compressed content is gzip
      // followed by base64.
      Assert.Equal(File.ReadAllText(file), new StreamReader(new GZipStream(new MemoryStream(Convert.FromBase64String(data[0])), CompressionMode.Decompress)).ReadToEnd());
      // Each operation's digest is SHA3-512 of its operation name followed by its base64 payload,
      // and the digests are joined in index order.
      AssertSigned(request, Sha3("MODIFY" + data[0]) + Sha3("STORNO" + data[1]));

      SzlaManageAnnulmentRequest annulment = new SzlaManageAnnulmentRequest { exchangeToken = "T2" };
      // Write puts the annulment sample alone in a new temp folder, so reading the folder yields
      // exactly one operation.
      annulment.AddSzamlaXmlfromDirectory(Path.GetDirectoryName(Samples.Write("ANNUL-INV-2026-0002.xml")));
      request = XElement.Parse(annulment.GenXML());
      // The annulment payload is plain base64 of the file's bytes, and no compressedContent
      // element appears in the layout.
      string annul = Convert.ToBase64String(File.ReadAllBytes(Path.Combine(Samples.Folder, "ANNUL-INV-2026-0002.xml")));
      Assert.Equal("ManageAnnulmentRequest:<exchangeToken>T2</exchangeToken><annulmentOperations><annulmentOperation><index>1</index>"
        + "<annulmentOperation>ANNUL</annulmentOperation><invoiceAnnulment>" + annul + "</invoiceAnnulment></annulmentOperation></annulmentOperations>", Body(request));
      AssertSigned(request, Sha3("ANNUL" + annul));
    }

    [Fact]
    public void TokenExchange_DecodesTheTokenWithTheExchangeKey()
    {
      SzlaTokenExchangeRequest request = new SzlaTokenExchangeRequest();
      XElement xml = XElement.Parse(request.GenXML());
      // Token exchange has no elements after software and signs with an empty digest part.
      Assert.Equal("TokenExchangeRequest:", Body(xml));
      AssertSigned(xml, "");
      // Encrypts the token with AES in ECB mode under the key from the settings, so a matching
      // decoded token shows the request decodes with the same key and mode.
      using (Aes aes = Aes.Create())
      {
        aes.Mode = CipherMode.ECB;
        aes.Key = Encoding.ASCII.GetBytes("CE6FE79778EE705D");
        byte[] token = Encoding.UTF8.GetBytes("0f3a-token-9b");
        Answer(request, "<encodedExchangeToken>" + Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(token, 0, token.Length))
          + "</encodedExchangeToken><tokenValidityFrom>2026-12-15T10:00:00.000Z</tokenValidityFrom><tokenValidityTo>2026-12-15T10:05:00.000Z</tokenValidityTo>");
      }
      Assert.Equal("0f3a-token-9b", request.decodedExchangeToken);
    }

    [Fact]
    public void QueryRequests_LayOutTheirElementsInTheServicesOrder()
    {
      SzlaQueryInvoiceDataRequest data = new SzlaQueryInvoiceDataRequest();
      Utils.SetPropertyEx(data, "invoiceNumberQuery.invoiceNumber", "A/1", true);
      // An enum value is passed here rather than a string; SetPropertyEx accepts both.
      Utils.SetPropertyEx(data, "invoiceNumberQuery.invoiceDirection", InvoiceDirectionType.INBOUND, true);
      Utils.SetPropertyEx(data, "invoiceNumberQuery.supplierTaxNumber", "12345678", true);
      Assert.Equal("QueryInvoiceDataRequest:<invoiceNumberQuery><invoiceNumber>A/1</invoiceNumber><invoiceDirection>INBOUND</invoiceDirection>"
        + "<supplierTaxNumber>12345678</supplierTaxNumber></invoiceNumberQuery>", Body(data));

      SzlaQueryInvoiceCheckRequest check = new SzlaQueryInvoiceCheckRequest();
      Utils.SetPropertyEx(check, "invoiceNumberQuery.invoiceNumber", "A/1", true);
      // The direction is never set for the check request, yet INBOUND is written.
      Assert.Equal("QueryInvoiceCheckRequest:<invoiceNumberQuery><invoiceNumber>A/1</invoiceNumber><invoiceDirection>INBOUND</invoiceDirection></invoiceNumberQuery>", Body(check));

      SzlaQueryInvoiceChainDigestRequest chain = new SzlaQueryInvoiceChainDigestRequest { page = 2 };
      Utils.SetPropertyEx(chain, "invoiceChainQuery.invoiceNumber", "A/1", true);
      Utils.SetPropertyEx(chain, "invoiceChainQuery.invoiceDirection", InvoiceDirectionType.OUTBOUND, true);
      Utils.SetPropertyEx(chain, "invoiceChainQuery.supplierTaxNumber", "12345678", true);
      // The supplier tax number set above is written as taxNumber, and page comes before
      // invoiceChainQuery.
      Assert.Equal("QueryInvoiceChainDigestRequest:<page>2</page><invoiceChainQuery><invoiceNumber>A/1</invoiceNumber>"
        + "<invoiceDirection>OUTBOUND</invoiceDirection><taxNumber>12345678</taxNumber></invoiceChainQuery>", Body(chain));

      SzlaQueryInvoiceDigestrequest digest = new SzlaQueryInvoiceDigestrequest();
      Utils.SetPropertyEx(digest, "invoiceDirection", InvoiceDirectionType.OUTBOUND, true);
      // AddParam only collects conditions; SetParams writes them. The output orders them
      // mandatory, additional, relational. The delivery condition comes before both net-amount
      // ones, though it was added between them. The two net-amount conditions keep their GTE then
      // LTE order.
      digest.AddParam("relationalQueryParams.invoiceNetAmountHUF", "200000", QueryOperatorType.GTE.ToString());
      digest.AddParam("relationalQueryParams.invoiceDelivery", "2020-01-15", QueryOperatorType.EQ.ToString());
      digest.AddParam("relationalQueryParams.invoiceNetAmountHUF", "300000", QueryOperatorType.LTE.ToString());
      digest.AddParam("additionalQueryParams.currency", "HUF", null);
      // Payment method "0" is written as TRANSFER, and page defaults to 1.
      digest.AddParam("additionalQueryParams.paymentMethod", "0", null);
      digest.AddParam("mandatoryQueryParams.invoiceIssueDate.dateFrom", "2020-11-11", null);
      digest.AddParam("mandatoryQueryParams.invoiceIssueDate.dateTo", "2020-11-30", null);
      digest.SetParams();
      Assert.Equal("QueryInvoiceDigestRequest:<page>1</page><invoiceDirection>OUTBOUND</invoiceDirection><invoiceQueryParams>"
        + "<mandatoryQueryParams><invoiceIssueDate><dateFrom>2020-11-11</dateFrom><dateTo>2020-11-30</dateTo></invoiceIssueDate></mandatoryQueryParams>"
        + "<additionalQueryParams><paymentMethod>TRANSFER</paymentMethod><currency>HUF</currency></additionalQueryParams><relationalQueryParams>"
        + "<invoiceDelivery><queryOperator>EQ</queryOperator><queryValue>2020-01-15</queryValue></invoiceDelivery>"
        + "<invoiceNetAmountHUF><queryOperator>GTE</queryOperator><queryValue>200000</queryValue></invoiceNetAmountHUF>"
        + "<invoiceNetAmountHUF><queryOperator>LTE</queryOperator><queryValue>300000</queryValue></invoiceNetAmountHUF>"
        + "</relationalQueryParams></invoiceQueryParams>", Body(digest));

      SzlaQueryTransactionList list = new SzlaQueryTransactionList();
      // UTC times are written with a Z suffix and no fraction of a second.
      Utils.SetPropertyEx(list, "insDate.dateTimeFrom", new DateTime(2026, 12, 1, 10, 30, 0, DateTimeKind.Utc), true);
      Utils.SetPropertyEx(list, "insDate.dateTimeTo", new DateTime(2026, 12, 2, 0, 0, 0, DateTimeKind.Utc), true);
      Assert.Equal("QueryTransactionListRequest:<page>1</page><insDate><dateTimeFrom>2026-12-01T10:30:00Z</dateTimeFrom>"
        + "<dateTimeTo>2026-12-02T00:00:00Z</dateTimeTo></insDate>", Body(list));

      // returnOriginalRequest is written after transactionId.
      SzlaQueryTransactionStatus status = new SzlaQueryTransactionStatus { returnOriginalRequest = true };
      status.SetTransactionID("TX1");
      Assert.Equal("QueryTransactionStatusRequest:<transactionId>TX1</transactionId><returnOriginalRequest>true</returnOriginalRequest>", Body(status));

      SzlaQueryTaxpayer taxpayer = new SzlaQueryTaxpayer();
      taxpayer.SetTaxNumber("87654321");
      Assert.Equal("QueryTaxpayerRequest:<taxNumber>87654321</taxNumber>", Body(taxpayer));
    }

    [Fact]
    public void Answers_AreReadIntoTheMembersTheCallersUse()
    {
      SzlaManageInvoiceRequest manage = new SzlaManageInvoiceRequest();
      Answer(manage, "<transactionId>TX9</transactionId>");
      Assert.Equal("TX9", manage.Transaction.transactionId);

      SzlaQueryInvoiceCheckRequest check = new SzlaQueryInvoiceCheckRequest();
      Answer(check, "<invoiceCheckResult>true</invoiceCheckResult>");
      Assert.True(check.isFoundInvoice);

      SzlaQueryInvoiceDataRequest data = new SzlaQueryInvoiceDataRequest();
      // The payload is gzip then base64 and holds a non-ASCII character, so invoiceXML shows both
      // the unpacking and the UTF-8 decoding.
      Answer(data, "<invoiceDataResult><invoiceData>" + Convert.ToBase64String(Gzip(Encoding.UTF8.GetBytes("<InvoiceData>Ő</InvoiceData>")))
        + "</invoiceData><auditData><insdate>2026-12-15T10:00:00.000Z</insdate><insCusUser>u1</insCusUser><source>XML</source>"
        + "<transactionId>TX1</transactionId><index>1</index><originalRequestVersion>3.0</originalRequestVersion></auditData>"
        + "<compressedContentIndicator>true</compressedContentIndicator></invoiceDataResult>");
      Assert.Equal("<InvoiceData>Ő</InvoiceData>", data.invoiceXML);
      AuditDataType audit = data.InvoiceData.invoiceDataResult.auditData;
      // insdate is compared after conversion to UTC, because the parsed value may be in local
      // time.
      Assert.Equal(new object[] { "u1", SourceType.XML, "TX1", new DateTime(2026, 12, 15, 10, 0, 0) },
        new object[] { audit.insCusUser, audit.source, audit.transactionId, audit.insdate.ToUniversalTime() });

      SzlaQueryInvoiceChainDigestRequest chain = new SzlaQueryInvoiceChainDigestRequest();
      Answer(chain, "<invoiceChainDigestResult><currentPage>1</currentPage><availablePage>2</availablePage><invoiceChainElement><invoiceChainDigest>"
        + "<invoiceNumber>A/1</invoiceNumber><invoiceOperation>MODIFY</invoiceOperation><supplierTaxNumber>12345678</supplierTaxNumber>"
        + "<insDate>2026-12-15T10:00:00.000Z</insDate><originalRequestVersion>3.0</originalRequestVersion></invoiceChainDigest></invoiceChainElement></invoiceChainDigestResult>");
      // Chain answers expose the two page counters and the list of chain elements.
      Assert.Equal(new object[] { 1, 2, ManageInvoiceOperationType.MODIFY }, new object[] { chain.currentPage, chain.availablePage, chain.invoiceChainElement.Single().invoiceChainDigest.invoiceOperation });

      SzlaQueryInvoiceDigestrequest digest = new SzlaQueryInvoiceDigestrequest();
      Answer(digest, "<invoiceDigestResult><currentPage>2</currentPage><availablePage>3</availablePage><invoiceDigest><invoiceNumber>A/1</invoiceNumber>"
        + "<invoiceOperation>STORNO</invoiceOperation><invoiceCategory>NORMAL</invoiceCategory><invoiceIssueDate>2026-12-01</invoiceIssueDate>"
        + "<supplierTaxNumber>12345678</supplierTaxNumber><supplierName>S</supplierName><invoiceNetAmountHUF>250000.50</invoiceNetAmountHUF>"
        + "<insDate>2026-12-15T10:00:00.000Z</insDate></invoiceDigest></invoiceDigestResult>");
      InvoiceDigestType found = digest.getDigestListArray().Single();
      // The net amount keeps its decimal fraction, 250000.50, as a decimal.
      Assert.Equal(new object[] { 2, 3, "A/1", ManageInvoiceOperationType.STORNO, new DateTime(2026, 12, 1), 250000.50m },
        new object[] { digest.currentPage, digest.availablePage, found.invoiceNumber, found.invoiceOperation, found.invoiceIssueDate, found.invoiceNetAmountHUF });

      SzlaQueryTransactionList list = new SzlaQueryTransactionList();
      Answer(list, "<transactionListResult><currentPage>1</currentPage><availablePage>1</availablePage><transaction><transactionId>TX1</transactionId>"
        + "<requestStatus>FINISHED</requestStatus><technicalAnnulment>false</technicalAnnulment><originalRequestVersion>3.0</originalRequestVersion>"
        + "<itemCount>2</itemCount><insDate>2026-12-15T10:00:00.000Z</insDate><insCusUser>u1</insCusUser><source>MGM</source></transaction></transactionListResult>");
      // list.transaction is an array, and the later checks index it directly.
      Assert.Equal(new object[] { 1, "TX1", 2, SourceType.MGM }, new object[] { list.availablePage, list.transaction.Single().transactionId, list.transaction[0].itemCount, list.transaction[0].source });

      SzlaQueryTransactionStatus status = new SzlaQueryTransactionStatus();
      Answer(status, "<processingResults><processingResult><index>1</index><invoiceStatus>ABORTED</invoiceStatus><technicalValidationMessages>"
        + "<validationResultCode>ERROR</validationResultCode><validationErrorCode>SCHEMA_VIOLATION</validationErrorCode><message>m</message>"
        + "</technicalValidationMessages><compressedContentIndicator>false</compressedContentIndicator></processingResult>"
        + "<originalRequestVersion>3.0</originalRequestVersion></processingResults>");
      ProcessingResultType result = status.getProcessingResultArray().Single();
      // A validation message's ToString joins the error code and the message with ": ", here
      // SCHEMA_VIOLATION: m.
      Assert.Equal(new object[] { FunctionCodeType.OK, InvoiceStatusType.ABORTED, "SCHEMA_VIOLATION: m" },
        new object[] { status.InvoiceStatus.result.funcCode, result.invoiceStatus, result.technicalValidationMessages.Single().ToString() });

      SzlaQueryTaxpayer taxpayer = new SzlaQueryTaxpayer();
      Answer(taxpayer, "<infoDate>2026-12-15T10:00:00.000Z</infoDate><taxpayerValidity>true</taxpayerValidity><taxpayerData><taxpayerName>Vevő Bt.</taxpayerName>"
        + "<taxNumberDetail><base:taxpayerId>87654321</base:taxpayerId><base:vatCode>2</base:vatCode><base:countyCode>13</base:countyCode></taxNumberDetail>"
        + "<incorporation>ORGANIZATION</incorporation></taxpayerData>");
      Assert.True(taxpayer.isValidTaxpayer);
      // The tax number detail prints as id, VAT code and county code joined by hyphens: 87654321,
      // 2 and 13 give 87654321-2-13.
      Assert.Equal("87654321-2-13", taxpayer.getTaxPayerDatasArray().Single().taxNumberDetail.ToString());
    }
  }
}
