' Two SOAP client proxies built on SoapHttpClientProtocol: WebShopNaracSrv sends DataSets of
' orders and reference data to one service, and Service reads DataSets of controlled documents
' from another. Each operation comes as a blocking method plus a Begin/End pair. The blocking
' method and End both unpack the same object array: index 0 is the return value, and the ByRef
' parameters follow in declaration order. Each constructor reads its Url from an appSettings key
' and falls back to a fixed address when the key is missing.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebNarac

''' <summary>
''' Every operation in this class posts to the same Url, with SOAP actions under the binding's
''' namespace; setting Url after construction redirects all later calls made on that instance.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="WebShopNaracSrvSoap", [Namespace]:="http://tempuri.org/")>  _
Public Class WebShopNaracSrv
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public Sub New()
        MyBase.New
        ' If with two arguments returns the first unless it is Nothing, so a missing appSettings
        ' key selects the fallback address, while any value that is present, even a wrong one, is
        ' used as it stands.
        Me.Url = If(System.Configuration.ConfigurationSettings.AppSettings("WTrgP.WebNarac.WebShopNaracSrv"), "http://shopserver.example/WebShopNarac/WebShopNaracSrv.asmx")
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ZacuvajEdnaNaracka", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function ZacuvajEdnaNaracka(ByVal dsGlava As System.Data.DataSet, ByVal dsStavki As System.Data.DataSet, ByRef dsTemp As System.Data.DataSet, ByVal wSifNar As String, ByRef Poraka As String) As Boolean
        ' Only the ByRef parameters come back: results(0) is the Boolean, results(1) is dsTemp and
        ' results(2) is Poraka, so dsGlava, dsStavki and wSifNar are sent but never returned. A
        ' SOAP fault or transport failure surfaces here as an exception, not as False.
        Dim results() As Object = Me.Invoke("ZacuvajEdnaNaracka", New Object() {dsGlava, dsStavki, dsTemp, wSifNar, Poraka})
        ' These assignments replace the caller's dsTemp and Poraka with the deserialized objects,
        ' so a reference the caller kept to the DataSet it passed in no longer matches dsTemp.
        dsTemp = CType(results(1),System.Data.DataSet)
        Poraka = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginZacuvajEdnaNaracka(ByVal dsGlava As System.Data.DataSet, ByVal dsStavki As System.Data.DataSet, ByVal dsTemp As System.Data.DataSet, ByVal wSifNar As String, ByVal Poraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' dsTemp and Poraka go out by value because an asynchronous call cannot write back through
        ' ByRef; their returned values arrive only through EndZacuvajEdnaNaracka, which must be
        ' given this IAsyncResult.
        Return Me.BeginInvoke("ZacuvajEdnaNaracka", New Object() {dsGlava, dsStavki, dsTemp, wSifNar, Poraka}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndZacuvajEdnaNaracka(ByVal asyncResult As System.IAsyncResult, ByRef dsTemp As System.Data.DataSet, ByRef Poraka As String) As Boolean
        ' EndInvoke waits for the call to finish if it has not yet, and throws any exception the
        ' request raised; the array has the same layout as in the blocking method.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        dsTemp = CType(results(1),System.Data.DataSet)
        Poraka = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PratiYGrupi", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function PratiYGrupi(ByVal dsYGrupi As System.Data.DataSet, ByRef Poraka As String) As Boolean
        ' Same shape as the other Prati calls below: one DataSet goes out, results(0) is the
        ' Boolean and results(1) is the returned Poraka text, which replaces the caller's value
        ' whatever the result.
        Dim results() As Object = Me.Invoke("PratiYGrupi", New Object() {dsYGrupi, Poraka})
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginPratiYGrupi(ByVal dsYGrupi As System.Data.DataSet, ByVal Poraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Poraka is sent with its current value; only EndPratiYGrupi hands back the service's
        ' text.
        Return Me.BeginInvoke("PratiYGrupi", New Object() {dsYGrupi, Poraka}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndPratiYGrupi(ByVal asyncResult As System.IAsyncResult, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PratiYPodGrupi", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function PratiYPodGrupi(ByVal dsYPodGrupi As System.Data.DataSet, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.Invoke("PratiYPodGrupi", New Object() {dsYPodGrupi, Poraka})
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginPratiYPodGrupi(ByVal dsYPodGrupi As System.Data.DataSet, ByVal Poraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("PratiYPodGrupi", New Object() {dsYPodGrupi, Poraka}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndPratiYPodGrupi(ByVal asyncResult As System.IAsyncResult, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PratiYKomint", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function PratiYKomint(ByVal dsYKomint As System.Data.DataSet, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.Invoke("PratiYKomint", New Object() {dsYKomint, Poraka})
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginPratiYKomint(ByVal dsYKomint As System.Data.DataSet, ByVal Poraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("PratiYKomint", New Object() {dsYKomint, Poraka}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndPratiYKomint(ByVal asyncResult As System.IAsyncResult, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PratiYkatArt", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function PratiYkatArt(ByVal dsYKatart As System.Data.DataSet, ByRef Poraka As String) As Boolean
        ' The SOAP action and the wrapped request element are both built from PratiYkatArt with
        ' its lowercase k, and XML names match case exactly, so the server's operation must carry
        ' that spelling.
        Dim results() As Object = Me.Invoke("PratiYkatArt", New Object() {dsYKatart, Poraka})
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginPratiYkatArt(ByVal dsYKatart As System.Data.DataSet, ByVal Poraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("PratiYkatArt", New Object() {dsYKatart, Poraka}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndPratiYkatArt(ByVal asyncResult As System.IAsyncResult, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PratiYLanvenex", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function PratiYLanvenex(ByVal dsYLanvenex As System.Data.DataSet, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.Invoke("PratiYLanvenex", New Object() {dsYLanvenex, Poraka})
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginPratiYLanvenex(ByVal dsYLanvenex As System.Data.DataSet, ByVal Poraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("PratiYLanvenex", New Object() {dsYLanvenex, Poraka}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndPratiYLanvenex(ByVal asyncResult As System.IAsyncResult, ByRef Poraka As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Poraka = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
End Class

End Namespace

Namespace WebImportZL

''' <summary>
''' Separate proxy with its own binding namespace; its two load operations use SOAP actions that
''' start with a slash and set explicit request and response element names, unlike HelloWorld.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://docservice.example/webservices/control/")>  _
Public Class Service
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public Sub New()
        MyBase.New
        ' Same appSettings fallback rule as WebShopNaracSrv, under a key of its own.
        Me.Url = If(System.Configuration.ConfigurationSettings.AppSettings("WTrgP.WebImportZL.Service"), "http://203.0.113.10/webservicedocs/service.asmx")
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://docservice.example/webservices/control/HelloWorld", RequestNamespace:="http://docservice.example/webservices/control/", ResponseNamespace:="http://docservice.example/webservices/control/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function HelloWorld() As String
        ' New Object(-1) {} is an empty array, since an upper bound of -1 means zero elements,
        ' matching the parameterless operation; results(0) holds the returned string.
        Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Function BeginHelloWorld(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("HelloWorld", New Object(-1) {}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndHelloWorld(ByVal asyncResult As System.IAsyncResult) As String
        ' Any failure of the call started by BeginHelloWorld is thrown here.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("/PL_loadKontroliraniDokumentiTalraTix", RequestElementName:="PL_loadKontroliraniDokumentiTalraTix", RequestNamespace:="http://docservice.example/webservices/control/", ResponseElementName:="PL_loadKontroliraniDokumentiTalraTixResponse", ResponseNamespace:="http://docservice.example/webservices/control/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function loadKontroliraniDokumentiTalraTix(ByVal KontrolaDatum As String) As <System.Xml.Serialization.XmlElementAttribute("PL_loadKontroliraniDokumentiTalraTixResult")> System.Data.DataSet
        ' The string passed to Invoke is the .NET method name. On the wire the request element is
        ' PL_loadKontroliraniDokumentiTalraTix, set by RequestElementName, and the result is read
        ' from the element named on the return type. The date travels as a String, so its format
        ' is whatever the caller builds.
        Dim results() As Object = Me.Invoke("loadKontroliraniDokumentiTalraTix", New Object() {KontrolaDatum})
        ' CType passes Nothing through unchanged, so if the response carries no DataSet the caller
        ' receives Nothing rather than an empty DataSet.
        Return CType(results(0),System.Data.DataSet)
    End Function
    
    '''<remarks/>
    Public Function BeginloadKontroliraniDokumentiTalraTix(ByVal KontrolaDatum As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' KontrolaDatum is sent as given; the resulting DataSet comes only from
        ' EndloadKontroliraniDokumentiTalraTix.
        Return Me.BeginInvoke("loadKontroliraniDokumentiTalraTix", New Object() {KontrolaDatum}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndloadKontroliraniDokumentiTalraTix(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),System.Data.DataSet)
    End Function
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("/PL_loadKontroliraniDokumentiTalraTixNaDatum", RequestElementName:="PL_loadKontroliraniDokumentiTalraTixNaDatum", RequestNamespace:="http://docservice.example/webservices/control/", ResponseElementName:="PL_loadKontroliraniDokumentiTalraTixNaDatumResponse", ResponseNamespace:="http://docservice.example/webservices/control/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function loadKontroliraniDokumentiTalraTixNaDatum(ByVal Datum As String) As <System.Xml.Serialization.XmlElementAttribute("PL_loadKontroliraniDokumentiTalraTixNaDatumResult")> System.Data.DataSet
        ' Same naming split as loadKontroliraniDokumentiTalraTix. Renaming this method also
        ' requires changing the Invoke string, or the lookup fails.
        Dim results() As Object = Me.Invoke("loadKontroliraniDokumentiTalraTixNaDatum", New Object() {Datum})
        Return CType(results(0),System.Data.DataSet)
    End Function
    
    '''<remarks/>
    Public Function BeginloadKontroliraniDokumentiTalraTixNaDatum(ByVal Datum As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("loadKontroliraniDokumentiTalraTixNaDatum", New Object() {Datum}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndloadKontroliraniDokumentiTalraTixNaDatum(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
        ' Returns the same kind of DataSet as the blocking NaDatum method, with the same
        ' pass-through of Nothing.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),System.Data.DataSet)
    End Function
End Class
End Namespace
