/*
 * Exposes HTML-to-PDF conversion as a COM+ serviced component. A caller first sets the target
 * path, margins, page size and orientation through properties, then calls ConvertHTMLToPDF. That
 * method renders the HTML with HtmlRenderer's PdfSharp generator, saves the result to the path,
 * and reports the outcome as a numeric code plus a message.
 */
using System;
using System.Runtime.InteropServices;
using System.EnterpriseServices;
using TheArtOfDev.HtmlRenderer.Core.Entities;
using TheArtOfDev.HtmlRenderer.PdfSharp;

namespace NorviDex
{
    //Interface Publica:
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface INorviDex
    {
        int ConvertHTMLToPDF(string html, out string msgRet);
    }

    //Classe Principal
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [JustInTimeActivation(true)]
    [ObjectPooling(Enabled = false)]
    [EventTrackingEnabled(true)]
    [ComVisible(true)]
    [ProgId("NorviDex01.NorviDex")]
    [Transaction(TransactionOption.NotSupported)]
    public class NorviDex : ServicedComponent, INorviDex
    {
        public string PathTarget { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
        /// <summary>
        /// This value and ThePageSize are cast straight to the PdfSharp enums with no range check.
        /// </summary>
        public int ThePageOrientation { get; set; }
        public int ThePageSize { get; set; }

        public int ConvertHTMLToPDF(string html, out string msgRet)
        {
            try
            {
                // Both checks run before rendering, so empty HTML or a missing path returns 10
                // with that message, and no file is written.
                if (string.IsNullOrWhiteSpace(html)) throw new Exception("Não foi possível carregar o arquivo HTML.");
                if (string.IsNullOrWhiteSpace(PathTarget)) throw new Exception("É necessário informar o caminho para salvar o arquivo.");

                var pdf = PdfGenerator.GeneratePdf(html, new TheArtOfDev.HtmlRenderer.PdfSharp.PdfGenerateConfig()
                {
                    MarginLeft = MarginLeft,
                    MarginRight = MarginRight,
                    MarginTop = MarginTop,
                    MarginBottom = MarginBottom,
                    PageSize = (PdfSharp.PageSize)ThePageSize,
                    PageOrientation = (PdfSharp.PageOrientation)ThePageOrientation
                });

                pdf.Save(PathTarget);

                msgRet = "Arquivo convertido com sucesso.";

                // Zero means success; any exception, including validation and save failures,
                // returns 10 with its message in msgRet.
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
