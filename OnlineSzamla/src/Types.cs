/*
 * Declares the XML shapes of the service's requests and answers for XmlSerializer: the operation
 * classes carry these as members, GenXML writes them out and SzlaBase.Deserialize reads answers
 * back into the response classes. Every class named as a response derives from BasicResponseType,
 * so each answer exposes result. Attributes set the namespaces, renamed elements, date-only values
 * and arrays that repeat without a wrapping element; otherwise property names are the element
 * names.
 */
using System;
using System.Xml.Serialization;

namespace OnlineSzamla
{
  /// <summary>The namespaces of the interface.</summary>
  public static class Ns
  {
    /// <summary>
    /// Bound in GenXML as the default namespace and the common and base prefixes; InvoiceData uses
    /// Data and Base for its element names.
    /// </summary>
    public const string Api = "http://schemas.nav.gov.hu/OSA/3.0/api";
    public const string Common = "http://schemas.nav.gov.hu/NTCA/1.0/common";
    public const string Base = "http://schemas.nav.gov.hu/OSA/3.0/base";
    public const string Data = "http://schemas.nav.gov.hu/OSA/3.0/data";
  }

  // The numeric values CREATE 0, MODIFY 1, STORNO 2 follow the combo boxes that are cast to this type.
  public enum ManageInvoiceOperationType { CREATE, MODIFY, STORNO }
  /// <summary>
  /// XmlSerializer writes and reads enum members by name, so these names must match the schema's
  /// values exactly; an answer holding a name missing here makes Deserialize throw.
  /// </summary>
  public enum InvoiceDirectionType { INBOUND, OUTBOUND }
  public enum QueryOperatorType { EQ, GT, GTE, LT, LTE }
  public enum SourceType { WEB, XML, MGM, OPG, OSZ }
  /// <summary>
  /// TransportError writes the ERROR member of this enum as funcCode text.
  /// </summary>
  [XmlType(Namespace = Ns.Common)]
  public enum FunctionCodeType { OK, ERROR }
  public enum PaymentMethodType { TRANSFER, CASH, CARD, VOUCHER, OTHER }
  public enum InvoiceCategoryType { NORMAL, SIMPLIFIED, AGGREGATE }
  public enum InvoiceAppearanceType { PAPER, ELECTRONIC, EDI, UNKNOWN }
  public enum InvoiceStatusType { RECEIVED, PROCESSING, SAVED, DONE, ABORTED }

  /// <summary>
  /// The XmlType namespace puts header's children in the common namespace as well.
  /// </summary>
  [XmlType(Namespace = Ns.Common)]
  public class HeaderType
  {
    public string requestId { get; set; }
    public string timestamp { get; set; }
    public string requestVersion { get; set; }
    public string headerVersion { get; set; }
  }

  /// <summary>
  /// Written as an element whose cryptoType attribute names the hash method and whose text is the
  /// hash itself.
  /// </summary>
  public class CryptoType
  {
    [XmlAttribute]
    public string cryptoType { get; set; }
    [XmlText]
    public string Value { get; set; }
  }

  /// <summary>
  /// UserType's children are in the common namespace, like the header's.
  /// </summary>
  [XmlType(Namespace = Ns.Common)]
  public class UserType
  {
    public string login { get; set; }
    public CryptoType passwordHash { get; set; }
    public string taxNumber { get; set; }
    public CryptoType requestSignature { get; set; }
  }

  public class SoftwareType
  {
    public string softwareId { get; set; }
    public string softwareName { get; set; }
    public string softwareOperation { get; set; }
    public string softwareMainVersion { get; set; }
    public string softwareDevName { get; set; }
    public string softwareDevContact { get; set; }
    public string softwareDevCountryCode { get; set; }
    public string softwareDevTaxNumber { get; set; }
  }

  /// <summary>
  /// TransportError builds the same three elements, so a local failure and a service error are read
  /// alike.
  /// </summary>
  [XmlType(Namespace = Ns.Common)]
  public class ResultType
  {
    public FunctionCodeType funcCode { get; set; }
    public string errorCode { get; set; }
    public string message { get; set; }
  }

  /// <summary>What every answer holds: the result.</summary>
  public class BasicResponseType
  {
    /// <summary>
    /// result is looked for in the common namespace, not the answer's own.
    /// </summary>
    [XmlElement(Namespace = Ns.Common)]
    public ResultType result { get; set; }
  }

  public class TokenExchangeResponse : BasicResponseType
  {
    /// <summary>
    /// Holds the bytes of the answer's base64 text, which Utils.DecodeToken turns into the token.
    /// </summary>
    public byte[] encodedExchangeToken { get; set; }
    public DateTime tokenValidityFrom { get; set; }
    public DateTime tokenValidityTo { get; set; }
  }

  /// <summary>The answer of manageInvoice and manageAnnulment.</summary>
  public class ManageResponse : BasicResponseType
  {
    public string transactionId { get; set; }
  }

