using System.Drawing.Design;

namespace DalviVo.Models
{
    /// <summary>
    /// The property-grid editor named by SelectAndPlaceQuestion.BackgroundImage; it keeps the
    /// base editor's behaviour.
    /// </summary>
    public class StringEditor : UITypeEditor
    {
    }
}
