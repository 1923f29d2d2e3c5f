' Exposes each operation of a remote SOAP service as a typed method, in a blocking form plus a
' Begin/End pair for asynchronous use. Every method packs its arguments into an object array in
' declaration order and hands that array, with the operation name, to the inherited Invoke or
' BeginInvoke. It then unpacks the returned array: slot 0 holds the operation's return value and
' the following slots hold the new values of the ByRef parameters, in the order they are declared.
' The constructor fixes the endpoint URL once per instance, and every call on that instance goes
' to it. A Begin call is finished only by passing its IAsyncResult to the matching End method,
' which is where outputs and any failure appear.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebRefSrv
    
    ''' <summary>
    ''' The binding name and namespace tie the proxy to one service contract. Every method attribute
    ''' below repeats the same namespace for its SOAP action, request element and response element,
    ''' so they have to change together or messages end up in different namespaces.
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wTrgSrvSoap", [Namespace]:="http://wTrgSrv/wTrgSrv")>  _
    Public Class wTrgSrv
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Chooses the endpoint when the instance is created. Url is a public property inherited
        ''' from the base protocol class, so a caller can still point one instance at another
        ''' address after construction.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs before anything else so the inherited protocol state,
            ' including the Url property assigned below, is ready to use.
            MyBase.New
            ' AppSettings gives back Nothing when the key is absent from the application's
            ' configuration file, and that is what selects the fallback branch. Because the key is
            ' read at run time, the endpoint can be changed in configuration without rebuilding.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("WTrgP.WebRefSrv.wTrgSrv")
            ' In VB, Is binds tighter than Not, so this reads as Not (urlSetting Is Nothing): the
            ' first branch is taken whenever the key exists at all.
            If (Not (urlSetting) Is Nothing) Then
                ' Concatenating a zero-length second argument yields the configured text
                ' unchanged, so the URL is used exactly as written in configuration, including the
                ' path to the service page.
                Me.Url = String.Concat(urlSetting, "")
            Else
                ' Built-in endpoint, used only when the configuration key is missing. Setting the
                ' key overrides it for every instance created afterwards.
                Me.Url = "http://192.168.0.55/wtrgsrv/wtrgsrv.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The first argument is the SOAPAction value sent with the request. With Literal use and
        ''' Wrapped style, the arguments travel as child elements of one element named after the
        ''' operation, each element named after its parameter. Renaming a parameter or the operation
        ''' string therefore changes the XML the server receives. This operation takes no arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/Proba", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Proba() As String
            ' New Object(-1) {} is a zero-length array, since an upper bound of -1 means no
            ' elements, which matches an operation with no parameters. Invoke blocks until the
            ' response arrives and throws on a SOAP fault or a transport error, so the indexing on
            ' the next line runs only after a reply has been received.
            Dim results() As Object = Me.Invoke("Proba", New Object(-1) {})
            ' With no ByRef parameters, slot 0, the returned string, is the only slot the reply
            ' array carries.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Sends the same request without blocking the calling thread. The callback runs once the
        ''' reply is in, and asyncState is handed back unchanged through the AsyncState property of
        ''' the returned IAsyncResult.
        ''' </summary>
        Public Function BeginProba(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Proba", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Takes the IAsyncResult that BeginProba returned on this same instance. EndInvoke waits
        ''' if the call has not finished yet and rethrows any fault the call raised, so errors from
        ''' the asynchronous form surface here rather than in BeginProba.
        ''' </summary>
        Public Function EndProba(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Same SOAP binding shape as every other operation here: the action URI is the service
        ''' namespace plus the operation name, and the arguments travel wrapped and literal.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiDokum", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiDokum(ByVal dsDokumenti As System.Data.DataSet, ByVal dsStav As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet) As Boolean
            ' The ByRef dsRezultat is serialized into the request along with the two input sets,
            ' so whatever the caller already holds in it is sent too.
            Dim results() As Object = Me.Invoke("PratiDokum", New Object() {dsDokumenti, dsStav, dsRezultat})
            ' results(1) belongs to the first, and here only, ByRef parameter. The variable is
            ' rebound to the DataSet read from the reply, so another reference the caller kept to
            ' the earlier object does not see the server's data.
            dsRezultat = CType(results(1),System.Data.DataSet)
            ' Returns the Boolean the service sent. A transport error or SOAP fault never reaches
            ' this line, because Invoke throws first.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' In the asynchronous form dsRezultat is ByVal: its current value is only sent, and the
        ''' value the server sends back is delivered by EndPratiDokum.
        ''' </summary>
        Public Function BeginPratiDokum(ByVal dsDokumenti As System.Data.DataSet, ByVal dsStav As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiDokum", New Object() {dsDokumenti, dsStav, dsRezultat}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unpacks the same layout as the blocking call: slot 0 for the Boolean and slot 1 for
        ''' dsRezultat. It must be given the IAsyncResult from BeginPratiDokum on this instance.
        ''' </summary>
        Public Function EndPratiDokum(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiNarac", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiNarac(ByVal dsNaracki As System.Data.DataSet, ByVal dsStavNar As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet) As Boolean
            ' Two input DataSets and the ByRef result set are sent in that order. The element
            ' names on the wire come from these parameter names.
            Dim results() As Object = Me.Invoke("PratiNarac", New Object() {dsNaracki, dsStavNar, dsRezultat})
            ' Only dsRezultat is ByRef, so it is read back from slot 1.
            dsRezultat = CType(results(1),System.Data.DataSet)
            ' Returns the service's Boolean; failures throw from Invoke before this point.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same three values as the blocking call, with dsRezultat only sent. Its reply value is
        ''' read back by EndPratiNarac.
        ''' </summary>
        Public Function BeginPratiNarac(ByVal dsNaracki As System.Data.DataSet, ByVal dsStavNar As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiNarac", New Object() {dsNaracki, dsStavNar, dsRezultat}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call started by BeginPratiNarac completes, then fills dsRezultat from
        ''' slot 1 and returns slot 0.
        ''' </summary>
        Public Function EndPratiNarac(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiFinDok", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiFinDok(ByVal dsUpl As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet) As Boolean
            ' One input set plus the ByRef result set make a two-element argument array, and both
            ' sets are serialized into the request.
            Dim results() As Object = Me.Invoke("PratiFinDok", New Object() {dsUpl, dsRezultat})
            ' Rebinds dsRezultat to the set returned in slot 1. The object the caller passed in is
            ' not the one that comes back.
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the call without blocking. dsRezultat is only sent here, and its reply value is
        ''' delivered by EndPratiFinDok.
        ''' </summary>
        Public Function BeginPratiFinDok(ByVal dsUpl As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiFinDok", New Object() {dsUpl, dsRezultat}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginPratiFinDok call and unpacks slot 1 into dsRezultat and slot 0 as the
        ''' result. Any fault from the call is rethrown here.
        ''' </summary>
        Public Function EndPratiFinDok(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiDevKalk", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiDevKalk(ByVal dsDevKalk As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet) As Boolean
            ' Sends dsDevKalk followed by the ByRef dsRezultat, in declaration order.
            Dim results() As Object = Me.Invoke("PratiDevKalk", New Object() {dsDevKalk, dsRezultat})
            ' Slot 1 is dsRezultat, the single ByRef parameter.
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsRezultat is ByVal in this form; the value the server sends back for it arrives through
        ''' EndPratiDevKalk.
        ''' </summary>
        Public Function BeginPratiDevKalk(ByVal dsDevKalk As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiDevKalk", New Object() {dsDevKalk, dsRezultat}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Finishes the call begun by BeginPratiDevKalk using the same two-slot reply layout as the
        ''' blocking form.
        ''' </summary>
        Public Function EndPratiDevKalk(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. This operation mixes string and Integer
        ''' inputs with one ByRef DataSet placed second in the list.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiKomint", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiKomint(ByVal Sifra_Pat As String, ByRef dsKomint As System.Data.DataSet, ByVal KlkDena As Integer, ByVal SoPodelbi As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String) As Boolean
            ' All six arguments are sent in declaration order. KlkDena travels as an XML integer
            ' and the strings as text elements.
            Dim results() As Object = Me.Invoke("ZemiKomint", New Object() {Sifra_Pat, dsKomint, KlkDena, SoPodelbi, Sifra_Grad, Sifra_Reg})
            ' dsKomint is the second argument but the first ByRef one, so it comes back in slot 1.
            ' Slot numbers follow a parameter's position among the ByRef parameters only, not
            ' among all the arguments.
            dsKomint = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same six values as the blocking call, with dsKomint only sent. Its reply value is
        ''' obtained from EndZemiKomint.
        ''' </summary>
        Public Function BeginZemiKomint(ByVal Sifra_Pat As String, ByVal dsKomint As System.Data.DataSet, ByVal KlkDena As Integer, ByVal SoPodelbi As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiKomint", New Object() {Sifra_Pat, dsKomint, KlkDena, SoPodelbi, Sifra_Grad, Sifra_Reg}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginZemiKomint call and reads dsKomint from slot 1 and the Boolean from
        ''' slot 0.
        ''' </summary>
        Public Function EndZemiKomint(ByVal asyncResult As System.IAsyncResult, ByRef dsKomint As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsKomint = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. The operation has two ByRef parameters
        ''' around one ByVal string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiKomintPoNovo", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiKomintPoNovo(ByRef dsKomint As System.Data.DataSet, ByVal KojObjSaka As String, ByRef KojObjPraka As String) As Boolean
            ' dsKomint, KojObjSaka and KojObjPraka go out in that order. Both ByRef values are
            ' sent as well as read back.
            Dim results() As Object = Me.Invoke("ZemiKomintPoNovo", New Object() {dsKomint, KojObjSaka, KojObjPraka})
            ' Worked layout: the ByRef parameters are dsKomint and KojObjPraka, so the reply array
            ' is {Boolean, dsKomint, KojObjPraka}, and dsKomint takes slot 1.
            dsKomint = CType(results(1),System.Data.DataSet)
            ' KojObjPraka takes slot 2, whatever string the caller passed in for it.
            KojObjPraka = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both ByRef values become ByVal inputs here. Their new values are delivered only by
        ''' EndZemiKomintPoNovo.
        ''' </summary>
        Public Function BeginZemiKomintPoNovo(ByVal dsKomint As System.Data.DataSet, ByVal KojObjSaka As String, ByVal KojObjPraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiKomintPoNovo", New Object() {dsKomint, KojObjSaka, KojObjPraka}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must unpack the slots in the same order as the blocking form, 1 then 2, or the DataSet
        ''' and the string casts would receive each other's values.
        ''' </summary>
        Public Function EndZemiKomintPoNovo(ByVal asyncResult As System.IAsyncResult, ByRef dsKomint As System.Data.DataSet, ByRef KojObjPraka As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsKomint = CType(results(1),System.Data.DataSet)
            KojObjPraka = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. The signature matches ZemiKomint exactly,
        ''' but the action differs, so the server runs a different operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiObjekti", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiObjekti(ByVal Sifra_Pat As String, ByRef dsKomint As System.Data.DataSet, ByVal KlkDena As Integer, ByVal SoPodelbi As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String) As Boolean
            ' Sends the six arguments in declaration order under the ZemiObjekti operation
            ' element.
            Dim results() As Object = Me.Invoke("ZemiObjekti", New Object() {Sifra_Pat, dsKomint, KlkDena, SoPodelbi, Sifra_Grad, Sifra_Reg})
            ' The only ByRef parameter, dsKomint, is returned in slot 1 even though it is the
            ' second argument.
            dsKomint = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts ZemiObjekti without blocking. dsKomint is only sent here and comes back through
        ''' EndZemiObjekti.
        ''' </summary>
        Public Function BeginZemiObjekti(ByVal Sifra_Pat As String, ByVal dsKomint As System.Data.DataSet, ByVal KlkDena As Integer, ByVal SoPodelbi As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiObjekti", New Object() {Sifra_Pat, dsKomint, KlkDena, SoPodelbi, Sifra_Grad, Sifra_Reg}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginZemiObjekti with the same slot layout as the blocking
        ''' form.
        ''' </summary>
        Public Function EndZemiObjekti(ByVal asyncResult As System.IAsyncResult, ByRef dsKomint As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsKomint = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, with the same ByRef pattern as
        ''' ZemiKomintPoNovo.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiObjektiPoNovo", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiObjektiPoNovo(ByRef dsKObj As System.Data.DataSet, ByVal KojObjSaka As String, ByRef KojObjPraka As String) As Boolean
            ' dsKObj and KojObjPraka are sent as well as returned. KojObjSaka is input only.
            Dim results() As Object = Me.Invoke("ZemiObjektiPoNovo", New Object() {dsKObj, KojObjSaka, KojObjPraka})
            ' The reply array is {Boolean, dsKObj, KojObjPraka}, so dsKObj takes slot 1.
            dsKObj = CType(results(1),System.Data.DataSet)
            ' KojObjPraka is overwritten by slot 2.
            KojObjPraka = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the call without blocking. Both ByRef values are only sent, and the results are
        ''' read back by EndZemiObjektiPoNovo.
        ''' </summary>
        Public Function BeginZemiObjektiPoNovo(ByVal dsKObj As System.Data.DataSet, ByVal KojObjSaka As String, ByVal KojObjPraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiObjektiPoNovo", New Object() {dsKObj, KojObjSaka, KojObjPraka}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unpacks slots 1 and 2 in the same order as the blocking call, then returns slot 0.
        ''' </summary>
        Public Function EndZemiObjektiPoNovo(ByVal asyncResult As System.IAsyncResult, ByRef dsKObj As System.Data.DataSet, ByRef KojObjPraka As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsKObj = CType(results(1),System.Data.DataSet)
            KojObjPraka = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiPodelbi", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiPodelbi(ByVal KojaTabela As String, ByVal KlkDena As Integer, ByRef dsPodelba As System.Data.DataSet) As Boolean
            ' Two inputs and then the ByRef dsPodelba are sent, in declaration order.
            Dim results() As Object = Me.Invoke("ZemiPodelbi", New Object() {KojaTabela, KlkDena, dsPodelba})
            ' dsPodelba, the single ByRef parameter, comes back in slot 1.
            dsPodelba = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsPodelba is only sent in this form; its reply value comes from EndZemiPodelbi.
        ''' </summary>
        Public Function BeginZemiPodelbi(ByVal KojaTabela As String, ByVal KlkDena As Integer, ByVal dsPodelba As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiPodelbi", New Object() {KojaTabela, KlkDena, dsPodelba}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginZemiPodelbi call with the same two-slot reply layout.
        ''' </summary>
        Public Function EndZemiPodelbi(ByVal asyncResult As System.IAsyncResult, ByRef dsPodelba As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsPodelba = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. The ByRef DataSet comes first here, ahead of
        ''' the Integer input.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiArtikli", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiArtikli(ByRef dsArt As System.Data.DataSet, ByVal KlkDena As Integer) As Boolean
            ' dsArt is sent first and KlkDena second. The order is part of the argument array
            ' passed to Invoke and has to match the parameter list.
            Dim results() As Object = Me.Invoke("ZemiArtikli", New Object() {dsArt, KlkDena})
            ' dsArt is the only ByRef parameter, so it is slot 1.
            dsArt = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsArt is only sent in this form; the reply's value comes through EndZemiArtikli.
        ''' </summary>
        Public Function BeginZemiArtikli(ByVal dsArt As System.Data.DataSet, ByVal KlkDena As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiArtikli", New Object() {dsArt, KlkDena}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginZemiArtikli and unpacks slots 1 and 0.
        ''' </summary>
        Public Function EndZemiArtikli(ByVal asyncResult As System.IAsyncResult, ByRef dsArt As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsArt = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, with three ByRef parameters and one ByVal
        ''' string between them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiArtikliPoNovo", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiArtikliPoNovo(ByRef dsArt As System.Data.DataSet, ByRef dsBarKodovi As System.Data.DataSet, ByVal KojObjSaka As String, ByRef KojObjPraka As String) As Boolean
            ' All four arguments are sent, including the current contents of both ByRef DataSets
            ' and of KojObjPraka.
            Dim results() As Object = Me.Invoke("ZemiArtikliPoNovo", New Object() {dsArt, dsBarKodovi, KojObjSaka, KojObjPraka})
            ' Worked layout: the ByRef parameters are dsArt, dsBarKodovi and KojObjPraka, so the
            ' reply array is {Boolean, dsArt, dsBarKodovi, KojObjPraka}, and dsArt is slot 1.
            dsArt = CType(results(1),System.Data.DataSet)
            ' dsBarKodovi is slot 2.
            dsBarKodovi = CType(results(2),System.Data.DataSet)
            ' KojObjSaka is ByVal and has no slot, so KojObjPraka, the third ByRef parameter, is
            ' slot 3.
            KojObjPraka = CType(results(3),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' All four values are only sent here. The three ByRef results come back through
        ''' EndZemiArtikliPoNovo.
        ''' </summary>
        Public Function BeginZemiArtikliPoNovo(ByVal dsArt As System.Data.DataSet, ByVal dsBarKodovi As System.Data.DataSet, ByVal KojObjSaka As String, ByVal KojObjPraka As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiArtikliPoNovo", New Object() {dsArt, dsBarKodovi, KojObjSaka, KojObjPraka}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Reads slots 1 to 3 in the same ByRef order as the blocking form; swapping any two would
        ''' give a failing cast at run time.
        ''' </summary>
        Public Function EndZemiArtikliPoNovo(ByVal asyncResult As System.IAsyncResult, ByRef dsArt As System.Data.DataSet, ByRef dsBarKodovi As System.Data.DataSet, ByRef KojObjPraka As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsArt = CType(results(1),System.Data.DataSet)
            dsBarKodovi = CType(results(2),System.Data.DataSet)
            KojObjPraka = CType(results(3),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. The ByRef parameters here include an
        ''' Integer, KlkDenovi, as well as two DataSets.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiArtikliZaKup", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiArtikliZaKup(ByRef dsArt As System.Data.DataSet, ByRef dsBarKodovi As System.Data.DataSet, ByVal Sifra_Kup As String, ByRef KlkDenovi As Integer) As Boolean
            ' Sends the two ByRef sets, the ByVal Sifra_Kup and the ByRef KlkDenovi, in that
            ' order.
            Dim results() As Object = Me.Invoke("ZemiArtikliZaKup", New Object() {dsArt, dsBarKodovi, Sifra_Kup, KlkDenovi})
            ' Reply array is {Boolean, dsArt, dsBarKodovi, KlkDenovi}; dsArt is slot 1.
            dsArt = CType(results(1),System.Data.DataSet)
            ' dsBarKodovi is slot 2.
            dsBarKodovi = CType(results(2),System.Data.DataSet)
            ' Sifra_Kup is ByVal and gets no slot, so KlkDenovi is slot 3. The caller's Integer is
            ' replaced by the value from the reply.
            KlkDenovi = CType(results(3),Integer)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' KlkDenovi and both DataSets are only sent here; their reply values arrive through
        ''' EndZemiArtikliZaKup.
        ''' </summary>
        Public Function BeginZemiArtikliZaKup(ByVal dsArt As System.Data.DataSet, ByVal dsBarKodovi As System.Data.DataSet, ByVal Sifra_Kup As String, ByVal KlkDenovi As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiArtikliZaKup", New Object() {dsArt, dsBarKodovi, Sifra_Kup, KlkDenovi}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginZemiArtikliZaKup call, filling the three ByRef parameters from slots 1
        ''' to 3.
        ''' </summary>
        Public Function EndZemiArtikliZaKup(ByVal asyncResult As System.IAsyncResult, ByRef dsArt As System.Data.DataSet, ByRef dsBarKodovi As System.Data.DataSet, ByRef KlkDenovi As Integer) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsArt = CType(results(1),System.Data.DataSet)
            dsBarKodovi = CType(results(2),System.Data.DataSet)
            KlkDenovi = CType(results(3),Integer)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/OznaciPreneseniMatic", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function OznaciPreneseniMatic(ByVal dsArt As System.Data.DataSet, ByVal KojObj As String, ByVal KojSifr As String, ByRef BrPreneseni As Integer) As Boolean
            ' The DataSet and the two strings are inputs only. BrPreneseni is ByRef, so it is sent
            ' as well as returned.
            Dim results() As Object = Me.Invoke("OznaciPreneseniMatic", New Object() {dsArt, KojObj, KojSifr, BrPreneseni})
            ' BrPreneseni is the only ByRef parameter and comes back in slot 1 as an Integer.
            BrPreneseni = CType(results(1),Integer)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' BrPreneseni is only sent in this form; the value from the reply comes through
        ''' EndOznaciPreneseniMatic.
        ''' </summary>
        Public Function BeginOznaciPreneseniMatic(ByVal dsArt As System.Data.DataSet, ByVal KojObj As String, ByVal KojSifr As String, ByVal BrPreneseni As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("OznaciPreneseniMatic", New Object() {dsArt, KojObj, KojSifr, BrPreneseni}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginOznaciPreneseniMatic and reads BrPreneseni from slot 1.
        ''' </summary>
        Public Function EndOznaciPreneseniMatic(ByVal asyncResult As System.IAsyncResult, ByRef BrPreneseni As Integer) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            BrPreneseni = CType(results(1),Integer)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiZalihi", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiZalihi(ByVal Sifra_Pat As String, ByRef dsArt As System.Data.DataSet) As Boolean
            ' Sends the string input and then the ByRef dsArt.
            Dim results() As Object = Me.Invoke("ZemiZalihi", New Object() {Sifra_Pat, dsArt})
            ' dsArt is returned in slot 1, replacing the caller's reference.
            dsArt = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsArt is only sent here; its reply value comes through EndZemiZalihi.
        ''' </summary>
        Public Function BeginZemiZalihi(ByVal Sifra_Pat As String, ByVal dsArt As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiZalihi", New Object() {Sifra_Pat, dsArt}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginZemiZalihi call with the same two-slot layout as the blocking form.
        ''' </summary>
        Public Function EndZemiZalihi(ByVal asyncResult As System.IAsyncResult, ByRef dsArt As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsArt = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, and the same parameter pattern as
        ''' ZemiArtikli.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiBarKodovi", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiBarKodovi(ByRef dsBarKod As System.Data.DataSet, ByVal KlkDena As Integer) As Boolean
            ' dsBarKod is sent first and KlkDena second.
            Dim results() As Object = Me.Invoke("ZemiBarKodovi", New Object() {dsBarKod, KlkDena})
            ' dsBarKod, the single ByRef parameter, is slot 1.
            dsBarKod = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsBarKod is only sent in this form; EndZemiBarKodovi delivers the reply's value.
        ''' </summary>
        Public Function BeginZemiBarKodovi(ByVal dsBarKod As System.Data.DataSet, ByVal KlkDena As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiBarKodovi", New Object() {dsBarKod, KlkDena}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginZemiBarKodovi and unpacks slots 1 and 0.
        ''' </summary>
        Public Function EndZemiBarKodovi(ByVal asyncResult As System.IAsyncResult, ByRef dsBarKod As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsBarKod = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiNaplata", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiNaplata(ByVal Sifra_Pat As String, ByVal KolkuDena As Integer, ByRef dsNapl As System.Data.DataSet) As Boolean
            ' Sends Sifra_Pat, KolkuDena and the ByRef dsNapl in declaration order.
            Dim results() As Object = Me.Invoke("ZemiNaplata", New Object() {Sifra_Pat, KolkuDena, dsNapl})
            ' dsNapl is the only ByRef parameter, so it is slot 1 even though it is the third
            ' argument.
            dsNapl = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsNapl is only sent here; its reply value comes from EndZemiNaplata.
        ''' </summary>
        Public Function BeginZemiNaplata(ByVal Sifra_Pat As String, ByVal KolkuDena As Integer, ByVal dsNapl As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiNaplata", New Object() {Sifra_Pat, KolkuDena, dsNapl}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginZemiNaplata call and fills dsNapl from slot 1.
        ''' </summary>
        Public Function EndZemiNaplata(ByVal asyncResult As System.IAsyncResult, ByRef dsNapl As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsNapl = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. Six arguments, with the ByRef DataSet fourth
        ''' in the list.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiIOS", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiIOS(ByVal Sifra_KupOd As String, ByVal Sifra_KupDo As String, ByVal Sifra_Pat As String, ByRef dsIOS As System.Data.DataSet, ByVal Sifra_Reg As String, ByVal Sifra_Grad As String) As Boolean
            ' All six arguments are sent in declaration order.
            Dim results() As Object = Me.Invoke("ZemiIOS", New Object() {Sifra_KupOd, Sifra_KupDo, Sifra_Pat, dsIOS, Sifra_Reg, Sifra_Grad})
            ' dsIOS sits fourth among the arguments but first among the ByRef parameters, so it is
            ' slot 1.
            dsIOS = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsIOS is only sent in this form; its reply value is read by EndZemiIOS.
        ''' </summary>
        Public Function BeginZemiIOS(ByVal Sifra_KupOd As String, ByVal Sifra_KupDo As String, ByVal Sifra_Pat As String, ByVal dsIOS As System.Data.DataSet, ByVal Sifra_Reg As String, ByVal Sifra_Grad As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiIOS", New Object() {Sifra_KupOd, Sifra_KupDo, Sifra_Pat, dsIOS, Sifra_Reg, Sifra_Grad}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginZemiIOS using the same two-slot layout.
        ''' </summary>
        Public Function EndZemiIOS(ByVal asyncResult As System.IAsyncResult, ByRef dsIOS As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsIOS = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same parameter list as ZemiIOS, but the SOAP action names a different operation, so the
        ''' server runs different logic on the same inputs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiKarticaKup", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiKarticaKup(ByVal Sifra_KupOd As String, ByVal Sifra_KupDo As String, ByVal Sifra_Pat As String, ByRef dsIOS As System.Data.DataSet, ByVal Sifra_Reg As String, ByVal Sifra_Grad As String) As Boolean
            ' Sends the six arguments under the ZemiKarticaKup operation element. The ByRef set
            ' keeps the name dsIOS on the wire because element names come from parameter names.
            Dim results() As Object = Me.Invoke("ZemiKarticaKup", New Object() {Sifra_KupOd, Sifra_KupDo, Sifra_Pat, dsIOS, Sifra_Reg, Sifra_Grad})
            ' dsIOS comes back in slot 1, exactly as in ZemiIOS.
            dsIOS = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsIOS is only sent here; its reply value comes through EndZemiKarticaKup.
        ''' </summary>
        Public Function BeginZemiKarticaKup(ByVal Sifra_KupOd As String, ByVal Sifra_KupDo As String, ByVal Sifra_Pat As String, ByVal dsIOS As System.Data.DataSet, ByVal Sifra_Reg As String, ByVal Sifra_Grad As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiKarticaKup", New Object() {Sifra_KupOd, Sifra_KupDo, Sifra_Pat, dsIOS, Sifra_Reg, Sifra_Grad}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginZemiKarticaKup call with the same slot layout as the blocking form.
        ''' </summary>
        Public Function EndZemiKarticaKup(ByVal asyncResult As System.IAsyncResult, ByRef dsIOS As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsIOS = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. The ByRef DataSet is the second of five
        ''' arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiSaldaKup", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiSaldaKup(ByVal Sifra_Pat As String, ByRef dsSalda As System.Data.DataSet, ByVal Sifra_Kup As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String) As Boolean
            ' The five arguments go out in declaration order.
            Dim results() As Object = Me.Invoke("ZemiSaldaKup", New Object() {Sifra_Pat, dsSalda, Sifra_Kup, Sifra_Grad, Sifra_Reg})
            ' dsSalda is the only ByRef parameter and comes back in slot 1.
            dsSalda = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsSalda is only sent in this form; EndZemiSaldaKup delivers its reply value.
        ''' </summary>
        Public Function BeginZemiSaldaKup(ByVal Sifra_Pat As String, ByVal dsSalda As System.Data.DataSet, ByVal Sifra_Kup As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiSaldaKup", New Object() {Sifra_Pat, dsSalda, Sifra_Kup, Sifra_Grad, Sifra_Reg}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginZemiSaldaKup and reads slots 1 and 0.
        ''' </summary>
        Public Function EndZemiSaldaKup(ByVal asyncResult As System.IAsyncResult, ByRef dsSalda As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsSalda = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. Seven arguments, four of them ByRef strings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ProveriKup", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProveriKup(ByRef Sifra_Kup As String, ByVal dsKup As System.Data.DataSet, ByVal SostObj As String, ByRef Poraka As String, ByRef ImaVoKomint As String, ByVal ProveriDanocen As String, ByRef KojObj As String) As Boolean
            ' All seven values are sent, including the current contents of the ByRef strings.
            Dim results() As Object = Me.Invoke("ProveriKup", New Object() {Sifra_Kup, dsKup, SostObj, Poraka, ImaVoKomint, ProveriDanocen, KojObj})
            ' Worked layout: the ByRef parameters are Sifra_Kup, Poraka, ImaVoKomint and KojObj,
            ' so the reply array is {Boolean, Sifra_Kup, Poraka, ImaVoKomint, KojObj}. Sifra_Kup
            ' can therefore be changed by the server.
            Sifra_Kup = CType(results(1),String)
            ' dsKup and SostObj are ByVal and have no slots, so Poraka, the second ByRef
            ' parameter, is slot 2.
            Poraka = CType(results(2),String)
            ' ImaVoKomint is slot 3.
            ImaVoKomint = CType(results(3),String)
            ' ProveriDanocen is ByVal and is skipped, so KojObj is slot 4.
            KojObj = CType(results(4),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The four ByRef strings are only sent here; their reply values come back through
        ''' EndProveriKup.
        ''' </summary>
        Public Function BeginProveriKup(ByVal Sifra_Kup As String, ByVal dsKup As System.Data.DataSet, ByVal SostObj As String, ByVal Poraka As String, ByVal ImaVoKomint As String, ByVal ProveriDanocen As String, ByVal KojObj As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ProveriKup", New Object() {Sifra_Kup, dsKup, SostObj, Poraka, ImaVoKomint, ProveriDanocen, KojObj}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unpacks slots 1 to 4 in the same order as the blocking form and returns slot 0.
        ''' </summary>
        Public Function EndProveriKup(ByVal asyncResult As System.IAsyncResult, ByRef Sifra_Kup As String, ByRef Poraka As String, ByRef ImaVoKomint As String, ByRef KojObj As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Sifra_Kup = CType(results(1),String)
            Poraka = CType(results(2),String)
            ImaVoKomint = CType(results(3),String)
            KojObj = CType(results(4),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiKomint", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiKomint(ByVal dsKom As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet, ByRef KojObj As String) As Boolean
            ' dsKom is input only. dsRezultat and KojObj are sent as well as returned.
            Dim results() As Object = Me.Invoke("PratiKomint", New Object() {dsKom, dsRezultat, KojObj})
            ' Reply array is {Boolean, dsRezultat, KojObj}, so dsRezultat is slot 1.
            dsRezultat = CType(results(1),System.Data.DataSet)
            ' KojObj is slot 2 and replaces the caller's string.
            KojObj = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both ByRef values are only sent in this form; EndPratiKomint returns their reply values.
        ''' </summary>
        Public Function BeginPratiKomint(ByVal dsKom As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal KojObj As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiKomint", New Object() {dsKom, dsRezultat, KojObj}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginPratiKomint, filling dsRezultat and KojObj from slots 1
        ''' and 2.
        ''' </summary>
        Public Function EndPratiKomint(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet, ByRef KojObj As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            KojObj = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. The ByRef parameters include an Integer,
        ''' Sifra_Obj, alongside three strings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ProveriKObj", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProveriKObj(ByRef Sifra_Kup As String, ByRef Sifra_Obj As Integer, ByVal dsKObj As System.Data.DataSet, ByVal SostObj As String, ByRef Poraka As String, ByRef KojObj As String) As Boolean
            ' Sends all six values, including the current Sifra_Obj number and the ByRef strings.
            Dim results() As Object = Me.Invoke("ProveriKObj", New Object() {Sifra_Kup, Sifra_Obj, dsKObj, SostObj, Poraka, KojObj})
            ' Reply array is {Boolean, Sifra_Kup, Sifra_Obj, Poraka, KojObj}; Sifra_Kup is slot 1.
            Sifra_Kup = CType(results(1),String)
            ' Sifra_Obj is slot 2 and is converted back to Integer.
            Sifra_Obj = CType(results(2),Integer)
            ' dsKObj and SostObj are ByVal and have no slots, so Poraka is slot 3.
            Poraka = CType(results(3),String)
            ' KojObj is slot 4.
            KojObj = CType(results(4),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' All ByRef values are only sent here; the server's values come back through
        ''' EndProveriKObj.
        ''' </summary>
        Public Function BeginProveriKObj(ByVal Sifra_Kup As String, ByVal Sifra_Obj As Integer, ByVal dsKObj As System.Data.DataSet, ByVal SostObj As String, ByVal Poraka As String, ByVal KojObj As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ProveriKObj", New Object() {Sifra_Kup, Sifra_Obj, dsKObj, SostObj, Poraka, KojObj}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Reads slots 1 to 4 in the same order as the blocking form. The Integer cast on slot 2
        ''' depends on that order being kept.
        ''' </summary>
        Public Function EndProveriKObj(ByVal asyncResult As System.IAsyncResult, ByRef Sifra_Kup As String, ByRef Sifra_Obj As Integer, ByRef Poraka As String, ByRef KojObj As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Sifra_Kup = CType(results(1),String)
            Sifra_Obj = CType(results(2),Integer)
            Poraka = CType(results(3),String)
            KojObj = CType(results(4),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, and the same ByRef pattern as PratiKomint.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiKObj", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiKObj(ByVal dsKObj As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet, ByRef KojObj As String) As Boolean
            ' dsKObj is input only. dsRezultat and KojObj are sent and returned.
            Dim results() As Object = Me.Invoke("PratiKObj", New Object() {dsKObj, dsRezultat, KojObj})
            ' dsRezultat is slot 1.
            dsRezultat = CType(results(1),System.Data.DataSet)
            ' KojObj is slot 2.
            KojObj = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both ByRef values are only sent in this form; their reply values come from EndPratiKObj.
        ''' </summary>
        Public Function BeginPratiKObj(ByVal dsKObj As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal KojObj As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiKObj", New Object() {dsKObj, dsRezultat, KojObj}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginPratiKObj and unpacks slots 1 and 2.
        ''' </summary>
        Public Function EndPratiKObj(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet, ByRef KojObj As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            KojObj = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. Eight arguments, four of them ByRef strings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ProveriArt", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProveriArt(ByRef Sifra_Art As String, ByVal dsArt As System.Data.DataSet, ByVal dsBar As System.Data.DataSet, ByVal SostObj As String, ByRef Poraka As String, ByRef ImaVoArt As String, ByVal ProveriBarKod As String, ByRef KojObj As String) As Boolean
            ' All eight values are sent in declaration order.
            Dim results() As Object = Me.Invoke("ProveriArt", New Object() {Sifra_Art, dsArt, dsBar, SostObj, Poraka, ImaVoArt, ProveriBarKod, KojObj})
            ' Worked layout: the ByRef parameters are Sifra_Art, Poraka, ImaVoArt and KojObj, so
            ' the reply array is {Boolean, Sifra_Art, Poraka, ImaVoArt, KojObj}. Sifra_Art is slot
            ' 1.
            Sifra_Art = CType(results(1),String)
            ' dsArt, dsBar and SostObj are ByVal and are skipped, so Poraka is slot 2.
            Poraka = CType(results(2),String)
            ' ImaVoArt is slot 3.
            ImaVoArt = CType(results(3),String)
            ' ProveriBarKod is ByVal, so KojObj is slot 4.
            KojObj = CType(results(4),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The four ByRef strings are only sent here; their reply values come back through
        ''' EndProveriArt.
        ''' </summary>
        Public Function BeginProveriArt(ByVal Sifra_Art As String, ByVal dsArt As System.Data.DataSet, ByVal dsBar As System.Data.DataSet, ByVal SostObj As String, ByVal Poraka As String, ByVal ImaVoArt As String, ByVal ProveriBarKod As String, ByVal KojObj As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ProveriArt", New Object() {Sifra_Art, dsArt, dsBar, SostObj, Poraka, ImaVoArt, ProveriBarKod, KojObj}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unpacks slots 1 to 4 in the same ByRef order as ProveriArt.
        ''' </summary>
        Public Function EndProveriArt(ByVal asyncResult As System.IAsyncResult, ByRef Sifra_Art As String, ByRef Poraka As String, ByRef ImaVoArt As String, ByRef KojObj As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Sifra_Art = CType(results(1),String)
            Poraka = CType(results(2),String)
            ImaVoArt = CType(results(3),String)
            KojObj = CType(results(4),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiArt", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiArt(ByVal dsArt As System.Data.DataSet, ByVal dsBar As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet, ByRef KojObj As String) As Boolean
            ' The two input sets go first, then the ByRef dsRezultat and KojObj, all of them sent.
            Dim results() As Object = Me.Invoke("PratiArt", New Object() {dsArt, dsBar, dsRezultat, KojObj})
            ' Reply array is {Boolean, dsRezultat, KojObj}, so dsRezultat is slot 1.
            dsRezultat = CType(results(1),System.Data.DataSet)
            ' KojObj is slot 2.
            KojObj = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsRezultat and KojObj are only sent in this form; EndPratiArt returns their reply
        ''' values.
        ''' </summary>
        Public Function BeginPratiArt(ByVal dsArt As System.Data.DataSet, ByVal dsBar As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal KojObj As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiArt", New Object() {dsArt, dsBar, dsRezultat, KojObj}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginPratiArt and reads slots 1 and 2.
        ''' </summary>
        Public Function EndPratiArt(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet, ByRef KojObj As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            KojObj = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. Three string inputs are followed by two
        ''' ByRef DataSets.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/ZemiFinDok", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ZemiFinDok(ByVal KoiOE As String, ByVal KoiDok As String, ByVal KojObj As String, ByRef dsFinDok As System.Data.DataSet, ByRef dsBrisani As System.Data.DataSet) As Boolean
            ' Sends the three strings and then both DataSets, in that order.
            Dim results() As Object = Me.Invoke("ZemiFinDok", New Object() {KoiOE, KoiDok, KojObj, dsFinDok, dsBrisani})
            ' Reply array is {Boolean, dsFinDok, dsBrisani}, so dsFinDok is slot 1.
            dsFinDok = CType(results(1),System.Data.DataSet)
            ' dsBrisani is slot 2. Both sets are replaced by the ones deserialized from the reply.
            dsBrisani = CType(results(2),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both DataSets are only sent here; their reply values come from EndZemiFinDok.
        ''' </summary>
        Public Function BeginZemiFinDok(ByVal KoiOE As String, ByVal KoiDok As String, ByVal KojObj As String, ByVal dsFinDok As System.Data.DataSet, ByVal dsBrisani As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ZemiFinDok", New Object() {KoiOE, KoiDok, KojObj, dsFinDok, dsBrisani}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginZemiFinDok and fills both sets from slots 1 and 2.
        ''' </summary>
        Public Function EndZemiFinDok(ByVal asyncResult As System.IAsyncResult, ByRef dsFinDok As System.Data.DataSet, ByRef dsBrisani As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsFinDok = CType(results(1),System.Data.DataSet)
            dsBrisani = CType(results(2),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations, under the action for this operation's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/OznaciPrateniFinDok", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function OznaciPrateniFinDok(ByVal dsFinDok As System.Data.DataSet, ByRef sRezul As String) As Boolean
            ' dsFinDok is input only. sRezul is ByRef, so its current text is sent too.
            Dim results() As Object = Me.Invoke("OznaciPrateniFinDok", New Object() {dsFinDok, sRezul})
            ' sRezul is the only ByRef parameter and comes back in slot 1.
            sRezul = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' sRezul is only sent in this form; its reply value comes through EndOznaciPrateniFinDok.
        ''' </summary>
        Public Function BeginOznaciPrateniFinDok(ByVal dsFinDok As System.Data.DataSet, ByVal sRezul As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("OznaciPrateniFinDok", New Object() {dsFinDok, sRezul}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginOznaciPrateniFinDok call and reads sRezul from slot 1.
        ''' </summary>
        Public Function EndOznaciPrateniFinDok(ByVal asyncResult As System.IAsyncResult, ByRef sRezul As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sRezul = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. Five string inputs and one ByRef string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/BrisiDokr", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BrisiDokr(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_prim As String, ByVal ImaDod As String, ByRef Izbrisan As String) As Boolean
            ' All six strings are sent in declaration order.
            Dim results() As Object = Me.Invoke("BrisiDokr", New Object() {Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_prim, ImaDod, Izbrisan})
            ' Izbrisan, the last argument and the only ByRef one, is slot 1.
            Izbrisan = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Izbrisan is only sent here; the server's value for it arrives through EndBrisiDokr.
        ''' </summary>
        Public Function BeginBrisiDokr(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_prim As String, ByVal ImaDod As String, ByVal Izbrisan As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("BrisiDokr", New Object() {Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_prim, ImaDod, Izbrisan}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginBrisiDokr and unpacks Izbrisan from slot 1.
        ''' </summary>
        Public Function EndBrisiDokr(ByVal asyncResult As System.IAsyncResult, ByRef Izbrisan As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Izbrisan = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. This is the only operation here that takes a
        ''' Date argument.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/NajdiKombinacii", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function NajdiKombinacii(ByRef NajdiKoiDokOdKonfig As System.Data.DataSet, ByVal DatumDo As Date, ByVal ImeTabela As String, ByVal KojObj As String, ByVal TurniVleci As String) As Boolean
            ' DatumDo is serialized as an XML dateTime. The ByRef DataSet is sent first, followed
            ' by the string inputs.
            Dim results() As Object = Me.Invoke("NajdiKombinacii", New Object() {NajdiKoiDokOdKonfig, DatumDo, ImeTabela, KojObj, TurniVleci})
            ' NajdiKoiDokOdKonfig is the only ByRef parameter and is slot 1.
            NajdiKoiDokOdKonfig = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The DataSet is only sent in this form; its reply value is obtained from
        ''' EndNajdiKombinacii.
        ''' </summary>
        Public Function BeginNajdiKombinacii(ByVal NajdiKoiDokOdKonfig As System.Data.DataSet, ByVal DatumDo As Date, ByVal ImeTabela As String, ByVal KojObj As String, ByVal TurniVleci As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("NajdiKombinacii", New Object() {NajdiKoiDokOdKonfig, DatumDo, ImeTabela, KojObj, TurniVleci}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginNajdiKombinacii with the same two-slot layout.
        ''' </summary>
        Public Function EndNajdiKombinacii(ByVal asyncResult As System.IAsyncResult, ByRef NajdiKoiDokOdKonfig As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            NajdiKoiDokOdKonfig = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. The operation returns nothing, so it is a
        ''' Sub.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/OznakaKojObjSum", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub OznakaKojObjSum(ByRef KojObj As String)
            ' KojObj is sent as well as returned because it is ByRef.
            Dim results() As Object = Me.Invoke("OznakaKojObjSum", New Object() {KojObj})
            ' With no return value there is no Boolean in slot 0, so the first ByRef parameter,
            ' KojObj, moves down to slot 0. This is the one place in the class where index 0 is
            ' not the result.
            KojObj = CType(results(0),String)
        End Sub
        
        ''' <summary>
        ''' KojObj is only sent here; its reply value comes through EndOznakaKojObjSum.
        ''' </summary>
        Public Function BeginOznakaKojObjSum(ByVal KojObj As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("OznakaKojObjSum", New Object() {KojObj}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' As in the blocking form, slot 0 holds KojObj because the operation has no return value.
        ''' </summary>
        Public Sub EndOznakaKojObjSum(ByVal asyncResult As System.IAsyncResult, ByRef KojObj As String)
            Dim results() As Object = Me.EndInvoke(asyncResult)
            KojObj = CType(results(0),String)
        End Sub
        
        ''' <summary>
        ''' Same binding shape as the other operations. Every parameter is ByVal.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/VnesiMaticPodSifr", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VnesiMaticPodSifr(ByVal KojaTabela As String, ByVal dsMatic As System.Data.DataSet) As Boolean
            ' Both arguments are input only, so the reply carries only the result.
            Dim results() As Object = Me.Invoke("VnesiMaticPodSifr", New Object() {KojaTabela, dsMatic})
            ' The reply array has just slot 0, the Boolean.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Nothing needs to be passed back in this form; EndVnesiMaticPodSifr returns only the
        ''' Boolean.
        ''' </summary>
        Public Function BeginVnesiMaticPodSifr(ByVal KojaTabela As String, ByVal dsMatic As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("VnesiMaticPodSifr", New Object() {KojaTabela, dsMatic}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginVnesiMaticPodSifr. Any fault from the call is rethrown
        ''' here.
        ''' </summary>
        Public Function EndVnesiMaticPodSifr(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same binding shape as the other operations. Eight arguments, the longest list in the
        ''' class, with only dsRezultat ByRef.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://wTrgSrv/wTrgSrv/PratiDokumVoDrBaza", RequestNamespace:="http://wTrgSrv/wTrgSrv", ResponseNamespace:="http://wTrgSrv/wTrgSrv", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PratiDokumVoDrBaza(ByVal dsDokumenti As System.Data.DataSet, ByVal dsStav As System.Data.DataSet, ByRef dsRezultat As System.Data.DataSet, ByVal ImeBaza As String, ByVal PSifra_Oe As Integer, ByVal PSifra_Dok As Integer, ByVal PSifra_Kup As String, ByVal PGolMal As String) As Boolean
            ' The two input sets, the ByRef dsRezultat and then five scalar inputs are sent in
            ' declaration order. PSifra_Oe and PSifra_Dok travel as XML integers.
            Dim results() As Object = Me.Invoke("PratiDokumVoDrBaza", New Object() {dsDokumenti, dsStav, dsRezultat, ImeBaza, PSifra_Oe, PSifra_Dok, PSifra_Kup, PGolMal})
            ' Although it is the third argument, dsRezultat is the only ByRef parameter, so it is
            ' slot 1.
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' dsRezultat is only sent in this form; its reply value comes back through
        ''' EndPratiDokumVoDrBaza.
        ''' </summary>
        Public Function BeginPratiDokumVoDrBaza(ByVal dsDokumenti As System.Data.DataSet, ByVal dsStav As System.Data.DataSet, ByVal dsRezultat As System.Data.DataSet, ByVal ImeBaza As String, ByVal PSifra_Oe As Integer, ByVal PSifra_Dok As Integer, ByVal PSifra_Kup As String, ByVal PGolMal As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PratiDokumVoDrBaza", New Object() {dsDokumenti, dsStav, dsRezultat, ImeBaza, PSifra_Oe, PSifra_Dok, PSifra_Kup, PGolMal}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call begun by BeginPratiDokumVoDrBaza, reading dsRezultat from slot 1 and
        ''' the Boolean from slot 0.
        ''' </summary>
        Public Function EndPratiDokumVoDrBaza(ByVal asyncResult As System.IAsyncResult, ByRef dsRezultat As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsRezultat = CType(results(1),System.Data.DataSet)
            Return CType(results(0),Boolean)
        End Function
    End Class
    
End Namespace
