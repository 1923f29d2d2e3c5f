' Builds and opens a price-list report. It picks a Crystal report name, a stored procedure and a
' title from the requested report kind. It then looks up the names of the selected customer,
' supplier, group, subgroup and brands to build header text. It fills a stored-procedure command
' with either item and customer filters or a customer range, sending empty filters as DBNull. The
' command and flags go to an IzvPreglMater form in a fixed order, and the form is then started
' with a language and cross-tab suffix.
Imports System.Data.SqlClient

Partial Public Class IzvMater
    ''' <summary>
    ''' Only the PoKomintent kind uses KomintentDo, and only Skraten puts Kurs in the header. For
    ''' DinamickiGrupiran with an empty KoiKomint, the method shows a message and returns before any
    ''' command or form is built.
    ''' </summary>
    Public Shared Sub PrCenPoKomint(ByVal EkranPrinter As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, ByVal Tarifa As String, ByVal Brand As String, ByVal ZbBrand As String, ByVal KakovRep As KakovReport, ByVal KomintentDo As String, ByVal KojCen As String, ByVal Kurs As Decimal, ByVal Podr As Podreduvanje, ByVal Dob As String, ByVal PrikBarKod As DaNe, ByVal Jazik As String, ByVal KoiKomint As String)
        Dim SqlCom As SqlCommand = New SqlCommand()
        Dim Izv As IzvPreglMater
        Dim Kontrolen As String
        Dim DodNasl As String
        Dim NaslovIzv As String
        Dim Opis2 As String
        Dim Opis3 As String
        Dim PorakaB As Greski
        Dim Vlezen As String
        Dim SqlProc As String
        ' These are the defaults for the plain report, and the KakovRep branches below override
        ' them. Kontrolen ("R" or "S") and Vlezen ("N" or "D") are flags passed to PrCenpoKom.
        Dim CrystalRep As String = "crPrCenPoKomint"
        SqlProc = "sp_PreglCenovnik"
        NaslovIzv = "CENOVNIK NA ARTIKLI"
        DodNasl = ""
        Dim PoGrPodgr As String = ""
        Kontrolen = "R"
        Vlezen = "N"
        Dim Orientacija As String
        Dim Podred As String = "S"
        Dim PrikBK As String = "N"
        Orientacija = "L"
        Dim GrForCross As String = ""
        Dim SifDen As String
        SifDen = TekParam.ZemiStr("sifradenar")

        ' Kontrolen keeps the default report and procedure and only sets the flag to "S".
        ' PoKomintent changes both the procedure and the report. DinamickiGrupiran sets
        ' GrForCross, which is later appended to the Startuvaj argument.
        If KakovRep = KakovReport.Kontrolen Then
            Kontrolen = "S"
        ElseIf KakovRep = KakovReport.Skraten Then
            CrystalRep = "crPrCenPoKomintTez"
            DodNasl = "Kurs: " & Konv.ObjVoStr(Kurs) & vbCrLf
        ElseIf KakovRep = KakovReport.PoKomintent Then
            CrystalRep = "crSpCenPoKomint"
            SqlProc = "sp_PreglKupPoCenovnik"
            NaslovIzv = "SPECIFIKACIJA NA CENOVNICI"
        ElseIf KakovRep = KakovReport.DinamickiGrupiran Then
            CrystalRep = "crCenPoKomintCross"
            NaslovIzv = "SPOREDBA NA CENOVNICI"
            GrForCross = "Cross"
            If KoiKomint = "" Then
                Msg.Por("VnKomint") : Exit Sub
            End If
        End If

        ' Podred is "S" unless sorting is by name ("A"). PrikBK is "N" unless barcodes are shown
        ' ("B"), and it is passed to Prikazi.
        If Podr = Podreduvanje.PoIme Then
            Podred = "A"
        End If
        If PrikBarKod = DaNe.Da Then
            PrikBK = "B"
        End If

        ' A single Komintent takes precedence over the KoiKomint list in the header. Either one
        ' sets Vlezen to "D". A header line is added only when the lookup succeeds, and PorakaB is
        ' not examined afterwards.
        If Komintent <> "" Then
            Dim BazaK As New BazaKomint

            If BazaK.Podigni(Komintent, PodigniOpcii.Postoecki, PorakaB) = True Then
                DodNasl &= "Komintent: " & Komintent & " " & BazaK.ImeKup.Trim & vbCrLf
            End If

            Vlezen = "D"
        ElseIf KoiKomint <> "" Then
            ' Komintent is empty on this branch, so the line shows only the KoiKomint text.
            DodNasl &= "Komintenti: " & Komintent & KoiKomint & vbCrLf
            Vlezen = "D"
        End If
        If Dob <> "" Then
            Dim BazaK As New BazaKomint

            If BazaK.Podigni(Dob, PodigniOpcii.Postoecki, PorakaB) = True Then
                DodNasl &= "Dobavuva~: " & Dob & " " & BazaK.ImeKup.Trim & vbCrLf
            End If
        End If
        ' For PoKomintent, the header ends with the range end "do: ..." and has no line break, so
        ' the item filters are not described. The range start was already added above from
        ' Komintent.
        If KakovRep = KakovReport.PoKomintent Then
            Dim BazaK As New BazaKomint

            If BazaK.Podigni(KomintentDo, PodigniOpcii.Postoecki, PorakaB) = True Then
                DodNasl &= "do: " & KomintentDo & " " & BazaK.ImeKup.Trim
            End If
        Else
            ' Group text goes into DodNasl without a trailing line break. Subgroup, location and
            ' brands go into PoGrPodgr, a separate header string passed to the form constructor.
            If ArtikalOd <> "" Or ArtikalDo <> "" Then
                DodNasl &= "Artikli od " & ArtikalOd & " do " & ArtikalDo & vbCrLf
            End If
            If Grupa <> "" Then
                Dim BazaGr As New BazaGrupi

                If BazaGr.Podigni(Grupa, PodigniOpcii.Postoecki, PorakaB) = True Then
                    DodNasl &= "Grupa: " & Grupa & " " & BazaGr.ImeGrupa
                End If
            End If
            If Podgrupa <> "" Then
                Dim BazaPodg As New BazaPodgrupi

                If BazaPodg.Podigni(Podgrupa, PodigniOpcii.Postoecki, PorakaB) = True Then
                    ' This line uses plain assignment, so PoGrPodgr starts over here. Location and
                    ' brand text are appended after it.
                    PoGrPodgr = "Podgrupa: " & Podgrupa & " " & BazaPodg.ImePodGr & vbCrLf
                End If
            End If
            If Lokacija <> "" Then
                PoGrPodgr &= "Lokacija: " & Lokacija & vbCrLf
            End If
            If Brand <> "" Then
                Dim BazaBr As New BazaBrand
                If BazaBr.Podigni(Brand, PodigniOpcii.Postoecki, PorakaB) = True Then
                    PoGrPodgr &= "Brand: " & Brand & " " & BazaBr.ImeBrend & vbCrLf
                End If
            End If
            If ZbBrand <> "" Then
                Dim BazaBr As New BazaBrand
                If BazaBr.Podigni(ZbBrand, PodigniOpcii.Postoecki, PorakaB) = True Then
                    ' ZbBrand is looked up in the same brand table and is also labeled "Brand:".
                    PoGrPodgr &= "Brand: " & ZbBrand & " " & BazaBr.ImeBrend
                End If
            End If
        End If

        ' Opis2 stays Nothing when no price list is chosen. Opis3 is not assigned in this method,
        ' so Opis23 receives Nothing for it.
        If KojCen <> "" Then
            Opis2 = "Cenovnik: " & KojCen
        End If
        ' The command runs on the shared connection cn with the standard timeout from TekOpc. Its
        ' parameter set must match whichever procedure SqlProc names.
        With SqlCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlProc
            ' Each empty filter is sent as DBNull, so the procedure receives NULL for it.
            If KojCen = "" Then
                .Parameters.Add(New SqlParameter("@KojCenovnik", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KojCenovnik", KojCen))
            End If
            ' sp_PreglCenovnik gets twelve parameters, all item and customer filters.
            ' sp_PreglKupPoCenovnik gets three: the price list plus a customer from/to range.
            If KakovRep <> KakovReport.PoKomintent Then
                If Komintent = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
                End If
                If KoiKomint = "" Then
                    .Parameters.Add(New SqlParameter("@KoiKomint", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiKomint", KoiKomint))
                End If
                If Dob = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Dob))
                End If
                If ArtikalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
                End If
                If ArtikalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
                End If
                If Grupa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
                End If
                If Podgrupa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
                End If
                If Lokacija = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
                End If
                If Tarifa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Tar", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
                End If
                If Brand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value))
                Else
                    ' The brand codes are sent as integers. A non-numeric or out-of-range code
                    ' makes Convert.ToInt32 throw before the report opens.
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
                End If
                If ZbBrand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_ZBrand", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
                End If
            Else
                If Komintent = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", Komintent))
                End If
                If KomintentDo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintentDo))
                End If
            End If
        End With
        ' For this company setting, English output to the screen ("E") uses a separate report
        ' layout.
        If TekParam.FirmaRPT = "PRILENO" Then
            'att language PRILENO
            If EkranPrinter = "E" And (Jazik = "EN") Then
                CrystalRep = "crPrCenPoKomint_EN_PRILENO"
            End If
        End If
        'att language
        If Jazik = "EN" And TekParam.FirmaRPT = "OBBEVIA" Then
            NaslovIzv = "PRODUCTS PRICELIST"
        End If

        ' The order below matters because every call configures the same form before Startuvaj.
        ' The command is handed over through PostTekRep, and screen output ("E" or "G") is shown
        ' only at the end.
        Izv = New IzvPreglMater(CrystalRep, SqlProc, NaslovIzv, DodNasl, PoGrPodgr)
        Izv.Text = NaslovIzv
        Izv.OutPutNa = EkranPrinter
        Izv.Orientacija = Orientacija
        Izv.PostTekRep(SqlCom)
        Izv.JazikZaPec = Jazik
        ' Output target "G" does not get the Opis2/Opis3 description lines.
        If EkranPrinter <> "G" Then
            Izv.Opis23(Opis2, Opis3)
        End If
        Izv.PrCenpoKom(Kontrolen, Vlezen, Kurs, Podred)
        Izv.Prikazi(PrikBK)
        Izv.SifValMK(SifDen)

        ' The Startuvaj argument combines language, company suffix and cross-tab suffix. For
        ' example, "EN" with "G", CijaDevFakt "PRILENO" and DinamickiGrupiran gives
        ' "EN_PRILENOCross". Without a language, or with a target other than "G", it is just
        ' "Cross" or "".
        If Jazik <> "" And EkranPrinter = "G" Then
            ' This check reads the CijaDevFakt parameter, not the FirmaRPT value that chose the
            ' report layout above.
            If TekParam.ZemiStr("CijaDevFakt") = "PRILENO" Then
                'att language PRILENO ("_PRILENO")
                If Jazik = "EN" Then
                    Izv.Startuvaj(Jazik & "_PRILENO" & GrForCross)
                Else
                    Izv.Startuvaj(Jazik & GrForCross)
                End If
                'att language
            Else
                Izv.Startuvaj(Jazik & GrForCross)
            End If
        Else
            Izv.Startuvaj(GrForCross)
        End If
        ' For any target other than "E" or "G", the form is not shown after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If
    End Sub
End Class
