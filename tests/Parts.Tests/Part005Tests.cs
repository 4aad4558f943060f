/*
 * Writes PDFs from a small HTML page through three parts, passing page settings as string members.
 * The files are then checked with PDFsharp for page count, orientation and the rectangles drawn on
 * page 1.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Pdf.Content;
using PdfSharp.Pdf.Content.Objects;
using PdfSharp.Pdf.IO;
using Xunit;

namespace Parts.Tests
{
    /// <summary>The HTML to PDF parts: 005 (E061HTMLTOPDF, E061HTMLTOPDFPROPOSTA) and 010 (NorviDex).</summary>
    public class Part005Tests
    {
        const string Html = "<html><body><h1>Proposta de frete</h1><p>São Paulo a Curitiba</p></body></html>";

        /// <summary>
        /// Counts re operators, the PDF rectangle operator, in page 1's content. A page of text
        /// gives 0, and barcode bars raise the count.
        /// </summary>
        static int Rectangles(string pdf) =>
            ContentReader.ReadContent(PdfReader.Open(pdf, PdfDocumentOpenMode.Import).Pages[0]).OfType<COperator>().Count(o => o.OpCode.Name == "re");

        [Fact]
        public void GeraPDF_writes_the_pdf_with_a_code39_barcode_on_page_1()
        {
            string plain = Path.GetTempFileName(), withBarcode = Path.GetTempFileName();
            var members = new Dictionary<string, string> { ["PathTarget"] = plain, ["MarginLeft"] = "20", ["MarginTop"] = "20", ["PageSize"] = "4", ["PageOrientation"] = "0" };

            var r = HostCall.Run("E061HTMLTOPDF01.E061HTMLTOPDF", members, "GeraPDF", Html);
            members["PathTarget"] = withBarcode;
            // The members object is reused, so only PathTarget differs between the two calls. The
            // extra argument is the barcode value.
            var b = HostCall.Run("E061HTMLTOPDF01.E061HTMLTOPDF", members, "GeraPDF", Html, "123456789");

            Assert.Equal(0, r["Return"]);
            Assert.Equal(0, b["Return"]);
            Assert.Equal(0, Rectangles(plain));
            // Code 39 has five bars per character, so 123456789 alone makes 45 bars if each is
            // drawn as a rectangle. A threshold of more than 20 leaves room.
            Assert.True(Rectangles(withBarcode) > 20);
        }

        [Fact]
        public void GeraPDF_without_html_returns_10()
        {
            var result = HostCall.Run("E061HTMLTOPDF01.E061HTMLTOPDF", "GeraPDF", "");
            Assert.Equal(10, result["Return"]);
            Assert.Equal("Não foi possível carregar o arquivo HTML.", result["msgRet"]);
        }

        [Fact]
        public void Proposta_Gerar_writes_the_pdf()
        {
            string path = Path.GetTempFileName();
            // PageOrientation 1 gives landscape, so the width exceeds the height.
            HostCall.Run("E061HTMLTOPDFPROPOSTA01.E061HTMLTOPDFPROPOSTA", new Dictionary<string, string> { ["PathTarget"] = path, ["PageOrientation"] = "1" }, "Gerar", Html);

            var page = PdfReader.Open(path, PdfDocumentOpenMode.Import).Pages[0];
            Assert.True(page.Width > page.Height);
        }

        [Fact]
        public void NorviDex_ConvertHTMLToPDF_writes_the_pdf()
        {
            string path = Path.GetTempFileName();
            // NorviDex takes its page settings as ThePageSize and ThePageOrientation, and this
            // HTML must fit one page.
            var r = HostCall.Run("NorviDex01.NorviDex", new Dictionary<string, string> { ["PathTarget"] = path, ["ThePageSize"] = "5", ["ThePageOrientation"] = "0" }, "ConvertHTMLToPDF", Html);

            Assert.Equal(0, r["Return"]);
            Assert.Equal(1, PdfReader.Open(path, PdfDocumentOpenMode.Import).PageCount);
        }
    }
}
