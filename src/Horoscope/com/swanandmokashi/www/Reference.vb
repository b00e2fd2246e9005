Option Strict On
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.swanandmokashi.www
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="HoroscopeSoap", [Namespace]:="http://www.swanandmokashi.com")>  _
    Partial Public Class Horoscope
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            ' The URL comes from application settings.
            MyBase.New
            ' The setting is read once, here, so changing it later only affects proxies
            ' constructed after the change.
            Me.Url = Global.Horoscope.My.MySettings.Default.Horoscope_com_swanandmokashi_www_Horoscope
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.swanandmokashi.com/GetHoroscope", RequestNamespace:="http://www.swanandmokashi.com", ResponseNamespace:="http://www.swanandmokashi.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetHoroscope() As ZodiacSigns()
            ' Sends the SOAP request synchronously. A SOAP fault or transport error surfaces as an
            ' exception here.
            Dim results() As Object = Me.Invoke("GetHoroscope", New Object(-1) {})
            ' Invoke returns the response's output values; element 0 is the method's return value,
            ' deserialized using the ZodiacSigns type mapping, and with Option Strict the CType
            ' throws if it is not a ZodiacSigns array.
            Return CType(results(0),ZodiacSigns())
        End Function
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.swanandmokashi.com")>  _
    Partial Public Class ZodiacSigns
        
        '''<remarks/>
        Public ZodiacSign As String
        
        '''<remarks/>
        Public DailyForecast As String
    End Class
End Namespace
