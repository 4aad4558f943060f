// Stand-in for Windows' font access (GDI), which PDFsharp's GDI build reads font files through and
// Mono does not offer: every font family resolves to Debian's DejaVu Sans files (fonts-dejavu-core).
using System.IO;
using PdfSharp.Fonts;

namespace PdfFonts
{
    public class FontResolver : IFontResolver
    {
        const string Folder = "/usr/share/fonts/truetype/dejavu/";

        public static void Register()
        {
            if (GlobalFontSettings.FontResolver == null)
                GlobalFontSettings.FontResolver = new FontResolver();
        }

        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic) =>
            new FontResolverInfo("DejaVuSans" + (isBold && isItalic ? "-BoldOblique" : isBold ? "-Bold" : isItalic ? "-Oblique" : ""));

        public byte[] GetFont(string faceName) => File.ReadAllBytes(Folder + faceName + ".ttf");
    }
}
