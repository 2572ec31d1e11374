' Wraps a SOAP web service with four operations that each take strings and return one string. Each
' operation can be called synchronously through Invoke or asynchronously through InvokeAsync. The
' Service class reads its endpoint from application settings and records whether the credential
' setting was chosen on purpose, so that pointing a local development endpoint at a remote host
' can switch default credentials back off. An asynchronous call hands its arguments to the base
' protocol, which later calls a private completion method. That method repackages the outcome into
' an operation-specific event-argument class and raises the matching event, whose Result property
' rethrows any failure before returning the string.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace CYREBEX
    
    ''' <summary>
    ''' Client proxy whose public methods mirror the remote operations; the binding attribute ties
    ''' every SoapDocumentMethod below to one binding, so all of them share a single endpoint URL
    ''' and credential setting.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for getNewVersionAsync, created on the first asynchronous call and
        ''' reused afterwards; the next three fields do the same for their own operations.
        ''' </summary>
        Private getNewVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getUpdateInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private uploadUpdateInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getPublicityOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the credential choice counts as deliberate, set either by the caller or by the
        ''' constructor for a non-local endpoint; while it stays False, the Url setter may turn
        ''' default credentials off when the endpoint leaves the local host.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url goes through the shadowed setter below, and the endpoint
            ' comes from application settings rather than being fixed in code.
            Me.Url = My.MySettings.Default.CYREBEX_CYREBEX_Service
            ' A local endpoint gets the current user's default credentials automatically, but the
            ' flag stays False so that this choice is undone if Url later moves to a remote host;
            ' a remote endpoint is marked as explicit, so later Url changes never touch
            ' credentials.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that switching endpoints can revise the credential choice made
        ''' in the constructor.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, nobody set
                ' UseDefaultCredentials explicitly, and the new URL is not local. The test reads
                ' MyBase.Url before the assignment below overwrites it. Example: moving from
                ' localhost port 8080 to a remote host turns default credentials off, while moving
                ' to localhost port 9000 leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that a choice was made explicitly, which stops
        ''' the Url setter from overriding it later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised when a getNewVersionAsync call finishes, whether it succeeded, failed or was
        ''' cancelled; the three events below do the same for their operations.
        ''' </summary>
        Public Event getNewVersionCompleted As getNewVersionCompletedEventHandler
        
        Public Event getUpdateInfoCompleted As getUpdateInfoCompletedEventHandler
        
        Public Event uploadUpdateInfoCompleted As uploadUpdateInfoCompletedEventHandler
        
        Public Event getPublicityCompleted As getPublicityCompletedEventHandler
        
        ''' <summary>
        ''' The action string and namespaces in this attribute must match the service contract,
        ''' because the base class uses them to build and address the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getNewVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getNewVersion(ByVal strCmpno As String, ByVal strAppName As String) As String
            ' Invoke serializes the arguments in array order, blocks until the response arrives
            ' and returns the decoded outputs, with element 0 as the operation's return value.
            ' SOAP faults and transport errors surface here as exceptions.
            Dim results() As Object = Me.Invoke("getNewVersion", New Object() {strCmpno, strAppName})
            ' With Option Strict Off, CType converts the returned Object to String without an
            ' explicit cast check at compile time.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getNewVersionAsync(ByVal strCmpno As String, ByVal strAppName As String)
            Me.getNewVersionAsync(strCmpno, strAppName, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState identifies this call in the completion event and in CancelAsync; the base
        ''' class refuses a state object that is already tied to a pending call, so calls running at
        ''' the same time need distinct states.
        ''' </summary>
        Public Overloads Sub getNewVersionAsync(ByVal strCmpno As String, ByVal strAppName As String, ByVal userState As Object)
            ' The delegate is built lazily and cached, so repeated calls share one callback
            ' instance.
            If (Me.getNewVersionOperationCompleted Is Nothing) Then
                Me.getNewVersionOperationCompleted = AddressOf Me.OngetNewVersionOperationCompleted
            End If
            Me.InvokeAsync("getNewVersion", New Object() {strCmpno, strAppName}, Me.getNewVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OngetNewVersionOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the result is dropped. VB exposes the event's hidden
            ' backing field as getNewVersionCompletedEvent, which is Nothing until a handler is
            ' added.
            If (Not (Me.getNewVersionCompletedEvent) Is Nothing) Then
                ' The base class passes InvokeCompletedEventArgs here, carrying the raw result
                ' array, any error, the cancel flag and the caller's userState.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getNewVersionCompleted(Me, New getNewVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request and result shape as getNewVersion: two strings in, one string out, with
        ''' element 0 of Invoke's output as the return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getUpdateInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getUpdateInfo(ByVal strCmpno As String, ByVal strAppName As String) As String
            Dim results() As Object = Me.Invoke("getUpdateInfo", New Object() {strCmpno, strAppName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getUpdateInfoAsync(ByVal strCmpno As String, ByVal strAppName As String)
            Me.getUpdateInfoAsync(strCmpno, strAppName, Nothing)
        End Sub
        
        Public Overloads Sub getUpdateInfoAsync(ByVal strCmpno As String, ByVal strAppName As String, ByVal userState As Object)
            If (Me.getUpdateInfoOperationCompleted Is Nothing) Then
                Me.getUpdateInfoOperationCompleted = AddressOf Me.OngetUpdateInfoOperationCompleted
            End If
            Me.InvokeAsync("getUpdateInfo", New Object() {strCmpno, strAppName}, Me.getUpdateInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OngetUpdateInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.getUpdateInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getUpdateInfoCompleted(Me, New getUpdateInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The only operation that sends four values. Their order in the array below must match
        ''' this method's parameter list, because the base class pairs array elements with those
        ''' parameters by position.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/uploadUpdateInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function uploadUpdateInfo(ByVal strCmpno As String, ByVal strAppName As String, ByVal strVersion As String, ByVal strRemark As String) As String
            Dim results() As Object = Me.Invoke("uploadUpdateInfo", New Object() {strCmpno, strAppName, strVersion, strRemark})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub uploadUpdateInfoAsync(ByVal strCmpno As String, ByVal strAppName As String, ByVal strVersion As String, ByVal strRemark As String)
            Me.uploadUpdateInfoAsync(strCmpno, strAppName, strVersion, strRemark, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy callback and userState rules as getNewVersionAsync, with all four values
        ''' forwarded in parameter order.
        ''' </summary>
        Public Overloads Sub uploadUpdateInfoAsync(ByVal strCmpno As String, ByVal strAppName As String, ByVal strVersion As String, ByVal strRemark As String, ByVal userState As Object)
            If (Me.uploadUpdateInfoOperationCompleted Is Nothing) Then
                Me.uploadUpdateInfoOperationCompleted = AddressOf Me.OnuploadUpdateInfoOperationCompleted
            End If
            Me.InvokeAsync("uploadUpdateInfo", New Object() {strCmpno, strAppName, strVersion, strRemark}, Me.uploadUpdateInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OnuploadUpdateInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.uploadUpdateInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent uploadUpdateInfoCompleted(Me, New uploadUpdateInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same two-string request and single string result as getNewVersion, sent under its own
        ''' action name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getPublicity", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getPublicity(ByVal strCmpno As String, ByVal strAppName As String) As String
            Dim results() As Object = Me.Invoke("getPublicity", New Object() {strCmpno, strAppName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getPublicityAsync(ByVal strCmpno As String, ByVal strAppName As String)
            Me.getPublicityAsync(strCmpno, strAppName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same caching of the completion delegate as the other asynchronous methods.
        ''' </summary>
        Public Overloads Sub getPublicityAsync(ByVal strCmpno As String, ByVal strAppName As String, ByVal userState As Object)
            If (Me.getPublicityOperationCompleted Is Nothing) Then
                Me.getPublicityOperationCompleted = AddressOf Me.OngetPublicityOperationCompleted
            End If
            Me.InvokeAsync("getPublicity", New Object() {strCmpno, strAppName}, Me.getPublicityOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Same forwarding as the other completion methods. A failed or cancelled call still raises
        ''' the event, and its error surfaces only when a handler reads Result.
        ''' </summary>
        Private Sub OngetPublicityOperationCompleted(ByVal arg As Object)
            If (Not (Me.getPublicityCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getPublicityCompleted(Me, New getPublicityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending call that was started with this userState; its completion event then
        ''' reports Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats a URL as a local development server when its host is localhost in any letter case
        ''' and its port is 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A missing URL counts as not local, so it never triggers a credential change.
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException here, so both the constructor
            ' and the Url setter can fail on bad input.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Carries the outcome of one getNewVersionAsync call; the three classes below differ only in
    ''' which operation they serve.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getNewVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw output array from the base class; element 0 holds the operation's return value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result first throws if the call failed (wrapping the original error) or was
        ''' cancelled, so handlers should check Error and Cancelled before touching it.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of one getUpdateInfoAsync call, with the same rules for reading Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getUpdateInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws on failure or cancellation before casting element 0 to String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of one uploadUpdateInfoAsync call, with the same rules for reading Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class uploadUpdateInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws on failure or cancellation before casting element 0 to String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Outcome of one getPublicityAsync call, with the same rules for reading Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getPublicityCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws on failure or cancellation before casting element 0 to String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for getNewVersionCompleted; sender is the Service instance that made the
    ''' call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub getNewVersionCompletedEventHandler(ByVal sender As Object, ByVal e As getNewVersionCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getUpdateInfoCompleted; sender is the calling Service instance.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub getUpdateInfoCompletedEventHandler(ByVal sender As Object, ByVal e As getUpdateInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for uploadUpdateInfoCompleted; sender is the calling Service instance.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub uploadUpdateInfoCompletedEventHandler(ByVal sender As Object, ByVal e As uploadUpdateInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for getPublicityCompleted; sender is the calling Service instance.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub getPublicityCompletedEventHandler(ByVal sender As Object, ByVal e As getPublicityCompletedEventArgs)
    
End Namespace
