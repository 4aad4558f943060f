using E047CCE.BusinessEntity;
using E047CCE.Dao;
using E047CCE.Helpers;
using E047CCE.Mapeamento;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Xml;

namespace E047CCE.BusinessObject
{
    /// <summary>
    /// Each method creates a fresh DAO for every call, so the DAO holds no state between requests.
    /// </summary>
    public class CartaCorrecaoCTeBO
    {
        public Documento ConsultaCTe(int cteId, ref string mensagem)
        {
            Documento documento;

            try
            {
                documento = new CartaCorrecaoCTeDao().ConsultaCTe(cteId, ref mensagem);
            }
            catch (Exception ex)
            {
                // Rethrowing with "throw ex" resets the stack trace to this frame, so the trace
                // shows this method as the origin instead of the DAO.
                throw ex;
            }

            return documento;
        }

        public XmlDocument ConsultaXmlAutorizacao(int cteId, ref string mensagem)
        {
            XmlDocument xmlAutorizaCte;

            try
            {
                xmlAutorizaCte = new CartaCorrecaoCTeDao().ConsultaXmlAutorizacao(cteId, ref mensagem);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return xmlAutorizaCte;
        }

        /// <summary>
        /// The shorter name ConTextoXmlAutorizacao is the one the UI layer calls. It returns the
        /// DAO result unchanged.
        /// </summary>
        public object ConTextoXmlAutorizacao(int cteId, int leiauteId, int indice, ref string mensagem)
        {
            object dadosXmlAutorizaCte;

            try
            {
                dadosXmlAutorizaCte = new CartaCorrecaoCTeDao().ConsultaTextoXmlAutorizacao(cteId, leiauteId, indice, ref mensagem);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return dadosXmlAutorizaCte;
        }

        public object[] ConsultaDadosLeiaute(string infModal, ref string mensagem)
        {
            object[] dadosLeiaute;

            try
            {
                dadosLeiaute = new CartaCorrecaoCTeDao().ConsultaDadosLeiaute(infModal, ref mensagem);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return dadosLeiaute;
        }

        /// <summary>
        /// The DAO method behind this call is converteJsonEmObjeto. Whatever object it returns must
        /// be enumerable for CCE.ConvertToJSON to succeed.
        /// </summary>
        public object ConvertToJSON(string jsonString, ref string outMsgRet)
        {
            object arrDadosConvert;

            try
            {
                arrDadosConvert = new CartaCorrecaoCTeDao().converteJsonEmObjeto(jsonString, ref outMsgRet);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return arrDadosConvert;
        }

        /// <summary>
        /// campoAlterado selects the corrected field. EndPessoaId, ContainerId and LacreId pass
        /// through to the DAO unchanged.
        /// </summary>
        public string AlteraNovoValor(int cteId, string campoAlterado, int EndPessoaId, int ContainerId, int LacreId, ref string mensagem)
        {
            string inicio;

            try
            {
                inicio = new CartaCorrecaoCTeDao().AlterarNovoValor(cteId, campoAlterado, EndPessoaId, ContainerId, LacreId, ref mensagem);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return inicio;
        }
    }
}
