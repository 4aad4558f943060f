/*
 * Pass-through layer between the COM class and the business object. Each method creates a new
 * CartaCorrecaoCTeBO, forwards its arguments and the ref message unchanged, and returns the
 * result. No state is kept between calls.
 */
using E047CCE.BusinessEntity;
using E047CCE.BusinessObject;
using System.Xml;

namespace E047CCE.UI.Components
{
    public class CartaCorrecaoCTeUI
    {
        public Documento ConsultaCTe(int cteId, ref string Mensagem)
        {
            CartaCorrecaoCTeBO CCeCTeBO = new CartaCorrecaoCTeBO();
            return CCeCTeBO.ConsultaCTe(cteId, ref Mensagem);
        }

        public XmlDocument ConsultaXmlAutorizacao(int cteId, ref string Mensagem)
        {
            CartaCorrecaoCTeBO CCeCTeBO = new CartaCorrecaoCTeBO();
            return CCeCTeBO.ConsultaXmlAutorizacao(cteId, ref Mensagem);
        }

        public object ConsultaTextoXmlAutorizacao(int cteId, int leiauteId, int indice, ref string mensagem)
        {
            CartaCorrecaoCTeBO CCeCTeBO = new CartaCorrecaoCTeBO();
            return CCeCTeBO.ConTextoXmlAutorizacao(cteId, leiauteId, indice, ref mensagem);
        }

        /// <summary>
        /// CartaCorrecaoCTeBO returns CampoLeiaute[], which converts to object[] through array
        /// covariance. The same array instance is returned, not a copy.
        /// </summary>
        public object[] ConsultaDadosLeiaute(string infModal, ref string mensagem)
        {
            CartaCorrecaoCTeBO CCeCTeBO = new CartaCorrecaoCTeBO();
            return CCeCTeBO.ConsultaDadosLeiaute(infModal, ref mensagem);
        }

        public object ConvertToJSON(string jsonString, ref string outMsgRet)
        {
            // Same per-call pattern as the other methods, written inline. The BO instance is
            // dropped after the call.
            return new CartaCorrecaoCTeBO().ConvertToJSON(jsonString, ref outMsgRet);
        }

        public string AlteraNovoValor(int cteId, string campoAlterado, int EndPessoaId, int ContainerId, int LacreId, ref string mensagem)
        {
            CartaCorrecaoCTeBO CCeCTeBO = new CartaCorrecaoCTeBO();
            return CCeCTeBO.AlteraNovoValor(cteId, campoAlterado, EndPessoaId, ContainerId, LacreId, ref mensagem);
        }
    }
}
