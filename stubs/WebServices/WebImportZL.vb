' Stand-in for the partner document service (WebImportZL.Service, service.asmx, namespace
' http://docservice.example/webservices/control/): the one operation 002_WTrgP calls
' (ObrImportTalraTix). It answers the kept table KontroliraniDokumenti, only the rows whose Datum
' is the date asked for (all rows when the table has no Datum column).
Friend Class WebImportZL

    Private Const Ns As String = "http://docservice.example/webservices/control/"

    <Operacija(Ns, ElementBaranje:="PL_loadKontroliraniDokumentiTalraTixNaDatum", ElementOdgovor:="PL_loadKontroliraniDokumentiTalraTixNaDatumResponse",
               ElementRezultat:="PL_loadKontroliraniDokumentiTalraTixNaDatumResult")>
    Public Function loadKontroliraniDokumentiTalraTixNaDatum(ByVal Datum As String) As DataSet
        Return Dataset("KontroliraniDokumenti", Function(R) Not R.Table.Columns.Contains("Datum") OrElse Pole(R, "Datum") = Datum.Trim)
    End Function

End Class

' Stand-in for the web shop service (WebShopNaracSrv, namespace http://tempuri.org/). 002_WTrgP
' calls none of its operations, so none is served: a request gets a SOAP fault.
Friend Class WebShopNaracSrv
End Class
