' Builds stored-procedure commands for style, scanned-order and weekly reports and shows them in
' an IzvPreglAfter grid. Each public method fills in its parameters and passes the command to
' Prikazi, which creates the window, applies the Excel settings and starts it. Every command runs
' on the shared connection cn. Most reports open as non-modal windows. IzborLista opens the window
' modally so it can read the chosen list back, and KreirajLista reads the scanned-order procedure
' itself to write a new style list through BazaTenokStilList.
Imports System.Data.SqlClient
Imports WTrgP.OfficeExcel.ExcelGenerator

''' <summary>
''' Izvestai za stilovi, skenirani naracki i nedelnite Excel izvestai (IzvPreglAfter). Izvestaite so
''' ExcelParam se pokazuvaat vo grid; koga exp_excel_tivko e "D" se izvezuvaat vo Excel vo tisina, vo
''' Pateka so imeto na izvestajot.
''' </summary>
Public Class IzvAfter

    ''' <summary>
    ''' Every command uses the shared connection cn with the long timeout from TekOpc, so any report
    ''' may run longer than the default. Nothing here opens or closes the connection.
    ''' </summary>
    Private Shared Function NovaKomanda(ByVal ImeProc As String) As SqlCommand
        Dim Komanda As New SqlCommand
        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
        End With
        Return Komanda
    End Function

    ''' <summary>Parametarot se prakja samo koga ima vrednost.</summary>
    Private Shared Sub DodajAkoIma(ByVal Komanda As SqlCommand, ByVal ImeParam As String, ByVal Vrednost As String)
        ' In VB an empty string and Nothing both compare equal to "", so either one leaves the
        ' parameter out of the call entirely instead of sending an empty value.
        If Vrednost <> "" Then Komanda.Parameters.Add(New SqlParameter(ImeParam, Vrednost))
    End Sub

    ''' <summary>
    ''' Go pokazuva izvestajot vo grid. So Pateka (ne Nothing) listot i datotekata go dobivaat imeto
    ''' na izvestajot; bez nea ostanuva ona sto go postavil povikot.
    ''' </summary>
    Private Shared Function Prikazi(ByVal Komanda As SqlCommand, ByVal Naslov As String, ByVal Opis As String, _
                                    ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String) As IzvPreglAfter
        ' Only a real Pateka renames the sheet and save file. For example, Pateka "\Izv\" and
        ' title "ZALIHA PO STIL" give the file name "\Izv\ZALIHA PO STIL". An empty Pateka gives
        ' just the title, and Nothing keeps the caller's names.
        If Pateka IsNot Nothing Then
            ExcelParam.ImeSheet = Naslov
            ExcelParam.AutoSaveAsFileName = Pateka & Naslov
        End If
        Dim rep As New IzvPreglAfter(IzvPreglOpst.ImeRptKojStoGoNema(), Komanda.CommandText, Naslov, Opis, "")
        rep.Text = Naslov
        rep.OutPutNa = "G"
        ' Any value other than "D" leaves ExcelParamOpc unset, so the report only shows in the
        ' grid and nothing is exported.
        If ExpExcelTivko = "D" Then rep.ExcelParamOpc = ExcelParam
        ' The command is handed over before Startuvaj, so the report starts with these parameters.
        rep.PostTekRep(Komanda)
        rep.Startuvaj()
        Return rep
    End Function

    Private Shared Function Period(ByVal DatOd As Date, ByVal DatDo As Date) As String
        ' The dates are formatted with ToShortDateString, so the description follows the current
        ' culture's short date format.
        Return "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString
    End Function

    Private Shared Function KomandaSkenNar(ByVal OrgEd As String, ByVal Nar As String, ByVal Broj As String) As SqlCommand
        Dim Komanda As SqlCommand = NovaKomanda("sp_zal_skennar_art")
        Komanda.Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd))
        Komanda.Parameters.Add(New SqlParameter("@Sifra_Nar", Nar))
        Komanda.Parameters.Add(New SqlParameter("@Broj_Nar", Broj))
        Return Komanda
    End Function

    ''' <summary>Skeniranite artikli na edna naracka.</summary>
    Public Shared Sub SkanNar_Art(ByVal OrgEd As String, ByVal Nar As String, ByVal Broj As String)
        ' This is a default ExcelParamStru. Because ExpExcelTivko is "", Prikazi never applies it.
        Dim Prazen As ExcelParamStru
        Prikazi(KomandaSkenNar(OrgEd, Nar, Broj), "SKENIRANI ARTIKLI", OrgEd & "-" & Nar & "/" & Broj, "", Prazen, Nothing).Show()
    End Sub

    ''' <summary>
    ''' Od stilovite na skeniranata naracka pravi nova lista na stilovi (posledniot broj + 1), po
    ''' redosled na prvoto pojavuvanje. True i brojot na listata samo koga se zapisani site stilovi.
    ''' </summary>
    Public Shared Function KreirajLista(ByVal OrgEd As String, ByVal Nar As String, ByVal Broj As String, ByRef BrojLista As Integer) As Boolean
        Dim Posledna As Integer
        ' If the last list number cannot be read, nothing is queried or written.
        If Not BazaTenokStilList.DajPoslStilLista(Posledna) Then Return False

        Dim Tabela As New DataTable
        Try
            ' Fill opens and closes the shared connection itself when it is closed. It runs the
            ' same procedure and parameters that SkanNar_Art shows.
            Dim Adapter As New SqlDataAdapter(KomandaSkenNar(OrgEd, Nar, Broj))
            Adapter.Fill(Tabela)
        Catch ex As Exception
            ' A failed read is shown to the user and ends the method with False.
            MsgBox(ex.Message)
            Return False
        End Try

        Dim Stilovi As New List(Of String)
        For Each Red As DataRow In Tabela.Rows
            Dim Stil As String = Konv.ObjVoStr(Red("Stil")).Trim
            ' Styles are trimmed, and blanks and repeats are dropped while first-seen order is
            ' kept. For example, rows "A", "B", "A", " " give A then B.
            If Stil <> "" AndAlso Not Stilovi.Contains(Stil) Then Stilovi.Add(Stil)
        Next
        ' An order with no styles writes nothing and returns False.
        If Stilovi.Count = 0 Then Return False

        ' One server date is taken and used for every row of the new list.
        Dim Datum As Date = DatVre.DatumNaServerot(True)
        For k As Integer = 0 To Stilovi.Count - 1
            ' Positions run from 1 to n. The first failed save returns False: rows already saved
            ' stay, and BrojLista is left unchanged.
            If Not BazaTenokStilList.ZacuvajStilListi(Posledna + 1, Stilovi(k), k + 1, Datum) Then Return False
        Next
        ' For example, if the last list is 41, every row is saved as list 42 and BrojLista is 42.
        BrojLista = Posledna + 1
        Return True
    End Function

    ''' <summary>Stilovite na edna lista.</summary>
    Public Shared Sub StilLista(ByVal BrojLista As String)
        Dim Komanda As SqlCommand = NovaKomanda("sp_zal_stillista")
        ' The text list number is converted to an integer before it is sent as @Broj_Lista.
        Komanda.Parameters.Add(New SqlParameter("@Broj_Lista", Konv.TxtVoInt(BrojLista)))
        Dim Prazen As ExcelParamStru
        Prikazi(Komanda, "LISTA NA STILOVI " & BrojLista, "", "", Prazen, Nothing).Show()
    End Sub

    ''' <summary>Indeksot na listite; BrojLista e listata izbrana vo gridot ("" koga nema izbor).</summary>
    Public Shared Sub IzborLista(ByRef BrojLista As String)
        Dim Prazen As ExcelParamStru
        Dim rep As IzvPreglAfter = Prikazi(NovaKomanda("sp_zal_indexlista"), "INDEKS NA LISTI", "", "", Prazen, Nothing)
        ' The window is shown modally so the user can pick a list. The choice is read only after
        ' it closes.
        rep.ShowDialog()
        BrojLista = rep.Broj_Lista_Dobiena
    End Sub

    ''' <summary>Kartica po stil; so SoZaliha (od pregledot na zaliha) bez period.</summary>
    Public Shared Sub PregKartStil(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, _
                                   ByVal SoZaliha As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, ByVal OrgEd As String, _
                                   ByVal PodgGr As String, ByVal Prik As String, ByVal Stil As String)
        Dim Komanda As SqlCommand = NovaKomanda("sp_PregKartStil")
        DodajAkoIma(Komanda, "@Sifra_OE", OrgEd)
        DodajAkoIma(Komanda, "@Sifra_Podg", PodgGr)
        DodajAkoIma(Komanda, "@Stil", Stil)
        Komanda.Parameters.Add(New SqlParameter("@Prikaz", Prik))
        Dim Opis As String = ""
        ' With SoZaliha neither date is sent and the description stays empty.
        If Not SoZaliha Then
            Komanda.Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            Komanda.Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            Opis = Period(DatOd, DatDo)
        End If
        Prikazi(Komanda, "KARTICA PO STIL", Opis, ExpExcelTivko, ExcelParam, Pateka).Show()
    End Sub

    ''' <summary>Zaliha po stil; ListaBroj i ProcZgol vazat za namaluvanjeto na ceni po lista.</summary>
    Public Shared Sub PregZalStil(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, _
                                  ByVal OrgEd As String, ByVal PodgGr As String, ByVal Prik As String, ByVal KojaZal As KojaZaliha, _
                                  ByVal Stil As String, ByVal ListaBroj As Integer, ByVal ProcZgol As Decimal, ByVal PrikCena As String)
        Dim Komanda As SqlCommand = NovaKomanda("sp_PregZalStil")
        DodajAkoIma(Komanda, "@Sifra_OE", OrgEd)
        DodajAkoIma(Komanda, "@Sifra_Podg", PodgGr)
        DodajAkoIma(Komanda, "@Stil", Stil)
        Komanda.Parameters.Add(New SqlParameter("@Prikaz", Prik))
        ' Kako kaj zalihata: S ne-nula, N negativni, P pozitivni, 0 nula; site bez parametar.
        Select Case KojaZal
            Case KojaZaliha.NeNula : Komanda.Parameters.Add(New SqlParameter("@Koi_Artikli", "S"))
            Case KojaZaliha.Negativni : Komanda.Parameters.Add(New SqlParameter("@Koi_Artikli", "N"))
            Case KojaZaliha.Pozitivni : Komanda.Parameters.Add(New SqlParameter("@Koi_Artikli", "P"))
            Case KojaZaliha.Nula : Komanda.Parameters.Add(New SqlParameter("@Koi_Artikli", "0"))
        End Select
        ' The list number and percentage are always sent, even when they are zero.
        Komanda.Parameters.Add(New SqlParameter("@Broj_Lista", ListaBroj))
        Komanda.Parameters.Add(New SqlParameter("@ProcZgol", ProcZgol))
        DodajAkoIma(Komanda, "@PrikCena", PrikCena)
        Prikazi(Komanda, "ZALIHA PO STIL", "", ExpExcelTivko, ExcelParam, Pateka).Show()
    End Sub

    ''' <summary>Artikli bez prodazba vo periodot, so zalihata na DatZal.</summary>
    Public Shared Sub NulaProdazba(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, _
                                   ByVal DatOd As Date, ByVal DatDo As Date, ByVal DatZal As Date, ByVal PrikArt As DaNe, _
                                   ByVal Grupa As String, ByVal Podgr As String, ByVal Kom As String, ByVal Brand As String, _
                                   ByVal Lok As String, ByVal Div As String, ByVal OrgEd As String, ByVal ArtOd As String, ByVal ArtDo As String)
        Dim Komanda As SqlCommand = NovaKomanda("sp_NulaProdazba")
        With Komanda.Parameters
            .Add(New SqlParameter("@Datum_Od", DatOd))
            .Add(New SqlParameter("@Datum_Do", DatDo))
            .Add(New SqlParameter("@Datum_Zal", DatZal))
            ' DaNe.Da is sent as "D". Any other value is sent as "N".
            .Add(New SqlParameter("@PrikArt", If(PrikArt = DaNe.Da, "D", "N")))
        End With
        DodajAkoIma(Komanda, "@Sifra_Gr", Grupa)
        DodajAkoIma(Komanda, "@Sifra_Podg", Podgr)
        DodajAkoIma(Komanda, "@Sifra_Kup", Kom)
        DodajAkoIma(Komanda, "@Brand", Brand)
        DodajAkoIma(Komanda, "@Lokacija", Lok)
        DodajAkoIma(Komanda, "@Sifra_Div", Div)
        DodajAkoIma(Komanda, "@Sifra_OE", OrgEd)
        DodajAkoIma(Komanda, "@Sifra_Art_Od", ArtOd)
        DodajAkoIma(Komanda, "@Sifra_Art_Do", ArtDo)
        Prikazi(Komanda, "NULA PRODAZBA", Period(DatOd, DatDo), ExpExcelTivko, ExcelParam, Pateka).Show()
    End Sub

    ''' <summary>Zaliha po artikli za web servisot; listot i datotekata gi dava povikot.</summary>
    Public Shared Sub WS_ArtZal(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru)
        ' Pateka is Nothing, so the caller's sheet and file names are kept.
        Prikazi(NovaKomanda("sp_WS_ArtZal"), "WS ART ZAL", "", ExpExcelTivko, ExcelParam, Nothing).Show()
    End Sub

    Public Shared Sub SpecPromPoArt(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, ByVal DatOd As Date)
        Dim Komanda As SqlCommand = NovaKomanda("sp_SpecPromPoArt")
        Komanda.Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
        ' The description is only the start date, because the procedure takes no end date.
        Prikazi(Komanda, "SPEC PROMET PO ART", DatOd.ToShortDateString, ExpExcelTivko, ExcelParam, Pateka).Show()
    End Sub

    ''' <summary>Nedelnite izvestai: ista organizaciona edinica i period (kako vo PodgExcelAfter.ExportVoTxt).</summary>
    Private Shared Sub NedelenIzv(ByVal ImeProc As String, ByVal Naslov As String, ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, _
                                  ByVal Pateka As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal OrgEd As String)
        Dim Komanda As SqlCommand = NovaKomanda(ImeProc)
        ' All three parameters are always sent, even when OrgEd is empty, unlike the optional ones
        ' that go through DodajAkoIma.
        Komanda.Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd))
        Komanda.Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
        Komanda.Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
        Prikazi(Komanda, Naslov, Period(DatOd, DatDo), ExpExcelTivko, ExcelParam, Pateka).Show()
    End Sub

    Public Shared Sub AFSTOP20(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal OrgEd As String)
        ' The four weekly reports differ only in procedure and title. With a Pateka, the title
        ' also names the sheet and the saved file.
        NedelenIzv("sp_SYRINEX_Top20", "AF STOP 20", ExpExcelTivko, ExcelParam, Pateka, DatOd, DatDo, OrgEd)
    End Sub

    Public Shared Sub SalesReturn31(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal OrgEd As String)
        NedelenIzv("sp_SalesReturn31", "SALES RETURN 31", ExpExcelTivko, ExcelParam, Pateka, DatOd, DatDo, OrgEd)
    End Sub

    Public Shared Sub CategoryWiseSales(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal OrgEd As String)
        NedelenIzv("sp_CategoryWiseSales", "CATEGORY WISE SALES", ExpExcelTivko, ExcelParam, Pateka, DatOd, DatDo, OrgEd)
    End Sub

    Public Shared Sub WeeklySalesReport(ByVal ExpExcelTivko As String, ByVal ExcelParam As ExcelParamStru, ByVal Pateka As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal OrgEd As String)
        NedelenIzv("sp_syrinex_wsr", "WEEKLY SALES REPORT", ExpExcelTivko, ExcelParam, Pateka, DatOd, DatDo, OrgEd)
    End Sub

End Class
