using System.Windows.Forms;

namespace PLayer
{
    /// <summary>
    /// The screen shown while content loads.
    /// </summary>
    public class WatingScreen : Form
    {
    }
}
