/*
 * Enables visual styles, then runs a Main form until it closes.
 */
using System;
using System.Windows.Forms;

namespace teszt_c
{
  static class Program
  {
    [STAThread]
    static void Main()
    {
      Application.EnableVisualStyles();
      Application.Run(new Main());
    }
  }
}
