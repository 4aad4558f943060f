/*
 * Contract for loading a CTe's XML, document, layout and field definitions, and for saving a
 * changed value; ConsultaDadosXml fills the caller's TextoXmlAut through its ref parameter instead
 * of returning one.
 */
using System.Xml;
using E047CCE.BusinessEntity;

namespace E047CCE.Repository.Interfaces
{
    public interface ICartaCorrecaoRepository
    {
        XmlDocument ConsultaXmlCTe(int IdCTe);
        Leiaute ConsultaLeiaute(int IdLayout);
        Documento ConsultaDocumento(int CTeId);

        XmlDocument ConsultaXmlAutorizacao(int CTeId);

        TextoXmlAut ConsultaXPath(int LeiauteId);
        void ConsultaDadosXml(int CTeId, int Indice, ref TextoXmlAut TextoXml);
        CampoLeiaute[] ConsultaCamposLeiaute(string InfModal);
        Adjacentes[] ConsultaListaXPathAdjacente(int leiauteId);
        string AlteraNovoValor(int cteId, string campoAlterado, int EndPessoaId, int ContainerId, int LacreId);
    }
}
