' Wraps four operations of a remote SOAP web service (copying scenario files, saving a file
' checksum, changing a folder and looking up a model server for a scenario) so the rest of the
' program can call them as ordinary methods. Each operation comes in a blocking form that returns
' the reply directly and an Async form that returns at once and later raises a Completed event.
' That event carries a typed EventArgs object which rethrows any call failure when its result is
' read. The proxy's Url and UseDefaultCredentials are tied together by a shared flag, so Windows
' credentials turned on automatically for a localhost endpoint are turned off again when the
' endpoint moves elsewhere.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DES
    
    ''' <summary>
    ''' The binding name and XML namespace here must match the service description on the server, or
    ''' the SOAP envelopes this proxy builds will not be recognised.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://www.modelcentre.example")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback delegate for the async CopyScenarioFiles call, created on the first async call
        ''' and reused for later ones; the three fields below follow the same pattern for their
        ''' operations.
        ''' </summary>
        Private CopyScenarioFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveChecksumInDbOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ChangeFolderOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetModelserverOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has chosen credentials through UseDefaultCredentials, or when the
        ''' constructor saw a non-local endpoint; while False, the Url setter may switch default
        ''' credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' The endpoint comes from the application setting DEM_DES_Service, so it can be
            ' retargeted by changing configuration without rebuilding.
            Me.Url = Global.DEM.My.MySettings.Default.DEM_DES_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Going through the shadowed property sets the explicit flag to True as a side
                ' effect, which is why the next line clears it again.
                Me.UseDefaultCredentials = true
                ' Leaving the flag False marks the credentials as automatic, so a later move to a
                ' non-local Url will undo them.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even to the current value, counts as an explicit choice and
                ' stops the Url setter from changing credentials afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised on the completion callback of the matching Async method; handlers must be
        ''' attached before the call finishes, or its result is lost.
        ''' </summary>
        Public Event CopyScenarioFilesCompleted As CopyScenarioFilesCompletedEventHandler
        
        Public Event SaveChecksumInDbCompleted As SaveChecksumInDbCompletedEventHandler
        
        Public Event ChangeFolderCompleted As ChangeFolderCompletedEventHandler
        
        Public Event GetModelserverCompleted As GetModelserverCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.modelcentre.example/CopyScenarioFiles", RequestNamespace:="http://www.modelcentre.example", ResponseNamespace:="http://www.modelcentre.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CopyScenarioFiles(ByVal NewScenario_ID As Integer, ByVal BaseScenario_ID As Integer) As Boolean
            ' Invoke serialises the arguments in the given order into the request and blocks until
            ' the reply arrives; faults and transport errors surface as exceptions here.
            Dim results() As Object = Me.Invoke("CopyScenarioFiles", New Object() {NewScenario_ID, BaseScenario_ID})
            ' Element 0 of the reply array is the operation's return value.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CopyScenarioFilesAsync(ByVal NewScenario_ID As Integer, ByVal BaseScenario_ID As Integer)
            Me.CopyScenarioFilesAsync(NewScenario_ID, BaseScenario_ID, Nothing)
        End Sub
        
        Public Overloads Sub CopyScenarioFilesAsync(ByVal NewScenario_ID As Integer, ByVal BaseScenario_ID As Integer, ByVal userState As Object)
            ' Lazy creation means every async call of this operation shares one delegate instead
            ' of allocating a new one.
            If (Me.CopyScenarioFilesOperationCompleted Is Nothing) Then
                Me.CopyScenarioFilesOperationCompleted = AddressOf Me.OnCopyScenarioFilesOperationCompleted
            End If
            ' The userState travels back unchanged in the event args and is also the key
            ' CancelAsync uses to find this pending call.
            Me.InvokeAsync("CopyScenarioFiles", New Object() {NewScenario_ID, BaseScenario_ID}, Me.CopyScenarioFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnCopyScenarioFilesOperationCompleted(ByVal arg As Object)
            ' CopyScenarioFilesCompletedEvent is the backing delegate Visual Basic creates for the
            ' event; it is Nothing when no handler is attached, and the result is then silently
            ' dropped.
            If (Not (Me.CopyScenarioFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw results array is handed over unconverted; the typed Result property
                ' converts it only when read.
                RaiseEvent CopyScenarioFilesCompleted(Me, New CopyScenarioFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.modelcentre.example/SaveChecksumInDb", RequestNamespace:="http://www.modelcentre.example", ResponseNamespace:="http://www.modelcentre.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveChecksumInDb(ByVal AScenarioID As Integer, ByVal AFileName As String, ByVal AChecksum As String) As String
            Dim results() As Object = Me.Invoke("SaveChecksumInDb", New Object() {AScenarioID, AFileName, AChecksum})
            ' The string reply is returned as the service sent it, with no checking here.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SaveChecksumInDbAsync(ByVal AScenarioID As Integer, ByVal AFileName As String, ByVal AChecksum As String)
            Me.SaveChecksumInDbAsync(AScenarioID, AFileName, AChecksum, Nothing)
        End Sub
        
        Public Overloads Sub SaveChecksumInDbAsync(ByVal AScenarioID As Integer, ByVal AFileName As String, ByVal AChecksum As String, ByVal userState As Object)
            If (Me.SaveChecksumInDbOperationCompleted Is Nothing) Then
                Me.SaveChecksumInDbOperationCompleted = AddressOf Me.OnSaveChecksumInDbOperationCompleted
            End If
            ' Same pattern as CopyScenarioFilesAsync: the call returns immediately and completion
            ' arrives through OnSaveChecksumInDbOperationCompleted.
            Me.InvokeAsync("SaveChecksumInDb", New Object() {AScenarioID, AFileName, AChecksum}, Me.SaveChecksumInDbOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaveChecksumInDbOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveChecksumInDbCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaveChecksumInDbCompleted(Me, New SaveChecksumInDbCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.modelcentre.example/ChangeFolder", RequestNamespace:="http://www.modelcentre.example", ResponseNamespace:="http://www.modelcentre.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ChangeFolder(ByVal Scenario_ID As Integer) As Boolean
            Dim results() As Object = Me.Invoke("ChangeFolder", New Object() {Scenario_ID})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ChangeFolderAsync(ByVal Scenario_ID As Integer)
            Me.ChangeFolderAsync(Scenario_ID, Nothing)
        End Sub
        
        Public Overloads Sub ChangeFolderAsync(ByVal Scenario_ID As Integer, ByVal userState As Object)
            If (Me.ChangeFolderOperationCompleted Is Nothing) Then
                Me.ChangeFolderOperationCompleted = AddressOf Me.OnChangeFolderOperationCompleted
            End If
            Me.InvokeAsync("ChangeFolder", New Object() {Scenario_ID}, Me.ChangeFolderOperationCompleted, userState)
        End Sub
        
        Private Sub OnChangeFolderOperationCompleted(ByVal arg As Object)
            If (Not (Me.ChangeFolderCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ChangeFolderCompleted(Me, New ChangeFolderCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.modelcentre.example/GetModelserver", RequestNamespace:="http://www.modelcentre.example", ResponseNamespace:="http://www.modelcentre.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetModelserver(ByVal Scenario_ID As Integer, ByRef AServerID As Integer) As String
            ' AServerID is sent with the request as well as returned, because the service treats
            ' it as an in/out parameter.
            Dim results() As Object = Me.Invoke("GetModelserver", New Object() {Scenario_ID, AServerID})
            ' Element 1 of the reply holds the updated AServerID, written back to the caller's
            ' variable before the string result is returned.
            AServerID = CType(results(1),Integer)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Here AServerID is passed by value, so the server's updated value is available only
        ''' through the AServerID property of GetModelserverCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub GetModelserverAsync(ByVal Scenario_ID As Integer, ByVal AServerID As Integer)
            Me.GetModelserverAsync(Scenario_ID, AServerID, Nothing)
        End Sub
        
        Public Overloads Sub GetModelserverAsync(ByVal Scenario_ID As Integer, ByVal AServerID As Integer, ByVal userState As Object)
            If (Me.GetModelserverOperationCompleted Is Nothing) Then
                Me.GetModelserverOperationCompleted = AddressOf Me.OnGetModelserverOperationCompleted
            End If
            Me.InvokeAsync("GetModelserver", New Object() {Scenario_ID, AServerID}, Me.GetModelserverOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetModelserverOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetModelserverCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetModelserverCompleted(Me, New GetModelserverCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call that was started with this same userState object, so give
        ''' each call a distinct state object if it may need cancelling.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local, which drives the automatic credential
        ''' handling in the constructor and the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Nothing and the empty string count as not local.
                Return false
            End If
            ' The Uri constructor throws for a string that is not an absolute URI, so a relative
            ' Url fails here.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub CopyScenarioFilesCompletedEventHandler(ByVal sender As Object, ByVal e As CopyScenarioFilesCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub SaveChecksumInDbCompletedEventHandler(ByVal sender As Object, ByVal e As SaveChecksumInDbCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub ChangeFolderCompletedEventHandler(ByVal sender As Object, ByVal e As ChangeFolderCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub GetModelserverCompletedEventHandler(ByVal sender As Object, ByVal e As GetModelserverCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CopyScenarioFilesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Keeps the raw reply array from the async call; exception and cancelled go to the base
        ''' class, which uses them to decide whether Result may be read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws if the call was cancelled or failed, wrapping the original error, so
                ' reading Result after a failure never yields a stale or default value.
                Me.RaiseExceptionIfNecessary
                ' Element 0 is the operation's return value, converted to Boolean only when it is
                ' read.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SaveChecksumInDbCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ChangeFolderCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetModelserverCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        Public ReadOnly Property AServerID() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Element 1 carries the AServerID output parameter returned by the server, the
                ' only route to it from an async call.
                Return CType(Me.results(1),Integer)
            End Get
        End Property
    End Class
    
End Namespace
