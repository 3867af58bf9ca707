// Stand-in for the Hungarian tax authority's Online Invoice service v3.0 (invoiceService/v3), used for
// local runs and tests. It answers the same XML over HTTP: checks users, request signatures and exchange
// tokens, validates invoices against invoiceData.xsd and keeps all state in memory (restart = empty).
// Run: dotnet run --project stubs/NavService -- <path to OnlineSzamla.config>
using System.Globalization;
using System.IO.Compression;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;

sealed class Fail(string code, string message) : Exception(message) { public string Code = code; }

sealed class Tx { public string Id = "", Login = "", TaxNumber = ""; public DateTime Ins; public bool Annulment; public List<Item> Items = []; }

sealed class Item
{
    public Tx Tx = null!; public int Index; public string Op = "", Sent = "", Status = "PROCESSING";
    public bool Compressed, Annulled; public XElement? Doc; public List<XElement> Tech = [], Bus = [];
}

static class Program
{
    static readonly XNamespace Api = "http://schemas.nav.gov.hu/OSA/3.0/api", Com = "http://schemas.nav.gov.hu/NTCA/1.0/common",
        Base = "http://schemas.nav.gov.hu/OSA/3.0/base", Data = "http://schemas.nav.gov.hu/OSA/3.0/data",
        Annul = "http://schemas.nav.gov.hu/OSA/3.0/annul", Met = "http://schemas.nav.gov.hu/OSA/3.0/metrics";
    const int PageSize = 10;
    static readonly string[] Operations = ["tokenExchange", "manageInvoice", "manageAnnulment", "queryInvoiceCheck", "queryInvoiceData",
        "queryInvoiceDigest", "queryInvoiceChainDigest", "queryTransactionStatus", "queryTransactionList", "queryTaxpayer"];
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static XElement DataFile = null!;
    static readonly XmlSchemaSet Schemas = new();
    static readonly Dictionary<string, (string Login, DateTime To)> Tokens = [];
    static readonly List<Tx> Txs = [];
    static readonly Dictionary<string, long> Counters = Operations.ToDictionary(o => o, _ => 0L);

    static int Main(string[] args)
    {
        if (!SHA3_512.IsSupported) { Console.Error.WriteLine("SHA3-512 is not supported on this machine (needs OpenSSL 1.1.1 or later)."); return 1; }
        var dir = AppContext.BaseDirectory.TrimEnd('/', '\\');   // walk up from bin/... to the project folder
        while (dir != null && !File.Exists(Path.Combine(dir, "NavService.csproj"))) dir = Path.GetDirectoryName(dir);
        dir ??= Directory.GetCurrentDirectory();
        var config = Path.GetFullPath(args.Length > 0 ? args[0] : Path.Combine(dir, "..", "OnlineSzamla.config"));
        var baseAddress = XElement.Load(config).Element("BaseAddress")?.Value.Trim() ?? throw new Exception($"No BaseAddress in {config}");
        if (!baseAddress.EndsWith('/')) baseAddress += "/";
        DataFile = XElement.Load(Path.Combine(dir, "data.xml"));
        Schemas.XmlResolver = new XmlUrlResolver();   // resolves the imports of common.xsd and invoiceBase.xsd beside it
        Schemas.Add(null, Path.GetFullPath(Path.Combine(dir, "..", "..", "OnlineSzamla", "src", "Schemas", "invoiceData.xsd")));
        Schemas.Compile();
        var basePath = new Uri(baseAddress).AbsolutePath;
        var listener = new HttpListener();
        listener.Prefixes.Add(baseAddress);
        listener.Start();
        Console.WriteLine($"listening on {baseAddress}");
        while (true)   // one request at a time: no locking needed
        {
            var ctx = listener.GetContext();
            try { Handle(ctx, basePath); }
            catch (Exception e) { Console.Error.WriteLine(e); try { Send(ctx, 500, Exc("OPERATION_FAILED", e.Message)); } catch { } }
        }
    }

