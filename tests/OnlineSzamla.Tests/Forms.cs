using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OnlineSzamla.Tests
{
  /// <summary>Drives forms as a user would: handlers invoked, dialogs read and dismissed.</summary>
  static class Forms
  {
    /// <summary>
    /// The texts of the modal windows (message boxes, dialogs) that the action showed; each is
    /// closed as soon as it shows.
    /// </summary>
    public static List<string> Dismissing(Action action)
    {
      List<string> shown = new List<string>();
      Timer timer = new Timer { Interval = 100 };
      timer.Tick += (s, e) =>
      {
        foreach (Form modal in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
        {
          FieldInfo text = modal.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
          shown.Add(text == null ? modal.Text : (string)text.GetValue(modal));
          modal.Close();
        }
      };
      timer.Start();
      try
      {
        action();
      }
      finally
      {
        timer.Dispose();
      }
      return shown;
    }

    /// <summary>Clicks a button of the form through the handler the designer joined to it.</summary>
    public static List<string> Click(object form, string button, string handler = "button1_Click")
    {
      return Dismissing(() => Invoke(form, handler, Get<Button>(form, button), EventArgs.Empty));
    }

    public static void Invoke(object form, string handler, params object[] args)
    {
      form.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(form, args);
    }

    public static T Get<T>(object form, string field)
    {
      return (T)form.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(form);
    }
  }

  /// <summary>Sample invoices of the program, under invoice numbers of the test's own.</summary>
  static class Samples
  {
    public static readonly string Folder = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../teszt_c/samples"));

    /// <summary>Writes the sample file into a new folder, each text of the pairs (from, to) replaced.</summary>
    public static string Write(string sample, params string[] pairs)
    {
      string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
      Directory.CreateDirectory(folder);
      string file = Path.Combine(folder, "invoice.xml");
      string text = File.ReadAllText(Path.Combine(Folder, sample));
      for (int i = 0; i < pairs.Length; i += 2) text = text.Replace(pairs[i], pairs[i + 1]);
      File.WriteAllText(file, text);
      return file;
    }

    /// <summary>The first sample invoice under the given number.</summary>
    public static string Invoice(string number)
    {
      return Write("invoices/INV-2026-0001.xml", "INV-2026-0001", number);
    }

    public static string Number()
    {
      return "T" + Guid.NewGuid().ToString("N").Substring(0, 12).ToUpper();
    }

    /// <summary>Sends an invoice through the core, as manageInvoice does, and returns its transaction id.</summary>
    public static string Send(string file, ManageInvoiceOperationType operation, bool compressed)
    {
      SzlaTokenExchangeRequest token = new SzlaTokenExchangeRequest();
      token.Send(token.GenXML());
      SzlaManageInvoiceRequest request = new SzlaManageInvoiceRequest();
      request.AddSzamlaXmlfromFile(file, (int)operation, compressed);
      request.exchangeToken = token.decodedExchangeToken;
      request.Send(request.GenXML());
      return request.Transaction.transactionId;
    }

    public static InvoiceStatusType[] Status(string transactionId)
    {
      SzlaQueryTransactionStatus request = new SzlaQueryTransactionStatus();
      request.SetTransactionID(transactionId);
      request.Send(request.GenXML());
      return request.getProcessingResultArray().Select(r => r.invoiceStatus).ToArray();
    }
  }
}
