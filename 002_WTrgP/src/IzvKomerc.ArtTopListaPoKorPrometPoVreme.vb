' Two shared report routines of IzvKomerc, both following the same path. Each turns the caller's
' filter arguments into two header texts by loading the matching records (org unit, partner,
' supplier, user card, articles, groups) and keeping only those that load. Each then builds a
' stored-procedure SqlCommand on the shared connection cn, sending DBNull for every empty filter.
' The command and texts go to an IzvPreglKomerc form in a fixed order: PostTekRep, then Startuvaj,
' then Show, which runs only for output "E" or "G".
Imports WTrgP.Varijabli
Imports WTrgP.Konstanti
Imports WTrgP.ProcedInterf
Imports WTrgP.modLM
Imports WTrgP.modPrv


Imports ADODB
Imports System.Data.SqlClient

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Partial Public Class IzvKomerc

#Region " Routini"

    ''' <summary>
    ''' Builds the top list from user card turnover, either per article or per user. Org unit,
    ''' period, partner and supplier go into UslovOrgEd. User, article range, group and subgroup go
    ''' into UslovKor. The report template name is derived from the sort order and PoArtikl.
    ''' </summary>
    Public Shared Sub ArtTopListaPoKor(ByVal EkranPrinter As String, ByVal OrgEd As String, _
    ByVal DatOd As String, ByVal DatDo As String, _
    ByVal Kom As String, ByVal Dob As String, ByVal Nacin As String, ByVal Kor As String, _
    ByVal ArtOd As String, ByVal Artdo As String, _
    ByVal Gr As String, ByVal Podg As String, ByVal Podr As PodreduvanjeKomerc, _
    ByVal PrikStavki As Boolean, ByVal PoArtikl As DaNe)

        Dim Izvestaj As IzvPreglKomerc

        Dim CmdIzv As System.Data.SqlClient.SqlCommand = New SqlCommand
        Dim CmdParUsl As System.Data.SqlClient.SqlCommand = New SqlCommand
        Dim PasivnMagacin As System.Data.SqlClient.SqlParameter

        Dim UslovOrgEd As String
        Dim UslovKor As String

        Dim NazivNaRep As String
        Dim NazivNaRepSP As String

        Dim TipKor As String

        Dim NazivNaRepCR As String
        Dim PodrSTR As String
        Dim PrikStavkiSTR As String

        Dim Upsri As Greski


        NazivNaRepCR = "crArtTopListaKartKor"

        NazivNaRepSP = "sp_KartProm_Analitika"
        NazivNaRep = "TOP LISTA NA ARTIKLI (promet od korisni~ki kartici)"

        ' TipKor both decides how the user card is looked up below and is sent unchanged as
        ' @KorSoOe.
        TipKor = TekParam.ZemiStr("KorSoOE")

        UslovOrgEd = ""
        UslovKor = ""


        ' Any ordering other than PoKolic yields "V", not only an explicit value ordering.
        PodrSTR = Konv.ObjVoStr(IIf(Podr = PodreduvanjeKomerc.PoKolic, "K", "V"))

        PrikStavkiSTR = Konv.ObjVoStr(IIf(PrikStavki = True, "D", "N"))


        ' Example: with PoKolic and PoArtikl = Da the template is crArtTopListaKartKorK; with
        ' PoArtikl = Ne it becomes crArtTopListaKartKorKK, and with a non-quantity order
        ' crArtTopListaKartKorVV.
        If PoArtikl = DaNe.Da Then
            NazivNaRepCR = NazivNaRepCR + PodrSTR

        Else
            NazivNaRep = "TOP LISTA NA KORISNICI (promet od korisni~ki kartici)"
            NazivNaRepCR = NazivNaRepCR + PodrSTR + PodrSTR
        End If


        If OrgEd <> "" Then
            Dim pOE As BazaOrgEd

            pOE = New BazaOrgEd
            ' When Podigni returns False the line is simply left out of the header; Upsri is
            ' handed over but never inspected here.
            If pOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Upsri) Then
                UslovOrgEd = "Org. ed.: " & OrgEd & " " & pOE.ImeOE & vbNewLine
            End If
        End If


        ' The period line appears only when both dates are given, although each date still goes to
        ' the procedure on its own; Convert.ToDateTime throws on text it cannot parse.
        If Not DatOd = "" And Not DatDo = "" Then
            UslovOrgEd = UslovOrgEd & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") _
            & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbNewLine
        End If


        If Kom <> "" Then
            Dim pKom As BazaKomint

            pKom = New BazaKomint
            If pKom.Podigni(Kom, PodigniOpcii.Postoecki, Upsri) Then
                UslovOrgEd = UslovOrgEd & "Kominent: " & Kom & " " & pKom.ImeKup
            End If
        End If


        If Dob <> "" Then
            Dim pDobavuvac As BazaKomint

            pDobavuvac = New BazaKomint
            If pDobavuvac.Podigni(Dob, PodigniOpcii.Postoecki, Upsri) Then
                UslovOrgEd = UslovOrgEd & "Dobavuva`: " & Dob & " " & pDobavuvac.ImeKup
            End If
        End If


        If Kor <> "" Then
            Dim pKorKartici As BazaKartKor

            pKorKartici = New BazaKartKor

            ' With TipKor "D" or a given org unit, the card is loaded under OrgEd, which is empty
            ' in the "D" case without one. Otherwise it is loaded under org unit "1"; for example
            ' Kor "5" with no OrgEd and TipKor "N" calls Podigni("1", "5", ...).
            If TipKor = "D" OrElse OrgEd <> "" Then

                If pKorKartici.Podigni(OrgEd, Kor, PodigniOpcii.Postoecki, Upsri) Then
                    UslovKor = UslovKor & "Korisnik: " & Kor & " " & pKorKartici.ImeKor
                End If

                If OrgEd <> "" Then
                    Dim pOE As BazaOrgEd

                    pOE = New BazaOrgEd
                    If pOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Upsri) Then
                        UslovKor = UslovKor & "Org. ed.: " & OrgEd & " " & pOE.ImeOE
                    End If

                End If

            Else

                If pKorKartici.Podigni("1", Kor, PodigniOpcii.Postoecki, Upsri) Then

                    UslovKor = UslovKor & "Korisnik: " & Kor & " " & pKorKartici.ImeKor

                End If

            End If

        End If

        ' The newline is added even when no user was named; the later Trim removes it if nothing
        ' follows.
        UslovKor = UslovKor & vbNewLine

        If ArtOd <> "" Then
            Dim pArtOd As BazaArtikl
            pArtOd = New BazaArtikl

            If pArtOd.Podigni(ArtOd, PodigniOpcii.Postoecki, Upsri) Then
                UslovKor = UslovKor & "od " & ArtOd & " " & pArtOd.ImeArt
            End If
        End If

        If Artdo <> "" Then
            Dim pArtdo As BazaArtikl
            pArtdo = New BazaArtikl
            If pArtdo.Podigni(Artdo, PodigniOpcii.Postoecki, Upsri) Then
                UslovKor = UslovKor & " do " & Artdo & " " & pArtdo.ImeArt
            End If
        End If

        If Gr <> "" Then
            Dim pGr As BazaGrupi

            pGr = New BazaGrupi
            If pGr.Podigni(Gr, PodigniOpcii.Postoecki, Upsri) Then
                UslovKor = UslovKor & vbNewLine & Gr & " " & pGr.ImeGrupa
            End If
        End If

        If Podg <> "" Then
            Dim pPodg As BazaPodgrupi

            pPodg = New BazaPodgrupi
            If pPodg.Podigni(Podg, PodigniOpcii.Postoecki, Upsri) Then
                UslovKor = UslovKor & vbNewLine & Podg & " " & pPodg.ImePodGr & vbNewLine
            End If
        End If

        ' Parameters are named, and each empty argument becomes DBNull, so the procedure treats
        ' that filter as absent. OrgEd and Nacin go through Konv.ObjVoInt and the dates through
        ' Konv.ObjVoDate; the other codes are passed as text.
        With CmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure

            .CommandText = NazivNaRepSP

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Ska_Od", DBNull.Value))

            Else
                .Parameters.Add(New SqlParameter("@Datum_Ska_Od", Konv.ObjVoDate(DatOd)))

            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Ska_Do", DBNull.Value))

            Else
                .Parameters.Add(New SqlParameter("@Datum_Ska_Do", Konv.ObjVoDate(DatDo)))

            End If

            If Kom = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))

            End If

            If Dob = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Dob))

            End If

            If Nacin = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nac", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nac", Konv.ObjVoInt(Nacin)))

            End If

            ' IIf returns Object, so the parameter type is inferred from either DBNull or the
            ' string.
            .Parameters.Add(New SqlParameter("@Sifra_Kor", _
            IIf(Kor = "", DBNull.Value, Kor)))


            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If Artdo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Artdo))
            End If

            If Gr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            End If

            If Podg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            End If

            ' The fixed "K" for @SifrarnikArtOd is sent by both routines in this class.
            .Parameters.Add(New SqlParameter("@SifrarnikArtOd", "K"))

            .Parameters.Add(New SqlParameter("@KorSoOe", IIf(TipKor = "", DBNull.Value, TipKor)))

        End With

        ' Trim strips the leading and trailing newlines that the condition building can leave.
        Izvestaj = New IzvPreglKomerc(NazivNaRepCR, NazivNaRepSP, _
        NazivNaRep, UslovOrgEd.Trim, UslovKor.Trim)

        Izvestaj.Text = NazivNaRep
        Izvestaj.OutPutNa = EkranPrinter
        ' The command must be attached before Startuvaj, which is the step that runs the report.
        Izvestaj.PostTekRep(CmdIzv)

        ' Prikazi receives "D" or "N" from PrikStavki before the report is started.
        Izvestaj.Prikazi(PrikStavkiSTR)

        Izvestaj.Startuvaj()

        ' For any other EkranPrinter value the form is prepared and started but not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If

    End Sub

    ''' <summary>
    ''' Turnover over time. Only the supplier, the period and the register number reach the header
    ''' texts. Many more filters are sent to rk_PrometPoVreme, and their descriptive labels are
    ''' gathered separately through IzvPreglOpisi. The template name is fixed instead of being
    ''' derived from the options.
    ''' </summary>
    Public Shared Sub PreglPrometPoVreme(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal SiteDat As Boolean, _
    ByVal DatOd As Date, ByVal DatDo As Date, ByVal Komint As String, ByVal BrKasa As String, _
                                         ByVal TipSka As String, ByVal NaPolaSat As Boolean, _
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal DelImeArt As String, ByVal Grupa As String, _
    ByVal Podg As String, ByVal Brend As String, ByVal ZBrend As String, _
    ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, ByVal ADrugo4 As String, _
    ByVal ADrugo5 As String, ByVal ADrugo6 As String, ByVal ADrugo7 As String, _
    ByVal Dob As String, ByVal PoArtikal As Boolean, ByVal ZbZaPeriod As DaNe)

        Dim CmdIzv As System.Data.SqlClient.SqlCommand = New SqlCommand

        Dim Izvestaj As IzvPreglKomerc
        Dim IzvOpisi As IzvPreglOpisi

        Dim NazivNaRep As String
        Dim NazivNaRepSP As String
        Dim NazivPomBaza As String
        Dim NazivReportVoTH As String

        Dim UslovOrgEd As String
        Dim UslovKor As String
        Dim UslovTipSka As String
        Dim UslovKomint As String

        Dim PoArtikalSTR As String

        Dim PorProm As Integer
        Dim QtyOpis() As String

        Dim Upsri As Greski

        NazivNaRepSP = "rk_PrometPoVreme"
        NazivNaRep = "PREGLED NA PROMET PO VREME"
        NazivReportVoTH = "crNemaTakov"

        UslovKor = ""
        UslovOrgEd = ""
        UslovTipSka = ""
        UslovKomint = ""

        PoArtikalSTR = Konv.ObjVoStr(IIf(PoArtikal = True, "D", "N"))

        If Dob <> "" Then
            Dim pSif As BazaKomint
            pSif = New BazaKomint

            If pSif.Podigni(Dob, PodigniOpcii.Postoecki, Upsri) Then
                UslovOrgEd = UslovOrgEd & "Dobavuva`: " & Dob & " " & pSif.ImeKup
            End If
        End If

        ' The period text is built only when SiteDat is False. Its labels come from resOpisi and
        ' the dates from Konv.ObjVoDate.
        If Not SiteDat Then UslovKor = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) _
        & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)

        ' When no period precedes it, this line starts with a newline, which the Trim in the
        ' report constructor removes.
        If BrKasa <> "" Then UslovKor = UslovKor & vbNewLine & resOpisi.GetStrRob("kasa") _
        & " " & BrKasa

        With CmdIzv
            .Connection = cn
            ' This routine uses TimeOutGolem, while the top list uses TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()

            .CommandText = NazivNaRepSP

            ' Any org unit that Konv.TxtVoInt gives as zero or less is sent as DBNull; for example
            ' "0" means no org unit filter.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Konv.TxtVoInt(OrgEd) <= 0, DBNull.Value, Konv.ObjVoInt(OrgEd))))

            ' With SiteDat both dates go as DBNull, and DatOd and DatDo are ignored even when they
            ' hold values.
            If SiteDat Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If

            .Parameters.Add(New SqlParameter("@BrKasa", _
            IIf(BrKasa = "", DBNull.Value, Konv.ObjVoInt(BrKasa))))

            If TipSka.Trim = "" Then
                .Parameters.Add(New SqlParameter("@TipSmetka", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipSmetka", TipSka))
            End If

            .Parameters.Add(New SqlParameter("@Sifra_Klient", _
            IIf(Komint = "", DBNull.Value, Komint)))

            ' @NaPolaSat is added only when requested. Otherwise it is left out, and the
            ' procedure's own default for it applies.
            If NaPolaSat Then .Parameters.Add(New SqlParameter("@NaPolaSat", "D"))

            .Parameters.Add(New SqlParameter("@Kto", _
            IIf(Dob = "", DBNull.Value, Dob)))

            .Parameters.Add(New SqlParameter("@ImeArtDel", IIf(DelImeArt = "", DBNull.Value, DelImeArt)))
            .Parameters.Add(New SqlParameter("@Sifra_ArtOd", _
            IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_ArtDo", _
            IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", _
            IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", _
            IIf(Podg = "", DBNull.Value, Podg)))
            ' The brand, secondary brand and ADrugo codes are sent as integers through
            ' Konv.ObjVoInt, unlike the article, group and subgroup codes, which stay text.
            .Parameters.Add(New SqlParameter("@Sifra_Drg", _
            IIf(Brend = "", DBNull.Value, Konv.ObjVoInt(Brend))))
            .Parameters.Add(New SqlParameter("@Sifra_Drg1", _
            IIf(ZBrend = "", DBNull.Value, Konv.ObjVoInt(ZBrend))))
            .Parameters.Add(New SqlParameter("@ADrugo1", _
            IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlParameter("@ADrugo2", _
            IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", _
            IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", _
            IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", _
            IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New SqlParameter("@ADrugo6", _
            IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New SqlParameter("@ADrugo7", _
            IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))

            .Parameters.Add(New SqlParameter("@SifrarnikArtOd", "K"))
            ' The flag is inverted: ZbZaPeriod = Da sends "N", and any other value sends "D".
            .Parameters.Add(New SqlParameter("@PoDenovi", IIf(ZbZaPeriod = DaNe.Da, "N", "D")))

        End With

        Izvestaj = New IzvPreglKomerc(NazivReportVoTH, NazivNaRepSP, _
        NazivNaRep, UslovOrgEd.Trim, UslovKor.Trim)
        ' Marks the report as carrying the descriptive label array that is assigned below.
        Izvestaj.ImaFlaOpisi = True

        IzvOpisi = New IzvPreglOpisi
        ' PopolniOpisi takes every filter in a fixed positional slot, and most slots here are
        ' empty or DaNe.Ne. Only the org unit, article range, client, group, subgroup, brand and
        ' ADrugo1 through ADrugo5 are filled. QtyOpis starts as Nothing, and this is the only call
        ' that receives it before it is handed to FlaOpisi.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", "", "", "", "", "", "", "", "", "", ArtOd, ArtDo, _
        Komint, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podg, _
        DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brend, DaNe.Ne, "", "", DaNe.Ne, "", "", _
        DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", ADrugo1, DaNe.Ne, "", ADrugo2, DaNe.Ne, "", ADrugo3, _
        DaNe.Ne, "", ADrugo4, DaNe.Ne, "", ADrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", _
        DaNe.Ne, "", QtyOpis, "", "")
        Izvestaj.FlaOpisi = QtyOpis

        Izvestaj.Text = NazivNaRep
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.PostTekRep(CmdIzv)

        ' No Prikazi call precedes the start here, unlike in the top list routine.
        Izvestaj.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If

    End Sub


#End Region

End Class
