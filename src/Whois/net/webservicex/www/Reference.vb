' A SOAP client for a remote whois operation. The class whois sends a host name to GetWhoIS and
' returns the record as a string. It can do this synchronously, through the
' BeginGetWhoIS/EndGetWhoIS pair, or through GetWhoISAsync, which reports by the GetWhoISCompleted
' event carrying GetWhoISCompletedEventArgs. The endpoint comes from application settings at
' construction. The shadowed Url and UseDefaultCredentials properties track whether credentials
' were set explicitly, so that credentials enabled for a localhost endpoint are dropped when the
' URL moves elsewhere.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace net.webservicex.www
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="whoisSoap", [Namespace]:="http://www.webservicex.net")>  _
    Partial Public Class whois
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first GetWhoISAsync call and reused for later ones.
        ''' </summary>
        Private GetWhoISOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes true once a caller sets UseDefaultCredentials, or at construction when the
        ''' endpoint is not local. While it is false, the Url setter may revoke default credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The endpoint is read from settings, so changing that setting redirects every
            ' request.
            Me.Url = Global.Whois.My.MySettings.Default.Whois_net_webservicex_www_whois
            ' A local endpoint gets default credentials automatically, but the flag stays false so
            ' that a later Url change can revoke them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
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
                ' Default credentials are cleared only when moving from a local to a non-local URL
                ' and no caller set them. Writing through MyBase bypasses the shadowed setter, so
                ' the flag stays false.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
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
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetWhoISCompleted As GetWhoISCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.webservicex.net/GetWhoIS", RequestNamespace:="http://www.webservicex.net", ResponseNamespace:="http://www.webservicex.net", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetWhoIS(ByVal HostName As String) As String
            ' Invoke sends the request and blocks until the response; results(0) holds the single
            ' returned string. A SOAP fault surfaces as an exception, which the plugin catches.
            Dim results() As Object = Me.Invoke("GetWhoIS", New Object() {HostName})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginGetWhoIS(ByVal HostName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same request without blocking; EndGetWhoIS must later be called with the
            ' returned IAsyncResult.
            Return Me.BeginInvoke("GetWhoIS", New Object() {HostName}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetWhoIS(ByVal asyncResult As System.IAsyncResult) As String
            ' Waits if needed, then returns the string result or rethrows the call's failure.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetWhoISAsync(ByVal HostName As String)
            Me.GetWhoISAsync(HostName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetWhoISAsync(ByVal HostName As String, ByVal userState As Object)
            If (Me.GetWhoISOperationCompleted Is Nothing) Then
                ' Bound once so every async call reports through the same completion handler.
                Me.GetWhoISOperationCompleted = AddressOf Me.OnGetWhoISOperationCompleted
            End If
            Me.InvokeAsync("GetWhoIS", New Object() {HostName}, Me.GetWhoISOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetWhoISOperationCompleted(ByVal arg As Object)
            ' With no subscribers the completed result is simply dropped.
            If (Not (Me.GetWhoISCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetWhoISCompleted(Me, New GetWhoISCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Partial Class GetWhoISCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw results of the finished call; element 0 is the whois string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so Result yields a value only for a
                ' completed, successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetWhoISCompletedEventHandler(ByVal sender As Object, ByVal e As GetWhoISCompletedEventArgs)
    
End Namespace
