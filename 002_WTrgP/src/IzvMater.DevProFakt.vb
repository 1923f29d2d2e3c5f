' Builds and starts one foreign-currency invoice or dispatch report for a single document,
' identified by organisational unit, document number and document type. The header row from
' sp_PodigniDevNarSite is read first and turned into the heading title, recipient block, document
' number and heading text. The reader is closed before the currency, firm and bank-account lookups
' run on the same connection. The report name is chosen from system parameters, the print form and
' the language. The same item command is then re-pointed at sp_StavkiPoDevNar and handed to
' IzvPreglMater together with a logo subreport, an optional declaration subreport and every text
' parameter, after which the report is started.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Nothing happens when BrojNaKopii is below 1. EkranPrinter is copied to the report's output
    ''' target. PoOpseg suppresses the missing-key and missing-document messages, so that case ends
    ''' silently. DaliPoStilovi = Da replaces whatever report name was chosen with the styled one.
    ''' </summary>
    Public Shared Sub DevProFakt(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal BrDok As String _
                          , ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Int32 _
                          , ByVal KojJazik As String, ByVal SifraDok As String, Optional ByVal DaliPoStilovi As DaNe = DaNe.Ne)
        If BrojNaKopii < 1 Then Exit Sub
        Dim AdresaKup, FirmaAdresa, Dodaten4, Dodaten3, OpisDok, Banka, KojBroj, Bruto, CijaDevNarac As String
        Dim cmdLogo As SqlCommand
        Dim cmdStavki As New SqlCommand
        Dim cmdSmetka As New SqlCommand
        cmdLogo = New SqlCommand
        Dim Datum_Nar, Rok_Dosp As Date
        Dim Danocen As String
        Dim DevIznos As Decimal
        Dim FirmaTelefon As String
        Dim Broj2, Broj1 As Integer
        Dim DevNar_Dekl, FirmaDanocen, Fax As String
        Dim Font7, Font8, Font6, Font3, Font1, Font5, Font2, Font4 As Font
        Dim Izv As IzvPreglMater
        Dim IBAN As String
        Dim DeklPoz, LogoID As Integer
        Dim ImeKup, ImeKup2, FirmaIme, Valuta, Ispratnica, IspZemja, Dodaten5, KojaFirma, KojaSmetka, Koleti, Primac As String
        Dim Koord4, Koord5, Koord6, Koord7, Koord8, Koord2, Koord1, Koord3 As Koordinati
        Dim Kurs, PostaMesto, FirmaMesto As String
        Dim OrgEd As BazaOrgEd
        Dim TipNar As BazaTipNar
        Dim Naslov, Neto, Opis, Opis2, Opis3 As String
        Dim Greska As Greski
        Dim OznakaObr, Paleti, DaliPaleta, DopOpis, Paritet, Dodaten7, PatPodatoci, FraPodr, PrefixFri, IznPrevoz, Prikaz As String
        Dim Dodaten8, Dodaten2, Dodaten1, Dodaten9, SamoBrDok, PrefBr, TipDok, SifraNar, Patnik, KojaVal, ImeSP As String
        ' This default name is used only when the keys are present, and even then it is replaced a
        ' few lines further down.
        Dim RepIme As String = "crDevProFakt"
        ImeSP = "sp_StavkiPoDevNar"
        Dim OpisMZT, LogoOpis, Smetka As String
        Dim Orientacija As String = "P"
        Primac = ""
        OpisDok = ""
        OrgEd = New BazaOrgEd
        TipNar = New BazaTipNar
        ImeKup = ""
        ImeKup2 = ""
        AdresaKup = ""
        PostaMesto = ""
        Dim SufixFri, Swift As String
        Dim dr As SqlDataReader
        Dim Tekst1, Tekst2, Tekst3, Tekst4, Tekst5, Tekst6, Dodaten6, TekstPosle, TekstPred, Telefon, FirmaFax, UslPlakanje As String
        Dim Broj4, Broj3 As Integer
        Dim Vozilo As String
        Dim Zemja As String = ""
        KojBroj = " "
        FraPodr = "S"
        PrefixFri = ""
        KojaSmetka = ""
        TekstPosle = ""
        TekstPred = ""
        Valuta = "EUR"
        KojaVal = ""
        ' The trimmed value picks the report variant as a name suffix and also turns on the VINC,
        ' MZT and OBBEVIA branches below.
        CijaDevNarac = TekParam.ZemiStr("CijaDevNarac").Trim()
        IspZemja = ""
        SifraNar = ""
        PrefBr = "No "
        SamoBrDok = TekParam.ZemiStr("Samo_BrDok")
        DevIznos = 0
        KojaFirma = TekParam.KojaFirma.Trim()
        Telefon = ""
        Fax = ""
        Patnik = ""
        Danocen = ""
        Ispratnica = ""
        Paritet = ""
        UslPlakanje = ""
        PatPodatoci = ""
        Opis3 = ""
        Opis2 = ""
        OznakaObr = ""
        ' The column-display string gets flags appended, for example "V" becomes "V,P,D" when both
        ' the pallet and declared-article settings are "D".
        Prikaz = TekParam.ZemiStr("PrikVol_DevNar")
        DaliPaleta = TekParam.ZemiStr("Dali_Paleta")
        If DaliPaleta = "D" Then
            Prikaz &= ",P"
        End If
        If TekParam.DaliDeklArt = "D" Then
            Prikaz &= ",D"
        End If
        DevNar_Dekl = TekParam.ZemiStr("DevNar_Dekl").Trim()
        OpisMZT = ""
        DopOpis = ""
        SifOrgEd = SifOrgEd.Trim()
        BrDok = BrDok.Trim()
        ' An empty key with PoOpseg set falls through to the end without output or message. If all
        ' keys are present, SifOrgEd and BrDok must still parse as Int16 and Int32 further down,
        ' or Convert throws.
        If SifOrgEd = "" Or BrDok = "" Or SifraDok = "" Then
            If Not PoOpseg Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            ' If the document type cannot be loaded, OznakaObr stays empty and KojObrazec is left
            ' as passed.
            If TipNar.Podigni(SifraDok, PodigniOpcii.Postoecki, Greska) Then
                OznakaObr = TipNar.Oznaka_Obrazec
                ' AndAlso binds tighter than OrElse, so the switch happens only when the caller
                ' passed Nisto and the type either carries no values (DaliVredn "N") or carries
                ' quantities (DaliKolic "D").
                If TipNar.DaliVredn = "N" AndAlso KojObrazec = TipObrazec.Nisto OrElse TipNar.DaliKolic = "D" AndAlso KojObrazec = TipObrazec.Nisto Then
                    KojObrazec = TipObrazec.IspratnicaBezVrednost
                End If
            End If
            ' Example: CijaDevNarac "VINC" gives "crDevProFaktVINC", and the no-value form gives
            ' "crDevProFaktBezVrednVINC".
            RepIme = "crDevProFakt" & CijaDevNarac
            TipDok = "F"
            FraPodr = Konv.ObjVoStr(TekParam.FraPodr)
            PrefixFri = TekParam.PrefixFri
            SufixFri = TekParam.SufixFri
            If KojObrazec <> TipObrazec.Faktura AndAlso KojObrazec = TipObrazec.IspratnicaBezVrednost Then
                RepIme = "crDevProFaktBezVredn" & CijaDevNarac
            End If
            ' Empty or "E" means no suffix, and any other language adds an upper-case suffix. For
            ' example "r" turns "crDevProFaktVINC" into "crDevProFaktVINC_R".
            If KojJazik <> "" AndAlso KojJazik <> "E" Then
                RepIme = RepIme & "_" & KojJazik.ToUpper()
            End If
            Dim ValBaza As BazaValuti
            Dim cmdDekl As SqlCommand
            Dim Rezerva4, Rezerva3, Rezerva2, Rezerva1 As String
            ' cmdStavki is used twice. First it reads the header row, and then it is re-pointed at
            ' the item procedure and given to the report without being executed here.
            With cmdStavki
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDevNarSite"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Broj_DevN", Convert.ToInt32(BrDok)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Konv.ObjVoInt(SifraDok)))
                dr = .ExecuteReader()
                If dr.Read() Then
                    ' Only "R" uses a fixed title and ignores the stored Naslov. Both "R" and "M"
                    ' change the number prefix from "No " to "br. ", which must happen before
                    ' KojBroj is built.
                    If KojJazik = "R" Then
                        Naslov = "Faktura  (s~et)"
                        PrefBr = "br. "
                    ElseIf KojJazik = "M" Then
                        Naslov = UCase(Convert.ToString(dr("Naslov")))
                        PrefBr = "br. "
                    Else
                        Naslov = UCase(Convert.ToString(dr("Naslov")))
                    End If
                    Opis = Konv.ObjVoStr(dr("Opis"))
                    SifraNar = Konv.ObjVoStr(dr("Sifra_Nar"))
                    KojaSmetka = Konv.ObjVoStr(dr("KojaSmetka"))
                    Banka = Konv.ObjVoStr(dr("Banka"))
                    Koleti = Konv.ObjVoStr(dr("Koleti"))
                    Bruto = Konv.ObjVoStr(dr("Bruto"))
                    Neto = Konv.ObjVoStr(dr("Neto"))
                    Swift = Konv.ObjVoStr(dr("Swift"))
                    Vozilo = Konv.ObjVoStr(dr("Vozilo"))
                    TekstPosle = Konv.ObjVoStr(dr("TekstPosle"))
                    TekstPred = Konv.ObjVoStr(dr("TekstPred"))
                    Paleti = Konv.ObjVoStr(dr("Paleti"))
                    Paritet = Konv.ObjVoStr(dr("Paritet")).Trim()
                    UslPlakanje = Konv.ObjVoStr(dr("Usl_Plakanje")).Trim()
                    IspZemja = Konv.ObjVoStr(dr("IspZemja"))
                    DevIznos = Konv.ObjVoDec(dr("DevIznos"))
                    Kurs = Konv.ObjVoStr(dr("Kurs"))
                    Telefon = Konv.ObjVoStr(dr("Telefon")).Trim()
                    ' Labels are added only to non-empty values, so a missing phone, fax or VAT
                    ' number leaves no stray caption.
                    If Telefon <> "" Then
                        Telefon = "Tel.: " & Telefon
                    End If
                    Fax = Konv.ObjVoStr(dr("Fax")).Trim()
                    If Fax <> "" Then
                        Fax = "Fax: " & Fax
                    End If
                    Danocen = Convert.ToString(dr("Danocen")).Trim()
                    If Danocen <> "" Then
                        ' The VAT text starts with a line break so it can be appended directly to
                        ' the VINC recipient block.
                        Danocen = vbCrLf & "Vat No.: " & Danocen
                    End If
                    Patnik = Konv.ObjVoStr(dr("Sifra_Pat")).Trim()
                    If Patnik <> "" Then
                        Patnik = Patnik & "  " & Konv.ObjVoStr(dr("ImePat")).Trim()
                    End If
                    ' Only for company code MIA, three more lines with address, phones and e-mail
                    ' are added after the contact person's name.
                    If KojaFirma = "MIA" Then
                        PatPodatoci = PatPodatoci & vbCrLf & Konv.ObjVoStr(dr("PatAdresa")).Trim() & ", " & Konv.ObjVoStr(dr("PatSMesto")).Trim()
                        PatPodatoci = PatPodatoci & vbCrLf & Konv.ObjVoStr(dr("PatTelefon")).Trim() & ", " & Konv.ObjVoStr(dr("PatTelMobil")).Trim()
                        PatPodatoci = PatPodatoci & vbCrLf & Konv.ObjVoStr(dr("PatEMail")).Trim()
                    End If
                    Ispratnica = Konv.ObjVoStr(dr("Ispratnica")).Trim()
                    IznPrevoz = Konv.ObjVoStr(dr("Izn_Prevoz")).Trim()
                    ' TipDok is always "F" in this branch, so the customer fields are always
                    ' filled. Language "R" takes the alternative name and address, and an empty
                    ' column keeps the earlier empty value.
                    If TipDok = "F" Then
                        If KojJazik = "R" Then
                            If Convert.ToString(dr("Alt_ImeKup")).Trim() <> "" Then
                                ImeKup = Convert.ToString(dr("Alt_ImeKup")).Trim()
                            End If
                            If Convert.ToString(dr("Alt_Adresa")).Trim() <> "" Then
                                AdresaKup = Convert.ToString(dr("Alt_Adresa")).Trim()
                            End If
                        Else
                            If Convert.ToString(dr("ImeKup")).Trim() <> "" Then
                                ImeKup = Convert.ToString(dr("ImeKup")).Trim()
                            End If
                            If Convert.ToString(dr("Adresa")).Trim() <> "" Then
                                AdresaKup = Convert.ToString(dr("Adresa")).Trim()
                            End If
                        End If
                        If Convert.ToString(dr("ImeKup2")).Trim() <> "" Then
                            ImeKup2 = Convert.ToString(dr("ImeKup2")).Trim()
                        End If
                        ' Example: Posta "1000" and SMesto "Skopje" give "1000  Skopje". If only
                        ' one is present, the outer Trim removes the double space.
                        If Not Convert.ToString(dr("Posta")).Trim() = "" Or Not Convert.ToString(dr("SMesto")).Trim() = "" Then
                            PostaMesto = (Convert.ToString(dr("Posta")).Trim() & "  " & Convert.ToString(dr("SMesto"))).Trim()
                        End If
                        Zemja = Convert.ToString(dr("Zemja"))
                    End If
                    Datum_Nar = Convert.ToDateTime(dr("Datum_Nar"))
                    ' The due date is the order date plus the day count, for example the 10th of
                    ' March plus 30 days gives the 9th of April. A null Rok_Dosp makes
                    ' Convert.ToInt16 throw.
                    Rok_Dosp = DateAdd(DateInterval.Day, Convert.ToInt16(dr("Rok_Dosp")), Datum_Nar)
                    ' Example, with empty prefix and suffix parameters: unit "5", type "12" and
                    ' number "340" give "No 5-12/340", or "br. 5-12/340" for R or M. With
                    ' Samo_BrDok "D" only "340" is shown.
                    If SamoBrDok <> "D" Then
                        KojBroj = PrefBr & PrefixFri & SifOrgEd.Trim() & "-" & SifraDok & "/" & BrDok & SufixFri
                    Else
                        KojBroj = BrDok
                    End If
                    KojaVal = Konv.ObjVoStr(dr("KojaVal"))
                    ' For MZT the description is kept out of the heading and passed to the report
                    ' as its own parameter.
                    If CijaDevNarac = "MZT" Then
                        OpisMZT = Opis
                    Else
                        OpisDok = Opis & vbCrLf
                    End If
                    If KojJazik = "M" Then
                        OpisDok = OpisDok & "Po: " & Convert.ToString(dr("Sifra_Kup")) & vbCrLf
                    Else
                        OpisDok = OpisDok & "Ref. No.: " & Convert.ToString(dr("Sifra_Kup")) & vbCrLf
                    End If
                    ' The delivery date line appears only for report firm SWL and only when
                    ' Dat_Ocek converts to a non-blank string.
                    If TekParam.FirmaRPT = "SWL" AndAlso Konv.ObjVoStr(dr("Dat_Ocek")).Trim() <> "" Then
                        OpisDok = OpisDok & "Delivery Date: " & Convert.ToString(Format(dr("Dat_Ocek"), "dd/MM/yyyy")) & vbCrLf
                    End If
                    ' The reader must be closed here, because every later command uses the same
                    ' connection cn, and an open reader on it blocks other commands.
                    dr.Close()
                    ' Valuta keeps "EUR" when the document has no currency code or the lookup
                    ' fails.
                    If KojaVal <> "" Then
                        ValBaza = New BazaValuti
                        If ValBaza.Podigni(KojaVal, PodigniOpcii.Postoecki, Greska) Then
                            Valuta = ValBaza.ImeVal
                        End If
                    End If
                    ' VINC gets a compact block with the place and country on one line, followed
                    ' by phone, fax and VAT. Other customers get five fixed lines, and empty
                    ' values stay as blank inner lines because the later Trim only strips the
                    ' ends.
                    If CijaDevNarac = "VINC" Then
                        Primac = ImeKup & vbCrLf & AdresaKup & vbCrLf & PostaMesto.Trim() & ", " & Zemja.Trim()
                        If Telefon <> "" OrElse Fax <> "" Then
                            Primac = Primac & vbCrLf & (Telefon & vbCrLf & Fax).Trim()
                        End If
                        Primac &= Danocen
                    Else
                        Primac = ImeKup & vbCrLf & ImeKup2 & vbCrLf & AdresaKup & vbCrLf & PostaMesto & vbCrLf & Zemja
                    End If
                    If KojJazik = "R" Then
                        OpisDok = OpisDok & "Data: " & Convert.ToString(Format(Datum_Nar, "dd/MM/yyyy")).Trim() & vbCrLf
                    ElseIf KojJazik = "M" Then
                        OpisDok = OpisDok & "Datum: " & Convert.ToString(Format(Datum_Nar, "dd/MM/yyyy")).Trim() & vbCrLf
                    Else
                        OpisDok = OpisDok & "Date: " & Convert.ToString(Format(Datum_Nar, "dd/MM/yyyy")).Trim() & vbCrLf
                    End If
                    ' The exchange-rate line reads, for example, "1 EUR = 61.5 DEN", with Kurs
                    ' inserted as read.
                    OpisDok = OpisDok & "1 " & Trim(UCase(Valuta)) & " = " & Kurs & " DEN"
                    If Ispratnica <> "" Then
                        OpisDok = OpisDok & "         " & Ispratnica
                    End If
                    If Patnik <> "" Then
                        If KojJazik = "M" Then
                            Opis3 = Opis3 & vbCrLf & "Lice za kontakt: " & Patnik & vbCrLf & PatPodatoci.Trim()
                        Else
                            Opis3 = Opis3 & vbCrLf & "Contact person: " & Patnik & vbCrLf & PatPodatoci.Trim()
                        End If
                    End If
                    If IznPrevoz <> "" Then
                        ' Opis3 is trimmed before the transport line is appended, so an empty
                        ' Opis3 does not leave a leading blank line.
                        Opis3 = Opis3.Trim() & vbCrLf & "Transport: " & IznPrevoz & " " & Trim(UCase(Valuta))
                    End If
                    ' This must follow all the appends above. For OBBEVIA the heading is reduced to
                    ' the date alone, dropping the description, reference, rate and delivery note.
                    ' The contact and transport text is cleared as well.
                    If CijaDevNarac = "OBBEVIA" Then
                        If KojJazik = "S" OrElse KojJazik = "M" Then
                            OpisDok = "Datum: " & Convert.ToString(Format(Datum_Nar, "dd/MM/yyyy")).Trim()
                        Else
                            OpisDok = "Date: " & Convert.ToString(Format(Datum_Nar, "dd/MM/yyyy")).Trim()
                        End If
                        Opis3 = ""
                    End If
                Else
                    ' When the header row is missing, the reader is closed and the method ends
                    ' before any report object is created.
                    If Not PoOpseg Then
                        Msg.Por("NemaDok")
                    End If
                    dr.Close()
                    Exit Sub
                End If
                ' Same three keys, new procedure. ImeSP is also passed to the report constructor,
                ' so the two must stay in step.
                .CommandText = ImeSP
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Broj_DevN", Convert.ToInt32(BrDok)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Konv.ObjVoInt(SifraDok)))
            End With
            If TipDok = "F" Then
                Rezerva1 = ""
                Rezerva2 = ""
                Rezerva3 = ""
                Rezerva4 = ""
                ' FirmaIme, the firm address fields, the Tekst, Font and Koord values and LogoID
                ' are not set anywhere else in this method, so their later values come from this
                ' call. Banka goes in holding the header value.
                NajdiPodZaDok("DN", Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifraDok), FirmaIme, FirmaAdresa, FirmaMesto, Smetka, Banka, FirmaTelefon, FirmaFax, FirmaDanocen, Tekst1, Tekst2, Tekst3, Tekst4, Tekst5, Tekst6, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, LogoID, LogoOpis, Dodaten1, Dodaten2, Dodaten3, Dodaten4, Dodaten5, Broj1, Broj2, Dodaten6, Koord4, Koord5, Koord6, Koord7, Dodaten7, Dodaten8, Broj3, Broj4, Dodaten9, Koord8, Rezerva4, Rezerva3, Rezerva2, Rezerva1, DopOpis, "")
            End If
            ' When the document names a bank account, its row from BankSmetki replaces Smetka,
            ' Banka and Swift. Smetka ends with ", " so the bank name follows on the same line,
            ' and a non-empty IBAN goes on a new line under Swift.
            If KojaSmetka.Trim() <> "" Then
                With cmdSmetka
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd()
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", KojaSmetka))
                    .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))
                    dr = .ExecuteReader()
                    If dr.Read() Then
                        Smetka = Convert.ToString(dr("Smetka")).Trim() & ", "
                        Banka = Convert.ToString(dr("Banka")).Trim()
                        Swift = Convert.ToString(dr("Swift"))
                        IBAN = Konv.ObjVoStr(dr("IBAN")).Trim()
                        If IBAN <> "" Then
                            Swift = Swift & vbCrLf & IBAN
                        End If
                    End If
                End With
                ' The reader is closed whether or not a row was found, so cn is free for the
                ' report commands.
                dr.Close()
            End If
            If DaliPoStilovi = DaNe.Da Then
                RepIme = "crDevProFaktStil"
            End If
            ' Trim removes the leading and trailing line breaks left by the appends above, for
            ' example when Opis is empty.
            Izv = New IzvPreglMater(RepIme, ImeSP, Naslov, Primac.Trim(), OpisDok.Trim())
            Izv.KolkuKopii = BrojNaKopii
            Izv.Text = Naslov
            Izv.OutPutNa = EkranPrinter
            Izv.Orientacija = Orientacija
            ' The report receives the item command as its main data source, now set to
            ' sp_StavkiPoDevNar.
            Izv.PostTekRep(cmdStavki)
            With cmdLogo
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd()
                ' The logo row, together with its display switches, is selected by the LogoID
                ' obtained from the firm-data call.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & LogoID
            End With
            Izv.PostSubReport(cmdLogo, "Logo")
            DeklPoz = Array.IndexOf(DevNar_Dekl.Split(","c), SifraDok)
            ' The declaration subreport and the Podreduvanje call happen only for the no-value
            ' dispatch form, and only when DevNar_Dekl is exactly "D".
            If KojObrazec = TipObrazec.IspratnicaBezVrednost AndAlso DevNar_Dekl = "D" Then
                cmdDekl = New SqlCommand
                With cmdDekl
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutGolem()
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Clear()
                    .CommandText = "sp_PodigniDeklArtZaDevNar"
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlParameter("@Broj_DevN", Convert.ToInt32(BrDok)))
                    .Parameters.Add(New SqlParameter("@Sifra_Nar", Konv.ObjVoInt(SifraDok)))
                End With
                Izv.PostSubReport(cmdDekl, "sp_PodigniDeklArtZaDevNar")
                Izv.Podreduvanje(FraPodr)
            End If
            ' The heading values collected above are passed in order. TekstPosle goes where the
            ' firm's first text would otherwise appear, and Tekst1 is not passed.
            Izv.DevProFakt(KojBroj, "", FraPodr, Valuta, FirmaIme, FirmaAdresa, FirmaMesto, Smetka, Banka, FirmaTelefon, FirmaFax, FirmaDanocen, TekstPosle, Tekst2, Tekst3, Tekst4, Tekst5, Tekst6, Koleti, Bruto, Neto, Swift, Vozilo, OpisMZT, Paleti, Dodaten6, TekstPred, DevIznos, Dodaten8)
            Izv.DevProFakt2(Paritet, UslPlakanje)
            Izv.Opis23(Opis2.Trim(), Opis3.Trim())
            Izv.OznObr(OznakaObr)
            Izv.Prikazi(Prikaz)
            Izv.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, LogoOpis, Koord4, Koord5, Koord6, Koord7, "", Broj3, Broj4, Koord8)
            ' Startuvaj comes after every data source and parameter is set. The form is shown only
            ' for output targets "E" and "G".
            Izv.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                Izv.Show()
            End If
        End If
    End Sub

End Class
