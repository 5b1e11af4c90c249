' Client proxy for a SOAP operation named getCompanyInfo that takes a ticker and pwd and returns a
' string, built on SoapHttpClientProtocol. Service1 offers the call synchronously, or
' asynchronously through the BegingetCompanyInfo/EndgetCompanyInfo pair, which must be used
' together.
Namespace getCompanyInfoLink

    <System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/srWebService/Service1"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets the fixed service endpoint; callers can change Url before calling.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Url = "http://www.stockservice.example/sr/stockWatchWS.asmx"
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/srWebService/Service1/getCompanyInfo", RequestNamespace:="http://tempuri.org/srWebService/Service1", ResponseNamespace:="http://tempuri.org/srWebService/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function getCompanyInfo(ByVal ticker As String, ByVal pwd As String) As String
            ' Invoke sends ticker and pwd as the wrapped request's parameters in that order; the
            ' single return value is the first result element.
            Dim results() As Object = Me.Invoke("getCompanyInfo", New Object() {ticker, pwd})
            Return CType(results(0), String)
        End Function

        Public Function BegingetCompanyInfo(ByVal ticker As String, ByVal pwd As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCompanyInfo", New Object() {ticker, pwd}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes a call started by BegingetCompanyInfo and unwraps its string result the same
        ''' way.
        ''' </summary>
        Public Function EndgetCompanyInfo(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function
    End Class

End Namespace
