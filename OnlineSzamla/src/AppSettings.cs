using System;
using System.IO;
using System.Xml.Serialization;

namespace OnlineSzamla
{
  /// <summary>
  /// The settings of the library, kept in OnlineSzamla.config in the program's folder unless
  /// another file is named.
  /// </summary>
  public class AppSettings
  {
    public const string FileName = "OnlineSzamla.config";

    public string BaseAddress { get; set; } = "https://api-test.onlineszamla.nav.gov.hu/invoiceService/v3/";
    public string Login { get; set; } = "";
    public string Password { get; set; } = "";
    public string TaxNumber { get; set; } = "";
    public string SignatureKey { get; set; } = "";
    public string ExchangeKey { get; set; } = "";
    public string SoftwareId { get; set; } = "";
    public string SoftwareName { get; set; } = "";
    public string SoftwareMainVersion { get; set; } = "";
    public string SoftwareDevName { get; set; } = "";
    public string SoftwareDevContact { get; set; } = "";
    public string SoftwareDevCountryCode { get; set; } = "HU";
    public string SoftwareDevTaxNumber { get; set; } = "";
    /// <summary>The invoice schema, relative to the program's folder or absolute.</summary>
    public string XSDFilePath { get; set; } = "Schemas/invoiceData.xsd";
    public bool TestToolUsing { get; set; }
    public bool TestService { get; set; } = true;
    /// <summary>True: Utils.utcDate is UTC; false: the local time of the machine's time zone.</summary>
    public bool UseUTC { get; set; } = true;
    public string SmtpServer { get; set; } = "";
    public int SmtpPort { get; set; } = 25;
    public string SmtpFrom { get; set; } = "";
    public string SmtpTo { get; set; } = "";
    public string ConnectionString { get; set; } = @"Data Source=dbserver.example\sqlexpress;Initial Catalog=szamladb;Integrated Security=True";

    /// <summary>The file these settings were read from and are saved to.</summary>
    [XmlIgnore]
    public string FilePath { get; set; }

    public AppSettings Load()
    {
      return Load("");
    }

    /// <summary>
    /// Reads the named file, or OnlineSzamla.config in the program's folder when the name is empty.
    /// A missing file gives the defaults.
    /// </summary>
    public AppSettings Load(string path)
    {
      if (string.IsNullOrEmpty(path)) path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName);
      AppSettings settings = new AppSettings();
      if (File.Exists(path))
      {
        using (FileStream fs = File.OpenRead(path))
        {
          settings = (AppSettings)new XmlSerializer(typeof(AppSettings)).Deserialize(fs);
        }
      }
      settings.FilePath = path;
      return settings;
    }

    public void Save()
    {
      using (FileStream fs = File.Create(FilePath))
      {
        new XmlSerializer(typeof(AppSettings)).Serialize(fs, this);
      }
    }
  }
}
