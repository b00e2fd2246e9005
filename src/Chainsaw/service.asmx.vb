Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web
Imports System.Web.Services

''' <summary>
''' Clients generated from the WSDL depend on this namespace URI, so changing it breaks existing
''' callers.
''' </summary>
<WebService(Namespace:="http://tempuri.org/chainsaw/Service")> _
Public Class Service
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer 
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer 
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Managed components are released only when disposing is true.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Each web method passes its argument and result straight through. A failing remote call
    ''' reaches the client as a SOAP fault.
    ''' </summary>
    <WebMethod()> _
    Public Function listUsers(ByVal channel As String) As String
        Return RemoteLayer.ListUsers(channel)
    End Function

    <WebMethod()> _
    Public Function speak(ByVal message As String) As String

        Return RemoteLayer.Speak(message)

    End Function

    <WebMethod()> _
    Public Function version() As String

        Return RemoteLayer.Version()

    End Function

End Class
