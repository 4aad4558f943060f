/*
 * Exposes the release operations as a COM+ serviced component with just-in-time activation and no
 * transaction. Each method clears the ref message, builds a new UI component and forwards the
 * call. A null message after a call therefore means no error was caught. Nothing survives between
 * calls beyond the last UI instance.
 */
using System;
using System.EnterpriseServices;
using System.Linq;
using System.Runtime.InteropServices;

namespace E045LAC
{
    [ProgId("E045LAC03.LAC")]
    [JustInTimeActivation(true), ObjectPooling(Enabled = false), ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch), Transaction(TransactionOption.NotSupported), EventTrackingEnabled(true), ComVisible(true)]
    public class LAC :
       ServicedComponent,
       ILAC,
        IDisposable

    {
        private UI.Components.LiberacaoAcessoMobileUI libAcessoUI;
        public Object ConsultaListaLiberacao(String inStrConectaDBNet, String inStrBancoDados, Int32 inIntUsuarioId, ref String outMsgRet)
        {
            outMsgRet = null;
            libAcessoUI = new UI.Components.LiberacaoAcessoMobileUI();
            // The Liberacao array is cast to Object[] so that COM receives an array of variants.
            return libAcessoUI.ConsultaLista(inStrConectaDBNet, inStrBancoDados, inIntUsuarioId, ref outMsgRet).Cast<Object>().ToArray();
        }
        public Object ConsultaLiberacaoId(String inStrConectaDBNet, String inStrBancoDados, Int32 inIntUsuarioId, Int32 inAcessoLibId, ref String outMsgRet)
        {
            outMsgRet = null;
            libAcessoUI = new UI.Components.LiberacaoAcessoMobileUI();
            return libAcessoUI.ConsultaPorLiberacaoId(inStrConectaDBNet, inStrBancoDados, inIntUsuarioId, inAcessoLibId, ref outMsgRet);
        }
        public bool AlterarStatus(String inStrConectaDBNet, String inStrBancoDados, Int32 inIntUsuarioId, Int32 inAcessoLibId, int inStatusId, ref String outMsgRet)
        {
            outMsgRet = null;
            libAcessoUI = new UI.Components.LiberacaoAcessoMobileUI();
            return libAcessoUI.AlteraStatus(inStrConectaDBNet, inStrBancoDados, inIntUsuarioId, inAcessoLibId, inStatusId, ref outMsgRet);
        }
        /// <summary>
        /// Set by Dispose(bool) after its first run, so cleanup placed in its empty block would run
        /// only once.
        /// </summary>
        bool disposedValue;

        protected override void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {

            }

            this.disposedValue = true;
        }

        public new void Dispose()
        {
            // Não altere este código. Coloque o código de limpeza no Dispose(bool disposing) acima.
            // The ServicedComponent's own Dispose releases the COM+ object and calls Dispose(true).
            base.Dispose();
        }
    }
}
