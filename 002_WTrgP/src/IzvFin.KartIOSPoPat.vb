' Builds and opens a card or IOS report for one partner, optionally narrowed to a Pat code, an org
' unit or group, an account and date ranges. The partner record is loaded first, because its data
' feeds both the plain-text print header (AdresaZaPrint) and a quoted string expression
' (CeliPolinja) that are handed to the report. Filter labels are then collected into ParamOE, and
' a title is chosen from report-field lookups with fixed fallbacks. Finally a stored-procedure
' command is filled, sending DBNull for every empty filter, and passed with all texts to an
' IzvPreglFin form.
Imports System.Data.SqlClient
Imports WTrgP.modPrv
Imports WTrgP.Msg
Imports WTrgP.IzvIfc
Imports WTrgP.IzvPreglFin

Partial Public Class IzvFin
#Region "kartica na IOS za komitent po patnik"
    ''' <summary>
    ''' SifKomint must be non-empty and name an existing partner, or a message is shown and nothing
    ''' runs. Each date string must be empty or parseable by Convert.ToDateTime, and SifOrgEd must
    ''' be empty or an integer, otherwise the conversions below throw. EkranPrinter "G" adds the
    ''' partner header to the print text, and "E" or "G" shows the form.
    ''' </summary>
    Public Shared Sub KartIOSPoPat(ByVal EkranPrinter As String, ByVal SifKomint As String, ByVal SifOrgEd As String, ByVal Konto As String, ByVal DaliIos As DaNe, ByVal KupDob As KupuvacDobavuvac, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal GSifOrgEd As String, ByVal PokojDat As Podreduvanje, ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal PoFaktUpl As String, ByVal SoStavki As DaNe, ByVal Pat As String)
        Dim SemaZaSp As String
        Dim TextNaslov As String
        Dim KoiFriText As String
        Dim ParamOE As String
        Dim BK As New BazaKomint
        Dim GreshkaBK As Greski
        Dim AdresaZaPrint As String
        Dim CeliPolinja As String
        Dim NazivPrebaruvac As String
        Dim TekstKoja As String
        Dim KoiFri As String
        Dim KBankiP As String
        Dim NKartObj As String
        Dim DomKomintFin As IzvIfcKom
        Dim Sql As New SqlClient.SqlCommand
        ' Stays "D" unless SoStavki is Ne, in which case it becomes "N"; it is passed to
        ' KarticaIOS.
        Dim IzdaStavek As String = "D"

        ' Default report object and procedure; NKartObj is replaced with the IOS object when
        ' DaliIos is Da.
        NKartObj = "crKartKomPoPat"
        SemaZaSp = "sp_Kartica_Patnik"
        ParamOE = ""
        AdresaZaPrint = ""
        CeliPolinja = ""
        NazivPrebaruvac = ""
        KoiFri = ""
        ' A value of "K" makes the bank line use the partner's own Ziro/Banka fields; any other
        ' value prefers the first entry of KBankiSite.
        KBankiP = TekParam.ZemiStr("KomBanki_KartIOS")
        DomKomintFin = New IzvIfcKom
        ' The check uses the untrimmed code, while the lookup below trims it.
        If SifKomint = "" Then
            Por("VnKomint")
            Exit Sub
        End If
        If SoStavki = DaNe.Ne Then IzdaStavek = "N"
        '-------------------------------------------------------

        If Not BK.Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, GreshkaBK) Then
            ' Unknown partner: show the message and stop before any report state is built.
            Por("NepozKomint")
            Exit Sub
        End If
        '---------------------------------------------------------------------------
        'printanje podatoci za firmata
        '--------------------------------------------------
        If EkranPrinter = "G" Then
            ' Apostrophes are removed from every header line, and each line ends with vbCrLf.
            AdresaZaPrint = Replace(Trim(BK.Sifra_Kup + " " + BK.ImeKup), "'", "") + vbCrLf
            AdresaZaPrint = AdresaZaPrint + Replace(Trim(BK.Adresa.Trim + " " + BK.Posta.Trim + "  " + BK.SMesto.Trim), "'", "") + vbCrLf
            AdresaZaPrint = AdresaZaPrint + Replace("Tel.: " + BK.Telefon.Trim + " Faks: " + BK.Fax.Trim, "'", "") + vbCrLf
            If KBankiP = "K" Then
                AdresaZaPrint = AdresaZaPrint + Replace("S-ka: " + BK.Ziro.Trim + "  " + BK.Banka.Trim, "'", "") + vbCrLf
            Else
                ' UBound >= 0 means the list has at least one entry; a Nothing or empty list falls
                ' back to Ziro/Banka.
                If BK.KBankiSite IsNot Nothing AndAlso UBound(BK.KBankiSite) >= 0 Then
                    AdresaZaPrint = AdresaZaPrint + Replace("S-ka: " + BK.KBankiSite(0).Smetka.Trim + "  " + BK.KBankiSite(0).ImeBanka.Trim, "'", "") + vbCrLf
                Else
                    AdresaZaPrint = AdresaZaPrint + Replace("S-ka: " + BK.Ziro.Trim + "  " + BK.Banka.Trim, "'", "") + vbCrLf
                End If
            End If

            AdresaZaPrint = AdresaZaPrint + Replace("EDB: " + BK.Danocen.Trim, "'", "") + vbCrLf
        End If
        ' Either bound alone is enough to add the line, and both bounds are always printed. The
        ' label comes from report field "kkDatDokOd" when it is defined, else from fixed text.
        If Not DatDokOd = "" Or Not DatDokDo = "" Then
            Dim PK As IzvIfc.PolinjaReport = Nothing
            If DomKomintFin.NajdiPoleReportIma("kkDatDokOd", PK) Then
                AdresaZaPrint = AdresaZaPrint + PK.Tekst + Konv.DateTimeVoDat(DatDokOd) + " to " + Konv.DateTimeVoDat(DatDokDo) + vbCrLf
            Else
                AdresaZaPrint = AdresaZaPrint + "dokumenti od " + Konv.DateTimeVoDat(DatDokOd) + " do " + Konv.DateTimeVoDat(DatDokDo) + vbCrLf
            End If
        End If
        If Not DatNalOd = "" Or Not DatNalDo = "" Then
            Dim PK As IzvIfc.PolinjaReport = Nothing
            ' Same pattern for order dates, but this line gets no trailing vbCrLf.
            If DomKomintFin.NajdiPoleReportIma("kkDatNalOd", PK) Then
                AdresaZaPrint = AdresaZaPrint + PK.Tekst + Konv.DateTimeVoDat(DatNalOd) + " to " + Konv.DateTimeVoDat(DatNalDo)
            Else
                AdresaZaPrint = AdresaZaPrint + "nalozi od " + Konv.DateTimeVoDat(DatNalOd) + " do " + Konv.DateTimeVoDat(DatNalDo)
            End If
        End If
        ' For the label, a single org unit wins over an org group. Both values are still sent to
        ' the procedure on their own terms further down.
        If Not SifOrgEd = "" Then
            '--------------------------------------------------
            Dim BOE As New BazaOrgEd
            ' A failed lookup adds no label line and gives no message.
            If BOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, GreshkaBK) Then
                ParamOE = SifOrgEd + " " + BOE.ImeOE + vbCrLf
            End If
        ElseIf Not GSifOrgEd = "" Then
            Dim BGO As New BazaGrOrg
            If BGO.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, GreshkaBK) Then
                ParamOE = GSifOrgEd + " " + BGO.ImeGrOrg + vbCrLf
            End If
        End If
        If Not Konto = "" Then
            ' KoiFri is "D" only when an account is given, else "", and it is the last KarticaIOS
            ' argument.
            KoiFri = "D"
            Dim BA As New BazaAnal
            If BA.Podigni(Konto, PodigniOpcii.Postoecki, GreshkaBK) Then
                ParamOE = ParamOE + Konto + " " + BA.ImeAnal + vbCrLf
            End If
        End If
        If Not Pat = "" Then
            Dim BP As New BazaPatnici
            If BP.Podigni(Pat, PodigniOpcii.Postoecki, GreshkaBK) Then
                ParamOE = ParamOE + Pat + " " + BP.Ime + vbCrLf
            End If
        End If
        '------------------------------------------------------------------------------
        'AdresaZaPrint je za podatoci od firma
        '-----------------------------------------------------------------
        NazivPrebaruvac = Trim(BK.Sifra_Kup + " " + BK.ImeKup)
        ' Builds an expression of quoted pieces joined by +Chr(13)+. For code "10" and name "Alfa"
        ' it starts '10 Alfa'+Chr(13)+. Apostrophes are stripped so a piece cannot close its
        ' quotes early.
        CeliPolinja = "'" + Replace(NazivPrebaruvac, "'", "") + "'+Chr(13)+"
        TekstKoja = Replace(Trim(BK.Adresa.Trim + " " + BK.Posta.Trim + "  " + BK.SMesto.Trim), "'", "")
        CeliPolinja = CeliPolinja + "'" + TekstKoja + "'+Chr(13)+"
        TekstKoja = Replace("Tel.: " + BK.Telefon.Trim + " Faks: " + BK.Fax.Trim, "'", "")
        CeliPolinja = CeliPolinja + "'" + TekstKoja + "'+Chr(13)+"
        If KBankiP = "K" Then
            TekstKoja = Replace("S-ka: " + BK.Ziro.Trim + "  " + BK.Banka.Trim, "'", "")
        Else
            If BK.KBankiSite IsNot Nothing AndAlso UBound(BK.KBankiSite) >= 0 Then
                TekstKoja = Replace("S-ka: " + BK.KBankiSite(0).Smetka.Trim + "  " + BK.KBankiSite(0).ImeBanka.Trim, "'", "")
            Else
                TekstKoja = Replace("S-ka: " + BK.Ziro.Trim + "  " + BK.Banka.Trim, "'", "")
            End If
        End If
        CeliPolinja = CeliPolinja + "'" + TekstKoja + "'+Chr(13)+"
        TekstKoja = Replace("EDB: " + BK.Danocen.Trim, "'", "")
        CeliPolinja = CeliPolinja + "'" + TekstKoja + "'"
        ' IOS mode sends KoiFri "N" to the procedure and switches the report object; card mode
        ' sends "S".
        If DaliIos = DaNe.Da Then
            KoiFriText = "N"
            NKartObj = "crPrIOSKom"
            If KupDob = KupuvacDobavuvac.Kupuvac Then
                Dim PK As IzvIfc.PolinjaReport = Nothing
                If DomKomintFin.NajdiPoleReportIma("kkIOSKup", PK) Then
                    ' TextNaslov starts as Nothing, and VB concatenation treats Nothing as an
                    ' empty string, so += gives just the upper-cased field text.
                    TextNaslov += UCase(PK.Tekst)
                Else
                    TextNaslov = "IOS NA KUPUVA^"
                End If
            Else
                Dim PK As IzvIfc.PolinjaReport = Nothing
                If DomKomintFin.NajdiPoleReportIma("kkIOSDob", PK) Then
                    TextNaslov += UCase(PK.Tekst)
                Else
                    TextNaslov = "IOS NA DOBAVUVA^"
                End If
            End If
        Else
            KoiFriText = "S"
            If KupDob = KupuvacDobavuvac.Kupuvac Then
                Dim PK As IzvIfc.PolinjaReport = Nothing
                If DomKomintFin.NajdiPoleReportIma("kkKartKup", PK) Then
                    TextNaslov += UCase(PK.Tekst)
                Else
                    TextNaslov = "KARTICA NA KUPUVA^"
                End If
            Else
                Dim PK As IzvIfc.PolinjaReport = Nothing
                If DomKomintFin.NajdiPoleReportIma("kkKartDob", PK) Then
                    TextNaslov += UCase(PK.Tekst)
                Else
                    TextNaslov = "KARTICA NA DOBAVUVA^"
                End If
            End If
        End If
        ' Only Kupuvac maps to "1"; every other KupDob value maps to "2".
        Dim KupDobText As String
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            KupDobText = "1"
        Else
            KupDobText = "2"
        End If
        With Sql
            ' Runs on the shared connection with the long timeout from TekOpc.
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' The command is a new object, so Clear only ensures the parameter list starts empty
            ' before CommandText is set.
            .CommandText = SemaZaSp
            If KupDobText = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", KupDobText))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlParameter("@KoiFri", KoiFriText))
            '-35****************************************
            '-35****************************************
            If DatDokOd = "" Then
                ' Each empty date bound is sent as SQL NULL. A non-empty bound is converted with
                ' Convert.ToDateTime under the current culture.
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            '-35****************************************************
            '-35****************************************************
            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            '-35****************************************************
            '-35****************************************************
            If DatDospOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
            End If
            If DatDospDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
            End If
            '-35**********************************************************************
            '-35**********************************************************************
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt32 throws FormatException if SifOrgEd is not numeric.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If GSifOrgEd <> "" Then
                ' Sent whenever a group is given, even if SifOrgEd is also set, unlike the label
                ' logic above.
                .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                ' The account code is passed as the raw string, without trimming.
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If
            If Pat <> "" Then
                ' An empty Pat code is sent as NULL, like the other filters.
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Pat))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            End If
        End With  'Sql

        ' The form receives the report object, procedure name, title, the print header, and the
        ' filter labels.
        Dim Frm As New IzvPreglFin(NKartObj, SemaZaSp, TextNaslov, AdresaZaPrint, ParamOE)
        Frm.Text = TextNaslov
        Frm.OutPutNa = EkranPrinter
        ' The filled command goes to the form before KarticaIOS and Startuvaj are called.
        Frm.PostTekRep(Sql)
        ' Besides the command, the form gets six zero amounts, the sort order, DaNe.Ne, the stavki
        ' flag and the display setting "KartKomint_PrikDat". It also receives the quoted header
        ' expression and KoiFri.
        Frm.KarticaIOS(0D, 0D, 0D, 0D, 0D, 0D, PokojDat, DaNe.Ne, IzdaStavek, TekParam.ZemiStr("KartKomint_PrikDat"), CeliPolinja, KoiFri)

        ' Startuvaj runs for every output mode, but only "E" or "G" shows the form afterwards.
        Frm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Frm.Show()
    End Sub   'KartIOSPoPat
#End Region
End Class
