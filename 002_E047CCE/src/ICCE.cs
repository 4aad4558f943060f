/*
 * COM-visible dual interface exposing document queries, layout lookup, value change and JSON
 * conversion to COM clients; every call except ConvertToJSON receives the connection string,
 * database and user id itself, and messages come back through the ref string parameter.
 */
using System;
using System.Runtime.InteropServices;

namespace E047CCE
{
    [ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ICCE : IDisposable
    {
        int ConsultaCTE(string inStrConectaDBNet, string inStrBancoDados, Int32 inIntUsuarioInternetID, Int32 inIntCTe_Id, ref Object docto, ref string MsgRet);
        Object ConsultaDocumento(string inStrConectaDBNet, string inStrBancoDados, Int32 inIntUsuarioInternetID, Int32 inCTeId, ref string MsgRet);
        string ConsultaXmlAutorizacao(string inStrConectaDBNet, string inStrBancoDados, Int32 inIntUsuarioInternetID, Int32 inCTeId, ref string MsgRet);
        Object ConsultaTextoXmlAutorizacao(string inStrConectaDBNet, string inStrBancoDados, Int32 inIntUsuarioInternetID, Int32 inCTeId, Int32 inLeiauteId, Int32 inIndice, ref string outMsgRet);
        /// <summary>
        /// Makes the returned object marshal as a VARIANT for COM callers.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        Object ConsultaDadosLeiaute(string inStrConectaDBNet, string inStrBancoDados, Int32 inIntUsuarioInternetID, string inInfModal, ref string outMsgRet);
        string AlteraNovoValor(string inStrConectaDBNet, string inStrBancoDados, int inIntUsuarioInternetID, int inIntCTe_Id, string campoAlterado, int EndPessoaId, int ContainerId, int LacreId, ref string MsgRet);
        Object ConvertToJSON(string jsonString, ref string MsgRet);
    }
}
