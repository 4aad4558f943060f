/*
 * Exposes the correction operations to COM clients as a serviced component. Most methods first
 * store the connection string, database name and user id in Globals, then create a fresh
 * CartaCorrecaoCTeUI and delegate to it. Results are reshaped for late-bound callers: XML is
 * returned as a string, and arrays are returned as object[]. Errors reach the caller through the
 * ref outMsgRet string, which each delegating method resets to null before the call.
 */
using E047CCE.BusinessEntity;
using E047CCE.UI.Components;
using System;
using System.Collections;
using System.Collections.Generic;
using System.EnterpriseServices;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;
using E047CCE.Helpers;

namespace E047CCE
{
    [ProgId("E047CCE09.CCE")]
    [JustInTimeActivation]
    [ObjectPooling(Enabled = false)]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [Transaction(TransactionOption.NotSupported)]
    [EventTrackingEnabled(true)]
    [ComVisible(true)]
    public class CCE : ServicedComponent, ICCE, IDisposable
    {
        /// <summary>
        /// Status code returned by ConsultaCTE, kept as a field.
        /// </summary>
        private int Retorno;
        private CartaCorrecaoCTeUI cartaCorrecaoUI;

        /// <summary>
        /// Returns 0 when outMsgRet comes in null or whitespace, and 10 otherwise. For example, an
        /// incoming "erro" gives 10.
        /// </summary>
        public int ConsultaCTE(string inStrConectaDBNet, string inStrBancoDados, int inIntCTe_Id, int inIntUsuarioInternetID, ref object outDados, ref string outMsgRet)
        {
            Retorno = 10;
            cartaCorrecaoUI = new CartaCorrecaoCTeUI();
            if (string.IsNullOrWhiteSpace(outMsgRet)) Retorno = 0;

            return Retorno;
        }

        public object ConsultaDocumento(string inStrConectaDBNet, string inStrBancoDados, int inIntUsuarioInternetId, int inIntCTe_Id, ref string outMsgRet)
        {
            outMsgRet = null;
            cartaCorrecaoUI = new CartaCorrecaoCTeUI();
            // Globals is set before delegating. Every delegating method except ConvertToJSON
            // repeats this step.
            Globals.SetVariables(inStrConectaDBNet, inStrBancoDados, inIntUsuarioInternetId);

            return cartaCorrecaoUI.ConsultaCTe(inIntCTe_Id, ref outMsgRet);
        }

        public string ConsultaXmlAutorizacao(string inStrConectaDBNet, string inStrBancoDados, int inIntUsuarioInternetId, int inIntCTe_Id, ref string outMsgRet)
        {
            outMsgRet = null;
            cartaCorrecaoUI = new CartaCorrecaoCTeUI();
            Globals.SetVariables(inStrConectaDBNet, inStrBancoDados, inIntUsuarioInternetId);

            // When the lookup fails, the BO returns null, and reading InnerXml then throws a
            // NullReferenceException to the COM caller.
            return cartaCorrecaoUI.ConsultaXmlAutorizacao(inIntCTe_Id, ref outMsgRet).InnerXml;
        }

        public object ConsultaTextoXmlAutorizacao(string inStrConectaDBNet, string inStrBancoDados, int inIntUsuarioInternetId, int inCTeId, int inLeiauteId, int inIndice, ref string outMsgRet)
        {
            outMsgRet = null;
            cartaCorrecaoUI = new CartaCorrecaoCTeUI();
            Globals.SetVariables(inStrConectaDBNet, inStrBancoDados, inIntUsuarioInternetId);

            return cartaCorrecaoUI.ConsultaTextoXmlAutorizacao(inCTeId, inLeiauteId, inIndice, ref outMsgRet);
        }

        public object ConsultaDadosLeiaute(string inStrConectaDBNet, string inStrBancoDados, int inIntUsuarioInternetId, string inInfModal, ref string outMsgRet)
        {
            outMsgRet = null;
            cartaCorrecaoUI = new CartaCorrecaoCTeUI();
            Globals.SetVariables(inStrConectaDBNet, inStrBancoDados, inIntUsuarioInternetId);

            // Copied into an object[] so that COM clients receive a plain variant array. An empty
            // field list gives an empty array.
            return cartaCorrecaoUI.ConsultaDadosLeiaute(inInfModal, ref outMsgRet).Cast<object>().ToArray();
        }

        public object ConvertToJSON(string jsonString, ref string outMsgRet)
        {
            dynamic arrDadosDevConvert;
            outMsgRet = null;
            cartaCorrecaoUI = new CartaCorrecaoCTeUI();

            // Globals is not set here. On a parse error the value is null, and the Cast below
            // throws ArgumentNullException.
            arrDadosDevConvert = cartaCorrecaoUI.ConvertToJSON(jsonString, ref outMsgRet);

            // The result is dynamic, so it is cast to IEnumerable for Cast to bind; a value that
            // is not enumerable fails at runtime.
            return ((IEnumerable)arrDadosDevConvert).Cast<object>().ToArray();
        }

        public string AlteraNovoValor(string inStrConectaDBNet, string inStrBancoDados, int inIntUsuarioInternetId, int inIntCTe_Id, string campoAlterado, int EndPessoaId, int ContainerId, int LacreId, ref string outMsgRet)
        {
            outMsgRet = null;
            cartaCorrecaoUI = new CartaCorrecaoCTeUI();
            Globals.SetVariables(inStrConectaDBNet, inStrBancoDados, inIntUsuarioInternetId);

            return cartaCorrecaoUI.AlteraNovoValor(inIntCTe_Id, campoAlterado, EndPessoaId, ContainerId, LacreId, ref outMsgRet);
        }

        #region Dispose
        /// <summary>
        /// Guards Dispose(bool), so that only the first call changes state.
        /// </summary>
        private bool disposedValue;

        /// <summary>
        /// This override only sets a flag; the ServicedComponent's Dispose, called by Dispose()
        /// below, releases the COM+ object and calls it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                disposedValue = true;
            }
        }

        /// <summary>
        /// Implements IDisposable on this class by forwarding to the ServicedComponent base.
        /// </summary>
        public void Dispose()
        {
            base.Dispose();
        }
        #endregion
    }
}
