/*
 * COM-visible class that renders an HTML string into a PDF saved at PathTarget. It uses the same
 * property settings and ConverterHtml mappings as E061HTMLTOPDF. It has no barcode option and
 * gives no status code. Unlike that class, it does not derive from ServicedComponent, although it
 * carries the same component attributes.
 */
using PdfSharp.Drawing;
using PdfSharp.Drawing.BarCodes;
using PdfSharp.Pdf;
using System;
using System.EnterpriseServices;
using System.Runtime.InteropServices;
using TheArtOfDev.HtmlRenderer.PdfSharp;

namespace E061HTMLTOPDF
{
    [ProgId("E061HTMLTOPDFPROPOSTA01.E061HTMLTOPDFPROPOSTA")]
    [JustInTimeActivation(true)]
    [ObjectPooling(Enabled = false)]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [Transaction(TransactionOption.NotSupported)]
    [EventTrackingEnabled(true)]
    [ComVisible(true)]
    public class E061HTMLTOPDFPROPOSTA
    {
        public string PathTarget { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
        public int PageOrientation { get; set; }
        public int PageSize { get; set; }
        public string EncodingType { get; set; }


        /// <summary>
        /// Errors reach the caller as exceptions, not as a return value. These include empty html,
        /// an unset PathTarget, rendering and file writing. PathTarget is checked only for null or
        /// empty.
        /// </summary>
        public void Gerar(string html)
        {
            try
            {
                if (string.IsNullOrEmpty(html))
                    throw new Exception("Não foi possível carregar o arquivo HTML.");

                if (String.IsNullOrEmpty(PathTarget))
                    throw new Exception("É necessário informar o caminho para salvar o arquivo.");

                // Margins pass through unchanged. Page size and orientation codes go through
                // ConverterHtml, so an unknown size gives A4 and any nonzero orientation gives
                // landscape.
                PdfDocument pdf = PdfGenerator.GeneratePdf(html, new TheArtOfDev.HtmlRenderer.PdfSharp.PdfGenerateConfig()
                {
                    MarginLeft = MarginLeft,
                    MarginRight = MarginRight,
                    MarginTop = MarginTop,
                    MarginBottom = MarginBottom,
                    PageSize = ConverterHtml.GetPageSize(this.PageSize),
                    PageOrientation = ConverterHtml.GetPageOrientation(this.PageOrientation)
                });

                pdf.Save(PathTarget);
            }
            catch (Exception e)
            {
                throw e;
            }
        }
    }

}
