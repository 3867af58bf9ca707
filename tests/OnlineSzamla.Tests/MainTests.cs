using System;
using System.Windows.Forms;
using OnlineSzamla;
using Xunit;

namespace OnlineSzamla.Tests
{
  public class MainTests
  {
    [Fact]
    public void TaxpayerTab_ValidAndUnknown()
    {
      using (teszt_c.Main main = new teszt_c.Main())
      {
        main.Show();
        Forms.Get<TextBox>(main, "textBox4").Text = "87654321";
        var shown = Forms.Dismissing(() => Forms.Invoke(main, "button1_Click", Forms.Get<Button>(main, "button4"), EventArgs.Empty));
        Assert.Contains(shown, t => t.Contains("Érvényes adószám"));
        Assert.Contains("Vevő Bt.", Forms.Get<RichTextBox>(main, "richTextBox2").Text);
      }
    }
  }
}
