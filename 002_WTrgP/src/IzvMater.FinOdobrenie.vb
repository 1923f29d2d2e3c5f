' Builds and shows or prints the report for one financial approval document, and a separate
' analysis report of approvals filtered by customer, region, date range and sales agent.
' FinOdobrenie first calls sp_Odobrenie_Pregled for its output values (customer, agent code,
' amount, date) and uses them to compose the heading. It then posts that command, a Logo query and
' the per-tariff summary procedure to an IzvPreglMater viewer, in that order. Last it passes the
' layout settings and starts the viewer. AnalFinOdob turns each empty filter into a NULL parameter
' and hands one command to the viewer.
Imports System.Drawing.Printing 'radi pecatenje direkt
Imports System.Drawing.Font
Imports System.Data.SqlClient
Partial Public Class IzvMater

#Region " Fin Odobrenie "
    Public Shared Sub FinOdobrenie(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
                           ByVal SifTipDok As String, ByVal BrDok As String, _
                           ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer)

        ' A copy count of zero or less ends the sub before anything is read or the database is
        ' called.
        If BrojNaKopii < 1 Then Exit Sub
        ' The report name is chosen later from the document type: crFinOdobrenie by default, or
        ' crFinOdobrenieBezDDV when the type has ImaDanok = "N".
        Dim RepName As String = "crFinOdobrenie"
        Dim SpName As String = "sp_Odobrenie_Pregled"
        Const SpName2 As String = "sp_Odobr_SumPregled_PoTar"
        Dim TipVe As String = "ODOBRENIE BR."
        Dim Orientacija As String = "P"
        Dim Header, Footer, NazivDok, Skopje, FullFakt, PoMatBroj As String
        Header = "" : Footer = "" : NazivDok = ""
        Skopje = "" : FullFakt = "" : PoMatBroj = ""
        Dim ImeKomit As String = "" : Dim KupuvacRegion As String = ""
        Dim PoAltArtSif As String = "" : Dim PoAltNazArt As String = ""
        Dim ImaDanok, TipDok, PatRegion, DaliMater As String : ImaDanok = "" : TipDok = "" : PatRegion = "" : DaliMater = ""
        Dim Naslov, Plakja, IznSoBukvi, DoplTekst, MestoDatum, VremePec As String
        IznSoBukvi = "" : DoplTekst = "" : MestoDatum = ""
        Dim ORTipDok, IdPartTar, PartijaTar, Valuta, KursVal, PartTar, PartVal, CijaFakt As String
        Dim ImeReon, OdobrVeze, Probien, Koeficient, Diskont, TotalDanok, SifReon As String
        Dim TekPak, MozniPak, TekTS, AltArtSif, AltNazArt, ArtKomPrav, DoplDopis, ImaIzvoz, ImaRabaten As String
        Dim JSifMat, JImeMat, Faksimil, TekstVoStavka As String
        JSifMat = "" : JImeMat = "" : Faksimil = "" : TekstVoStavka = ""
        Dim IzorNaIzvoz As String = "S" : Dim OpisOdob As String = "N" : Dim ImaValuta As String = "N"
        Dim StaraCena, BruttoMasa, NetoMasa As Decimal
        StaraCena = 0 : BruttoMasa = 0 : NetoMasa = 0
        Dim LogoID, DecimKol, DecimFakt As Integer
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim TipObr As TipObrazec = TipObrazec.Odobrenie
        Dim CmdTekDrom As New System.Data.SqlClient.SqlCommand
        Dim CmdLogo As New System.Data.SqlClient.SqlCommand
        Dim CmdZborGR As New System.Data.SqlClient.SqlCommand
        Dim CmdSumTar As New System.Data.SqlClient.SqlCommand
        Dim AliasAkt As String = "OF"

        Dim SamoBrDok As String = TekParam.ZemiStr("Samo_BrDok")
        Dim PoslePodatok As String = TekParam.ZemiStr("CijaFakt").Trim

        Dim TabKomint As BazaKomint
        Dim TabOrg As New BazaOrgEd
        Dim TabDok As New BazaTipDok
        Dim Greska As Greski

        ' An unknown document type ends the sub silently; Greska is filled but not shown here.
        If Not TabDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then Exit Sub
        ImaDanok = TabDok.ImaDanok
        PatRegion = TabDok.Sifra_Za
        TipDok = TabDok.TipDok
        DaliMater = TabDok.DaliMater
        If ImaDanok = "N" Then RepName = "crFinOdobrenieBezDDV"

        ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric or out-of-range text, so the
        ' organisational unit and document type must fit in a 16-bit integer and BrDok in a 32-bit
        ' one.
        With CmdZborGR
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
             ("@Sifra_OE", System.Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
             ("@Sifra_Dok", System.Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
             ("@Broj_Dok", System.Convert.ToInt32(BrDok)))
            ' These four output parameters carry the heading data back from the procedure; only
            ' @Sifra_Kup has a fixed size, 6 characters.
            .Parameters.Add("@Sifra_Kup", SqlDbType.Char, 6)
            .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output
            .Parameters("@Sifra_Kup").Value = ""
            .Parameters.Add("@Sifra_Pat", System.Data.SqlDbType.Int)
            .Parameters("@Sifra_Pat").Value = System.DBNull.Value
            .Parameters("@Sifra_Pat").Direction = ParameterDirection.Output
            .Parameters.Add("@Dolzi", System.Data.SqlDbType.Decimal)
            .Parameters("@Dolzi").Value = System.DBNull.Value
            .Parameters("@Dolzi").Scale = 4
            .Parameters("@Dolzi").Direction = ParameterDirection.Output
            .Parameters.Add("@Datum_Odob", System.Data.SqlDbType.SmallDateTime)
            .Parameters("@Datum_Odob").Direction = ParameterDirection.Output
            ' The procedure is run here only to read its outputs; the same command object is
            ' posted to the viewer again further down.
            .ExecuteNonQuery()
            ' The customer code is read whenever it came back; with no code, Naslov
            ' stays empty and the approval number in the heading has no code after it.
            If .Parameters("@Sifra_Kup").Value Is System.DBNull.Value Then
                Naslov = ""
            Else
                Naslov = Konv.ObjVoStr(.Parameters("@Sifra_Kup").Value)
            End If
            If .Parameters("@Sifra_Pat").Value Is System.DBNull.Value Then
                Plakja = ""
            Else
                Plakja = Konv.ObjVoStr(.Parameters("@Sifra_Pat").Value)
            End If
            If .Parameters("@Dolzi").Value Is System.DBNull.Value Then
                StaraCena = 0
            Else
                StaraCena = Konv.ObjVoDec(.Parameters("@Dolzi").Value)
            End If
            If .Parameters("@Datum_Odob").Value Is System.DBNull.Value Then
                VremePec = ""
            Else
                ' The approval date is formatted day first, for example 05.03.2024.
                VremePec = Format(.Parameters("@Datum_Odob").Value, "dd.MM.yyyy")
            End If
        End With

        TabKomint = New BazaKomint
        ' Name, address and postal line are joined on three lines only when the customer is found;
        ' otherwise ImeKomit and Footer stay empty.
        If TabKomint.Podigni(Naslov, PodigniOpcii.Postoecki, Greska) Then
            ImeKomit = (TabKomint.ImeKup).Trim() & vbCrLf _
                        & (TabKomint.Adresa).Trim() & vbCrLf _
                        & TabKomint.Posta & " " & TabKomint.SMesto
            Footer = TabKomint.Brizjava
        End If
        ' For example, customer 000123 in region 5 with agent 17 gives "Povikuvawe na broj: 000123
        ' /5 -17"; each suffix is left out when its value is empty.
        NazivDok = "Povikuvawe na broj: " & Naslov
        If TabKomint.Sifra_Reg <> "" Then
            NazivDok += " /" & TabKomint.Sifra_Reg
        End If
        If Not Plakja = "" Then
            NazivDok += " -" & Plakja
        End If
        MestoDatum = "Datum na odobrenie: " & VremePec

        ' The sign is dropped before conversion, so amounts of -1500 and 1500 produce the same
        ' text. StaraCena itself keeps its sign for Fakt.
        IznSoBukvi = UnvFunkcii.IznosSoBukvi(Math.Abs(StaraCena))

        ' The fonts, coordinates, LogoID and document settings passed here are not assigned
        ' anywhere else in this sub. They are next used by the Logo query, Fakt and
        ' FormatFaktLogo.
        NajdiPodZaDok(AliasAkt, System.Convert.ToInt32(SifOrgEd), System.Convert.ToInt32(SifTipDok), _
            ORTipDok, IdPartTar, PartijaTar, Valuta, KursVal, PartTar, PartVal, CijaFakt, _
            ImeReon, OdobrVeze, Probien, Koeficient, Diskont, TotalDanok, _
            Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
            Koord1, Koord2, Koord3, LogoID, TekPak, MozniPak, TekTS, AltArtSif, AltNazArt, ArtKomPrav, _
            DecimKol, DecimFakt, SifReon, Koord4, Koord5, Koord6, Koord7, DoplDopis, ImaIzvoz, _
            0, 0, ImaRabaten, Koord8, "", "", "", "", "", "")

        Dim KomerView As IzvPreglMater
        KomerView = New IzvPreglMater(RepName, SpName, TipVe, ImeKomit, NazivDok)
        KomerView.KolkuKopii = BrojNaKopii
        KomerView.Text = TipVe
        KomerView.OutPutNa = EkranPrinter
        KomerView.Orientacija = Orientacija
        KomerView.IzlezPriPrazen = True
        ' The approval command is handed over with its parameters unchanged. The sub ends before
        ' any subreport is added when the viewer reports an empty table.
        KomerView.PostTekRep(CmdZborGR)
        If KomerView.PraznaTabela Then Exit Sub

        With CmdLogo
            .Connection = cn
            .CommandTimeout = 50
            ' LogoID is an Integer, so the query text holds only its digits. This command keeps a
            ' fixed 50-second timeout instead of TekOpc.TimeOutStd.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikVremePec, MemoGore, MemoDolu from Logo where LogoID=" + CStr(LogoID)
        End With
        KomerView.PostSubReport(CmdLogo, "Logo")

        ' The per-tariff summary uses the same three document keys as the main procedure, and is
        ' registered under the procedure's own name.
        With CmdSumTar
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName2
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
             ("@Sifra_OE", System.Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
             ("@Sifra_Dok", System.Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
             ("@Broj_Dok", System.Convert.ToInt32(BrDok)))
            KomerView.PostSubReport(CmdSumTar, SpName2)
        End With

        ' StaraCena goes in signed here, while the wording above came from its absolute value. The
        ' fixed empty strings and "S"/"N" flags leave those invoice options unused for approvals.
        KomerView.Fakt(Footer.Trim, Faksimil.Trim, StaraCena, JImeMat.Trim, _
                       IzorNaIzvoz, BruttoMasa, OpisOdob, TipObr, ORTipDok, _
                       IdPartTar, PartijaTar, Valuta, KursVal, PartTar, PartVal, _
                       CijaFakt, "", "", Probien, Koeficient, Diskont, TotalDanok, NetoMasa, _
                       IznSoBukvi, MestoDatum, SifReon, "", "", "", "", _
                       ImaValuta, ImaIzvoz, "")
        ' The linking value obtained for this document type is passed on separately after the main
        ' data.
        KomerView.DopOdob(OdobrVeze)
        KomerView.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                Koord1, Koord2, Koord3, TekPak, Koord4, Koord5, Koord6, Koord7, _
                "", 0, 0, Koord8)

        ' Startuvaj is called for every output target, but the window is shown only for targets
        ' "E" and "G".
        KomerView.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then KomerView.Show()
    End Sub
#End Region

#Region " Analitika finansiski odobrenija "
    ''' <summary>
    ''' Each empty string filter is sent to sp_Odobrenie_Analitika as NULL. SoStavki decides whether
    ''' the report lists line items.
    ''' </summary>
    Public Shared Sub AnalFinOdob(ByVal EkranPrinter As String, ByVal Komint As String, _
                                  ByVal DatDokOd As String, ByVal DatDokDo As String, _
                                  ByVal SoStavki As DaNe, ByVal Region As String, _
                                  ByVal SifPat As String, ByVal KomercKako As String)
        Dim CmdZborGR As New System.Data.SqlClient.SqlCommand
        Dim SpName As String = "sp_Odobrenie_Analitika"
        Dim Greska As Greski
        Dim rep As IzvPreglMater
        Dim ImeKup, PoStavki As String : Dim DopHead As String

        ' DopHead first holds the title, which is copied to TitleName; it is then cleared and
        ' reused for the subtitle.
        DopHead = "ANALITIKA NA FINANSISKI ODOBRENIJA"
        Dim RepName As String : Dim TitleName As String : TitleName = DopHead : RepName = "crAnalFinOdobr"
        ImeKup = "" : DopHead = ""
        Dim TabKomint As BazaKomint : Dim TabOrgRegion As BazaGRegion
        Dim TabPatnik As BazaPatnici
        ' Any value other than DaNe.Ne means items are listed.
        PoStavki = "D" : If SoStavki = DaNe.Ne Then PoStavki = "N"

        ' An unknown customer code still filters the query but adds nothing to the heading.
        If Komint <> "" Then
            TabKomint = New BazaKomint
            If TabKomint.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                ImeKup = Komint & " " & TabKomint.ImeKup
            End If
        End If
        ' With no customer but a region, ImeKup starts with a line break, which the Trim at the
        ' viewer call removes.
        If Region <> "" Then
            TabOrgRegion = New BazaGRegion
            If TabOrgRegion.Podigni(Region, PodigniOpcii.Postoecki, Greska) Then
                ImeKup += vbCrLf & " " & TabOrgRegion.ImeRegion
            End If
        End If
        ' The date range enters the subtitle only when the start date is given; DatDokDo is
        ' formatted as well in that case.
        If DatDokOd <> "" Then
            DopHead = "dok. od " & Konv.DateTimeVoDat(DatDokOd) _
                & " do " & Konv.DateTimeVoDat(DatDokDo)
        End If
        ' For example, agent 12 named Petrov with KomercKako "K" adds "12 Petrov(K)" on a new
        ' line; a leading break when no dates were given is removed by DopHead.Trim.
        If SifPat <> "" Then
            TabPatnik = New BazaPatnici
            If TabPatnik.Podigni(SifPat, PodigniOpcii.Postoecki, Greska) Then
                DopHead = DopHead + vbCrLf & SifPat & " " & TabPatnik.Ime & "(" _
                  & KomercKako & ")"
            End If
        End If
        With CmdZborGR
            .Connection = cn
            ' The analysis can span many documents, so it uses the larger TimeOutOgromen setting.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName
            If Komint = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Sifra_Kup", Komint))
            End If
            If Region = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Sifra_Reg", DBNull.Value))
            Else
                ' Region is converted to an integer, while the customer code stays text.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Sifra_Reg", Konv.ObjVoInt(Region)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Datum_Od", System.DBNull.Value))
            Else
                ' Convert.ToDateTime parses the text with the current culture settings.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Datum_Od", System.Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Datum_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                    ("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
            End If
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even on an empty SifPat; only the
            ' chosen value is sent.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                ("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, Konv.ObjVoInt(SifPat))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter _
                ("@KomercKako", IIf(KomercKako = "", DBNull.Value, KomercKako)))
        End With
        rep = New IzvPreglMater(RepName, SpName, TitleName, ImeKup.Trim, DopHead.Trim)
        rep.Text = TitleName
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(CmdZborGR)
        ' The "D"/"N" item flag is set after the command is posted and before the report starts.
        rep.Stavki(PoStavki)
        rep.Startuvaj()
        ' As in FinOdobrenie, only targets "E" and "G" open the viewer window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rep.Show()
    End Sub
#End Region

End Class