  public class InvoiceOperationType
  {
    /// <summary>
    /// Counts from 1, set by the Add of SzlaManageInvoiceRequest.
    /// </summary>
    public int index { get; set; }
    public ManageInvoiceOperationType invoiceOperation { get; set; }
    /// <summary>
    /// Written as base64 of the bytes, GZIP-ed when the list's compressedContent is true.
    /// </summary>
    public byte[] invoiceData { get; set; }
  }

  public class InvoiceOperationListType
  {
    public bool compressedContent { get; set; }
    /// <summary>
    /// XmlElement on an array writes one invoiceOperation element per entry with no wrapping
    /// element.
    /// </summary>
    [XmlElement("invoiceOperation")]
    public InvoiceOperationType[] invoiceOperation { get; set; }
  }

  public class AnnulmentOperationType
  {
    public int index { get; set; }
    /// <summary>
    /// Always ANNUL as SzlaManageAnnulmentRequest fills it.
    /// </summary>
    public string annulmentOperation { get; set; }
    public byte[] invoiceAnnulment { get; set; }
  }

  public class AnnulmentOperationListType
  {
    [XmlElement("annulmentOperation")]
    public AnnulmentOperationType[] annulmentOperation { get; set; }
  }

  public class InvoiceNumberQueryType
  {
    /// <summary>
    /// A null supplierTaxNumber is left out of the request, while invoiceDirection, a value type,
    /// is always written, INBOUND when never set.
    /// </summary>
    public string invoiceNumber { get; set; }
    public InvoiceDirectionType invoiceDirection { get; set; }
    public string supplierTaxNumber { get; set; }
  }

  public class InvoiceChainQueryType
  {
    public string invoiceNumber { get; set; }
    public InvoiceDirectionType invoiceDirection { get; set; }
    /// <summary>
    /// The property keeps the supplierTaxNumber name but is written and read as taxNumber.
    /// </summary>
    [XmlElement("taxNumber")]
    public string supplierTaxNumber { get; set; }
  }

  public class QueryInvoiceCheckResponse : BasicResponseType
  {
    /// <summary>
    /// False when the answer leaves the element out.
    /// </summary>
    public bool invoiceCheckResult { get; set; }
  }

  public class AuditDataType
  {
    public DateTime insdate { get; set; }
    public string insCusUser { get; set; }
    public SourceType source { get; set; }
    public string transactionId { get; set; }
    public int index { get; set; }
  }

  public class InvoiceDataResultType
  {
    /// <summary>
    /// compressedContentIndicator tells invoiceXML whether to un-GZIP these bytes before reading
    /// them.
    /// </summary>
    public byte[] invoiceData { get; set; }
    public AuditDataType auditData { get; set; }
    public bool compressedContentIndicator { get; set; }
  }

  public class QueryInvoiceDataResponse : BasicResponseType
  {
    public InvoiceDataResultType invoiceDataResult { get; set; }
  }

  public class InvoiceChainDigestType
  {
    public string invoiceNumber { get; set; }
    public ManageInvoiceOperationType invoiceOperation { get; set; }
  }

  public class InvoiceChainElementType
  {
    public InvoiceChainDigestType invoiceChainDigest { get; set; }
  }

  public class InvoiceChainDigestResultType
  {
    public int currentPage { get; set; }
    public int availablePage { get; set; }
    [XmlElement("invoiceChainElement")]
    public InvoiceChainElementType[] invoiceChainElement { get; set; }
  }

  public class QueryInvoiceChainDigestResponse : BasicResponseType
  {
    public InvoiceChainDigestResultType invoiceChainDigestResult { get; set; }
  }

  public class DateIntervalParamType
  {
    /// <summary>
    /// DataType date writes and reads only the date part as yyyy-MM-dd; a time of day in the
    /// DateTime is dropped.
    /// </summary>
    [XmlElement(DataType = "date")]
    public DateTime dateFrom { get; set; }
    [XmlElement(DataType = "date")]
    public DateTime dateTo { get; set; }
  }

  public class DateTimeIntervalParamType
  {
    /// <summary>
    /// Written as full dateTime values, time included.
    /// </summary>
    public DateTime dateTimeFrom { get; set; }
    public DateTime dateTimeTo { get; set; }
  }

  public class MandatoryQueryParamsType
  {
    public DateIntervalParamType invoiceIssueDate { get; set; }
  }

  public class AdditionalQueryParamsType
  {
    public PaymentMethodType paymentMethod { get; set; }
    /// <summary>
    /// XmlSerializer pairs this with paymentMethod: the element is written only when this is true,
    /// and reading sets it when the element is present; without it paymentMethod would always go
    /// out, as TRANSFER when unset.
    /// </summary>
    [XmlIgnore]
    public bool paymentMethodSpecified { get; set; }
    public string currency { get; set; }
  }

  /// <summary>
  /// One relational condition, built empty and filled by SetParams.
  /// </summary>
  public class RelationalQueryDateType
  {
    public QueryOperatorType queryOperator { get; set; }
    [XmlElement(DataType = "date")]
    public DateTime queryValue { get; set; }
  }

  public class RelationalQueryMonetaryType
  {
    public QueryOperatorType queryOperator { get; set; }
    public decimal queryValue { get; set; }
  }

