using System;
using System.Windows.Forms;

namespace Group_Administrator
{
    /// <summary>The program's entry: runs the group administration form.</summary>
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new frmGroupAdmin());
        }
    }
}
