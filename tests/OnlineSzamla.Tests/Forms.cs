using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OnlineSzamla.Tests
{
  /// <summary>Drives forms as a user would: handlers invoked, message boxes read and dismissed.</summary>
  static class Forms
  {
    /// <summary>The texts of the message boxes that the action showed; each is closed at once.</summary>
    public static List<string> Dismissing(Action action)
    {
      List<string> shown = new List<string>();
      Timer timer = new Timer { Interval = 100 };
      timer.Tick += (s, e) =>
      {
        foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
        {
          shown.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(box));
          box.Close();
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

    public static void Invoke(object form, string handler, params object[] args)
    {
      form.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(form, args);
    }

    public static T Get<T>(object form, string field)
    {
      return (T)form.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(form);
    }
  }
}
