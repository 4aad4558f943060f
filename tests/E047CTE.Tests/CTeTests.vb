' The CT-e jobs of 011 (E047CTE34.CTe, called as the host does) and 012 (CancelamentoService), against the SOAP stand-in.
Public Class CTeTests
    ''' <summary>
    ''' Every call reads its endpoint from the generated web-service proxy's default Url, so the
    ''' host path and the direct calls both hit the same service.
    ''' </summary>
    Private Shared ReadOnly Url As String = New Global.E047CTE.WebServiceCte.Service().Url

    ''' <summary>
    ''' Goes through the host entry point rather than instantiating the class: the UrlCte property
    ''' is set by name, the method is invoked by name with string arguments, and the result
    ''' dictionary holds "Return" plus the output parameters under their own names.
    ''' </summary>
    Private Shared Function Chamar(metodo As String, ParamArray args As String()) As Dictionary(Of String, Object)
        Return Host.Program.Call("E047CTE34.CTe", New Dictionary(Of String, String) From {{"UrlCte", Url}}, metodo, args)
    End Function

    Private Shared Function NovaChave() As String
        ' A fresh key per call keeps runs from colliding with keys already cancelled; ticks (about
        ' 18–19 digits) are left-padded with zeros to 40, giving 44 characters in all.
        Return "3520" & Date.Now.Ticks.ToString().PadLeft(40, "0"c)
    End Function

    <Fact>
    Public Sub CancelaCTePelaChaveEUmaSegundaVezVoltaRecusado()
        Dim chave = NovaChave()
        Dim r = Chamar("gCancela_CTe", chave, "Erro de digitação no valor do frete")
        Assert.Equal(0, r("Return"))
        Assert.Equal("0", r("outVntCodigoRetorno"))
        Assert.NotEmpty(CStr(r("outVntNumProtocoloCancelamento")))
        Assert.NotEmpty(CStr(r("outVntDataCancelamento")))
        ' Re-cancelling the same key must be refused and leave the protocol empty.
        r = Chamar("gCancela_CTe", chave, "Erro de digitação no valor do frete")
        Assert.NotEqual("0", r("outVntCodigoRetorno"))
        Assert.Equal("", r("outVntNumProtocoloCancelamento"))
    End Sub

    ''' <summary>
    ''' The motive is passed as Integer, String and Short to show that each type is accepted, and a
    ''' key of a single space must be refused like an absent one.
    ''' </summary>
    <Theory>
    <InlineData(True, "Erro de digitação no valor do frete", 1, "Informe a chave de acesso.")>
    <InlineData(False, "curta", 36, "A justificativa do cancelamento deve ter, no mínimo, 15 caracteres.")>
    <InlineData(False, "curta", "36", "A justificativa do cancelamento deve ter, no mínimo, 15 caracteres.")>
    <InlineData(False, "", CShort(36), "Informe a justificativa do cancelamento.")>
    Public Sub CancelamentoRecusadoNaoEnviaNada(semChave As Boolean, justificativa As String, motivo As Object, mensagem As String)
        Dim chave = If(semChave, " ", NovaChave())
        Dim cte As New Global.E047CTE.E047CTE.CTe With {.UrlCte = Url}
        Dim codigo As Object = Nothing, descricao As Object = Nothing
        ' A validation refusal returns 10 and sets the code to the Integer 10, whereas success
        ' sets the code to the String "0".
        Assert.Equal(10, cte.gCancela_CTe(chave, justificativa, codigo, descricao, Nothing, Nothing, motivo))
        Assert.Equal(10, codigo)
        Assert.Equal(mensagem, descricao)
        codigo = Nothing : descricao = Nothing
        ' CancelamentoService must refuse with the same code and message as CTe.
        Call New Global.E047CTE.CancelamentoService(Url).Cancela(chave, justificativa, codigo, descricao, Nothing, Nothing, motivo)
        Assert.Equal(10, codigo)
        Assert.Equal(mensagem, descricao)
        ' Cancelling the same key afterwards with a valid justification succeeds, which shows that
        ' the refused attempts never reached the service.
        If Not semChave Then
            cte.gCancela_CTe(chave, "Erro de digitação no valor do frete", codigo, descricao, Nothing, Nothing, motivo)
            Assert.Equal("0", codigo)
        End If
    End Sub

    <Fact>
    Public Sub CancelamentoServiceCancelaPelaChave()
        Dim codigo As Object = Nothing, descricao As Object = Nothing, protocolo As Object = Nothing, data As Object = Nothing
        Call New Global.E047CTE.CancelamentoService(Url).Cancela(NovaChave(), "Erro de digitação no valor do frete", codigo, descricao, protocolo, data, 36)
        Assert.Equal("0", codigo)
        Assert.NotEmpty(CStr(protocolo))
        Assert.NotEmpty(CStr(data))
    End Sub

    <Fact>
    Public Sub InutilizaFaixaDeNumeros()
        Dim r = Chamar("gInutiliza_Numeracao", "1", "2", "2", "35", "26", "12345678000190", "1", "100", "110", "Números pulados na emissão")
        Assert.Equal(0, r("Return"))
        Assert.Equal("0", r("outVntCodigoRetorno"))
        Assert.NotEmpty(CStr(r("outVntNumProtocoloInutilizacao")))
        Assert.NotEmpty(CStr(r("outVntDataInutilizacao")))
    End Sub

    <Fact>
    Public Sub InutilizacaoComAmbienteInvalidoVoltaDez()
        ' Differs from the previous test only in the third argument; "3" is outside the
        ' environment types 1 and 2 that the message allows.
        Dim r = Chamar("gInutiliza_Numeracao", "1", "2", "3", "35", "26", "12345678000190", "1", "100", "110", "Números pulados na emissão")
        Assert.Equal(10, r("Return"))
        Assert.Equal("Tipo de ambiente deve ser informado com 1-Produção ou 2-Homologação.", r("outVntDescricao"))
    End Sub

    <Fact>
    Public Sub GravaCartaDeCorrecaoEConsultaDeVolta()
        ' A new document number each run means the later lookup finds exactly one correction.
        Dim docto = CStr(Date.Now.Ticks Mod 1000000000)
        Dim r = Chamar("gGrava_CCe", "7", "2", "Correção do tomador", docto, "1",
                       "[[""" & docto & """,""1"",""ide"",""xObs"","""",""Frete pago pelo remetente"","""","""",""Frete a pagar""]]", "")
        Assert.Equal(0, r("Return"))
        r = Chamar("gConsulta_CCe", "7", docto, "", "", "")
        Assert.Equal(1, r("outVntQtdeCCe"))
        Dim cce = CType(r("outVntArrCCe"), Object(,))
        ' The result is indexed (field, correction); field 7 echoes the first argument rather than
        ' the input's empty element, and field 6 is not checked.
        Assert.Equal({docto, "ide", "xObs", "", "Frete pago pelo remetente", "7", "Frete a pagar"},
                     {cce(0, 0), cce(2, 0), cce(3, 0), cce(4, 0), cce(5, 0), cce(7, 0), cce(8, 0)})
        Assert.NotEmpty(CStr(cce(1, 0)))
        ' A document with no recorded correction returns 10.
        Assert.Equal(10, Chamar("gConsulta_CCe", "7", "doc" & docto, "", "", "")("Return"))
    End Sub
End Class
