' Holds two shared report routines that each turn string filters into a stored-procedure
' SqlCommand on the shared connection cn, mapping blank filters to DBNull, and hand it to an
' IzvPreglMater form. PromPerAktArtikli reports article turnover over a period, with an optional
' comparison period, and builds its title and subtitle by looking up supplier and article names.
' PecSki3Vo1 prints selected documents in the crSmetki_3_1 layout: it reads header settings for
' document type "SM" through NajdiPodZaDok and attaches a Logo subreport selected by the LogoID
' obtained there. In both routines the command is passed with PostTekRep before Startuvaj, and the
' form is shown only when the output code is "E" or "G".
Partial Public Class IzvMater

    'Izvestai so pregled po art promet za dobavuvac reg.
    Public Shared Sub PromPerAktArtikli(ByVal EkranPrinter As String, _
             ByVal DatOd As String, ByVal DatDo As String, ByVal Dobav As String, ByVal SoDanok As DaNe, _
             ByVal ZbPoArt As DaNe, ByVal Sifra_TipC As String, _
             ByVal DaliSporedba As Boolean, ByVal DatSporedbaOd As String, ByVal DatSporedbaDo As String, _
             ByVal ArtOd As String, ByVal ArtDo As String, _
             ByVal Orged As String, ByVal GrOrg As String)
        ' This value goes into the first IzvPreglMater constructor argument, the same slot where
        ' PecSki3Vo1 passes its report name RepName.
        Dim daliImaStavki As String = "crNemaTakov"
        Dim SqlSpr As String = "sp_PrometArt_OdPerCenovnik"
        Dim MtblName As String = "PROMET VO PERIOD ZA AKTIVNI ARTIKLI"
        Dim Potitle As String = ""
        'drugi opcioni naslovi
        Dim par1 As String = "" 'dobavuvac 
        Dim SqlCm As New SqlClient.SqlCommand
        Dim SoDDV As String = "D"
        Dim DDVtext As String = ""

        ' GG is handed to every Podigni lookup below; a failed lookup only leaves that part out of
        ' the subtitle and does not stop the report.
        Dim GG As Greski


        ' SoDDV starts as "D" and becomes "N" only when tax is excluded; it is sent unchanged as
        ' @SoDDV.
        If SoDanok = DaNe.Ne Then
            SoDDV = "N"
        End If
        ' DDVtext is passed to Startuvaj: "ZART" when grouping by article, otherwise an empty
        ' string.
        If ZbPoArt = DaNe.Da Then
            DDVtext = "ZART"
        End If

        ' The period line uses dd/MM/yyyy and ends with vbCrLf, so a comparison line added below
        ' starts on a new line of the title.
        If DatOd <> "" Then
            Potitle = "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & _
            Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If
        If DaliSporedba Then
            Potitle = Potitle & "sporedba od " & Format(Convert.ToDateTime(DatSporedbaOd), "dd/MM/yyyy") & " do " & _
            Format(Convert.ToDateTime(DatSporedbaDo), "dd/MM/yyyy") & vbCrLf
        End If
        ' par1 becomes the subtitle; the supplier line is written only when Podigni finds an
        ' existing record with that code.
        If Dobav <> "" Then
            Dim bk As New BazaKomint
            If bk.Podigni(Dobav, PodigniOpcii.Postoecki, GG) Then
                par1 = "Dobavuva~: " & Dobav & " " & bk.ImeKup
            End If
        End If


        ' Each article-range line begins with vbCrLf so it sits below the supplier line. With both
        ' codes the text reads "od <code> <name> do <code> <name>". The "do" part is appended even
        ' if the ArtOd lookup failed.
        If ArtOd <> "" Then
            Dim ba As New BazaArtikl
            If ba.Podigni(ArtOd, PodigniOpcii.Postoecki, GG) Then
                par1 = par1 & vbCrLf & "od " & ArtOd & " " & ba.ImeArt
            End If
            If ArtDo <> "" Then
                Dim bah As New BazaArtikl
                If bah.Podigni(ArtDo, PodigniOpcii.Postoecki, GG) Then
                    par1 = par1 & " do " & ArtDo & " " & bah.ImeArt & vbCrLf
                End If
            End If

        ElseIf ArtDo <> "" Then
            Dim ba As New BazaArtikl
            If ba.Podigni(ArtDo, PodigniOpcii.Postoecki, GG) Then
                par1 = par1 & vbCrLf & "do " & ArtDo & " " & ba.ImeArt & vbCrLf
            End If
        End If



        With SqlCm
            .Connection = cn
            ' This report uses TekOpc.TimeOutOgromen, whereas PecSki3Vo1 uses TimeOutGolem for its
            ' main query.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlSpr
            ' An empty string means "no filter" and is sent as NULL; a non-empty date string goes
            ' through Convert.ToDateTime and throws if it cannot be parsed.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            If Dobav = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Dobav))
            End If


            .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", SoDDV))

            ' A price-type code is sent as an integer through Konv.ObjVoInt, or as NULL when it is
            ' blank.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", IIf(Sifra_TipC = "", DBNull.Value, Konv.ObjVoInt(Sifra_TipC))))

            ' The flag travels as "D"/"N" like @SoDDV. The comparison dates are sent whenever they
            ' are non-empty, whether or not the flag is set.
            .Parameters.Add(New SqlClient.SqlParameter("@DaliSporedba", IIf(DaliSporedba, "D", "N")))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Sporedba_Od", IIf(DatSporedbaOd = "", DBNull.Value, Konv.ObjVoDate(DatSporedbaOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Sporedba_Do", IIf(DatSporedbaDo = "", DBNull.Value, Konv.ObjVoDate(DatSporedbaDo))))
            ' @Zbirno is added only for grouped output; otherwise the parameter is not sent at
            ' all.
            If ZbPoArt = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@Zbirno", "D"))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            ' Org unit and org group are passed as strings here, while PecSki3Vo1 converts Orged
            ' to Int32.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(Orged = String.Empty, DBNull.Value, Orged)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(GrOrg = String.Empty, DBNull.Value, GrOrg)))
        End With

        Dim fIzv As New IzvPreglMater(daliImaStavki, SqlSpr, MtblName, Potitle, par1)
        fIzv.Text = MtblName
        fIzv.OutPutNa = EkranPrinter
        ' The prepared command must be posted before Startuvaj runs the report.
        fIzv.PostTekRep(SqlCm)

        fIzv.Startuvaj(DDVtext)
        ' For any other output code the form is started but not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            fIzv.Show()
        End If
    End Sub
    ''' <summary>
    ''' Prints documents selected by type, org unit, number range, date range and region, using the
    ''' crSmetki_3_1 layout with a Logo subreport.
    ''' </summary>
    Public Shared Sub PecSki3Vo1(ByVal EkranPrinter As String, ByVal Orged As String, ByVal TipDok As String, _
    ByVal BrDokOd As String, ByVal BrDokDo As String, _
    ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Reg As String)


        ' With As New and several names, VB creates a separate SqlCommand for each variable, so
        ' CmdSm and CmdSubRep are independent.
        Dim CmdSm, CmdSubRep As New SqlClient.SqlCommand

        Dim SqlA As String = "sp_Anal_MatDok_Art"
        ' MtblName, par4 and par1 stay empty, so the form caption and both header texts are blank
        ' for this print.
        Dim MtblName As String = "" 'komint/lnaac/ziro
        Dim par4 As String = "" 'tabela
        Dim par1 As String = "" 'dobavuvac
        Dim par_Lnaac, par_firma, par_Oznaka_Nalog, par_TT, par_TipDok, par_BrDok, par_Partner, _
           par_DatumDok, par_DatumVal, par_DatumValuta, par_KasaLogo, par_BrFakt, par_VkIznos, _
           par_Sifra_TipC, par_Sifra_Mesto, par_Opis_T83 As String
        Dim par_Font1, par_Font2, par_Font3, par_Font4, par_Font5, par_Font6, par_Font7, par_Font8 As Font
        Dim par_Koord1, par_Koord2, par_Koord3, par_Koord4, par_Koord5, par_Koord6, par_Koord7, par_Koord8 As Koordinati
        Dim par_LogoId As Integer
        Dim par_PartnerID, par_Partner_Sifra_kp As Integer

        'repotr nov 
        Dim RepName As String = "crSmetki_3_1"

        ' Type, org unit and document numbers go through Convert.ToInt32, so non-numeric text
        ' throws before any report object is created.
        With CmdSm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlA
            .Parameters.Clear()
            If TipDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            End If
            If Orged = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(Orged)))
            End If
            If BrDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If
            If BrDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            ' These flag parameters are fixed for this print and do not depend on the arguments.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", "D"))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", "I"))
            .Parameters.Add(New SqlClient.SqlParameter("@MatUsl", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@PecFisc", "N"))
            .Parameters.Add(New SqlClient.SqlParameter("@NemaKomint", "N"))
            .Parameters.Add(New SqlClient.SqlParameter("@NemaPatnik", "N"))
            ' The region code is sent as an integer, or as NULL when it is blank.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", IIf(Reg = "", DBNull.Value, Konv.ObjVoInt(Reg))))
            .Parameters.Add(New SqlClient.SqlParameter("@NemaDivizija", "N"))
        End With

        '---- popolnuva promenlivite od dokumentot
        Dim TipDok_SM As String = "SM"
        Dim FirmaId_SM As Integer = 0
        Dim OrgEdId_SM As Integer = 0
        Dim par_BrLice As String = ""
        Dim par_TipNac As String = ""
        Dim par_Sifra_NacPlak As String = ""
        Dim par_Sifra_MestoIsp As String = ""
        Dim par_Naziv_MestoIsp As String = ""
        Dim par_Dokument_Sifra_TT As Integer = 0
        Dim par_BrCarDenovi As Integer = 0
        Dim par_Txt01 As String = ""
        Dim par_Txt02 As String = ""
        Dim par_Txt05 As String = ""
        Dim par_Txt06 As String = ""
        Dim par_Sig As String = ""
        Dim par_SigIme As String = ""
        Dim par_Memo_goreoputnica As String = ""
        Dim par_Memo_doleoputnica As String = ""


        ' After this call only par_LogoId and part of the par_ strings are read again, by the
        ' subreport query and by KonfBaranje.
        NajdiPodZaDok(TipDok_SM, FirmaId_SM, OrgEdId_SM, par_Lnaac, par_firma, par_Oznaka_Nalog, par_TT, _
                      par_TipDok, par_BrDok, _
                      par_Partner, par_DatumDok, par_DatumVal, par_DatumValuta, par_KasaLogo, par_BrFakt, par_VkIznos, _
                      par_Sifra_TipC, _
                      par_Font1, par_Font2, par_Font3, par_Font4, par_Font5, par_Font6, par_Font7, par_Font8, _
                      par_Koord1, par_Koord2, par_Koord3, par_LogoId, par_Sifra_Mesto, _
                      par_BrLice, par_TipNac, par_Sifra_NacPlak, par_Sifra_MestoIsp, par_Naziv_MestoIsp, _
                      par_Dokument_Sifra_TT, par_BrCarDenovi, par_Opis_T83, _
                      par_Koord4, par_Koord5, par_Koord6, par_Koord7, par_Txt01, par_Txt02, _
                      par_PartnerID, par_Partner_Sifra_kp, par_Txt05, par_Koord8, _
                      par_Txt06, par_Sig, par_SigIme, par_Memo_goreoputnica, par_Memo_doleoputnica, "")

        ' RepName takes the first constructor slot, which PromPerAktArtikli fills with
        ' daliImaStavki.
        Dim Izv As New IzvPreglMater(RepName, SqlA, MtblName, par4.Trim, par1.Trim)
        Izv.Text = MtblName
        Izv.OutPutNa = EkranPrinter


        ' The order is main command, then subreport, then KonfBaranje, then Startuvaj.
        Izv.PostTekRep(CmdSm)

        With CmdSubRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            ' par_LogoId is concatenated into the SQL text. If it is still its Integer default of
            ' 0 after NajdiPodZaDok, the query asks for LogoID=0.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, " _
             & "MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst from Logo where LogoID=" & par_LogoId
        End With
        ' The Logo query is attached under the subreport name "Logo" and uses the standard
        ' timeout.
        Izv.PostSubReport(CmdSubRep, "Logo")
        ' Only header text from NajdiPodZaDok is forwarded. The slot after par_DatumDok gets an
        ' empty string rather than par_DatumVal, and the remaining slots are blank or 0.
        Izv.KonfBaranje("", "", "", "", par_Lnaac, par_firma, par_Oznaka_Nalog, par_TT, _
                        par_TipDok, par_BrDok, par_Partner, par_DatumDok, _
                        "", par_DatumValuta, par_KasaLogo, par_BrFakt, par_VkIznos, par_Sifra_TipC, _
          "", "", "", "", "", "", "", par_Opis_T83, "", 0, "", "", "", 0)
        Izv.Startuvaj()

        ' The same display rule as the turnover report applies: the form is shown only for "E" or
        ' "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If

    End Sub

End Class
