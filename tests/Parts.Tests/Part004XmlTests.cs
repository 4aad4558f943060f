/*
 * Reads one NF-e XML file and passes it to ConsultaWSNFeXML of 004 and of 013, checking every
 * filled value, including strings, decimals and an int. Two further cases feed it broken XML and a
 * recipient marked exempt.
 */
using System;
using System.IO;
using Xunit;

namespace Parts.Tests
{
    /// <summary>ConsultaWSNFeXML of 004 (E050INTEGRANFE44) and of the older 013 (E050INTEGRANFE39): the NF-e read from a given XML.</summary>
    public class Part004XmlTests
    {
        /// <summary>
        /// Read once, when the class is first used, from two folders above the output folder. The
        /// file has no indIEDest element.
        /// </summary>
        static readonly string Nfe = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../tests/data/nfe/nfe-sem-indIEDest.xml"));

        [Theory]
        [InlineData("E050INTEGRANFE44.Integra")]
        [InlineData("E050INTEGRANFE39.Integra")]
        public void ConsultaWSNFeXML_fills_every_value(string progId)
        {
            var r = HostCall.Run(progId, "ConsultaWSNFeXML", "12345678000195", "token", "35201212345678000195550010000012341000012345", "N", Nfe);

            Assert.Equal(0, r["Return"]);
            Assert.Equal("120.00", r["vICMS"]);
            Assert.Equal("1000.00", r["vBC"]);
            Assert.Equal("1005.00", r["vNF"]);
            Assert.Equal("5.00", r["vSeg"]);
            Assert.Equal("1234", r["nNF"]);
            Assert.Equal("1", r["serie"]);
            Assert.Equal("72085100", r["NCM"]);
            Assert.Equal(1500.5m, r["pesoL"]);
            Assert.Equal(1520.25m, r["pesoB"]);
            Assert.Equal(3, r["qVol"]);
            Assert.Equal("Bobina de aço", r["xProd"]);
            Assert.Equal("6101", r["CFOP"]);
            Assert.Equal(new object[] { "12345678000195", "244123456111", "SP" }, new[] { r["cnpjEmit"], r["ieEmit"], r["ufEmit"] });
            // With no indIEDest in the file, the value comes back as an empty string rather than
            // null.
            Assert.Equal(new object[] { "98765432000110", "9012345678", "PR", "" }, new[] { r["cnpjDest"], r["ieDest"], r["ufDest"], r["indIEDest"] });
        }

        [Theory]
        [InlineData("E050INTEGRANFE44.Integra")]
        [InlineData("E050INTEGRANFE39.Integra")]
        public void ConsultaWSNFeXML_with_malformed_xml_returns_10(string progId)
        {
            // Unclosed elements make the XML fail to parse, so Return is 10 with some message.
            var r = HostCall.Run(progId, "ConsultaWSNFeXML", "", "", "", "N", "<NFe><infNFe>");

            Assert.Equal(10, r["Return"]);
            Assert.NotEqual("", r["msgRet"]);
        }

        [Fact]
        public void Exempt_recipient_reads_as_ISENTO()
        {
            // Adding indIEDest 9 before IE makes ieDest read ISENTO even though the IE element
            // stays. Only 004 is checked here.
            var r = HostCall.Run("E050INTEGRANFE44.Integra", "ConsultaWSNFeXML", "", "", "", "N", Nfe.Replace("<IE>9012345678</IE>", "<indIEDest>9</indIEDest><IE>9012345678</IE>"));

            Assert.Equal("ISENTO", r["ieDest"]);
            Assert.Equal("9", r["indIEDest"]);
        }
    }
}
