using System;
using System.Windows.Forms;

namespace ProjectValidator
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new ProjectValidatorForm());
        }
    }
}
