/*
 * Declares the COM-visible dual interface through which COM clients list releases, fetch one by id
 * and change a status. Each call carries connection text, database kind and user id.
 */
using System;

namespace E045LAC
{
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), System.Runtime.InteropServices.ComVisible(true)]
    public interface ILAC :
    IDisposable
    {
        /// <summary>
        /// Only this method's return is marshaled as a VARIANT, which carries the object array
        /// built in LAC.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        Object ConsultaListaLiberacao(String inStrConectaDBNet, String inStrBancoDados, Int32 inIntUsuarioId, ref String MsgRet);
        Object ConsultaLiberacaoId(String inStrConectaDBNet, String inStrBancoDados, Int32 inIntUsuarioId, Int32 inAcessoLibId, ref String MsgRet);
        Boolean AlterarStatus(String inStrConectaDBNet, String inStrBancoDados, Int32 inIntUsuarioId, Int32 inAcessoLibId, int inStatusId, ref String outMsgRet);
    }
}
