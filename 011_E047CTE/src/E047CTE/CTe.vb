' Lets COM clients cancel documents, void number ranges, and read and record correction events
' through the WebServiceCte.Service proxy. The cancel and voiding methods validate their inputs,
' build a small XML document, send it, and read the reply by position into ByRef outputs. The
' correction-event methods exchange typed request and response objects instead. All of them
' address the service at the URL held in pUrlCte, so UrlCte has to be set before they are called.
' A return value of 10 means the call stopped early or failed, while 0 means the exchange
' finished, with the service's own result left in the output parameters.
Imports System.EnterpriseServices
Imports System.Runtime.InteropServices
Namespace E047CTE
''' <summary>
''' The EnterpriseServices attributes register the class as a serviced component with just-in-time
''' activation, no object pooling and no transaction. The interop attributes expose it to COM
''' through an AutoDispatch class interface under the ProgId shown.
''' </summary>
<Transaction(TransactionOption.NotSupported)> _
<ObjectPooling(Enabled:=False)> _
<JustInTimeActivation()> _
<ClassInterface(ClassInterfaceType.AutoDispatch)> _
<ComVisible(True)> _
<ProgId("E047CTE34.CTe")> _
Public Class CTe
    Inherits ServicedComponent

    Implements ICte

    ''' <summary>
    ''' Webservice address used by every method that calls the service; gInutiliza_Numeracao
    ''' rewrites it in place, so after that call the property returns the corrected form.
    ''' </summary>
    Dim pUrlCte As String

    Public Property UrlCte() As String Implements ICte.UrlCte
        Get
            UrlCte = pUrlCte
        End Get
        Set(ByVal value As String)
            pUrlCte = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 10 on any validation failure, exception or empty reply, and 0 once a reply was
    ''' parsed, even when the service refused the cancellation; the caller has to read
    ''' outVntCodigoRetorno for that outcome.
    ''' </summary>
    Public Function gCancela_CTe(ByVal inVntChaveAcesso As Object, _
                                 ByVal inVntJustificativa As Object, _
                                 ByRef outVntCodigoRetorno As Object, _
                                 ByRef outVntDescricao As Object, _
                                 ByRef outVntNumProtocoloCancelamento As Object, _
                                 ByRef outVntDataCancelamento As Object, _
                                 ByVal inVntMotivo_ID As Object) As Integer Implements ICte.gCancela_CTe

        Dim vntRetorno As Integer = 10

        ' Checks run in a fixed order and stop at the first failure, each setting code 10 and a
        ' message; the URL is checked last, so a blank key is reported even when no URL was set.
        If Trim(inVntChaveAcesso) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Informe a chave de acesso."
            Return vntRetorno
        ElseIf Trim(inVntJustificativa) = "" And Val(inVntMotivo_ID) = 36 Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Informe a justificativa do cancelamento."
            Return vntRetorno
        ElseIf Trim(inVntJustificativa).Length() < 15 And Val(inVntMotivo_ID) = 36 Then
            outVntCodigoRetorno = 10
            outVntDescricao = "A justificativa do cancelamento deve ter, no mínimo, 15 caracteres."
            Return vntRetorno
        ElseIf Trim(pUrlCte) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "A URL do webservice não foi atribuída a propriedade UrlCte."
            Return vntRetorno
        End If


        Dim xmlDoc As New System.Xml.XmlDocument
        Dim node As System.Xml.XmlNode
        Dim element As System.Xml.XmlElement
        Dim retValue As System.Xml.XmlNode

        ' Request shape is <cancelamentoCte><chave/><justificativa/></cancelamentoCte> with an
        ' empty namespace, both values trimmed.
        node = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "cancelamentoCte", "")

        element = xmlDoc.CreateElement("chave")
        element.InnerText = Trim(inVntChaveAcesso)
        node.AppendChild(element)

        element = xmlDoc.CreateElement("justificativa")
        element.InnerText = Trim(inVntJustificativa)
        node.AppendChild(element)

        'adicionar o no ao documento
        xmlDoc.AppendChild(node)

        Dim conCte As New WebServiceCte.Service
        ' Only the proxy receives the corrected address here, and pUrlCte keeps the caller's text;
        ' a URL ending in "Service,asmx" or "Service..asmx" becomes "Service.asmx".
        conCte.Url = pUrlCte.Replace("Service,asmx", "Service.asmx").Replace("Service..asmx", "Service.asmx")

        ' Transport and SOAP errors become code 10 with the exception message appended to a fixed
        ' prefix.
        Try
            retValue = conCte.Cancelar(xmlDoc)
        Catch ex As Exception
            outVntCodigoRetorno = 10
            outVntDescricao = "Ocorreu um erro ao tentar cancelar o documento. " & ex.Message
            Return vntRetorno
        End Try

        If retValue Is Nothing Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Ocorreu um erro ao tentar cancelar o documento. " & _
                              "Não houve retorno no acesso ao webservice"
            Return vntRetorno
        End If

        ' The reply is read by position: child 0 holds the result code, child 1 the description,
        ' and on success children 2 and 3 the protocol number and date, each taken from the text
        ' of that child's first inner node. A reply whose elements come in another order fills the
        ' wrong outputs.
        outVntCodigoRetorno = retValue.ChildNodes.Item(0).ChildNodes.Item(0).InnerText
        outVntDescricao = retValue.ChildNodes.Item(1).ChildNodes.Item(0).InnerText

        ' The trimmed code is compared as a number, so "0" and "00" both count as success; any
        ' other code clears the protocol and date outputs to empty strings.
        If Trim(outVntCodigoRetorno) = 0 Then
            outVntNumProtocoloCancelamento = retValue.ChildNodes.Item(2).ChildNodes.Item(0).InnerText
            outVntDataCancelamento = retValue.ChildNodes.Item(3).ChildNodes.Item(0).InnerText
        Else
            outVntNumProtocoloCancelamento = ""
            outVntDataCancelamento = ""
        End If

        vntRetorno = 0

        gCancela_CTe = vntRetorno

    End Function

    Public Function gConsulta_Contribuinte(ByVal inVntSiglaUf As Object, _
                               ByVal inVntInscricaoEstadual As Object, _
                               ByVal inVntCnpjCpf As Object, _
                               ByRef outVntVersaoAplicativoAtendto As Object, _
                               ByRef outVntCodigoRetorno As Object, _
                               ByRef outVntDescricao As Object, _
                               ByRef outVntSiglaUfConsultada As Object, _
                               ByRef outVntNumProtocoloAutorizacao As Object, _
                               ByRef outVntNumProtocoloCancelamento As Object) As Integer Implements ICte.gConsulta_Contribuinte

        Dim vntRetorno As Integer = 10
      
        vntRetorno = 0

        gConsulta_Contribuinte = vntRetorno

    End Function
    Public Function gConsulta_Protocolo_CTe(ByVal inVntCnpjEmitente As Object, _
                                            ByVal inVntTipoAmbiente As Object, _
                                            ByVal inVntChaveAcesso As Object, _
                                            ByRef outVntVersaoAplicativoAtendto As Object, _
                                            ByRef outVntCodigoRetorno As Object, _
                                            ByRef outVntDescricao As Object, _
                                            ByRef outVntCodigoUf As Object, _
                                            ByRef outVntNumProtocoloAutorizacao As Object, _
                                            ByRef outVntNumProtocoloCancelamento As Object) As Integer Implements ICte.gConsulta_Protocolo_CTe

        Dim vntRetorno As Integer = 10

      
        vntRetorno = 0

        gConsulta_Protocolo_CTe = vntRetorno

    End Function
    ''' <summary>
    ''' Same return convention as gCancela_CTe: 10 for rejected input or a failed call, and 0 once
    ''' the reply has been parsed, whatever code the service put in outVntCodigoRetorno. The user
    ''' and operation-point ids are not checked and go straight to the service call.
    ''' </summary>
    Public Function gInutiliza_Numeracao(ByVal inVntUsuarioId As Object, _
                                         ByVal inVntPontoOperacaoId As Object, _
                                         ByVal inVntTipoAmbiente As Object, _
                                         ByVal inVntCodigoUf As Object, _
                                         ByVal inVntAno As Object, _
                                         ByVal inVntCnpjEmitente As Object, _
                                         ByVal inVntSerieCte As Object, _
                                         ByVal inVntNumInicial As Object, _
                                         ByVal inVntNumFinal As Object, _
                                         ByVal inVntJustificativa As Object, _
                                         ByRef outVntCodigoRetorno As Object, _
                                         ByRef outVntDescricao As Object, _
                                         ByRef outVntNumProtocoloInutilizacao As Object, _
                                         ByRef outVntDataInutilizacao As Object) As Integer Implements ICte.gInutiliza_Numeracao

        Dim vntRetorno As Integer = 10

        ' Only a trimmed "1" or "2" is accepted, so " 2 " passes while "3" or "" stops here; the
        ' remaining fields are only checked for being non-blank, in the order of the ElseIf chain.
        If Trim(inVntTipoAmbiente) <> "1" And Trim(inVntTipoAmbiente) <> "2" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Tipo de ambiente deve ser informado com 1-Produção ou 2-Homologação."
            ' outVntCodigoRetorno was just set to 10, so returning it gives the same 10 as
            ' vntRetorno.
            Return outVntCodigoRetorno

        ElseIf Trim(inVntCodigoUf) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "O código da UF deve ser informado."
            Return outVntCodigoRetorno

        ElseIf Trim(inVntAno) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "O Ano da inutilização deve ser informado."
            Return outVntCodigoRetorno

        ElseIf Trim(inVntCnpjEmitente) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "O CNPJ do emitente deve ser informado."
            Return outVntCodigoRetorno

        ElseIf Trim(inVntSerieCte) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "A série deve ser informada."
            Return outVntCodigoRetorno

        ElseIf Trim(inVntNumInicial) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "O número inicial deve ser informado."
            Return outVntCodigoRetorno

        ElseIf Trim(inVntNumFinal) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "O número final deve ser informado."
            Return outVntCodigoRetorno

        ElseIf Trim(inVntJustificativa) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "A justificativa deve ser informada."
            Return outVntCodigoRetorno

        End If

        Dim xmlDoc As New System.Xml.XmlDocument
        Dim nodeFilho As System.Xml.XmlNode
        Dim elementFilho As System.Xml.XmlElement
        Dim retValue As System.Xml.XmlNode

        ' Builds <inutilizacao> with one trimmed child per input: ano, cnpjEmitente, codigoUf,
        ' justificativa, numeroDe, numeroAte, serie and tipoAmbiente.
        nodeFilho = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "inutilizacao", "")

        elementFilho = xmlDoc.CreateElement("ano")
        elementFilho.InnerText = Trim(inVntAno)
        nodeFilho.AppendChild(elementFilho)

        elementFilho = xmlDoc.CreateElement("cnpjEmitente")
        elementFilho.InnerText = Trim(inVntCnpjEmitente)
        nodeFilho.AppendChild(elementFilho)

        elementFilho = xmlDoc.CreateElement("codigoUf")
        elementFilho.InnerText = Trim(inVntCodigoUf)
        nodeFilho.AppendChild(elementFilho)

        elementFilho = xmlDoc.CreateElement("justificativa")
        elementFilho.InnerText = Trim(inVntJustificativa)
        nodeFilho.AppendChild(elementFilho)

        elementFilho = xmlDoc.CreateElement("numeroDe")
        elementFilho.InnerText = Trim(inVntNumInicial)
        nodeFilho.AppendChild(elementFilho)

        elementFilho = xmlDoc.CreateElement("numeroAte")
        elementFilho.InnerText = Trim(inVntNumFinal)
        nodeFilho.AppendChild(elementFilho)

        elementFilho = xmlDoc.CreateElement("serie")
        elementFilho.InnerText = Trim(inVntSerieCte)
        nodeFilho.AppendChild(elementFilho)

        elementFilho = xmlDoc.CreateElement("tipoAmbiente")
        elementFilho.InnerText = Trim(inVntTipoAmbiente)
        nodeFilho.AppendChild(elementFilho)

        xmlDoc.AppendChild(nodeFilho)

        Dim conCte As WebServiceCte.Service
        Try
            ' Unlike gCancela_CTe, the corrected address is written back to the field, so later
            ' calls on the same instance also use it. If the field is Nothing, Replace throws here
            ' and the Catch reports it with code 10.
            pUrlCte = pUrlCte.Replace("Service,asmx", "Service.asmx").Replace("Service..asmx", "Service.asmx")
            conCte = New WebServiceCte.Service
            conCte.Url = pUrlCte
        Catch ex As Exception
            outVntCodigoRetorno = 10
            outVntDescricao = "Falha ao recuperar a URL do WebServiceCte com a descrição: " & ex.Message & _
                                " - UrlCte: " & pUrlCte
            Return outVntCodigoRetorno
        End Try

        Try
            ' The XML document is sent together with the two unvalidated ids; any exception yields
            ' code 10.
            retValue = conCte.Inutilizar(inVntUsuarioId, inVntPontoOperacaoId, xmlDoc)
        Catch ex As Exception
            outVntCodigoRetorno = 10
            outVntDescricao = "Ocorreu um erro ao tentar fazer a inutilização. " & ex.Message
            Return vntRetorno
        End Try

        If retValue Is Nothing Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Ocorreu um erro ao tentar fazer a inutilização. Não houve retorno no acesso ao webservice"
            Return vntRetorno
        End If

        ' Same positional reading as in gCancela_CTe: code and description, then protocol and date
        ' only when the code equals 0 numerically.
        outVntCodigoRetorno = retValue.ChildNodes.Item(0).ChildNodes.Item(0).InnerText
        outVntDescricao = retValue.ChildNodes.Item(1).ChildNodes.Item(0).InnerText
        If Trim(outVntCodigoRetorno) = 0 Then
            outVntNumProtocoloInutilizacao = retValue.ChildNodes.Item(2).ChildNodes.Item(0).InnerText
            outVntDataInutilizacao = retValue.ChildNodes.Item(3).ChildNodes.Item(0).InnerText
        Else
            outVntNumProtocoloInutilizacao = ""
            outVntDataInutilizacao = ""
        End If

        vntRetorno = 0

        gInutiliza_Numeracao = vntRetorno
    End Function

    ''' <summary>
    ''' Fetches the recorded correction events for one transport document and returns them as an
    ''' 11-row array with one column per event. Returns 10 when the service answers with a nonzero
    ''' code or any step throws.
    ''' </summary>
    Public Function gConsulta_CCe(ByVal inVntUsuarioId As Object, _
                                 ByVal inVntDoctoTransporteId As Object, _
                                 ByRef outVntQtdeCCe As Object, _
                                 ByRef outVntArrCCe As Object, _
                                 ByRef outVntMensagemRetorno As Object) As Integer Implements ICte.gConsulta_CCe

        Dim vntRetorno As Integer = 10

        Try
            Dim gc_Cte As New WebServiceCte.Service
            ' Uses the property as stored, without the Service.asmx rewriting that the cancel and
            ' voiding methods apply.
            gc_Cte.Url = Me.UrlCte

            Dim entradaConsulta As WebServiceCte.EventoConsultarIN
            entradaConsulta = New WebServiceCte.EventoConsultarIN
            ' A non-numeric id throws here, and the Catch returns 10.
            entradaConsulta.DoctoTransporteId = Integer.Parse(inVntDoctoTransporteId)
            ' The query always asks for event type 2 for the given document.
            entradaConsulta.TipoEventoCteId = 2

            Dim saidaEventos As WebServiceCte.EventoConsultarOUT
            saidaEventos = gc_Cte.ConsultarEventos(entradaConsulta)

            If saidaEventos.CodigoRetorno = 0 Then
                If saidaEventos.ListaEventos IsNot Nothing AndAlso saidaEventos.ListaEventos.Length > 0 Then
                    outVntQtdeCCe = saidaEventos.ListaEventos.Length
                    ' ReDim makes the output a two-dimensional array with rows 0 to 10 and columns
                    ' 0 to n-1; with 3 events, outVntQtdeCCe is 3 and outVntArrCCe(10, 2) is the
                    ' last slot.
                    ReDim outVntArrCCe(10, saidaEventos.ListaEventos.Length - 1)
                    Dim contLista As Integer = 0
                    For Each evento As WebServiceCte.EventoCCe In saidaEventos.ListaEventos
                        ' Row layout per column: 0 document id, 1 event id, 2 group, 3 field, 4
                        ' index, 5 new value, 6 registration date, 7 user, 8 original value, 9 and
                        ' 10 the reason fields.
                        outVntArrCCe(0, contLista) = inVntDoctoTransporteId.ToString()
                        outVntArrCCe(1, contLista) = evento.RegistroEventoId.ToString()
                        outVntArrCCe(2, contLista) = evento.GrupoAlterado
                        outVntArrCCe(3, contLista) = evento.CampoAlterado
                        ' A missing index becomes an empty string, so row 4 never holds Nothing.
                        outVntArrCCe(4, contLista) = IIf(evento.Indice Is Nothing, "", evento.Indice)
                        outVntArrCCe(5, contLista) = evento.ValorAlterado
                        outVntArrCCe(6, contLista) = evento.DataRegistro
                        outVntArrCCe(7, contLista) = evento.Usuario
                        outVntArrCCe(8, contLista) = evento.ValorOriginal
                        ' This is a string comparison, so a trimmed "1" or "A" is greater than "0"
                        ' while "0" and "" are not; when false, rows 9 and 10 for that event stay
                        ' Nothing.
                        If Trim(evento.Motivo) > "0" Then
                            outVntArrCCe(9, contLista) = evento.Motivo
                            outVntArrCCe(10, contLista) = evento.MotivoOutros
                        End If
                        contLista += 1
                    Next
                Else
                    outVntMensagemRetorno = "Não existem eventos para o documento informado!"
                End If
            Else
                ' A nonzero service code passes the service's message through and returns 10,
                ' leaving the count and array outputs untouched.
                outVntMensagemRetorno = saidaEventos.MensagemRetorno
                Return vntRetorno
            End If
        Catch ex As Exception
            ' The exception text is appended to whatever the caller already passed in
            ' outVntMensagemRetorno rather than replacing it.
            outVntMensagemRetorno = outVntMensagemRetorno + ex.Message
            Return vntRetorno
        End Try

        ' This is also reached after an empty list, so 0 does not mean events were returned.
        ' outVntMensagemRetorno then says so.
        vntRetorno = 0
        gConsulta_CCe = vntRetorno
    End Function

    ''' <summary>
    ''' Sends one correction letter with its list of corrections for a transport document. Returns
    ''' 10 when parsing fails, a correction is too long, the service answers nonzero or any
    ''' exception occurs, and 0 when the service accepted it.
    ''' </summary>
    Public Function gGrava_CCe(ByVal inVntUsuarioId As Object, _
                               ByVal inVntTipoAmbiente As Object, _
                               ByVal inVntTituloCorrecao As Object, _
                               ByVal inVntDoctoTransporteId As Object, _
                               ByRef inVntQtdeCCe As Object, _
                               ByRef inVntArrCCe As Object, _
                               ByRef outVntMensagemRetorno As Object) As Integer Implements ICte.gGrava_CCe

        Dim vntRetorno As Integer = 10

        Try

            Dim gc_Cte As New WebServiceCte.Service
            gc_Cte.Url = Me.UrlCte

            Dim meuEvento As New WebServiceCte.EventoRegistroIN
            ' Document, environment and user ids are parsed as integers; a non-numeric value
            ' throws and the Catch returns 10.
            meuEvento.DoctoTransporteId = Integer.Parse(inVntDoctoTransporteId)
            meuEvento.TipoAmbiente = Integer.Parse(inVntTipoAmbiente)
            meuEvento.TituloCorrecao = inVntTituloCorrecao.ToString()
            meuEvento.UsuarioId = Integer.Parse(inVntUsuarioId)

            Dim intQtdeCCe As Integer = Integer.Parse(inVntQtdeCCe)
            ' The bound given is the upper bound, so the array has intQtdeCCe slots. More
            ' corrections than slots raise IndexOutOfRangeException, which ends in the Catch.
            meuEvento.ListaCorrecoes = New WebServiceCte.EventoCCe(intQtdeCCe - 1) {}
            ' With fewer corrections than intQtdeCCe, the trailing slots stay Nothing and are sent
            ' that way.
            Dim countCCe As Integer = 0
            ' Each element enumerated from inVntArrCCe must itself be indexable from 0 to at least
            ' 8, using the row layout of gConsulta_CCe: 0 document id, 2 group, 3 field, 4 index,
            ' 5 new value and 8 original value, with 9 and 10 optional for the reason fields.
            ' Positions 1, 6 and 7 are not sent.
            For Each correcao In inVntArrCCe

                ' The check runs on each correction before it is added, so a 501-character new
                ' value on the second correction stops the method with nothing sent, while exactly
                ' 500 is accepted.
                If Len(correcao(5)) > 500 Then
                    outVntMensagemRetorno = "Não será possível efetuar a alteração porque a carta de correção é limitada a 500 caracteres."
                    Return vntRetorno
                End If

                meuEvento.ListaCorrecoes(countCCe) = New WebServiceCte.EventoCCe
                meuEvento.ListaCorrecoes(countCCe).DoctoTransporteId = Integer.Parse(correcao(0))
                meuEvento.ListaCorrecoes(countCCe).GrupoAlterado = correcao(2)
                meuEvento.ListaCorrecoes(countCCe).CampoAlterado = correcao(3)
                meuEvento.ListaCorrecoes(countCCe).Indice = correcao(4)
                meuEvento.ListaCorrecoes(countCCe).ValorAlterado = correcao(5)
                meuEvento.ListaCorrecoes(countCCe).ValorOriginal = correcao(8)
                ' UBound above 9 means the element has indices up to 10, so both reason fields are
                ' copied only when the element has at least 11 positions.
                If UBound(correcao) > 9 Then
                    meuEvento.ListaCorrecoes(countCCe).Motivo = correcao(9)
                    meuEvento.ListaCorrecoes(countCCe).MotivoOutros = correcao(10)
                End If
                countCCe += 1
            Next
            Dim retorno As WebServiceCte.EventoRegistroOUT
            retorno = gc_Cte.RegistrarCartaCorrecao(meuEvento)
            ' A nonzero service code returns 10 with the service's message, and a zero code falls
            ' through to return 0.
            If retorno.CodigoRetorno <> 0 Then

                outVntMensagemRetorno = retorno.MensagemRetorno
                Return vntRetorno
            End If
        Catch ex As Exception
            ' The message gets the exception text plus the full ToString of any inner exception,
            ' appended to what the caller passed in.
            outVntMensagemRetorno = outVntMensagemRetorno + (ex.Message + If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), ""))
            Return vntRetorno
        End Try

        vntRetorno = 0
        gGrava_CCe = vntRetorno
    End Function
End Class
End Namespace
