' Calls a remote SOAP service through SoapHttpClientProtocol for four operations. Cancelar and
' Inutilizar exchange raw XmlNode values, while ConsultarEventos and RegistrarCartaCorrecao
' exchange the XML-serialized classes declared below. Each operation has a blocking method that
' returns the first element of Invoke's results. Each also has an Async pair that starts
' InvokeAsync with a per-operation callback; that callback raises a Completed event whose args
' throw any stored error before yielding Result. The constructor reads the endpoint from settings,
' and shadowed Url and UseDefaultCredentials share a flag governing credentials on URL changes.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebServiceCte
    
    ''' <summary>
    ''' The binding name and namespace in these attributes must match the service description,
    ''' because the SOAP envelope and action headers are built from them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these four callbacks is created on the first async call of its operation and
        ''' then reused for every later call of that operation.
        ''' </summary>
        Private CancelarOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InutilizarOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarEventosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegistrarCartaCorrecaoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether a caller chose UseDefaultCredentials itself. While this is false, the
        ''' Url setter may switch default credentials off; once it is true, a URL change leaves
        ''' credentials untouched.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter below. At this point MyBase.Url is still unset,
            ' so IsLocalFileSystemWebService returns false for it and the setter only stores the
            ' value.
            Me.Url = My.MySettings.Default.E047CTE21_WebServiceCte_Service
            ' A localhost endpoint on a port of 1024 or above gets default credentials
            ' automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The UseDefaultCredentials setter on the line above has just set the flag to
                ' true, so it is reset here. This marks the credentials as automatic, which lets a
                ' later move to a non-local URL turn them off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the credentials count as chosen, so later Url changes
                ' never alter them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three tests must hold. Example: the current URL is localhost on port 8080,
                ' credentials were never set by a caller, and the new URL names another host;
                ' default credentials are then switched off. If the new URL is also localhost on
                ' port 8080, nothing changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase so that the explicit-choice flag stays false.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new URL is stored only after the test, because the test reads the old value
                ' from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that every assignment from outside also records the choice
        ''' in useDefaultCredentialsSetExplicitly.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment through this property, including the one in the constructor,
                ' marks the choice as explicit until that flag is reset.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event CancelarCompleted As CancelarCompletedEventHandler
        
        Public Event InutilizarCompleted As InutilizarCompletedEventHandler
        
        Public Event ConsultarEventosCompleted As ConsultarEventosCompletedEventHandler
        
        Public Event RegistrarCartaCorrecaoCompleted As RegistrarCartaCorrecaoCompletedEventHandler
        
        ''' <summary>
        ''' The wrapped literal style places xmlCte inside an element named after the operation.
        ''' Invoke blocks until the response arrives, and a SOAP fault surfaces as an exception
        ''' instead of a return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Cancelar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cancelar(ByVal xmlCte As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim results() As Object = Me.Invoke("Cancelar", New Object() {xmlCte})
            ' Element 0 of the results array holds the operation's return value.
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        Public Overloads Sub CancelarAsync(ByVal xmlCte As System.Xml.XmlNode)
            ' Passes Nothing as userState. CancelAsync can therefore only target this call by
            ' passing Nothing as well.
            Me.CancelarAsync(xmlCte, Nothing)
        End Sub
        
        Public Overloads Sub CancelarAsync(ByVal xmlCte As System.Xml.XmlNode, ByVal userState As Object)
            ' Creates the callback lazily so that repeated calls share one delegate.
            If (Me.CancelarOperationCompleted Is Nothing) Then
                Me.CancelarOperationCompleted = AddressOf Me.OnCancelarOperationCompleted
            End If
            ' Returns without waiting. The outcome, including any error or cancellation, reaches
            ' the caller only through the CancelarCompleted event.
            Me.InvokeAsync("Cancelar", New Object() {xmlCte}, Me.CancelarOperationCompleted, userState)
        End Sub
        
        Private Sub OnCancelarOperationCompleted(ByVal arg As Object)
            ' CancelarCompletedEvent is the hidden field Visual Basic creates for the event. When
            ' no handler is attached, the result is dropped without building event args.
            If (Not (Me.CancelarCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The error and cancellation state are passed along unchanged and are not checked
                ' here. They are checked only when a handler reads Result.
                RaiseEvent CancelarCompleted(Me, New CancelarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Invoke maps the object array onto the parameters by position, so the array must stay in
        ''' the order usuarioId, pontoOperacaoId, xmlInutilizacao.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Inutilizar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Inutilizar(ByVal usuarioId As Integer, ByVal pontoOperacaoId As Integer, ByVal xmlInutilizacao As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim results() As Object = Me.Invoke("Inutilizar", New Object() {usuarioId, pontoOperacaoId, xmlInutilizacao})
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        Public Overloads Sub InutilizarAsync(ByVal usuarioId As Integer, ByVal pontoOperacaoId As Integer, ByVal xmlInutilizacao As System.Xml.XmlNode)
            ' Same pattern as CancelarAsync: a call without userState sends Nothing.
            Me.InutilizarAsync(usuarioId, pontoOperacaoId, xmlInutilizacao, Nothing)
        End Sub
        
        Public Overloads Sub InutilizarAsync(ByVal usuarioId As Integer, ByVal pontoOperacaoId As Integer, ByVal xmlInutilizacao As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.InutilizarOperationCompleted Is Nothing) Then
                Me.InutilizarOperationCompleted = AddressOf Me.OnInutilizarOperationCompleted
            End If
            ' The argument array repeats the sync method's order; a mismatch would send the values
            ' in the wrong slots.
            Me.InvokeAsync("Inutilizar", New Object() {usuarioId, pontoOperacaoId, xmlInutilizacao}, Me.InutilizarOperationCompleted, userState)
        End Sub
        
        Private Sub OnInutilizarOperationCompleted(ByVal arg As Object)
            ' Skips building args when no handler is attached to InutilizarCompleted.
            If (Not (Me.InutilizarCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InutilizarCompleted(Me, New InutilizarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request and the response are typed classes, which XmlSerializer converts to and from
        ''' the SOAP body.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarEventos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEventos(ByVal eventoConsultarIN As EventoConsultarIN) As EventoConsultarOUT
            Dim results() As Object = Me.Invoke("ConsultarEventos", New Object() {eventoConsultarIN})
            ' The cast fails unless the deserialized result is an EventoConsultarOUT or Nothing.
            Return CType(results(0),EventoConsultarOUT)
        End Function
        
        Public Overloads Sub ConsultarEventosAsync(ByVal eventoConsultarIN As EventoConsultarIN)
            Me.ConsultarEventosAsync(eventoConsultarIN, Nothing)
        End Sub
        
        Public Overloads Sub ConsultarEventosAsync(ByVal eventoConsultarIN As EventoConsultarIN, ByVal userState As Object)
            If (Me.ConsultarEventosOperationCompleted Is Nothing) Then
                Me.ConsultarEventosOperationCompleted = AddressOf Me.OnConsultarEventosOperationCompleted
            End If
            ' The completion callback set just above raises ConsultarEventosCompleted when the
            ' call ends.
            Me.InvokeAsync("ConsultarEventos", New Object() {eventoConsultarIN}, Me.ConsultarEventosOperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarEventosOperationCompleted(ByVal arg As Object)
            ' Skips building args when no handler is attached to ConsultarEventosCompleted.
            If (Not (Me.ConsultarEventosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarEventosCompleted(Me, New ConsultarEventosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the whole EventoRegistroIN, including its ListaCorrecoes array, as one serialized
        ''' parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RegistrarCartaCorrecao", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegistrarCartaCorrecao(ByVal eventoRegistroIN As EventoRegistroIN) As EventoRegistroOUT
            Dim results() As Object = Me.Invoke("RegistrarCartaCorrecao", New Object() {eventoRegistroIN})
            Return CType(results(0),EventoRegistroOUT)
        End Function
        
        Public Overloads Sub RegistrarCartaCorrecaoAsync(ByVal eventoRegistroIN As EventoRegistroIN)
            Me.RegistrarCartaCorrecaoAsync(eventoRegistroIN, Nothing)
        End Sub
        
        Public Overloads Sub RegistrarCartaCorrecaoAsync(ByVal eventoRegistroIN As EventoRegistroIN, ByVal userState As Object)
            If (Me.RegistrarCartaCorrecaoOperationCompleted Is Nothing) Then
                Me.RegistrarCartaCorrecaoOperationCompleted = AddressOf Me.OnRegistrarCartaCorrecaoOperationCompleted
            End If
            ' The completion callback set just above raises RegistrarCartaCorrecaoCompleted when
            ' the call ends.
            Me.InvokeAsync("RegistrarCartaCorrecao", New Object() {eventoRegistroIN}, Me.RegistrarCartaCorrecaoOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegistrarCartaCorrecaoOperationCompleted(ByVal arg As Object)
            ' Skips building args when no handler is attached to RegistrarCartaCorrecaoCompleted.
            If (Not (Me.RegistrarCartaCorrecaoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegistrarCartaCorrecaoCompleted(Me, New RegistrarCartaCorrecaoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending async call started with the same userState; the base class matches
        ''' calls by that value.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The URL must be absolute; New Uri throws for text it cannot parse as one.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Request for ConsultarEventos. Both integers are value types, so they are always serialized,
    ''' and an unset field is sent as 0.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class EventoConsultarIN
        
        Private doctoTransporteIdField As Integer
        
        Private tipoEventoCteIdField As Integer
        
        Public Property DoctoTransporteId() As Integer
            Get
                Return Me.doctoTransporteIdField
            End Get
            Set
                Me.doctoTransporteIdField = value
            End Set
        End Property
        
        Public Property TipoEventoCteId() As Integer
            Get
                Return Me.tipoEventoCteIdField
            End Get
            Set
                Me.tipoEventoCteIdField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Response for RegistrarCartaCorrecao: a numeric return code plus a message. A missing message
    ''' element deserializes to Nothing.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class EventoRegistroOUT
        
        Private codigoRetornoField As Integer
        
        Private mensagemRetornoField As String
        
        Public Property CodigoRetorno() As Integer
            Get
                Return Me.codigoRetornoField
            End Get
            Set
                Me.codigoRetornoField = value
            End Set
        End Property
        
        Public Property MensagemRetorno() As String
            Get
                Return Me.mensagemRetornoField
            End Get
            Set
                Me.mensagemRetornoField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Request for RegistrarCartaCorrecao. The integer fields are always sent, and a string left as
    ''' Nothing is omitted from the XML.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class EventoRegistroIN
        
        Private usuarioIdField As Integer
        
        Private doctoTransporteIdField As Integer
        
        Private tituloCorrecaoField As String
        
        Private tipoAmbienteField As Integer
        
        Private listaCorrecoesField() As EventoCCe
        
        Public Property UsuarioId() As Integer
            Get
                Return Me.usuarioIdField
            End Get
            Set
                Me.usuarioIdField = value
            End Set
        End Property
        
        Public Property DoctoTransporteId() As Integer
            Get
                Return Me.doctoTransporteIdField
            End Get
            Set
                Me.doctoTransporteIdField = value
            End Set
        End Property
        
        Public Property TituloCorrecao() As String
            Get
                Return Me.tituloCorrecaoField
            End Get
            Set
                Me.tituloCorrecaoField = value
            End Set
        End Property
        
        Public Property TipoAmbiente() As Integer
            Get
                Return Me.tipoAmbienteField
            End Get
            Set
                Me.tipoAmbienteField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsNullable false means Nothing entries inside the array are not written as nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public Property ListaCorrecoes() As EventoCCe()
            Get
                Return Me.listaCorrecoesField
            End Get
            Set
                Me.listaCorrecoesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One correction entry, used both in requests and in ConsultarEventos results.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class EventoCCe
        
        ''' <summary>
        ''' This Nullable field is marked IsNullable true below, so an empty value is written as an
        ''' element flagged nil rather than omitted, and is read back as Nothing.
        ''' </summary>
        Private doctoTransporteIdField As System.Nullable(Of Integer)
        
        Private registroEventoIdField As System.Nullable(Of Integer)
        
        Private grupoAlteradoField As String
        
        Private campoAlteradoField As String
        
        Private indiceField As String
        
        Private valorOriginalField As String
        
        Private valorAlteradoField As String
        
        ''' <summary>
        ''' Carried as plain text; nothing in this code parses or checks it as a date.
        ''' </summary>
        Private dataRegistroField As String
        
        Private usuarioField As String
        
        ''' <summary>
        ''' A plain Integer, so it is always serialized and defaults to 0 when left unset.
        ''' </summary>
        Private motivoField As Integer
        
        Private motivoOutrosField As String
        
        Private iDReferenciaField As System.Nullable(Of Integer)
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property DoctoTransporteId() As System.Nullable(Of Integer)
            Get
                Return Me.doctoTransporteIdField
            End Get
            Set
                Me.doctoTransporteIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property RegistroEventoId() As System.Nullable(Of Integer)
            Get
                Return Me.registroEventoIdField
            End Get
            Set
                Me.registroEventoIdField = value
            End Set
        End Property
        
        Public Property GrupoAlterado() As String
            Get
                Return Me.grupoAlteradoField
            End Get
            Set
                Me.grupoAlteradoField = value
            End Set
        End Property
        
        Public Property CampoAlterado() As String
            Get
                Return Me.campoAlteradoField
            End Get
            Set
                Me.campoAlteradoField = value
            End Set
        End Property
        
        Public Property Indice() As String
            Get
                Return Me.indiceField
            End Get
            Set
                Me.indiceField = value
            End Set
        End Property
        
        Public Property ValorOriginal() As String
            Get
                Return Me.valorOriginalField
            End Get
            Set
                Me.valorOriginalField = value
            End Set
        End Property
        
        Public Property ValorAlterado() As String
            Get
                Return Me.valorAlteradoField
            End Get
            Set
                Me.valorAlteradoField = value
            End Set
        End Property
        
        Public Property DataRegistro() As String
            Get
                Return Me.dataRegistroField
            End Get
            Set
                Me.dataRegistroField = value
            End Set
        End Property
        
        Public Property Usuario() As String
            Get
                Return Me.usuarioField
            End Get
            Set
                Me.usuarioField = value
            End Set
        End Property
        
        Public Property Motivo() As Integer
            Get
                Return Me.motivoField
            End Get
            Set
                Me.motivoField = value
            End Set
        End Property
        
        Public Property MotivoOutros() As String
            Get
                Return Me.motivoOutrosField
            End Get
            Set
                Me.motivoOutrosField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like the other Nullable fields, an empty value is sent as a nil element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property IDReferencia() As System.Nullable(Of Integer)
            Get
                Return Me.iDReferenciaField
            End Get
            Set
                Me.iDReferenciaField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Response for ConsultarEventos: a return code, a message and the list of entries found. The
    ''' list is Nothing when the response carries no list element.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class EventoConsultarOUT
        
        Private codigoRetornoField As Integer
        
        Private mensagemRetornoField As String
        
        Private listaEventosField() As EventoCCe
        
        Public Property CodigoRetorno() As Integer
            Get
                Return Me.codigoRetornoField
            End Get
            Set
                Me.codigoRetornoField = value
            End Set
        End Property
        
        Public Property MensagemRetorno() As String
            Get
                Return Me.mensagemRetornoField
            End Get
            Set
                Me.mensagemRetornoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing entries inside the array are not written as nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public Property ListaEventos() As EventoCCe()
            Get
                Return Me.listaEventosField
            End Get
            Set
                Me.listaEventosField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209")>  _
    Public Delegate Sub CancelarCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the outcome of CancelarAsync. The base class holds the error, the cancellation flag
    ''' and userState, while this class keeps the raw results array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CancelarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend scope limits construction to this assembly, where the completion callbacks build
        ''' these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Xml.XmlNode
            Get
                ' Throws first if the call failed or was cancelled, so results(0) is read only for
                ' a completed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Xml.XmlNode)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209")>  _
    Public Delegate Sub InutilizarCompletedEventHandler(ByVal sender As Object, ByVal e As InutilizarCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the outcome of InutilizarAsync, following the same pattern as
    ''' CancelarCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InutilizarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Xml.XmlNode
            Get
                ' A failed or cancelled call throws here instead of returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Xml.XmlNode)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209")>  _
    Public Delegate Sub ConsultarEventosCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEventosCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the outcome of ConsultarEventosAsync, with Result typed as EventoConsultarOUT.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarEventosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As EventoConsultarOUT
            Get
                ' A failed or cancelled call throws here instead of returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),EventoConsultarOUT)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209")>  _
    Public Delegate Sub RegistrarCartaCorrecaoCompletedEventHandler(ByVal sender As Object, ByVal e As RegistrarCartaCorrecaoCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the outcome of RegistrarCartaCorrecaoAsync, with Result typed as EventoRegistroOUT.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegistrarCartaCorrecaoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As EventoRegistroOUT
            Get
                ' A failed or cancelled call throws here instead of returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),EventoRegistroOUT)
            End Get
        End Property
    End Class
    
End Namespace
