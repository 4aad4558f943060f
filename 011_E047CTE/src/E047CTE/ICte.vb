' Defines the contract that COM clients use for the operations declared below. Each method takes
' its inputs as Object, so VARIANT values from COM callers pass through unchanged. Each returns
' its results through ByRef Object parameters and also returns an Integer. The interface fixes
' only the signatures; all behavior comes from the class that implements it.
Imports System.Runtime.InteropServices

Namespace E047CTE
''' <summary>
''' A dual interface lets clients bind early through the vtable or late through IDispatch. The
''' member order and signatures are therefore part of the binary contract, and reordering or
''' changing them breaks early-bound callers.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface ICte

    Property UrlCte As String

    ''' <summary>
    ''' inVntMotivo_ID comes after the ByRef outputs, so callers that pass arguments by position
    ''' must supply it last.
    ''' </summary>
    Function gCancela_CTe(inVntChaveAcesso As Object, inVntJustificativa As Object, ByRef outVntCodigoRetorno As Object, _
                         ByRef outVntDescricao As Object, ByRef outVntNumProtocoloCancelamento As Object, _
                         ByRef outVntDataCancelamento As Object, inVntMotivo_ID As Object) As Integer

    Function gInutiliza_Numeracao(inVntUsuarioId As Object, inVntPontoOperacaoId As Object, _
                                  inVntTipoAmbiente As Object, inVntCodigoUf As Object, _
                                  inVntAno As Object, inVntCnpjEmitente As Object, _
                                  inVntSerieCte As Object, inVntNumInicial As Object, _
                                  inVntNumFinal As Object, inVntJustificativa As Object, _
                                 ByRef outVntCodigoRetorno As Object, ByRef outVntDescricao As Object, _
                                 ByRef outVntNumProtocoloInutilizacao As Object, ByRef outVntDataInutilizacao As Object) As Integer

    Function gConsulta_Protocolo_CTe(inVntCnpjEmitente As Object, inVntTipoAmbiente As Object, _
                                    inVntChaveAcesso As Object, ByRef outVntVersaoAplicativoAtendto As Object, _
                                    ByRef outVntCodigoRetorno As Object, ByRef outVntDescricao As Object, _
                                    ByRef outVntCodigoUf As Object, ByRef outVntNumProtocoloAutorizacao As Object, _
                                    ByRef outVntNumProtocoloCancelamento As Object) As Integer

    Function gConsulta_Contribuinte(inVntSiglaUf As Object, inVntInscricaoEstadual As Object, _
                                   inVntCnpjCpf As Object, ByRef outVntVersaoAplicativoAtendto As Object, _
                                   ByRef outVntCodigoRetorno As Object, ByRef outVntDescricao As Object, _
                                   ByRef outVntSiglaUfConsultada As Object, ByRef outVntNumProtocoloAutorizacao As Object, _
                                   ByRef outVntNumProtocoloCancelamento As Object) As Integer

    ''' <summary>
    ''' The count and the array both come back through ByRef parameters, so the caller supplies
    ''' variables to receive them.
    ''' </summary>
    Function gConsulta_CCe(inVntUsuarioId As Object, inVntDoctoTransporteId As Object, _
                          ByRef outVntQtdeCCe As Object, ByRef outVntArrCCe As Object, _
                          ByRef outVntMensagemRetorno As Object) As Integer

    ''' <summary>
    ''' The in-prefixed quantity and array are declared ByRef despite their prefix, so the callee
    ''' works on the caller's own variables and could replace them.
    ''' </summary>
    Function gGrava_CCe(inVntUsuarioId As Object, inVntTipoAmbiente As Object, inVntTituloCorrecao As Object, _
                       inVntDoctoTransporteId As Object, ByRef inVntQtdeCCe As Object, ByRef inVntArrCCe As Object, _
                       ByRef outVntMensagemRetorno As Object) As Integer

End Interface
End Namespace
