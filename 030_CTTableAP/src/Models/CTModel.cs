/*
 * Keeps the Image passed to the constructor in a private property with no public accessor.
 */
using CYNOTEC.TPS.Common.Model.API;
using System.Windows;

namespace CTTableAP.Models
{
    public class CTModel
    {
        private Image _img { get; set; }

        public CTModel(Image img)
        {
            _img = img;
        }
    }
}
