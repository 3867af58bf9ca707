/*
 * Sends each service operation as a signed XML request and reads its answer back into typed
 * objects. A caller builds an operation object, fills its query fields or adds its invoices, calls
 * GenXML for the request text and passes that text to Send. GenXML fills header, user and software
 * from Utils.Settings and signs with OperationDigests, so everything that feeds the digests must
 * be in place before GenXML runs. Send goes through SzlaBase.Exchange, which leaves either
 * response or errorresponse set, and only a successful answer reaches the ReadResponse override
 * that stores it in the operation's result property. GetMetrics calls Exchange directly as a GET
 * and keeps only the raw answer.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace OnlineSzamla
{
  /// <summary>
  /// One call of the service: after it, response holds the answer, or errorresponse the error
  /// answer (the service's error body, or one that holds the transport error).
  /// </summary>
  public abstract class SzlaBase
  {
    /// <summary>
    /// Raw text of the last answer, null after a failure; Send and Utils.AddHistory both treat
    /// non-null as success.
    /// </summary>
    [XmlIgnore]
    public string response;
    /// <summary>
    /// Error answer of the last Exchange, null after success; when set it is always XML text,
    /// either the service's parsed body or one built by TransportError.
    /// </summary>
    [XmlIgnore]
    public string errorresponse;

    /// <summary>
    /// Serializers built by Deserialize, keyed by result type name plus answer root name, so each
    /// pair is built once and then reused; the lock in Deserialize guards it because it is static
    /// and shared by all calls.
    /// </summary>
    private static readonly Dictionary<string, XmlSerializer> serializers = new Dictionary<string, XmlSerializer>();

    /// <summary>Posts body to the address, or gets it when body is null.</summary>
    protected void Exchange(string operation, string address, string body)
    {
      // Both are cleared first so a reused object never shows the answer or error of an earlier
      // call.
      response = null;
      errorresponse = null;
      try
      {
        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(address);
        request.Accept = "application/xml";
        // A null body makes a GET, as GetMetrics uses it; the request stream is opened only for a
        // POST.
        request.Method = body == null ? "GET" : "POST";
        if (body != null)
        {
          // The bytes are UTF-8 to match the encoding that GenXML declares in the XML text.
          byte[] data = Encoding.UTF8.GetBytes(body);
          request.ContentType = "application/xml";
          using (Stream stream = request.GetRequestStream())
          {
            stream.Write(data, 0, data.Length);
          }
        }
        // An HTTP error status makes GetResponse throw a WebException, handled by the catches
        // below.
        using (WebResponse answer = request.GetResponse())
        {
          response = Read(answer);
        }
      }
      catch (WebException ex) when (ex.Response != null)
      {
        // Reached only when the exception carries a response, such as an HTTP error status; the
        // body is kept as it is when it parses as XML.
        errorresponse = Read(ex.Response);
        try
        {
          XDocument.Parse(errorresponse);
        }
        catch (Exception)
        {
          // A body that is not XML, or is empty, is joined to the exception message and wrapped as
          // a TRANSPORT_ERROR answer, so errorresponse stays parseable.
          errorresponse = TransportError(ex.Message + " " + errorresponse);
        }
      }
      catch (Exception ex)
      {
        // Every other failure lands here, including a WebException with no response, such as a
        // refused connection or a timeout, and keeps only the exception message.
        errorresponse = TransportError(ex.Message);
      }
      // Runs after the try, so it is reached for success and for each failure the catches handle.
      Utils.AddHistory(operation, response != null);
    }

    private static string Read(WebResponse answer)
    {
      // Read as UTF-8 unless a byte order mark names another encoding.
      using (StreamReader reader = new StreamReader(answer.GetResponseStream(), Encoding.UTF8))
      {
        return reader.ReadToEnd();
      }
    }

    /// <summary>
    /// Builds an answer with the common namespace's funcCode ERROR and errorCode TRANSPORT_ERROR,
    /// so a local failure can be read the same way as a service error.
    /// </summary>
    private static string TransportError(string message)
    {
      XNamespace common = Ns.Common;
      return new XElement(common + "GeneralExceptionResponse",
        new XElement(common + "funcCode", FunctionCodeType.ERROR),
        new XElement(common + "errorCode", "TRANSPORT_ERROR"),
        new XElement(common + "message", message)).ToString();
    }

    /// <summary>Reads an answer into T, whatever the name of its root element.</summary>
    protected static T Deserialize<T>(string xml)
    {
      // Parsed once only to learn the root element; text that is not XML throws here and out of
      // Send.
      XDocument doc = XDocument.Parse(xml);
      // T needs no XmlRoot of its own because the root override below takes the answer's real name
      // and namespace; ManageResponse, for instance, reads both manageInvoice and manageAnnulment
      // answers, each root name getting its own cache entry.
      string key = typeof(T).Name + doc.Root.Name.LocalName;
      XmlSerializer serializer;
      lock (serializers)
      {
        if (!serializers.TryGetValue(key, out serializer))
        {
          serializer = new XmlSerializer(typeof(T), new XmlRootAttribute(doc.Root.Name.LocalName) { Namespace = doc.Root.Name.NamespaceName });
          serializers.Add(key, serializer);
        }
      }
      // Deserializes the original text again with the cached serializer.
      using (StringReader reader = new StringReader(xml))
      {
        return (T)serializer.Deserialize(reader);
      }
    }
  }

  /// <summary>
  /// The base of every operation: GenXML builds the signed request from the settings, Send posts
  /// it to the operation's address and reads the answer.
  /// </summary>
  public abstract class SzlaRequest : SzlaBase
  {
    /// <summary>
    /// header and user are written in the common namespace; GenXML replaces all three on each call.
    /// </summary>
    [XmlElement(Namespace = Ns.Common)]
    public HeaderType header { get; set; }
    [XmlElement(Namespace = Ns.Common)]
    public UserType user { get; set; }
    public SoftwareType software { get; set; }

    /// <summary>The operation's name, the last part of its address.</summary>
    protected abstract string Operation { get; }

    /// <summary>What the signature takes after the signature key: the manage operations' digests.</summary>
    protected virtual string OperationDigests()
    {
      // Empty for the query operations, so their signature covers only requestId, timestamp and
      // signature key.
      return "";
    }

    /// <summary>Reads the answer into the operation's own members.</summary>
    protected virtual void ReadResponse(string xml)
    {
    }

    /// <summary>
    /// Each call draws a new requestId and timestamp and therefore a new signature; the returned
    /// text is what Send takes.
    /// </summary>
    public string GenXML()
    {
      AppSettings s = Utils.Settings;
      // One UTC instant feeds both the header, with milliseconds and a Z suffix, and the
      // signature, with whole seconds only, so the two always agree.
      DateTime now = DateTime.UtcNow;
      // requestId is RID followed by the first 27 of the GUID's 32 hex digits in upper case, 30
      // characters in all.
      header = new HeaderType
      {
        requestId = "RID" + Guid.NewGuid().ToString("N").Substring(0, 27).ToUpper(),
        timestamp = now.ToString("yyyy-MM-ddTHH:mm:ss.fffZ", CultureInfo.InvariantCulture),
        requestVersion = "3.0",
        headerVersion = "1.0"
      };
      // Signed text is requestId, the time as yyyyMMddHHmmss digits, the signature key, then the
      // operation digests; header must be built first because its requestId is used here.
      string signature = Utils.Sha3(header.requestId + now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture) + s.SignatureKey + OperationDigests());
      user = new UserType
      {
        login = s.Login,
        passwordHash = new CryptoType { cryptoType = "SHA-512", Value = Utils.PasswordHash },
        taxNumber = s.TaxNumber,
        requestSignature = new CryptoType { cryptoType = "SHA3-512", Value = signature }
      };
      // Every software field comes from the settings except softwareOperation, fixed to
      // LOCAL_SOFTWARE.
      software = new SoftwareType
      {
        softwareId = s.SoftwareId,
        softwareName = s.SoftwareName,
        softwareOperation = "LOCAL_SOFTWARE",
        softwareMainVersion = s.SoftwareMainVersion,
        softwareDevName = s.SoftwareDevName,
        softwareDevContact = s.SoftwareDevContact,
        softwareDevCountryCode = s.SoftwareDevCountryCode,
        softwareDevTaxNumber = s.SoftwareDevTaxNumber
      };
      // The api namespace becomes the default, so request elements are unprefixed, while common
      // and base elements get the common: and base: prefixes.
      XmlSerializerNamespaces namespaces = new XmlSerializerNamespaces();
      namespaces.Add("", Ns.Api);
      namespaces.Add("common", Ns.Common);
      namespaces.Add("base", Ns.Base);
      // A plain StringWriter reports UTF-16, which XmlSerializer would write into the XML
      // declaration; this writer reports UTF-8 to match the bytes Exchange sends.
      using (StringWriter writer = new Utf8StringWriter())
      {
        // GetType() serializes the concrete operation, so its XmlRoot and its own public members
        // are written with header, user and software, and members marked XmlIgnore stay out.
        new XmlSerializer(GetType()).Serialize(writer, this, namespaces);
        return writer.ToString();
      }
    }

    public void Send(string xml)
    {
      // The address is BaseAddress followed directly by the operation name, so BaseAddress must
      // end with a slash, as its default does.
      Exchange(Operation, Utils.Settings.BaseAddress + Operation, xml);
      // After a failure the result property is left as it was before this call.
      if (response != null) ReadResponse(response);
    }

    private class Utf8StringWriter : StringWriter
    {
      public override Encoding Encoding { get { return Encoding.UTF8; } }
    }
  }

  /// <summary>
  /// Its decoded token is what the manage operations take as exchangeToken.
  /// </summary>
  [XmlRoot("TokenExchangeRequest", Namespace = Ns.Api)]
  public class SzlaTokenExchangeRequest : SzlaRequest
  {
    protected override string Operation { get { return "tokenExchange"; } }

    /// <summary>The token of the answer, decoded with the exchange key.</summary>
    [XmlIgnore]
    public string decodedExchangeToken { get; private set; }

    protected override void ReadResponse(string xml)
    {
      // The serializer has already turned the base64 text into bytes; Utils.DecodeToken makes the
      // token text of them.
      decodedExchangeToken = Utils.DecodeToken(Deserialize<TokenExchangeResponse>(xml).encodedExchangeToken);
    }
  }

  /// <summary>
  /// Used in order: set exchangeToken from a token exchange, add invoices, then GenXML and Send;
  /// the answer's transactionId is what SzlaQueryTransactionStatus.SetTransactionID takes.
  /// </summary>
  [XmlRoot("ManageInvoiceRequest", Namespace = Ns.Api)]
  public class SzlaManageInvoiceRequest : SzlaRequest
  {
    protected override string Operation { get { return "manageInvoice"; } }

    public string exchangeToken { get; set; }
    /// <summary>
    /// Starts as an empty array so Add can always concatenate onto it.
    /// </summary>
    public InvoiceOperationListType invoiceOperations { get; set; } = new InvoiceOperationListType { invoiceOperation = new InvoiceOperationType[0] };

    [XmlIgnore]
    public ManageResponse Transaction { get; private set; }

    /// <summary>
    /// operation is cast straight to ManageInvoiceOperationType: 0 CREATE, 1 MODIFY, 2 STORNO.
    /// </summary>
    public void AddSzamlaXmlfromFile(string file, int operation, bool compressed)
    {
      Add(File.ReadAllBytes(file), (ManageInvoiceOperationType)operation, compressed);
    }

    /// <summary>Every .xml file of the folder, in name order, one invoice operation each.</summary>
    public void AddSzamlaXmlfromDirectory(string folder, int operation, bool compressed)
    {
      // Sorted by full path as strings, so invoice1, invoice10 and invoice2 get indexes 1, 2 and
      // 3.
      foreach (string file in Directory.GetFiles(folder, "*.xml").OrderBy(f => f))
      {
        AddSzamlaXmlfromFile(file, operation, compressed);
      }
    }

    public void AddSzamlaXML(string xml, ManageInvoiceOperationType operation)
    {
      // Sent uncompressed as UTF-8 bytes, such as the text CreateInvoiceXML returns; like every
      // Add it also sets compressedContent, here to false, for the whole list.
      Add(Encoding.UTF8.GetBytes(xml), operation, false);
    }

    private void Add(byte[] invoice, ManageInvoiceOperationType operation, bool compressed)
    {
      // compressedContent covers the whole list, so each Add overwrites it and the latest call's
      // value applies to every operation already added.
      invoiceOperations.compressedContent = compressed;
      // The array is rebuilt one longer on each Add; index counts from 1 in adding order, and when
      // compressed the GZIP bytes are stored, so the request and the digest both carry the
      // compressed form.
      invoiceOperations.invoiceOperation = invoiceOperations.invoiceOperation.Concat(new[] { new InvoiceOperationType
      {
        index = invoiceOperations.invoiceOperation.Length + 1,
        invoiceOperation = operation,
        invoiceData = compressed ? Utils.Gzip(invoice) : invoice
      } }).ToArray();
    }

    protected override string OperationDigests()
    {
      // One hash per operation of its name, such as CREATE, followed by the base64 of the bytes
      // sent, joined in index order with no separator; invoices added after GenXML are not covered
      // by the signature it made.
      return string.Concat(invoiceOperations.invoiceOperation.Select(o => Utils.Sha3(o.invoiceOperation + Convert.ToBase64String(o.invoiceData))));
    }

    protected override void ReadResponse(string xml)
    {
      Transaction = Deserialize<ManageResponse>(xml);
    }
  }

  /// <summary>
  /// Annulments carry the raw file bytes under the fixed operation ANNUL and are never compressed.
  /// </summary>
  [XmlRoot("ManageAnnulmentRequest", Namespace = Ns.Api)]
  public class SzlaManageAnnulmentRequest : SzlaRequest
  {
    protected override string Operation { get { return "manageAnnulment"; } }

    public string exchangeToken { get; set; }
    public AnnulmentOperationListType annulmentOperations { get; set; } = new AnnulmentOperationListType { annulmentOperation = new AnnulmentOperationType[0] };

    [XmlIgnore]
    public ManageResponse Transaction { get; private set; }

    public void AddSzamlaXmlfromFile(string file)
    {
      annulmentOperations.annulmentOperation = annulmentOperations.annulmentOperation.Concat(new[] { new AnnulmentOperationType
      {
        // Counts from 1 in adding order, like the invoice operations.
        index = annulmentOperations.annulmentOperation.Length + 1,
        annulmentOperation = "ANNUL",
        invoiceAnnulment = File.ReadAllBytes(file)
      } }).ToArray();
    }

    public void AddSzamlaXmlfromDirectory(string folder)
    {
      foreach (string file in Directory.GetFiles(folder, "*.xml").OrderBy(f => f))
      {
        AddSzamlaXmlfromFile(file);
      }
    }

    protected override string OperationDigests()
    {
      // Same digest rule as the invoice operations, each hash taken over ANNUL followed by the
      // base64 of the file bytes.
      return string.Concat(annulmentOperations.annulmentOperation.Select(o => Utils.Sha3(o.annulmentOperation + Convert.ToBase64String(o.invoiceAnnulment))));
    }

    protected override void ReadResponse(string xml)
    {
      Transaction = Deserialize<ManageResponse>(xml);
    }
  }

  [XmlRoot("QueryInvoiceCheckRequest", Namespace = Ns.Api)]
  public class SzlaQueryInvoiceCheckRequest : SzlaRequest
  {
    protected override string Operation { get { return "queryInvoiceCheck"; } }

    public InvoiceNumberQueryType invoiceNumberQuery { get; set; }

    [XmlIgnore]
    public QueryInvoiceCheckResponse CheckInvoice { get; private set; }
    [XmlIgnore]
    public bool isFoundInvoice { get { return CheckInvoice != null && CheckInvoice.invoiceCheckResult; } }

    protected override void ReadResponse(string xml)
    {
      CheckInvoice = Deserialize<QueryInvoiceCheckResponse>(xml);
    }
  }

  [XmlRoot("QueryInvoiceDataRequest", Namespace = Ns.Api)]
  public class SzlaQueryInvoiceDataRequest : SzlaRequest
  {
    protected override string Operation { get { return "queryInvoiceData"; } }

    public InvoiceNumberQueryType invoiceNumberQuery { get; set; }

    [XmlIgnore]
    public QueryInvoiceDataResponse InvoiceData { get; private set; }

    /// <summary>The invoice of the answer, decoded, and un-GZIP-ed when it came compressed.</summary>
    [XmlIgnore]
    public string invoiceXML
    {
      get
      {
        // Null before a successful answer and when the answer holds no invoiceDataResult.
        InvoiceDataResultType result = InvoiceData == null ? null : InvoiceData.invoiceDataResult;
        if (result == null) return null;
        byte[] invoice = result.compressedContentIndicator ? Utils.Gunzip(result.invoiceData) : result.invoiceData;
        // StreamReader without an encoding reads UTF-8 unless a byte order mark names another.
        using (StreamReader reader = new StreamReader(new MemoryStream(invoice)))
        {
          return reader.ReadToEnd();
        }
      }
    }

    protected override void ReadResponse(string xml)
    {
      InvoiceData = Deserialize<QueryInvoiceDataResponse>(xml);
    }
  }

  [XmlRoot("QueryInvoiceChainDigestRequest", Namespace = Ns.Api)]
  public class SzlaQueryInvoiceChainDigestRequest : SzlaRequest
  {
    protected override string Operation { get { return "queryInvoiceChainDigest"; } }

    /// <summary>
    /// page is sent with the request; the answer's currentPage and availablePage show whether
    /// another call with the next page is needed.
    /// </summary>
    public int page { get; set; } = 1;
    public InvoiceChainQueryType invoiceChainQuery { get; set; }

    [XmlIgnore]
    public InvoiceChainDigestResultType ChainDigest { get; private set; }
    /// <summary>
    /// These getters give 0 or null until a successful Send.
    /// </summary>
    [XmlIgnore]
    public int currentPage { get { return ChainDigest == null ? 0 : ChainDigest.currentPage; } }
    [XmlIgnore]
    public int availablePage { get { return ChainDigest == null ? 0 : ChainDigest.availablePage; } }
    [XmlIgnore]
    public InvoiceChainElementType[] invoiceChainElement { get { return ChainDigest == null ? null : ChainDigest.invoiceChainElement; } }

    protected override void ReadResponse(string xml)
    {
      ChainDigest = Deserialize<QueryInvoiceChainDigestResponse>(xml).invoiceChainDigestResult;
    }
  }

  [XmlRoot("QueryInvoiceDigestRequest", Namespace = Ns.Api)]
  public class SzlaQueryInvoiceDigestrequest : SzlaRequest
  {
    protected override string Operation { get { return "queryInvoiceDigest"; } }

    /// <summary>
    /// Each entry is path, value and operator; nothing reaches invoiceQueryParams until SetParams
    /// runs.
    /// </summary>
    private readonly List<string[]> conditions = new List<string[]>();

    public int page { get; set; } = 1;
    public InvoiceDirectionType invoiceDirection { get; set; }
    public InvoiceQueryParamsType invoiceQueryParams { get; set; } = new InvoiceQueryParamsType();

    [XmlIgnore]
    public InvoiceDigestResultType Digest { get; private set; }
    [XmlIgnore]
    public int currentPage { get { return Digest == null ? 0 : Digest.currentPage; } }
    [XmlIgnore]
    public int availablePage { get { return Digest == null ? 0 : Digest.availablePage; } }

    /// <summary>
    /// Collects a condition: path under invoiceQueryParams, its value, and for a relational
    /// condition its operator (null for the others).
    /// </summary>
    public void AddParam(string path, string value, string queryOperator)
    {
      conditions.Add(new[] { path, value, queryOperator });
    }

    /// <summary>
    /// Puts the collected conditions into the request; each relational one becomes one more entry
    /// of the list its path names.
    /// </summary>
    public void SetParams()
    {
      // Must run before GenXML, and only once: a second call appends every relational condition
      // again.
      foreach (string[] condition in conditions)
      {
        if (condition[2] == null)
        {
          Utils.SetPropertyEx(invoiceQueryParams, condition[0], condition[1], true);
          continue;
        }
        PropertyInfo list;
        // Utils.Owner gives the object that holds the path's last property and that property as
        // list, which must be an array of relational entries such as invoiceNetAmountHUF.
        object owner = Utils.Owner(invoiceQueryParams, condition[0], true, out list);
        Type type = list.PropertyType.GetElementType();
        // An empty entry of the array's element type, such as RelationalQueryMonetaryType, gets
        // its operator and value by property name.
        object entry = Activator.CreateInstance(type);
        Utils.SetPropertyEx(entry, "queryOperator", condition[2], true);
        Utils.SetPropertyEx(entry, "queryValue", condition[1], true);
        // A null list starts from an empty array; old entries are copied into one longer array
        // with the new one last, so GTE then LTE on invoiceDelivery give two entries in that
        // order.
        Array entries = (Array)list.GetValue(owner, null) ?? Array.CreateInstance(type, 0);
        Array longer = Array.CreateInstance(type, entries.Length + 1);
        entries.CopyTo(longer, 0);
        longer.SetValue(entry, entries.Length);
        list.SetValue(owner, longer, null);
      }
    }

    public InvoiceDigestType[] getDigestListArray()
    {
      // Null until a successful answer.
      return Digest == null ? null : Digest.invoiceDigest;
    }

    protected override void ReadResponse(string xml)
    {
      Digest = Deserialize<QueryInvoiceDigestResponse>(xml).invoiceDigestResult;
    }
  }

  [XmlRoot("QueryTransactionListRequest", Namespace = Ns.Api)]
  public class SzlaQueryTransactionList : SzlaRequest
  {
    protected override string Operation { get { return "queryTransactionList"; } }

    public int page { get; set; } = 1;
    /// <summary>
    /// Written as a dateTimeFrom and dateTimeTo pair.
    /// </summary>
    public DateTimeIntervalParamType insDate { get; set; }

    [XmlIgnore]
    public TransactionListResultType TransactionList { get; private set; }
    [XmlIgnore]
    public int currentPage { get { return TransactionList == null ? 0 : TransactionList.currentPage; } }
    [XmlIgnore]
    public int availablePage { get { return TransactionList == null ? 0 : TransactionList.availablePage; } }
    [XmlIgnore]
    public TransactionType[] transaction { get { return TransactionList == null ? null : TransactionList.transaction; } }

    protected override void ReadResponse(string xml)
    {
      TransactionList = Deserialize<QueryTransactionListResponse>(xml).transactionListResult;
    }
  }

  [XmlRoot("QueryTransactionStatusRequest", Namespace = Ns.Api)]
  public class SzlaQueryTransactionStatus : SzlaRequest
  {
    protected override string Operation { get { return "queryTransactionStatus"; } }

    public string transactionId { get; set; }
    public bool returnOriginalRequest { get; set; }

    [XmlIgnore]
    public QueryTransactionStatusResponse InvoiceStatus { get; private set; }

    public void SetTransactionID(string id)
    {
      transactionId = id;
    }

    public ProcessingResultType[] getProcessingResultArray()
    {
      // Null both before an answer and when the answer has no processingResults element.
      return InvoiceStatus == null || InvoiceStatus.processingResults == null ? null : InvoiceStatus.processingResults.processingResult;
    }

    protected override void ReadResponse(string xml)
    {
      InvoiceStatus = Deserialize<QueryTransactionStatusResponse>(xml);
    }
  }

  [XmlRoot("QueryTaxpayerRequest", Namespace = Ns.Api)]
  public class SzlaQueryTaxpayer : SzlaRequest
  {
    protected override string Operation { get { return "queryTaxpayer"; } }

    public string taxNumber { get; set; }

    [XmlIgnore]
    public QueryTaxpayerResponse TaxPayer { get; private set; }
    [XmlIgnore]
    public bool isValidTaxpayer { get { return TaxPayer != null && TaxPayer.taxpayerValidity; } }

    public void SetTaxNumber(string number)
    {
      taxNumber = number;
    }

    public TaxpayerDataType[] getTaxPayerDatasArray()
    {
      // The single taxpayerData is returned as a one-element array.
      return TaxPayer == null || TaxPayer.taxpayerData == null ? null : new[] { TaxPayer.taxpayerData };
    }

    protected override void ReadResponse(string xml)
    {
      TaxPayer = Deserialize<QueryTaxpayerResponse>(xml);
    }
  }

  /// <summary>The service's metrics: GET queryServiceMetrics with the uri of the arguments after it.</summary>
  public class GetMetrics : SzlaBase
  {
    public void Send(SendRequestEventArgs e)
    {
      // e.uri is appended to the operation name with no separator, so query text in it must begin
      // with a question mark; with no ReadResponse here, the answer stays raw in response.
      Exchange("queryServiceMetrics", Utils.Settings.BaseAddress + "queryServiceMetrics" + e.uri, null);
    }
  }
}
