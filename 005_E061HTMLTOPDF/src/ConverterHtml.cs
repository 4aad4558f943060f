/*
 * Helpers shared by both COM classes: two of them map the callers' integer codes to PdfSharp page
 * size and orientation for the HTML renderer, and one draws a Code 3 of 9 barcode onto an already
 * rendered document, returning that same document so the caller can save it.
 */
using PdfSharp;
using PdfSharp.Drawing;
using PdfSharp.Drawing.BarCodes;
using PdfSharp.Pdf;
using System;

namespace E061HTMLTOPDF
{
    public static class ConverterHtml
    {
        /// <summary>
        /// Draws only on pdf.Pages[0], so the document needs at least one page; the barcode is 220
        /// by 45 at (340, 90) on that page.
        /// </summary>
        public static PdfDocument GeraCodigoBarrasOsPdf(PdfDocument pdf, string numCodigoBarras)
        {
            try
            {   
                PdfPage page = pdf.Pages[0];

                XGraphics gfx = XGraphics.FromPdfPage(page);
                BarCode barcode = new Code3of9Standard(numCodigoBarras);
                barcode.Text = numCodigoBarras;
                barcode.StartChar = '*';
                barcode.EndChar = '*';
                barcode.Size = new XSize(220, 45);

                gfx.DrawBarCode(barcode, XBrushes.Black, new XPoint(340, 90));
                return pdf;
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Codes 0 to 8 pick a size (6 gives Letter); any other value, negatives included, falls
        /// back to A4.
        /// </summary>
        public static PageSize GetPageSize(int size)
        {
            switch (size)
            {
                case 0: return PageSize.A0;
                case 1: return PageSize.A1;
                case 2: return PageSize.A2;
                case 3: return PageSize.A3;
                case 4: return PageSize.A4;
                case 5: return PageSize.A5;
                case 6: return PageSize.Letter;
                case 7: return PageSize.Legal;
                case 8: return PageSize.Medium;
                default:
                    return PageSize.A4;
            }
        }

        /// <summary>
        /// Only 0 gives portrait; any other value, such as 1 or -1, gives landscape.
        /// </summary>
        public static PageOrientation GetPageOrientation(int orientation)
        {
            if (orientation == 0)
                return PageOrientation.Portrait;
            else
                return PageOrientation.Landscape;
        }
    }
}
