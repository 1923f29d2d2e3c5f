' Stand-in for the central trading service (wTrgSrv.asmx, namespace http://wTrgSrv/wTrgSrv): the
' operations 002_WTrgP calls, with the proxy's signatures. Kept tables: Dokr and Stavr (documents
' and their lines), Narac and StaNarac (orders), DevKalk, Komint, KObjekti, KatArt, BarKodovi,
' FinDok, BrisaniFinDok, Zalihi, Naplata, IOS, any table named by the caller (ZemiPodelbi,
' NajdiKombinacii, VnesiMaticPodSifr), Preneseni (which master rows each object has taken) and
' PrateniFinDok. The "Prati" operations answer True when something failed, as the callers read
' them (Greska = PratiDokum(...)); every other operation answers True on success.
' Document answers carry one row per document: Status "D" taken, "P" was already there.
Friend Class WTrgSrv

    Private Const Ns As String = "http://wTrgSrv/wTrgSrv"
    Private Shared ReadOnly KlucDok As String() = {"Sifra_oe", "Sifra_Dok", "Broj_Dok", "Sifra_Prim", "ImaDodatna"}

    <Operacija(Ns)>
    Public Function Proba() As String
        Return "wTrgSrv " & Date.Now.ToString("dd.MM.yyyy HH:mm:ss") & ": " & IO.Directory.GetFiles(Skladiste.Papka, "*.xml").Length & " tabeli"
    End Function

    <Operacija(Ns)>
    Public Function PratiDokum(ByVal dsDokumenti As DataSet, ByVal dsStav As DataSet, ByRef dsRezultat As DataSet) As Boolean
        dsRezultat = PrimiDokumenti("Dokr", "Stavr", dsDokumenti, dsStav, Nothing)
        Return False
    End Function

    <Operacija(Ns)>
    Public Function PratiNarac(ByVal dsNaracki As DataSet, ByVal dsStavNar As DataSet, ByRef dsRezultat As DataSet) As Boolean
        Dim Rez As DataTable = Odgovor("Status", "Sifra_oe", "Sifra_Dok", "Broj_Dok", "Opis")
        Dim Kl As String() = {"Sifra_oe", "Sifra_Dok", "Broj_Dok"}
        Dim Veke As List(Of Boolean) = Primi("Narac", dsNaracki.Tables(0), Kl)
        For i As Integer = 0 To Veke.Count - 1
            Dim G As DataRow = dsNaracki.Tables(0).Rows(i)
            Dim Broj As Integer = 0
            If Not Veke(i) Then Broj = PrimiStavki("StaNarac", G, dsStavNar, Kl, Nothing)
            Rez.Rows.Add(If(Veke(i), "P", "D"), Pole(G, "Sifra_oe"), Pole(G, "Sifra_Dok"), Pole(G, "Broj_Dok"), If(Veke(i), "Narackata veke postoi", "Primena so " & Broj & " stavki"))
        Next
        dsRezultat = VoDataset(Rez)
        Return False
    End Function

    <Operacija(Ns)>
    Public Function PratiDevKalk(ByVal dsDevKalk As DataSet, ByRef dsRezultat As DataSet) As Boolean
        Dim Rez As DataTable = Odgovor("Status", "Sifra_OE", "Broj_Kalk", "Opis")
        Dim Veke As List(Of Boolean) = Primi("DevKalk", dsDevKalk.Tables(0), "Sifra_OE", "Broj_Kalk")
        For i As Integer = 0 To Veke.Count - 1
            Dim R As DataRow = dsDevKalk.Tables(0).Rows(i)
            Rez.Rows.Add(If(Veke(i), "P", "D"), Pole(R, "Sifra_OE"), Pole(R, "Broj_Kalk"), If(Veke(i), "Kalkulacijata veke postoi", "Primena"))
        Next
        dsRezultat = VoDataset(Rez)
        Return False
    End Function

    <Operacija(Ns)>
    Public Function PratiDokumVoDrBaza(ByVal dsDokumenti As DataSet, ByVal dsStav As DataSet, ByRef dsRezultat As DataSet, ByVal ImeBaza As String, ByVal PSifra_Oe As Integer, ByVal PSifra_Dok As Integer, ByVal PSifra_Kup As String, ByVal PGolMal As String) As Boolean
        ' The documents go into the other firm's tables under that firm's unit, type and customer.
        Dim Zamena As New Dictionary(Of String, Object)
        If PSifra_Oe > 0 Then Zamena("Sifra_oe") = PSifra_Oe
        If PSifra_Dok > 0 Then Zamena("Sifra_Dok") = PSifra_Dok
        If PSifra_Kup <> "" Then Zamena("Sifra_Kup") = PSifra_Kup
        dsRezultat = PrimiDokumenti("Dokr_" & ImeBaza, "Stavr_" & ImeBaza, dsDokumenti, dsStav, Zamena)
        Return False
    End Function

    ''' <summary>Keeps the new headers and their lines; one answer row per header.</summary>
    Private Function PrimiDokumenti(ByVal ImeGl As String, ByVal ImeSt As String, ByVal Glavi As DataSet, ByVal Stavki As DataSet, ByVal Zamena As Dictionary(Of String, Object)) As DataSet
        Dim Rez As DataTable = Odgovor("Status", "Sifra_oe", "Sifra_dok", "Broj_Dok", "Sifra_Prim", "ImaDodatna", "Opis")
        Dim Izvor As DataTable = Glavi.Tables(0)
        Dim Kopija As DataTable = Izvor.Copy()
        If Zamena IsNot Nothing Then
            For Each Par As KeyValuePair(Of String, Object) In Zamena
                If Not Kopija.Columns.Contains(Par.Key) Then Continue For
                Kopija.Columns(Par.Key).ReadOnly = False
                For Each R As DataRow In Kopija.Rows
                    R(Par.Key) = Convert.ChangeType(Par.Value, Kopija.Columns(Par.Key).DataType)
                Next
            Next
        End If
        Dim Veke As List(Of Boolean) = Primi(ImeGl, Kopija, KlucDok)
        For i As Integer = 0 To Veke.Count - 1
            Dim G As DataRow = Izvor.Rows(i)
            Dim Broj As Integer = 0
            If Not Veke(i) Then Broj = PrimiStavki(ImeSt, G, Stavki, KlucDok, Zamena)
            Rez.Rows.Add(If(Veke(i), "P", "D"), Izvorno(G, "Sifra_oe"), Izvorno(G, "Sifra_Dok"), Izvorno(G, "Broj_Dok"), Izvorno(G, "Sifra_Prim"), Izvorno(G, "ImaDodatna"), _
                         If(Veke(i), "Dokumentot veke postoi", "Primen so " & Broj & " stavki"))
        Next
        Return VoDataset(Rez)
    End Function

    ''' <summary>Keeps the lines that belong to header G (same key values); returns how many.</summary>
    Private Function PrimiStavki(ByVal Ime As String, ByVal G As DataRow, ByVal Stavki As DataSet, ByVal Kluc As String(), ByVal Zamena As Dictionary(Of String, Object)) As Integer
        If Stavki Is Nothing OrElse Stavki.Tables.Count = 0 Then Return 0
        Dim Negovi As DataTable = Stavki.Tables(0).Clone()
        For Each C As DataColumn In Negovi.Columns
            C.ReadOnly = False
        Next
        For Each S As DataRow In Stavki.Tables(0).Rows
            Dim Negova As Boolean = True
            For Each K As String In Kluc
                If S.Table.Columns.Contains(K) AndAlso G.Table.Columns.Contains(K) AndAlso Pole(S, K) <> Pole(G, K) Then Negova = False : Exit For
            Next
            If Negova Then Negovi.ImportRow(S)
        Next
        If Zamena IsNot Nothing Then
            For Each Par As KeyValuePair(Of String, Object) In Zamena
                If Not Negovi.Columns.Contains(Par.Key) Then Continue For
                For Each R As DataRow In Negovi.Rows
                    R(Par.Key) = Convert.ChangeType(Par.Value, Negovi.Columns(Par.Key).DataType)
                Next
            Next
        End If
        Primi(Ime, Negovi)
        Return Negovi.Rows.Count
    End Function

    ' ---------------------------------------------------------------- master data sent

    <Operacija(Ns)>
    Public Function PratiKomint(ByVal dsKom As DataSet, ByRef dsRezultat As DataSet, ByRef KojObj As String) As Boolean
        dsRezultat = PrimiMatic("Komint", dsKom.Tables(0), "Sifra_Kup", "")
        KojObj = ""
        Return False
    End Function

    <Operacija(Ns)>
    Public Function PratiKObj(ByVal dsKObj As DataSet, ByRef dsRezultat As DataSet, ByRef KojObj As String) As Boolean
        dsRezultat = PrimiMatic("KObjekti", dsKObj.Tables(0), "Sifra_Kup", "Sifra_Obj")
        KojObj = ""
        Return False
    End Function

    <Operacija(Ns)>
    Public Function PratiArt(ByVal dsArt As DataSet, ByVal dsBar As DataSet, ByRef dsRezultat As DataSet, ByRef KojObj As String) As Boolean
        dsRezultat = PrimiMatic("KatArt", dsArt.Tables(0), "Sifra_Art", "")
        If dsBar IsNot Nothing AndAlso dsBar.Tables.Count > 0 Then Primi("BarKodovi", dsBar.Tables(0))
        KojObj = ""
        Return False
    End Function

    ''' <summary>New rows are added and known ones take the new values; one answer row each.</summary>
    Private Function PrimiMatic(ByVal Ime As String, ByVal Izvor As DataTable, ByVal Kluc1 As String, ByVal Kluc2 As String) As DataSet
        Dim Rez As DataTable = Odgovor("Status", "Broj_Dok", "Sifra_prim", "Opis")
        Dim Veke As List(Of Boolean) = If(Kluc2 = "", Zameni(Ime, Izvor, Kluc1), Zameni(Ime, Izvor, Kluc1, Kluc2))
        For i As Integer = 0 To Veke.Count - 1
            Dim R As DataRow = Izvor.Rows(i)
            Rez.Rows.Add("D", Pole(R, Kluc1), If(Kluc2 = "", "", Pole(R, Kluc2)), If(Veke(i), "Izmenet", "Nov"))
        Next
        Return VoDataset(Rez)
    End Function

    <Operacija(Ns)>
    Public Function VnesiMaticPodSifr(ByVal KojaTabela As String, ByVal dsMatic As DataSet) As Boolean
        Dim T As DataTable = dsMatic.Tables(0)
        Zameni(KojaTabela, T, T.Columns(0).ColumnName)
        Return True
    End Function

    ' ---------------------------------------------------------------- checks before a new master row

    ''' <summary>
    ''' With ProveriDanocen "D", a customer whose tax number is kept under another code is refused
    ''' (ImaVoKomint names it); otherwise the customer is kept.
    ''' </summary>
    <Operacija(Ns)>
    Public Function ProveriKup(ByRef Sifra_Kup As String, ByVal dsKup As DataSet, ByVal SostObj As String, ByRef Poraka As String, ByRef ImaVoKomint As String, ByVal ProveriDanocen As String, ByRef KojObj As String) As Boolean
        Dim Nov As DataRow = dsKup.Tables(0).Rows(0)
        Poraka = "" : ImaVoKomint = "" : KojObj = ""
        If ProveriDanocen = "D" AndAlso Pole(Nov, "Danocen") <> "" Then
            For Each R As DataRow In Tabela("Komint").Rows
                If Pole(R, "Danocen") = Pole(Nov, "Danocen") AndAlso Pole(R, "Sifra_Kup") <> Sifra_Kup Then
                    ImaVoKomint = "Danocniot broj " & Pole(Nov, "Danocen") & " go ima " & Pole(R, "Sifra_Kup") & " " & Pole(R, "ImeKup")
                    Poraka = ImaVoKomint
                    Return False
                End If
            Next
        End If
        Zameni("Komint", dsKup.Tables(0), "Sifra_Kup")
        KojObj = "D"
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ProveriKObj(ByRef Sifra_Kup As String, ByRef Sifra_Obj As Integer, ByVal dsKObj As DataSet, ByVal SostObj As String, ByRef Poraka As String, ByRef KojObj As String) As Boolean
        Zameni("KObjekti", dsKObj.Tables(0), "Sifra_Kup", "Sifra_Obj")
        Poraka = ""
        KojObj = "D"
        Return True
    End Function

    ''' <summary>
    ''' With ProveriBarKod "D", an article whose bar code is kept for another article is refused
    ''' (ImaVoArt names it); otherwise the article and its bar codes are kept.
    ''' </summary>
    <Operacija(Ns)>
    Public Function ProveriArt(ByRef Sifra_Art As String, ByVal dsArt As DataSet, ByVal dsBar As DataSet, ByVal SostObj As String, ByRef Poraka As String, ByRef ImaVoArt As String, ByVal ProveriBarKod As String, ByRef KojObj As String) As Boolean
        Poraka = "" : ImaVoArt = "" : KojObj = ""
        Dim ImaBar As Boolean = dsBar IsNot Nothing AndAlso dsBar.Tables.Count > 0
        If ProveriBarKod = "D" AndAlso ImaBar Then
            Dim Kept As DataTable = Tabela("BarKodovi")
            For Each B As DataRow In dsBar.Tables(0).Rows
                For Each C As DataColumn In B.Table.Columns
                    If String.Equals(C.ColumnName, "Sifra_Art", StringComparison.OrdinalIgnoreCase) OrElse Not Kept.Columns.Contains(C.ColumnName) Then Continue For
                    For Each K As DataRow In Kept.Rows
                        If Pole(K, C.ColumnName) = Pole(B, C.ColumnName) AndAlso Pole(K, C.ColumnName) <> "" AndAlso Pole(K, "Sifra_Art") <> Sifra_Art Then
                            ImaVoArt = "Bar kodot " & Pole(B, C.ColumnName) & " go ima artiklot " & Pole(K, "Sifra_Art")
                            Poraka = ImaVoArt
                            Return False
                        End If
                    Next
                    Exit For
                Next
            Next
        End If
        Zameni("KatArt", dsArt.Tables(0), "Sifra_Art")
        If ImaBar Then Primi("BarKodovi", dsBar.Tables(0))
        KojObj = "D"
        Return True
    End Function

    ' ---------------------------------------------------------------- master data taken

    <Operacija(Ns)>
    Public Function ZemiKomint(ByVal Sifra_Pat As String, ByRef dsKomint As DataSet, ByVal KlkDena As Integer, ByVal SoPodelbi As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String) As Boolean
        dsKomint = Dataset("Komint", Function(R) Ist(R, "Sifra_Pat", Sifra_Pat) AndAlso Ist(R, "Sifra_Grad", Sifra_Grad) AndAlso Ist(R, "Sifra_Reg", Sifra_Reg))
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiKomintPoNovo(ByRef dsKomint As DataSet, ByVal KojObjSaka As String, ByRef KojObjPraka As String) As Boolean
        dsKomint = NePreneseni("Komint", KojObjSaka, "komint")
        KojObjPraka = "CENTRALA"
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiObjekti(ByVal Sifra_Pat As String, ByRef dsKomint As DataSet, ByVal KlkDena As Integer, ByVal SoPodelbi As String, ByVal Sifra_Grad As String, ByVal Sifra_Reg As String) As Boolean
        dsKomint = Dataset("KObjekti", Function(R) Ist(R, "Sifra_Pat", Sifra_Pat) AndAlso Ist(R, "Sifra_Grad", Sifra_Grad) AndAlso Ist(R, "Sifra_Reg", Sifra_Reg))
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiObjektiPoNovo(ByRef dsKObj As DataSet, ByVal KojObjSaka As String, ByRef KojObjPraka As String) As Boolean
        dsKObj = NePreneseni("KObjekti", KojObjSaka, "kobjekti")
        KojObjPraka = "CENTRALA"
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiPodelbi(ByVal KojaTabela As String, ByVal KlkDena As Integer, ByRef dsPodelba As DataSet) As Boolean
        dsPodelba = Dataset(KojaTabela)
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiArtikli(ByRef dsArt As DataSet, ByVal KlkDena As Integer) As Boolean
        dsArt = Dataset("KatArt")
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiArtikliPoNovo(ByRef dsArt As DataSet, ByRef dsBarKodovi As DataSet, ByVal KojObjSaka As String, ByRef KojObjPraka As String) As Boolean
        dsArt = NePreneseni("KatArt", KojObjSaka, "katart")
        Dim Sifri As New HashSet(Of String)
        For Each R As DataRow In dsArt.Tables(0).Rows
            Sifri.Add(Pole(R, "Sifra_Art"))
        Next
        dsBarKodovi = Dataset("BarKodovi", Function(R) Sifri.Contains(Pole(R, "Sifra_Art")))
        KojObjPraka = "CENTRALA"
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiArtikliZaKup(ByRef dsArt As DataSet, ByRef dsBarKodovi As DataSet, ByVal Sifra_Kup As String, ByRef KlkDenovi As Integer) As Boolean
        dsArt = Dataset("KatArt", Function(R) Ist(R, "Sifra_Kup", Sifra_Kup))
        dsBarKodovi = Dataset("BarKodovi")
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiBarKodovi(ByRef dsBarKod As DataSet, ByVal KlkDena As Integer) As Boolean
        dsBarKod = Dataset("BarKodovi")
        Return True
    End Function

    ''' <summary>Records that object KojObj has taken these rows of its KojSifr table.</summary>
    <Operacija(Ns)>
    Public Function OznaciPreneseniMatic(ByVal dsArt As DataSet, ByVal KojObj As String, ByVal KojSifr As String, ByRef BrPreneseni As Integer) As Boolean
        Dim Znaci As DataTable = Odgovor("KojObj", "KojSifr", "Kluc")
        For Each T As DataTable In dsArt.Tables
            For Each R As DataRow In T.Rows
                Znaci.Rows.Add(KojObj, KojSifr.ToLowerInvariant, KlucMatic(KojSifr, R))
            Next
        Next
        Znaci.TableName = "Preneseni"
        Primi("Preneseni", Znaci)
        BrPreneseni = Znaci.Rows.Count
        Return True
    End Function

    Private Function NePreneseni(ByVal Ime As String, ByVal KojObj As String, ByVal KojSifr As String) As DataSet
        Dim Zemeni As New HashSet(Of String)
        For Each Z As DataRow In Tabela("Preneseni").Rows
            If Pole(Z, "KojObj") = KojObj AndAlso Pole(Z, "KojSifr") = KojSifr Then Zemeni.Add(Pole(Z, "Kluc"))
        Next
        Return Dataset(Ime, Function(R) Not Zemeni.Contains(KlucMatic(KojSifr, R)))
    End Function

    Private Shared Function KlucMatic(ByVal KojSifr As String, ByVal R As DataRow) As String
        Select Case KojSifr.ToLowerInvariant
            Case "katart" : Return Pole(R, "Sifra_Art")
            Case "kobjekti" : Return Pole(R, "Sifra_Kup") & "/" & Pole(R, "Sifra_Obj")
            Case Else : Return Pole(R, "Sifra_Kup")
        End Select
    End Function

    ' ---------------------------------------------------------------- reports and financial documents

    <Operacija(Ns)>
    Public Function ZemiZalihi(ByVal Sifra_Pat As String, ByRef dsArt As DataSet) As Boolean
        dsArt = Dataset("Zalihi", Function(R) Ist(R, "Sifra_Pat", Sifra_Pat))
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiNaplata(ByVal Sifra_Pat As String, ByVal KolkuDena As Integer, ByRef dsNapl As DataSet) As Boolean
        dsNapl = Dataset("Naplata", Function(R) Ist(R, "Sifra_Pat", Sifra_Pat))
        Return True
    End Function

    <Operacija(Ns)>
    Public Function ZemiIOS(ByVal Sifra_KupOd As String, ByVal Sifra_KupDo As String, ByVal Sifra_Pat As String, ByRef dsIOS As DataSet, ByVal Sifra_Reg As String, ByVal Sifra_Grad As String) As Boolean
        dsIOS = Dataset("IOS", Function(R) (Sifra_KupOd = "" OrElse String.Compare(Pole(R, "Sifra_Kup"), Sifra_KupOd, StringComparison.OrdinalIgnoreCase) >= 0) AndAlso _
                                           (Sifra_KupDo = "" OrElse String.Compare(Pole(R, "Sifra_Kup"), Sifra_KupDo, StringComparison.OrdinalIgnoreCase) <= 0) AndAlso _
                                           Ist(R, "Sifra_Pat", Sifra_Pat) AndAlso Ist(R, "Sifra_Reg", Sifra_Reg) AndAlso Ist(R, "Sifra_Grad", Sifra_Grad))
        Return True
    End Function

    ''' <summary>The financial documents of the units and types asked for (comma lists, empty for all) not yet marked sent.</summary>
    <Operacija(Ns)>
    Public Function ZemiFinDok(ByVal KoiOE As String, ByVal KoiDok As String, ByVal KojObj As String, ByRef dsFinDok As DataSet, ByRef dsBrisani As DataSet) As Boolean
        Dim Prateni As DataTable = Tabela("PrateniFinDok")
        dsFinDok = Dataset("FinDok", Function(R) VoLista(Pole(R, "Sifra_OE"), KoiOE) AndAlso VoLista(Pole(R, "Sifra_Dok"), KoiDok) AndAlso Najdi(Prateni, R, New String() {}) Is Nothing)
        dsBrisani = Dataset("BrisaniFinDok")
        Return True
    End Function

    <Operacija(Ns)>
    Public Function OznaciPrateniFinDok(ByVal dsFinDok As DataSet, ByRef sRezul As String) As Boolean
        Dim Veke As List(Of Boolean) = Primi("PrateniFinDok", dsFinDok.Tables(0))
        sRezul = "Oznaceni " & Veke.FindAll(Function(V) Not V).Count & " od " & Veke.Count
        Return True
    End Function

    ''' <summary>Deletes a kept document and its lines: Izbrisan "D" when it was there, "N" when not.</summary>
    <Operacija(Ns)>
    Public Function BrisiDokr(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_prim As String, ByVal ImaDod As String, ByRef Izbrisan As String) As Boolean
        Dim Vrednosti As String() = {Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_prim, ImaDod}
        Izbrisan = "N"
        For Each Ime As String In New String() {"Dokr", "Stavr"}
            Dim T As DataTable = Tabela(Ime)
            For i As Integer = T.Rows.Count - 1 To 0 Step -1
                Dim Ist As Boolean = True
                For k As Integer = 0 To KlucDok.Length - 1
                    If Pole(T.Rows(i), KlucDok(k)) <> Vrednosti(k).Trim Then Ist = False : Exit For
                Next
                If Ist Then
                    T.Rows.RemoveAt(i)
                    If Ime = "Dokr" Then Izbrisan = "D"
                End If
            Next
            Zacuvaj(T)
        Next
        Return True
    End Function

    ''' <summary>The rows of the table asked for dated up to DatumDo (all rows when it has no Datum_Dok).</summary>
    <Operacija(Ns)>
    Public Function NajdiKombinacii(ByRef NajdiKoiDokOdKonfig As DataSet, ByVal DatumDo As Date, ByVal ImeTabela As String, ByVal KojObj As String, ByVal TurniVleci As String) As Boolean
        NajdiKoiDokOdKonfig = Dataset(ImeTabela, Function(R) Not R.Table.Columns.Contains("Datum_Dok") OrElse IsDBNull(R("Datum_Dok")) OrElse CDate(R("Datum_Dok")) <= DatumDo)
        Return True
    End Function

    ' ---------------------------------------------------------------- helpers

    ''' <summary>True when no value is asked for, the row has no such column, or the values match.</summary>
    Private Shared Function Ist(ByVal R As DataRow, ByVal Kolona As String, ByVal Vrednost As String) As Boolean
        If Vrednost Is Nothing OrElse Vrednost.Trim = "" OrElse Not R.Table.Columns.Contains(Kolona) Then Return True
        Return String.Equals(Pole(R, Kolona), Vrednost.Trim, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function VoLista(ByVal Vrednost As String, ByVal Lista As String) As Boolean
        If Lista Is Nothing OrElse Lista.Trim = "" Then Return True
        For Each Del As String In Lista.Split(","c)
            If Del.Trim.Trim("'"c) = Vrednost Then Return True
        Next
        Return False
    End Function

    ''' <summary>A column's value as it was sent (the answer carries the sender's own keys back).</summary>
    Private Shared Function Izvorno(ByVal R As DataRow, ByVal Ime As String) As String
        If Not R.Table.Columns.Contains(Ime) Then Return ""
        Return Convert.ToString(R(Ime))
    End Function

    Private Shared Function VoDataset(ByVal T As DataTable) As DataSet
        Dim Ds As New DataSet
        Ds.Tables.Add(T)
        Return Ds
    End Function

End Class
