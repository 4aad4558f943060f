/*
 * COM-visible serviced component that renders an HTML string into a PDF file. A caller first sets
 * the path, margins and integer page size and orientation codes as properties, then calls GeraPDF.
 * The codes are mapped through ConverterHtml for the renderer. An optional number adds a barcode
 * to the first page before the file is saved. Failures come back as a status code and message
 * rather than as exceptions.
 */
using PdfSharp;
using PdfSharp.Drawing;
using PdfSharp.Drawing.BarCodes;
using PdfSharp.Pdf;
using System;
using System.EnterpriseServices;
using System.Runtime.InteropServices;
using TheArtOfDev.HtmlRenderer.Core.Entities;
using TheArtOfDev.HtmlRenderer.PdfSharp;

namespace E061HTMLTOPDF
{
    [ProgId("E061HTMLTOPDF01.E061HTMLTOPDF")]
    [JustInTimeActivation(true)]
    [ObjectPooling(Enabled = false)]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [Transaction(TransactionOption.NotSupported)]
    [EventTrackingEnabled(true)]
    [ComVisible(true)]
    public class E061HTMLTOPDF : ServicedComponent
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
        /// Returns 0 with a success message, or 10 with the exception's message for any failure:
        /// empty html, unset PathTarget, rendering or file writing. msgRet is assigned on both
        /// paths.
        /// </summary>
        public int GeraPDF(string html, out string msgRet, string numeroCodigoBarras = null)
        {
            try
            {
                if (string.IsNullOrEmpty(html))
                    throw new Exception("Não foi possível carregar o arquivo HTML.");

                if (String.IsNullOrEmpty(PathTarget))
                    throw new Exception("É necessário informar o caminho para salvar o arquivo.");

                PdfDocument pdf = PdfGenerator.GeneratePdf(html, new PdfGenerateConfig()
                {
                    MarginLeft = MarginLeft,
                    MarginRight = MarginRight,
                    MarginTop = MarginTop,
                    MarginBottom = MarginBottom,
                    PageSize = ConverterHtml.GetPageSize(this.PageSize),
                    PageOrientation = ConverterHtml.GetPageOrientation(this.PageOrientation)
                });

                // A null, empty or whitespace-only number skips the barcode. Otherwise the barcode
                // is drawn onto the same document, which is then saved to PathTarget.
                if (!string.IsNullOrWhiteSpace(numeroCodigoBarras))
                    ConverterHtml.GeraCodigoBarrasOsPdf(pdf, numeroCodigoBarras).Save(PathTarget);
                else
                    pdf.Save(PathTarget);

                msgRet = "Arquivo convertido com sucesso.";
                return 0;
            }
            catch (Exception e)
            {
                msgRet = e.Message;
                return 10;
            }
        }
    }

}
