using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace OnlineSzamla
{
  /// <summary>
  /// Builds the invoice XML (data:InvoiceData) from an invoice DataSet through a dictionary that
  /// maps element paths to the DataSet's columns.
  /// </summary>
  public class InvoiceData
  {
    private DataTable dictionary;

    /// <summary>
    /// Reads a dictionary as frmViewer saves it: table InvoiceDictionary with the columns
    /// QualifyedPath (dotted element path) and FieldName (column of the invoice DataSet).
    /// </summary>
    public void LoadInvoiceDictionary(string path)
    {
      DataSet ds = new DataSet();
      ds.ReadXml(path);
      dictionary = ds.Tables["InvoiceDictionary"];
    }

    /// <summary>
    /// The invoice XML in dictionary order. Paths under an invoice line repeat for each row of
    /// table 1, paths under a VAT summary for each row of table 2, all others take row 0 of table 0.
    /// </summary>
    public string CreateInvoiceXML(DataSet ds, ManageInvoiceOperationType operation)
    {
      XNamespace data = Ns.Data;
      XNamespace bas = Ns.Base;
      XElement root = new XElement(data + "InvoiceData", new XAttribute(XNamespace.Xmlns + "base", Ns.Base));
      foreach (DataRow entry in dictionary.Rows)
      {
        string field = entry["FieldName"] as string;
        if (string.IsNullOrEmpty(field)) continue;
        List<string> path = entry["QualifyedPath"].ToString().Trim().Replace("[]", "").Split('.').ToList();
        if (path[0].EndsWith("InvoiceData")) path.RemoveAt(0);
        // The reference to an original invoice belongs to a modification only.
        if (operation == ManageInvoiceOperationType.CREATE && path.Contains("invoiceReference")) continue;
        int table = path.Contains("line") ? 1 : path.Contains("summaryByVatRate") ? 2 : 0;
        string repeated = table == 1 ? "line" : "summaryByVatRate";
        if (!ds.Tables[table].Columns.Contains(field)) continue;
        int rows = table == 0 ? Math.Min(1, ds.Tables[0].Rows.Count) : ds.Tables[table].Rows.Count;
        for (int i = 0; i < rows; i++)
        {
          object value = ds.Tables[table].Rows[i][field];
          if (value == DBNull.Value) continue;
          XElement element = root;
          foreach (string segment in path)
          {
            XName name = segment.StartsWith("base:") ? bas + segment.Substring(5) : data + segment.Substring(segment.IndexOf(':') + 1);
            if (table != 0 && segment == repeated)
            {
              while (element.Elements(name).Count() <= i) element.Add(new XElement(name));
              element = element.Elements(name).ElementAt(i);
            }
            else
            {
              XElement child = element.Elements(name).LastOrDefault();
              if (child == null) element.Add(child = new XElement(name));
              element = child;
            }
          }
          element.Value = Format(value);
        }
      }
      return new XDeclaration("1.0", "UTF-8", null) + Environment.NewLine + root;
    }

    private static string Format(object value)
    {
      if (value is bool) return (bool)value ? "true" : "false";
      if (value is DateTime) return ((DateTime)value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
      return Convert.ToString(value, CultureInfo.InvariantCulture).Trim();
    }
  }
}
