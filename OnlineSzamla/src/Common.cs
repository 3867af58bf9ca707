using System;
using System.Collections.Generic;
using System.Net.Mail;

namespace OnlineSzamla
{
  public static class Emuns
  {
    /// <summary>The kind of answer a query condition takes; text is any other value.</summary>
    public enum AnswerType { text, integer, datetime, enums, boolean, button }
  }

  /// <summary>One query condition offered to the user, and the value given for it.</summary>
  public class Param
  {
    public string Name { get; set; }
    public Emuns.AnswerType Type { get; set; }
    public string XMLname { get; set; }
    public bool Default { get; set; }
    public object Value { get; set; }
    public string SimpleType { get; set; }
  }

  /// <summary>One string, shown as a grid column when an array of these is bound to a grid.</summary>
  public class CStringItem
  {
    public CStringItem(string value)
    {
      Value = value;
    }

    public string Value { get; set; }
  }

  public class SendRequestEventArgs : EventArgs
  {
    /// <summary>What follows the operation name in the address, such as "?metricName=X".</summary>
    public string uri { get; set; }
  }

  /// <summary>A mail with attachments, sent through the SMTP server of the settings.</summary>
  public class SMTPEmail
  {
    private readonly MailMessage message;

    public SMTPEmail(bool isBodyHtml)
    {
      AppSettings settings = Utils.Settings;
      message = new MailMessage(settings.SmtpFrom, settings.SmtpTo);
      message.Subject = "Online számla követés " + Utils.utcDate.ToString("yyyy.MM.dd HH:mm:ss");
      message.IsBodyHtml = isBodyHtml;
      message.Body = isBodyHtml ? "<p>A kérés és a válasz csatolva.</p>" : "A kérés és a válasz csatolva.";
    }

    public void AddAttachments(List<string> files)
    {
      foreach (string file in files)
      {
        message.Attachments.Add(new Attachment(file));
      }
    }

    public void Send()
    {
      using (SmtpClient client = new SmtpClient(Utils.Settings.SmtpServer, Utils.Settings.SmtpPort))
      {
        client.Send(message);
      }
      message.Dispose();
    }
  }
}