  public class RelationalQueryParamsType
  {
    /// <summary>
    /// A null array writes nothing; each entry becomes its own invoiceDelivery element.
    /// </summary>
    [XmlElement("invoiceDelivery")]
    public RelationalQueryDateType[] invoiceDelivery { get; set; }
    [XmlElement("invoiceNetAmountHUF")]
    public RelationalQueryMonetaryType[] invoiceNetAmountHUF { get; set; }
  }

  public class InvoiceQueryParamsType
  {
    public MandatoryQueryParamsType mandatoryQueryParams { get; set; }
    public AdditionalQueryParamsType additionalQueryParams { get; set; }
    public RelationalQueryParamsType relationalQueryParams { get; set; }
  }

  /// <summary>One invoice of a digest answer; its properties are the grid's columns.</summary>
  public class InvoiceDigestType
  {
    public string invoiceNumber { get; set; }
    public ManageInvoiceOperationType invoiceOperation { get; set; }
    public string invoiceCategory { get; set; }
    /// <summary>
    /// Date only, while insDate keeps its time of day.
    /// </summary>
    [XmlElement(DataType = "date")]
    public DateTime invoiceIssueDate { get; set; }
    public string supplierTaxNumber { get; set; }
    public string supplierName { get; set; }
    public string customerName { get; set; }
    public string currency { get; set; }
    public decimal invoiceNetAmountHUF { get; set; }
    public decimal invoiceVatAmountHUF { get; set; }
    public string transactionId { get; set; }
    public int index { get; set; }
    public DateTime insDate { get; set; }
  }

  public class InvoiceDigestResultType
  {
    public int currentPage { get; set; }
    public int availablePage { get; set; }
    [XmlElement("invoiceDigest")]
    public InvoiceDigestType[] invoiceDigest { get; set; }
  }

  public class QueryInvoiceDigestResponse : BasicResponseType
  {
    public InvoiceDigestResultType invoiceDigestResult { get; set; }
  }

  public class TransactionType
  {
    public string transactionId { get; set; }
    public string requestStatus { get; set; }
    public bool technicalAnnulment { get; set; }
    public int itemCount { get; set; }
    public DateTime insDate { get; set; }
    public string insCusUser { get; set; }
    public SourceType source { get; set; }
  }

  public class TransactionListResultType
  {
    public int currentPage { get; set; }
    public int availablePage { get; set; }
    [XmlElement("transaction")]
    public TransactionType[] transaction { get; set; }
  }

  public class QueryTransactionListResponse : BasicResponseType
  {
    public TransactionListResultType transactionListResult { get; set; }
  }

  public class ValidationMessageType
  {
    public string validationResultCode { get; set; }
    public string validationErrorCode { get; set; }
    public string message { get; set; }

    /// <summary>
    /// A null code leaves the text starting with a colon, as in ": message".
    /// </summary>
    public override string ToString()
    {
      return validationErrorCode + ": " + message;
    }
  }

  /// <summary>The outcome of one invoice of a transaction; its properties are the grid's columns.</summary>
  public class ProcessingResultType
  {
    public int index { get; set; }
    public InvoiceStatusType invoiceStatus { get; set; }
    /// <summary>
    /// Each message is its own element, with no wrapper; null when none came.
    /// </summary>
    [XmlElement("technicalValidationMessages")]
    public ValidationMessageType[] technicalValidationMessages { get; set; }
    [XmlElement("businessValidationMessages")]
    public ValidationMessageType[] businessValidationMessages { get; set; }
    public bool compressedContentIndicator { get; set; }
    /// <summary>
    /// Read from base64 text into raw bytes.
    /// </summary>
    public byte[] originalRequest { get; set; }
  }

  public class ProcessingResultListType
  {
    [XmlElement("processingResult")]
    public ProcessingResultType[] processingResult { get; set; }
  }

  public class QueryTransactionStatusResponse : BasicResponseType
  {
    public ProcessingResultListType processingResults { get; set; }
  }

  /// <summary>
  /// The base namespace applies to the taxNumberDetail children.
  /// </summary>
  [XmlType(Namespace = Ns.Base)]
  public class TaxNumberType
  {
    public string taxpayerId { get; set; }
    public string vatCode { get; set; }
    public string countyCode { get; set; }

    public override string ToString()
    {
      // Parts are joined with hyphens, so taxpayerId 12345678, vatCode 2 and countyCode 41 give
      // 12345678-2-41, and null vatCode and countyCode give 12345678--.
      return taxpayerId + "-" + vatCode + "-" + countyCode;
    }
  }

  /// <summary>A taxpayer's data; its properties are the grid's columns.</summary>
  public class TaxpayerDataType
  {
    public string taxpayerName { get; set; }
    public string taxpayerShortName { get; set; }
    public TaxNumberType taxNumberDetail { get; set; }
    public string incorporation { get; set; }
  }

  public class QueryTaxpayerResponse : BasicResponseType
  {
    public bool taxpayerValidity { get; set; }
    /// <summary>
    /// A single element, which getTaxPayerDatasArray wraps in an array.
    /// </summary>
    public TaxpayerDataType taxpayerData { get; set; }
  }
}
