' Cancels a CT-e document by its access key through a web service whose URL is given to the
' constructor. Cancela checks its inputs, builds a small XML request and calls the service's
' Cancelar method. It reports results only through its ByRef outputs, and every local failure sets
' code 10 with a message.
Imports System.Xml
Public Class CancelamentoService
    Private UrlCTe As String

    ''' <summary>
    ''' The URL is only stored here, and Cancela checks for an empty one.
    ''' </summary>
    Public Sub New(ByVal urlWebService)
        UrlCTe = urlWebService
    End Sub

    Public Function Cancela(ByVal inVntChaveAcesso,
                             ByVal inVntJustificativa,
                             ByRef outVntCodigoRetorno,
                             ByRef outVntDescricao,
                             ByRef outVntNumProtocoloCancelamento,
                             ByRef outVntDataCancelamento,
                             ByVal inVntMotivo_ID) As Integer

        ' Checks run in order, and the first failure exits while leaving the protocol and date
        ' outputs untouched.
        If Trim(inVntChaveAcesso) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Informe a chave de acesso."
            Exit Function
        End If

        ' Justification is required only for motive 36.
        If Trim(inVntJustificativa) = "" And Val(inVntMotivo_ID) = 36 Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Informe a justificativa do cancelamento."
            Exit Function
        End If

        ' An empty justification is caught above, so this catches texts of 1 to 14 characters
        ' after trimming.
        If Trim(inVntJustificativa).Length < 15 And Val(inVntMotivo_ID) = 36 Then
            outVntCodigoRetorno = 10
            outVntDescricao = "A justificativa do cancelamento deve ter, no mínimo, 15 caracteres."
            Exit Function
        End If

        If Trim(UrlCTe) = "" Then
            outVntCodigoRetorno = 10
            outVntDescricao = "A URL do webservice não foi atribuída a propriedade UrlCte."
            Exit Function
        End If

        Dim xmlDocUsu As New XmlDocument()

        ' The root is cancelamentoCte with chave and justificativa children, and justificativa is
        ' sent even when empty for motives other than 36.
        Dim oXMLDocIn As XmlNode = xmlDocUsu.CreateNode(XmlNodeType.Element, "cancelamentoCte", "")
        Dim eleChaveDoc As XmlElement = xmlDocUsu.CreateElement("chave")
        eleChaveDoc.InnerText = Trim(inVntChaveAcesso)
        oXMLDocIn.AppendChild(eleChaveDoc)

        Dim eleJustificativa As XmlElement = xmlDocUsu.CreateElement("justificativa")
        eleJustificativa.InnerText = Trim(inVntJustificativa)
        oXMLDocIn.AppendChild(eleJustificativa)

        xmlDocUsu.AppendChild(oXMLDocIn)

        Dim cancelamentoCte As New WebServiceCte.Service()

        ' This turns the typos "Service,asmx" and "Service..asmx" into "Service.asmx" and leaves
        ' any other URL unchanged.
        cancelamentoCte.Url = UrlCTe.Replace("Service,asmx", "Service.asmx").Replace("Service..asmx", "Service.asmx")
        Dim oXMLDocOut As XmlNode
        Try
            oXMLDocOut = cancelamentoCte.Cancelar(xmlDocUsu)
        Catch ex As Exception
            outVntCodigoRetorno = 10
            outVntDescricao = "Ocorreu um erro ao tentar cancelar o documento. " & ex.Message
            Exit Function
        End Try

        If oXMLDocOut Is Nothing Then
            outVntCodigoRetorno = 10
            outVntDescricao = "Ocorreu um erro ao tentar cancelar o documento. Não houve retorno no acesso ao webservice"
            Exit Function
        End If

        ' The reply is read by position (code, description, protocol, date), each node's text
        ' ("" when empty), outside the Try.
        outVntCodigoRetorno = oXMLDocOut.ChildNodes(0).InnerText
        outVntDescricao = oXMLDocOut.ChildNodes(1).InnerText

        ' A code of "0" means success, and only then are nodes 2 and 3 read. Any other code blanks
        ' both outputs.
        If Trim(outVntCodigoRetorno) = 0 Then
            outVntNumProtocoloCancelamento = oXMLDocOut.ChildNodes(2).InnerText
            outVntDataCancelamento = oXMLDocOut.ChildNodes(3).InnerText
        Else
            outVntNumProtocoloCancelamento = ""
            outVntDataCancelamento = ""
        End If
    End Function
End Class
