using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using Org.BouncyCastle.Crypto.Digests;

namespace OnlineSzamla
{
  /// <summary>
  /// The library's state (settings, technical user, request history) and its helpers.
  /// </summary>
  public static class Utils
  {
    private static AppSettings settings = new AppSettings().Load();
    private static string passwordHash = "";
    private static readonly StringBuilder history = new StringBuilder();

    public static AppSettings Settings { get { return settings; } }
    public static bool testToolUsing { get { return settings.TestToolUsing; } }
    public static bool tesztUsed { get { return settings.TestService; } }
    public static DateTime utcDate { get { return settings.UseUTC ? DateTime.UtcNow : DateTime.Now; } }
    /// <summary>The requests this run has sent: time, operation, outcome; one a line.</summary>
    public static string History { get { return history.ToString(); } }

    /// <summary>The invoice schema, made absolute against the program's folder.</summary>
    public static string XSDFilePath
    {
      get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, settings.XSDFilePath); }
    }

    public static void Initparams()
    {
      Initparams("");
    }

    /// <summary>Loads the named settings file (the default one when empty) and its technical user.</summary>
    public static void Initparams(string configPath)
    {
      settings = new AppSettings().Load(configPath);
      initUSer();
    }

    public static void initUSer()
    {
      passwordHash = Hex(SHA512.Create().ComputeHash(Encoding.UTF8.GetBytes(settings.Password ?? "")));
    }

    internal static string PasswordHash { get { return passwordHash; } }

    internal static void AddHistory(string operation, bool ok)
    {
      history.AppendLine(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss", CultureInfo.InvariantCulture) + " " + operation + " " + (ok ? "OK" : "ERROR"));
    }

    /// <summary>
    /// Sets the property at the dotted path, creating the missing objects on the way when create is
    /// set. A string is converted to the property's type: numbers, dates, enums by name or number.
    /// </summary>
    public static void SetPropertyEx(object obj, string path, object value, bool create)
    {
      PropertyInfo property;
      object owner = Owner(obj, path, create, out property);
      property.SetValue(owner, ConvertTo(value, property.PropertyType), null);
      PropertyInfo specified = owner.GetType().GetProperty(property.Name + "Specified");
      if (specified != null) specified.SetValue(owner, true, null);
    }

    /// <summary>The object that holds the last property of the dotted path, and that property.</summary>
    internal static object Owner(object obj, string path, bool create, out PropertyInfo property)
    {
      string[] parts = path.Split('.');
      for (int i = 0; i < parts.Length - 1; i++)
      {
        PropertyInfo step = obj.GetType().GetProperty(parts[i]);
        object next = step.GetValue(obj, null);
        if (next == null && create)
        {
          next = Activator.CreateInstance(step.PropertyType);
          step.SetValue(obj, next, null);
        }
        obj = next;
      }
      property = obj.GetType().GetProperty(parts[parts.Length - 1]);
      return obj;
    }

    private static object ConvertTo(object value, Type type)
    {
      if (value == null || type.IsInstanceOfType(value)) return value;
      string text = Convert.ToString(value, CultureInfo.InvariantCulture);
      int number;
      if (type.IsEnum) return int.TryParse(text, out number) ? Enum.ToObject(type, number) : Enum.Parse(type, text, true);
      if (type == typeof(DateTime)) return DateTime.Parse(text, CultureInfo.InvariantCulture);
      return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
    }

    public static string PrettyXML(string xml)
    {
      XDocument doc = XDocument.Parse(xml);
      return (doc.Declaration == null ? "" : doc.Declaration + Environment.NewLine) + doc.ToString();
    }

    /// <summary>Validates an XML file while reading it; "XML OK" or the messages with line numbers.</summary>
    public static string XsdXmlSchemaValidate(string xmlFile, string xsdFile)
    {
      using (StreamReader reader = new StreamReader(xmlFile))
      {
        return Validate(reader, xsdFile);
      }
    }

    /// <summary>Validates XML text; "XML OK" or the messages with line numbers.</summary>
    public static string XsdXmlStringSchemaValidate(string xml, string xsdFile)
    {
      return Validate(new StringReader(xml), xsdFile);
    }

    private static string Validate(TextReader text, string xsdFile)
    {
      List<string> messages = new List<string>();
      try
      {
        XmlReaderSettings rs = new XmlReaderSettings { ValidationType = ValidationType.Schema };
        rs.ValidationFlags |= XmlSchemaValidationFlags.ReportValidationWarnings;
        rs.Schemas.Add(null, xsdFile);
        rs.ValidationEventHandler += (s, e) => messages.Add(Message(e.Exception.LineNumber, e.Exception.LinePosition, e.Message));
        using (XmlReader reader = XmlReader.Create(text, rs))
        {
          while (reader.Read()) { }
        }
      }
      catch (XmlException ex)
      {
        messages.Add(Message(ex.LineNumber, ex.LinePosition, ex.Message));
      }
      return messages.Count == 0 ? "XML OK" : string.Join(Environment.NewLine, messages);
    }

    /// <summary>
    /// Loads the whole file first, then validates the document against the schema;
    /// "XML OK" or the messages with line numbers.
    /// </summary>
    public static string XsdXmlValidate(string xmlFile, string xsdFile)
    {
      List<string> messages = new List<string>();
      try
      {
        XmlSchemaSet schemas = new XmlSchemaSet();
        schemas.Add(null, xsdFile);
        XDocument doc = XDocument.Load(xmlFile, LoadOptions.SetLineInfo);
        doc.Validate(schemas, (s, e) => messages.Add(Message(((IXmlLineInfo)s).LineNumber, ((IXmlLineInfo)s).LinePosition, e.Message)));
      }
      catch (XmlException ex)
      {
        messages.Add(Message(ex.LineNumber, ex.LinePosition, ex.Message));
      }
      return messages.Count == 0 ? "XML OK" : string.Join(Environment.NewLine, messages);
    }

    private static string Message(int line, int position, string message)
    {
      return string.Format("{0}. sor, {1}. oszlop: {2}", line, position, message);
    }

    /// <summary>The rows of an error answer for a grid: each message with its error code.</summary>
    public static CStringItem[] writeErrorMessages(SzlaBase request)
    {
      return XDocument.Parse(request.errorresponse).Descendants().Where(e => e.Name.LocalName == "message")
        .Select(m => new CStringItem(string.Concat(m.Parent.Elements().Where(e => e.Name.LocalName == "errorCode" || e.Name.LocalName == "validationErrorCode").Select(e => e.Value + ": ")) + m.Value))
        .ToArray();
    }

    internal static string Hex(byte[] data)
    {
      return BitConverter.ToString(data).Replace("-", "");
    }

    internal static string Sha3(string text)
    {
      byte[] input = Encoding.UTF8.GetBytes(text);
      Sha3Digest digest = new Sha3Digest(512);
      digest.BlockUpdate(input, 0, input.Length);
      byte[] hash = new byte[digest.GetDigestSize()];
      digest.DoFinal(hash, 0);
      return Hex(hash);
    }

    /// <summary>The exchange token: AES-128 ECB with the exchange key.</summary>
    internal static string DecodeToken(byte[] encoded)
    {
      using (Aes aes = Aes.Create())
      {
        aes.Mode = CipherMode.ECB;
        aes.Padding = PaddingMode.PKCS7;
        aes.Key = Encoding.ASCII.GetBytes(settings.ExchangeKey);
        return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(encoded, 0, encoded.Length));
      }
    }

    internal static byte[] Gzip(byte[] data)
    {
      using (MemoryStream ms = new MemoryStream())
      {
        using (GZipStream gz = new GZipStream(ms, CompressionMode.Compress))
        {
          gz.Write(data, 0, data.Length);
        }
        return ms.ToArray();
      }
    }

    internal static byte[] Gunzip(byte[] data)
    {
      using (GZipStream gz = new GZipStream(new MemoryStream(data), CompressionMode.Decompress))
      using (MemoryStream ms = new MemoryStream())
      {
        gz.CopyTo(ms);
        return ms.ToArray();
      }
    }
  }
}
