' Stand-in for the maker's web services that 002_WTrgP calls through its SOAP proxies
' (WebRefSrv/wTrgSrv.vb: the central trading service; WebNarac/Reference.vb: WebShopNaracSrv and
' WebImportZL.Service). The real servers are other programs of the maker and can't be had. This
' is a plain HTTP server on 127.0.0.1 that answers the operations the program calls, in the
' proxies' SOAP form (document/literal, wrapped): the request and response elements, namespaces
' and result names are taken from the operation methods below, which repeat the proxies'
' signatures (ByRef parameters travel both ways, as in the proxies). Requests are read and answers
' written with XmlSerializer, as ASMX does, so DataSets travel as schema plus diffgram.
' What is sent is kept in tables (see Skladiste) where the callers read it back; each request is
' logged with its parameters, the rows of its DataSets and the answer.
'     mono WebServices.exe <port> <logfile>
' The services are found by the last part of the request's path: wtrgsrv.asmx, service.asmx and
' webshopnaracsrv.asmx.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Module Server

    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private LogPateka As String
    Private ReadOnly Zaklucok As New Object

    Sub Main(ByVal args() As String)
        If args.Length < 2 Then
            Console.Error.WriteLine("Upotreba: mono WebServices.exe <porta> <log>")
            Environment.Exit(2)
        End If
        LogPateka = Path.GetFullPath(args(1))
        Skladiste.Papka = Path.Combine(Path.GetDirectoryName(LogPateka), Path.GetFileNameWithoutExtension(LogPateka) & "_podatoci")
        Directory.CreateDirectory(Skladiste.Papka)
        Dim Servisi As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"wtrgsrv.asmx", New WTrgSrv()},
            {"service.asmx", New WebImportZL()},
            {"webshopnaracsrv.asmx", New WebShopNaracSrv()}}
        Dim Slusatel As New HttpListener
        Slusatel.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        Slusatel.Start()
        Zapis("Slusam na http://127.0.0.1:" & args(0) & "/, podatoci vo " & Skladiste.Papka)
        Console.WriteLine("WebServices slusa na porta " & args(0))
        While True
            Dim Kontekst As HttpListenerContext = Slusatel.GetContext()
            Try
                Odgovori(Kontekst, Servisi)
            Catch ex As Exception
                Zapis("GRESKA: " & ex.ToString)
            End Try
        End While
    End Sub

    Private Sub Odgovori(ByVal K As HttpListenerContext, ByVal Servisi As Dictionary(Of String, Object))
        Dim Ime As String = K.Request.Url.Segments(K.Request.Url.Segments.Length - 1)
        Dim Telo As String
        Using Citac As New StreamReader(K.Request.InputStream, Encoding.UTF8)
            Telo = Citac.ReadToEnd()
        End Using
        Zapis(K.Request.HttpMethod & " " & K.Request.Url.AbsolutePath & " SOAPAction: " & K.Request.Headers("SOAPAction"))
        Dim Odgovor As String
        Dim Status As Integer = 200
        Try
            If Not Servisi.ContainsKey(Ime) Then Throw New InvalidOperationException("Nepoznat servis " & K.Request.Url.AbsolutePath)
            Odgovor = Izvrsi(Servisi(Ime), Telo)
        Catch ex As Exception
            Dim Pricina As Exception = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Zapis("  fault: " & Pricina.Message)
            Status = 500
            Odgovor = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNs & """><soap:Body><soap:Fault>" &
                      "<faultcode>soap:Server</faultcode><faultstring>" & SecurityElement(Pricina.Message) & "</faultstring></soap:Fault></soap:Body></soap:Envelope>"
        End Try
        Dim B As Byte() = Encoding.UTF8.GetBytes(Odgovor)
        K.Response.StatusCode = Status
        K.Response.ContentType = "text/xml; charset=utf-8"
        K.Response.ContentLength64 = B.Length
        K.Response.OutputStream.Write(B, 0, B.Length)
        K.Response.Close()
    End Sub

    Private Function SecurityElement(ByVal s As String) As String
        Return System.Security.SecurityElement.Escape(s)
    End Function

    ''' <summary>Finds the operation by the request's wrapper element, runs it and writes the response envelope.</summary>
    Private Function Izvrsi(ByVal Servis As Object, ByVal Telo As String) As String
        Dim Dok As New XmlDocument With {.PreserveWhitespace = True}
        Dok.LoadXml(Telo)
        Dim Nsm As New XmlNamespaceManager(Dok.NameTable)
        Nsm.AddNamespace("soap", SoapNs)
        Dim Baranje As XmlElement = Nothing
        For Each N As XmlNode In Dok.SelectSingleNode("/soap:Envelope/soap:Body", Nsm).ChildNodes
            If TypeOf N Is XmlElement Then Baranje = CType(N, XmlElement) : Exit For
        Next
        Dim Metod As MethodInfo = Nothing
        Dim Op As OperacijaAttribute = Nothing
        For Each M As MethodInfo In Servis.GetType().GetMethods()
            Dim A As OperacijaAttribute = M.GetCustomAttribute(Of OperacijaAttribute)()
            If A IsNot Nothing AndAlso A.Baranje(M) = Baranje.LocalName AndAlso A.Ns = Baranje.NamespaceURI Then Metod = M : Op = A : Exit For
        Next
        If Metod Is Nothing Then Throw New InvalidOperationException("Operacijata " & Baranje.LocalName & " (" & Baranje.NamespaceURI & ") ne e poddrzana.")
        Dim Parametri As ParameterInfo() = Metod.GetParameters()
        Dim Vlez As New List(Of XmlReflectionMember), Izlez As New List(Of XmlReflectionMember)
        Izlez.Add(New XmlReflectionMember With {.MemberName = Op.Rezultat(Metod), .MemberType = Metod.ReturnType})
        For Each P As ParameterInfo In Parametri
            Dim T As Type = If(P.ParameterType.IsByRef, P.ParameterType.GetElementType(), P.ParameterType)
            Vlez.Add(New XmlReflectionMember With {.MemberName = P.Name, .MemberType = T})
            If P.ParameterType.IsByRef Then Izlez.Add(New XmlReflectionMember With {.MemberName = P.Name, .MemberType = T})
        Next
        Dim Uvoz As New XmlReflectionImporter
        Dim Mapi As XmlMembersMapping() = {Uvoz.ImportMembersMapping(Baranje.LocalName, Op.Ns, Vlez.ToArray, True),
                                           Uvoz.ImportMembersMapping(Op.Odgovor(Metod), Op.Ns, Izlez.ToArray, True)}
        Dim Ser As XmlSerializer() = XmlSerializer.FromMappings(Mapi)
        Dim Argumenti As Object()
        Using R As New XmlNodeReader(Baranje)
            Argumenti = CType(Ser(0).Deserialize(R), Object())
        End Using
        Zapis("  " & Metod.Name & "(" & Opis(Parametri, Argumenti) & ")")
        Dim Rezultat As Object = Metod.Invoke(Servis, Argumenti)
        Dim Vrati As New List(Of Object) From {Rezultat}
        Dim Izl As New List(Of ParameterInfo)
        For i As Integer = 0 To Parametri.Length - 1
            If Parametri(i).ParameterType.IsByRef Then Vrati.Add(Argumenti(i)) : Izl.Add(Parametri(i))
        Next
        Zapis("  = " & Opis1(Rezultat) & If(Izl.Count > 0, "; " & Opis(Izl.ToArray, Vrati.GetRange(1, Izl.Count).ToArray), ""))
        Dim Sb As New StringBuilder
        Using W As XmlWriter = XmlWriter.Create(Sb, New XmlWriterSettings With {.Encoding = Encoding.UTF8})
            W.WriteStartDocument()
            W.WriteStartElement("soap", "Envelope", SoapNs)
            W.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
            W.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            W.WriteStartElement("soap", "Body", SoapNs)
            Ser(1).Serialize(W, Vrati.ToArray)
            W.WriteEndElement()
            W.WriteEndElement()
        End Using
        Return Sb.ToString.Replace("encoding=""utf-16""", "encoding=""utf-8""")
    End Function

    Private Function Opis(ByVal Parametri As ParameterInfo(), ByVal Vrednosti As Object()) As String
        Dim Delovi As New List(Of String)
        For i As Integer = 0 To Parametri.Length - 1
            Delovi.Add(Parametri(i).Name & "=" & Opis1(Vrednosti(i)))
        Next
        Return String.Join(", ", Delovi)
    End Function

    ''' <summary>A value for the log; a DataSet shows each table with its rows.</summary>
    Private Function Opis1(ByVal V As Object) As String
        If V Is Nothing Then Return "Nothing"
        If TypeOf V Is Date Then Return CDate(V).ToString("yyyy-MM-dd HH:mm:ss")
        If Not TypeOf V Is DataSet Then Return """" & V.ToString & """"
        Dim Sb As New StringBuilder("DataSet[")
        For Each T As DataTable In CType(V, DataSet).Tables
            Sb.Append(Environment.NewLine & "      " & T.TableName & " (" & T.Rows.Count & " redovi)")
            For Each R As DataRow In T.Rows
                Dim Polinja As New List(Of String)
                For Each C As DataColumn In T.Columns
                    Polinja.Add(C.ColumnName & "=" & Convert.ToString(R(C)))
                Next
                Sb.Append(Environment.NewLine & "        " & String.Join("; ", Polinja))
            Next
        Next
        Return Sb.Append("]").ToString
    End Function

    Friend Sub Zapis(ByVal Tekst As String)
        SyncLock Zaklucok
            File.AppendAllText(LogPateka, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Tekst & Environment.NewLine)
        End SyncLock
    End Sub

End Module

''' <summary>
''' Marks a served operation: the namespace of its request and response, and the element names
''' where they differ from the method's name (Name, NameResponse, NameResult).
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
Friend Class OperacijaAttribute
    Inherits Attribute

    Friend ReadOnly Ns As String
    Public Property ElementBaranje As String
    Public Property ElementOdgovor As String
    Public Property ElementRezultat As String

    Public Sub New(ByVal wNs As String)
        Ns = wNs
    End Sub

    Friend Function Baranje(ByVal M As MethodInfo) As String
        Return If(ElementBaranje, M.Name)
    End Function

    Friend Function Odgovor(ByVal M As MethodInfo) As String
        Return If(ElementOdgovor, M.Name & "Response")
    End Function

    Friend Function Rezultat(ByVal M As MethodInfo) As String
        Return If(ElementRezultat, M.Name & "Result")
    End Function

End Class
