/*
 * Declares a Windows Forms window that adds no controls or behavior.
 */
using System.Windows.Forms;
using System.Data.SqlClient;

namespace ElnoTro
{
  public class Form1 : System.Windows.Forms.Form
  {
    /// <summary>
    /// Empty body, so the form keeps the base Form defaults.
    /// </summary>
    public Form1()
    {
    }
  }
}