    static void Handle(HttpListenerContext ctx, string basePath)
    {
        var path = ctx.Request.Url!.AbsolutePath;
        var op = path.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) ? path[basePath.Length..] : path;
        Console.WriteLine($"{DateTime.UtcNow:HH:mm:ss} {ctx.Request.HttpMethod} {op}");
        if (ctx.Request.HttpMethod == "GET" && op is "queryServiceMetrics" or "queryServiceMetrics/list")
        {
            Send(ctx, 200, Metrics(op.EndsWith("/list"), ctx.Request.QueryString.GetValues("metricName")));
            return;
        }
        if (ctx.Request.HttpMethod != "POST" || !Operations.Contains(op))
        {
            Send(ctx, 404, Exc("OPERATION_NOT_FOUND", $"No such operation: {ctx.Request.HttpMethod} {op}"));
            return;
        }
        Counters[op]++;
        XElement root;
        try { root = XDocument.Load(ctx.Request.InputStream).Root!; }
        catch (XmlException e) { Send(ctx, 400, Exc("INVALID_REQUEST", "Malformed XML: " + e.Message)); return; }
        try
        {
            var expected = char.ToUpperInvariant(op[0]) + op[1..] + "Request";
            if (root.Name != Api + expected) throw new Fail("INVALID_REQUEST", $"The root of {op} must be {{{Api}}}{expected}, not {root.Name}");
            var user = Auth(op, root);
            Send(ctx, 200, Resp(root, Dispatch(op, root, user)));
        }
        catch (Fail f)
        {
            Console.WriteLine($"  -> {f.Code}: {f.Message}");
            Send(ctx, 400, new XElement(Api + "GeneralErrorResponse", NsAttrs(),
                Header(root, V(Child(root, "header"), "timestamp") ?? Ts(DateTime.UtcNow)),
                new XElement(Com + "result", new XElement(Com + "funcCode", "ERROR"), new XElement(Com + "errorCode", f.Code),
                    new XElement(Com + "message", f.Message)),
                Software(root)));
        }
    }

    // ---- checks common to every request ----
    static XElement Auth(string op, XElement root)
    {
        XElement? h = Child(root, "header"), u = Child(root, "user");
        string? id = V(h, "requestId"), ts = V(h, "timestamp"), login = V(u, "login"), sig = V(u, "requestSignature");
        // This stub only checks that the header fields are present and doesn't look for a repeated
        // requestId, unlike the NAV Online Invoice service, which rejects a repeated requestId
        // with REQUEST_ID_NOT_UNIQUE.
        if (id == null || ts == null || login == null || sig == null) throw new Fail("INVALID_REQUEST", "header/requestId, header/timestamp, user/login and user/requestSignature are required");
        if (!DateTime.TryParse(ts, Inv, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal, out var time))
            throw new Fail("INVALID_REQUEST", $"Invalid timestamp: {ts}");
        var user = DataFile.Descendants("user").FirstOrDefault(x => (string?)x.Attribute("login") == login);
        if (user == null || !string.Equals((string?)user.Attribute("passwordHash"), V(u, "passwordHash"), StringComparison.OrdinalIgnoreCase))
            throw new Fail("INVALID_SECURITY_USER", "Unknown login or wrong password hash");
        if (V(u, "taxNumber") != (string)user.Attribute("taxNumber")!)
            throw new Fail("INVALID_USER_RELATION", $"User {login} does not belong to taxpayer {V(u, "taxNumber")}");
        var s = id + time.ToString("yyyyMMddHHmmss", Inv) + (string)user.Attribute("signatureKey")!;
        if (op is "manageInvoice" or "manageAnnulment") s += string.Concat(Ops(op, root).Select(o => Sha3(o.Op + o.Data)));
        if (!string.Equals(Sha3(s), sig, StringComparison.OrdinalIgnoreCase))
            throw new Fail("INVALID_REQUEST_SIGNATURE", "The request signature does not match");
        return user;
    }

    static List<(int Index, string Op, string Data)> Ops(string op, XElement root)
    {
        var (list, one, data) = op == "manageInvoice" ? ("invoiceOperations", "invoiceOperation", "invoiceData")
                                                     : ("annulmentOperations", "annulmentOperation", "invoiceAnnulment");
        return Kids(Child(root, list), one).Select(e => (int.TryParse(V(e, "index"), out var i) ? i : 0, V(e, one) ?? "", V(e, data) ?? ""))
            .OrderBy(o => o.Item1).ToList();
    }

    static string Sha3(string s) => Convert.ToHexString(SHA3_512.HashData(Encoding.UTF8.GetBytes(s)));

    static object?[] Dispatch(string op, XElement root, XElement user)
    {
        string login = (string)user.Attribute("login")!, tax = (string)user.Attribute("taxNumber")!;
        switch (op)
        {
            case "tokenExchange":
            {
                var token = Guid.NewGuid().ToString("N").ToUpperInvariant();
                DateTime from = DateTime.UtcNow, to = from.AddMinutes(5);
                Tokens[token] = (login, to);
                using var aes = Aes.Create();
                aes.Key = Encoding.ASCII.GetBytes((string)user.Attribute("exchangeKey")!);
                var enc = aes.EncryptEcb(Encoding.UTF8.GetBytes(token), PaddingMode.PKCS7);
                return [A("encodedExchangeToken", Convert.ToBase64String(enc)), A("tokenValidityFrom", Ts(from)), A("tokenValidityTo", Ts(to))];
            }
            case "manageInvoice":
            case "manageAnnulment":
            {
                var token = V(root, "exchangeToken");
                if (token == null || !Tokens.TryGetValue(token, out var t) || t.Login != login || t.To < DateTime.UtcNow)
                    throw new Fail("INVALID_EXCHANGE_TOKEN", "The exchange token is unknown, expired or belongs to another user");
                var ops = Ops(op, root);
                var allowed = op == "manageInvoice" ? new[] { "CREATE", "MODIFY", "STORNO" } : ["ANNUL"];
                if (ops.Count is 0 or > 100) throw new Fail("INVALID_REQUEST", "1 to 100 operations are expected");
                if (!ops.Select(o => o.Index).SequenceEqual(Enumerable.Range(1, ops.Count))) throw new Fail("INVALID_REQUEST", "Operation indexes must run 1..n");
                var bad = ops.FirstOrDefault(o => !allowed.Contains(o.Op));
                if (bad.Op != null) throw new Fail("INVALID_REQUEST", $"Invalid operation '{bad.Op}' at index {bad.Index}");
                bool compressed = op == "manageInvoice" && V(Child(root, "invoiceOperations"), "compressedContent") == "true";
                var tx = new Tx { Id = RandomNumberGenerator.GetString("ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789", 16), Login = login,
                                  TaxNumber = tax, Ins = DateTime.UtcNow, Annulment = op == "manageAnnulment" };
                Txs.Add(tx);
                // Each operation is processed here, before the response is sent, so
                // queryTransactionStatus already finds every item DONE or ABORTED. The NAV service
                // processes reports asynchronously and can report RECEIVED or PROCESSING first.
                foreach (var o in ops)
                {
                    var item = new Item { Tx = tx, Index = o.Index, Op = o.Op, Sent = o.Data, Compressed = compressed };
                    tx.Items.Add(item);
                    if (tx.Annulment) ProcessAnnulment(item); else ProcessInvoice(item);
                    Console.WriteLine($"  {tx.Id} #{item.Index} {item.Op}: {item.Status}");
                }
                return [A("transactionId", tx.Id)];
            }
            case "queryTransactionStatus":
            {
                var tx = Txs.FirstOrDefault(t => t.Id == V(root, "transactionId") && t.TaxNumber == tax);
                bool original = V(root, "returnOriginalRequest") == "true";
                if (tx == null) return [];
                return [A("processingResults",
                    tx.Items.Select(i => A("processingResult", A("index", i.Index), A("invoiceStatus", i.Status), i.Tech, i.Bus,
                        A("compressedContentIndicator", i.Compressed), original ? A("originalRequest", i.Sent) : null)),
                    A("originalRequestVersion", "3.0"))];
            }
            case "queryTransactionList":
            {
                var ins = Child(root, "insDate");
                DateTime from = DateTimeOf(V(ins, "dateTimeFrom")), to = DateTimeOf(V(ins, "dateTimeTo"));
                return [Paged("transactionListResult", PageOf(root), Txs.Where(t => t.TaxNumber == tax && t.Ins >= from && t.Ins <= to),
                    t => A("transaction", A("transactionId", t.Id), A("requestStatus", "FINISHED"), A("technicalAnnulment", t.Annulment),
                        A("originalRequestVersion", "3.0"), A("itemCount", t.Items.Count), A("insDate", Ts(t.Ins)),
                        A("insCusUser", t.Login), A("source", "MGM")))];
            }
            case "queryInvoiceCheck":
                return [A("invoiceCheckResult", FindInvoice(Child(root, "invoiceNumberQuery"), tax) != null)];
            case "queryInvoiceData":
            {
                var i = FindInvoice(Child(root, "invoiceNumberQuery"), tax);
                if (i == null) return [];
                return [A("invoiceDataResult", A("invoiceData", i.Sent),
                    A("auditData", A("insdate", Ts(i.Tx.Ins)), A("insCusUser", i.Tx.Login), A("source", "MGM"), A("transactionId", i.Tx.Id),
                        A("index", i.Index), A("originalRequestVersion", "3.0")),
                    A("compressedContentIndicator", i.Compressed))];
            }
            case "queryInvoiceDigest":
                return [Paged("invoiceDigestResult", PageOf(root), Digest(root, tax), DigestOf)];
            case "queryInvoiceChainDigest":
            {
                var q = Child(root, "invoiceChainQuery");
                string? number = V(q, "invoiceNumber"), dir = Direction(V(q, "invoiceDirection")), supplier = V(q, "taxNumber");
                if (number == null) throw new Fail("INVALID_REQUEST", "invoiceChainQuery/invoiceNumber is required");
                var chain = Done().Where(i => (Number(i) == number || Orig(i) == number) && InDirection(i, dir, tax) && (supplier == null || Supplier(i) == supplier))
                    .OrderBy(i => Orig(i) == null ? 0 : 1).ThenBy(i => int.TryParse(P(i.Doc, "invoiceReference", "modificationIndex"), out var m) ? m : 0)
                    .ThenBy(i => i.Tx.Ins);
                return [Paged("invoiceChainDigestResult", PageOf(root), chain, i => A("invoiceChainElement",
                    A("invoiceChainDigest", A("invoiceNumber", Number(i)), A("invoiceOperation", i.Op), A("supplierTaxNumber", Supplier(i)),
                        Opt("customerTaxNumber", Customer(i)), A("insDate", Ts(i.Tx.Ins)), A("originalRequestVersion", "3.0")),
                    Orig(i) == null ? null : A("invoiceReferenceData", A("originalInvoiceNumber", Orig(i)),
                        A("modifyWithoutMaster", P(i.Doc, "invoiceReference", "modifyWithoutMaster") ?? "false"),
                        A("modificationIndex", P(i.Doc, "invoiceReference", "modificationIndex")))))];
            }
            case "queryTaxpayer":
            {
                var number = V(root, "taxNumber");
                if (number == null || !Regex.IsMatch(number, "^[0-9]{8}$")) throw new Fail("INVALID_REQUEST", "taxNumber must be 8 digits");
                var t = DataFile.Descendants("taxpayer").FirstOrDefault(x => (string?)x.Attribute("taxNumber") == number);
                if (t == null) return [A("taxpayerValidity", false)];
                XElement B(string name, XElement from, string attr) => new(Base + name, (string?)from.Attribute(attr));
                return [A("infoDate", Ts(DateTime.UtcNow)), A("taxpayerValidity", true),
                    A("taxpayerData", A("taxpayerName", (string?)t.Attribute("name")), A("taxpayerShortName", (string?)t.Attribute("shortName")),
                        A("taxNumberDetail", B("taxpayerId", t, "taxNumber"), B("vatCode", t, "vatCode"), B("countyCode", t, "countyCode")),
                        A("incorporation", (string?)t.Attribute("incorporation")),
                        A("taxpayerAddressList", t.Elements("address").Select(a => A("taxpayerAddressItem",
                            A("taxpayerAddressType", (string?)a.Attribute("type")),
                            A("taxpayerAddress", B("countryCode", a, "countryCode"), B("postalCode", a, "postalCode"), B("city", a, "city"),
                                B("streetName", a, "streetName"), B("publicPlaceCategory", a, "publicPlaceCategory"),
                                a.Attribute("number") == null ? null : B("number", a, "number"))))))];
            }
        }
        throw new Fail("INVALID_REQUEST", "Unknown operation " + op);
    }

    // ---- processing of the data reports ----
    static void ProcessInvoice(Item it)
    {
        var errors = new List<string>();
        try
        {
            var bytes = Convert.FromBase64String(it.Sent);
            if (it.Compressed) { using var z = new GZipStream(new MemoryStream(bytes), CompressionMode.Decompress); var o = new MemoryStream(); z.CopyTo(o); bytes = o.ToArray(); }
            var settings = new XmlReaderSettings { ValidationType = ValidationType.Schema, Schemas = Schemas };
            settings.ValidationEventHandler += (_, e) =>
            {
                if (e.Severity == XmlSeverityType.Error) errors.Add($"line {e.Exception.LineNumber}, position {e.Exception.LinePosition}: {e.Message}");
            };
            using var reader = XmlReader.Create(new MemoryStream(bytes), settings);
            it.Doc = XElement.Load(reader);
            if (it.Doc.Name != Data + "InvoiceData") errors.Add($"line 1: the root must be {{{Data}}}InvoiceData, not {it.Doc.Name}");
        }
        catch (XmlException e) { errors.Add(e.Message); }   // the message carries line and position
        catch (Exception e) when (e is FormatException or InvalidDataException) { errors.Add("invoiceData cannot be decoded (base64" + (it.Compressed ? "/GZIP" : "") + "): " + e.Message); }
        if (errors.Count > 0) { it.Doc = null; Abort(it, true, "SCHEMA_VIOLATION", errors.Take(20).ToArray()); return; }
        // Past the schema, this stub makes only the invoice-number uniqueness and original-invoice
        // reference checks. The NAV service also runs many business validation rules and can
        // return WARN results on an invoice it accepts.
        string? number = Number(it), supplier = Supplier(it);
        if (Done().Any(x => Number(x) == number && Supplier(x) == supplier))
        { Abort(it, false, "INVOICE_NUMBER_NOT_UNIQUE", $"Invoice number {number} has already been reported for supplier {supplier}"); return; }
        if (it.Op != "CREATE")
        {
            var orig = Orig(it);
            if (orig == null) { Abort(it, false, "INVALID_INVOICE_REFERENCE", $"{it.Op} needs invoiceReference/originalInvoiceNumber"); return; }
            if (P(it.Doc, "invoiceReference", "modifyWithoutMaster") != "true" && !Done().Any(x => Number(x) == orig && Supplier(x) == supplier))
            { Abort(it, false, "INVALID_INVOICE_REFERENCE", $"The original invoice {orig} of supplier {supplier} is not known"); return; }
        }
        it.Status = "DONE";
    }

    static void ProcessAnnulment(Item it)
    {
        XElement doc;
        try { doc = XElement.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(it.Sent))); }
        catch (Exception e) when (e is FormatException or XmlException) { Abort(it, true, "SCHEMA_VIOLATION", "invoiceAnnulment cannot be read: " + e.Message); return; }
        var reference = V(doc, "annulmentReference");
        if (doc.Name != Annul + "InvoiceAnnulment" || reference == null)
        { Abort(it, true, "SCHEMA_VIOLATION", $"Expected {{{Annul}}}InvoiceAnnulment with annulmentReference"); return; }
        it.Doc = doc;
        var target = Done().LastOrDefault(x => Number(x) == reference && Supplier(x) == it.Tx.TaxNumber);
        if (target == null) { Abort(it, false, "INVALID_ANNULMENT_REFERENCE", $"Invoice {reference} of supplier {it.Tx.TaxNumber} is not known"); return; }
        // The annulment takes effect at once in this stub. The NAV service first requires the
        // taxpayer to approve a technical annulment on its web interface.
        target.Annulled = true;
        it.Status = "DONE";
    }

    static void Abort(Item it, bool technical, string code, params string[] messages)
    {
        it.Status = "ABORTED";
        foreach (var m in messages)
            (technical ? it.Tech : it.Bus).Add(A(technical ? "technicalValidationMessages" : "businessValidationMessages",
                A("validationResultCode", "ERROR"), A("validationErrorCode", code), A("message", m.Length > 1024 ? m[..1024] : m)));
    }

    // The invoices that stand: processed DONE, not annulled.
    static IEnumerable<Item> Done() => Txs.Where(t => !t.Annulment).SelectMany(t => t.Items).Where(i => i.Status == "DONE" && !i.Annulled);
    static string? Number(Item i) => P(i.Doc, "invoiceNumber");
    static string? Supplier(Item i) => P(i.Doc, "supplierTaxNumber", "taxpayerId");
    static string? Customer(Item i) => P(i.Doc, "customerTaxNumber", "taxpayerId");
    static string? Orig(Item i) => P(i.Doc, "invoiceReference", "originalInvoiceNumber");
    static bool InDirection(Item i, string dir, string tax) => (dir == "OUTBOUND" ? Supplier(i) : Customer(i)) == tax;

    static string Direction(string? d) => d is "INBOUND" or "OUTBOUND" ? d : throw new Fail("INVALID_REQUEST", "invoiceDirection must be INBOUND or OUTBOUND");

    static Item? FindInvoice(XElement? q, string tax)
    {
        string? number = V(q, "invoiceNumber"), dir = Direction(V(q, "invoiceDirection")), supplier = V(q, "supplierTaxNumber");
        if (number == null) throw new Fail("INVALID_REQUEST", "invoiceNumberQuery/invoiceNumber is required");
        return Done().LastOrDefault(i => Number(i) == number && InDirection(i, dir, tax) && (supplier == null || Supplier(i) == supplier));
    }

    static IEnumerable<Item> Digest(XElement root, string tax)
    {
        var dir = Direction(V(root, "invoiceDirection"));
        var qp = Child(root, "invoiceQueryParams");
        var m = Child(qp, "mandatoryQueryParams") ?? throw new Fail("INVALID_REQUEST", "invoiceQueryParams/mandatoryQueryParams is required");
        var conds = new List<Func<Item, bool>>();
        if (Child(m, "invoiceIssueDate") is { } d)
        {
            DateTime from = DateTimeOf(V(d, "dateFrom")), to = DateTimeOf(V(d, "dateTo"));
            conds.Add(i => DateTime.TryParse(P(i.Doc, "invoiceIssueDate"), Inv, DateTimeStyles.None, out var x) && x >= from && x <= to);
        }
        else if (Child(m, "insDate") is { } ins)
        {
            DateTime from = DateTimeOf(V(ins, "dateTimeFrom")), to = DateTimeOf(V(ins, "dateTimeTo"));
            conds.Add(i => i.Tx.Ins >= from && i.Tx.Ins <= to);
        }
        else if (V(m, "originalInvoiceNumber") is { } orig) conds.Add(i => Orig(i) == orig);
        else throw new Fail("INVALID_REQUEST", "mandatoryQueryParams needs invoiceIssueDate, insDate or originalInvoiceNumber");

        var a = Child(qp, "additionalQueryParams");
        void Eq(string param, Func<Item, string?> get) { if (V(a, param) is { } want) conds.Add(i => string.Equals(get(i), want, StringComparison.OrdinalIgnoreCase)); }
        Eq("taxNumber", i => dir == "OUTBOUND" ? Customer(i) : Supplier(i));
        if (V(a, "name") is { } name) conds.Add(i => P(i.Doc, dir == "OUTBOUND" ? "customerName" : "supplierName")?.StartsWith(name, StringComparison.OrdinalIgnoreCase) == true);
        Eq("invoiceCategory", i => P(i.Doc, "invoiceCategory"));
        Eq("paymentMethod", i => P(i.Doc, "paymentMethod"));
        Eq("invoiceAppearance", i => P(i.Doc, "invoiceAppearance"));
        Eq("source", _ => "MGM");
        Eq("currency", i => P(i.Doc, "currencyCode"));

        var rel = Child(qp, "relationalQueryParams");
        (string Param, string[] Path)[] relational = [("invoiceDelivery", ["invoiceDeliveryDate"]), ("paymentDate", ["paymentDate"]),
            ("invoiceNetAmount", ["invoiceSummary", "invoiceNetAmount"]), ("invoiceNetAmountHUF", ["invoiceSummary", "invoiceNetAmountHUF"]),
            ("invoiceVatAmount", ["invoiceSummary", "invoiceVatAmount"]), ("invoiceVatAmountHUF", ["invoiceSummary", "invoiceVatAmountHUF"])];
        foreach (var (param, path) in relational)
            foreach (var e in Kids(rel, param))
            {
                string? op = V(e, "queryOperator"), value = V(e, "queryValue");
                if (op is not ("EQ" or "GT" or "GTE" or "LT" or "LTE") || value == null) throw new Fail("INVALID_REQUEST", $"{param} needs queryOperator EQ|GT|GTE|LT|LTE and queryValue");
                conds.Add(i => Compare(P(i.Doc, path), value) is int c && op switch { "EQ" => c == 0, "GT" => c > 0, "GTE" => c >= 0, "LT" => c < 0, _ => c <= 0 });
            }

        var tq = Child(qp, "transactionQueryParams");
        if (V(tq, "transactionId") is { } txId) conds.Add(i => i.Tx.Id == txId);
        if (V(tq, "index") is { } index) conds.Add(i => i.Index.ToString(Inv) == index);
        if (V(tq, "invoiceOperation") is { } invOp) conds.Add(i => i.Op == invOp);
        return Done().Where(i => InDirection(i, dir, tax) && conds.All(c => c(i)));
    }

    static XElement DigestOf(Item i) => A("invoiceDigest", A("invoiceNumber", Number(i)), A("invoiceOperation", i.Op),
        A("invoiceCategory", P(i.Doc, "invoiceCategory")), A("invoiceIssueDate", P(i.Doc, "invoiceIssueDate")),
        A("supplierTaxNumber", Supplier(i)), A("supplierName", P(i.Doc, "supplierName")),
        Opt("customerTaxNumber", Customer(i)), Opt("customerName", P(i.Doc, "customerName")), Opt("paymentMethod", P(i.Doc, "paymentMethod")),
        Opt("invoiceDeliveryDate", P(i.Doc, "invoiceDeliveryDate")), Opt("currency", P(i.Doc, "currencyCode")),
        Opt("invoiceNetAmount", P(i.Doc, "invoiceSummary", "invoiceNetAmount")), Opt("invoiceNetAmountHUF", P(i.Doc, "invoiceSummary", "invoiceNetAmountHUF")),
        Opt("invoiceVatAmount", P(i.Doc, "invoiceSummary", "invoiceVatAmount")), Opt("invoiceVatAmountHUF", P(i.Doc, "invoiceSummary", "invoiceVatAmountHUF")),
        A("transactionId", i.Tx.Id), A("index", i.Index), Opt("originalInvoiceNumber", Orig(i)),
        Opt("modificationIndex", P(i.Doc, "invoiceReference", "modificationIndex")), A("insDate", Ts(i.Tx.Ins)));

    // Numbers compare as numbers, dates as dates; null when the invoice has no such value.
    static int? Compare(string? have, string want)
    {
        if (have == null) return null;
        if (decimal.TryParse(have, NumberStyles.Number, Inv, out var x) && decimal.TryParse(want, NumberStyles.Number, Inv, out var y)) return x.CompareTo(y);
        if (DateTime.TryParse(have, Inv, DateTimeStyles.None, out var p) && DateTime.TryParse(want, Inv, DateTimeStyles.None, out var q)) return p.CompareTo(q);
        return string.CompareOrdinal(have, want);
    }

    // ---- service metrics (GET) ----
    static XElement Metrics(bool listOnly, string[]? names)
    {
        var now = Ts(DateTime.UtcNow);
        XElement M(string n, params object?[] c) => new(Met + n, c);
        string Name(string op) => Regex.Replace(op, "([a-z])([A-Z])", "$1_$2").ToUpperInvariant() + "_REQUEST_COUNT";
        XElement Def(string op) => M("metricDefinition", M("metricName", Name(op)), M("metricType", "COUNTER"),
            M("metricDescription", M("language", "HU"), M("localizedDescription", $"{op} kérések száma az indulás óta")),
            M("metricDescription", M("language", "EN"), M("localizedDescription", $"Number of {op} requests since start")),
            M("metricDescription", M("language", "DE"), M("localizedDescription", $"Anzahl der {op}-Anfragen seit dem Start")));
        var ops = Operations.Where(o => names == null || names.Contains(Name(o)));
        var result = new XElement(Com + "result", new XElement(Com + "funcCode", "OK"));
        var ns = new[] { new XAttribute("xmlns", Met.NamespaceName), new XAttribute(XNamespace.Xmlns + "common", Com.NamespaceName) };
        return listOnly
            ? M("QueryServiceMetricsListResponse", ns, result, ops.Select(Def))
            : M("QueryServiceMetricsResponse", ns, result, M("metricsLastUpdateTime", now),
                ops.Select(o => M("metric", Def(o), M("metricValues", M("value", Counters[o]), M("timestamp", now)))));
    }

    // ---- XML helpers ----
    static XElement A(string name, params object?[] content) => new(Api + name, content);
    static XElement? Opt(string name, string? value) => value == null ? null : A(name, value);
    static XElement? Child(XElement? e, string name) => e?.Elements().FirstOrDefault(x => x.Name.LocalName == name);
    static IEnumerable<XElement> Kids(XElement? e, string name) => e?.Elements().Where(x => x.Name.LocalName == name) ?? [];
    static string? V(XElement? e, string name) => Child(e, name)?.Value.Trim() is { Length: > 0 } s ? s : null;
    static string? P(XElement? e, params string[] path)   // first descendant along the path of local names
    {
        foreach (var n in path) e = e?.Descendants().FirstOrDefault(x => x.Name.LocalName == n);
        return e?.Value.Trim();
    }
    static string Ts(DateTime t) => t.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'", Inv);
    static DateTime DateTimeOf(string? s) => DateTime.TryParse(s, Inv, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal, out var t)
        ? t : throw new Fail("INVALID_REQUEST", $"Invalid date or time: '{s}'");
    static int PageOf(XElement root) => int.TryParse(V(root, "page"), out var p) && p >= 1 ? p : throw new Fail("INVALID_REQUEST", "page must be 1 or more");

    static XElement Paged<T>(string name, int page, IEnumerable<T> all, Func<T, XElement> item)
    {
        var list = all.ToList();
        return A(name, A("currentPage", page), A("availablePage", (list.Count + PageSize - 1) / PageSize),
            list.Skip((page - 1) * PageSize).Take(PageSize).Select(item));
    }

    static object[] NsAttrs() => [new XAttribute("xmlns", Api.NamespaceName), new XAttribute(XNamespace.Xmlns + "common", Com.NamespaceName),
        new XAttribute(XNamespace.Xmlns + "base", Base.NamespaceName)];

    static XElement Header(XElement req, string timestamp)
    {
        var h = Child(req, "header");
        return new XElement(Com + "header", new XElement(Com + "requestId", V(h, "requestId") ?? ""), new XElement(Com + "timestamp", timestamp),
            new XElement(Com + "requestVersion", V(h, "requestVersion") ?? "3.0"), new XElement(Com + "headerVersion", V(h, "headerVersion") ?? "1.0"));
    }

    static XElement? Software(XElement req) => Child(req, "software") is { } s ? new XElement(s) : null;

    static XElement Resp(XElement req, object?[] content) => new(Api + req.Name.LocalName.Replace("Request", "Response"), NsAttrs(),
        Header(req, Ts(DateTime.UtcNow)), new XElement(Com + "result", new XElement(Com + "funcCode", "OK")), Software(req), content);

    static XElement Exc(string code, string message) => new(Com + "GeneralExceptionResponse", new XAttribute(XNamespace.Xmlns + "common", Com.NamespaceName),
        new XElement(Com + "funcCode", "ERROR"), new XElement(Com + "errorCode", code), new XElement(Com + "message", message));

    static void Send(HttpListenerContext ctx, int status, XElement root)
    {
        var ms = new MemoryStream();
        using (var w = XmlWriter.Create(ms, new XmlWriterSettings { Encoding = new UTF8Encoding(false), Indent = true })) new XDocument(root).Save(w);
        ctx.Response.StatusCode = status;
        ctx.Response.ContentType = "application/xml;charset=UTF-8";
        ctx.Response.ContentLength64 = ms.Length;
        ctx.Response.OutputStream.Write(ms.ToArray());
        ctx.Response.Close();
    }
}
