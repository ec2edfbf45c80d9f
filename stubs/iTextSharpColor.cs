// Bridge for iTextSharp 4.x's iTextSharp.text.Color, which the code uses: the NuGet port of
// iTextSharp 4.1.6 it builds against (iTextSharp.LGPLv2.Core) names the class BaseColor.
namespace iTextSharp.text
{
    public class Color : BaseColor
    {
        public static readonly Color BLACK = new Color(0, 0, 0);

        public Color(int red, int green, int blue) : base(red, green, blue)
        {
        }
    }
}
