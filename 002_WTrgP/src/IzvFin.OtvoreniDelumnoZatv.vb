' Opens three financial reports on the IzvFin class, each backed by one stored procedure on the
' shared connection cn. Each method builds an SqlCommand and gathers caption text for the report
' header. It then creates an IzvPreglFin and sets its title and output target. The command is
' handed over through PostTekRep before Startuvaj is called, and Show follows only for the "E" and
' "G" outputs. In the first two methods an empty filter string becomes DBNull, so the procedure
' receives NULL in place of an empty value.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class IzvFin


    ''' <summary>
    ''' Runs sp_Kart_IOS_DoDatum with up to 27 filter parameters drawn from the arguments. It builds
    ''' two CRLF-separated caption blocks: ImeKomp names the organisation, level, salesperson,
    ''' division and buyer type, and pStr holds the date and partner-range criteria. The report is
    ''' shown through the crNemaTakov form.
    ''' </summary>
    Public Shared Sub OtvoreniDelumnoZatv(ByVal EkranPrinter As String, ByVal KomintOd As String, ByVal KomintDo As String, ByVal SifOrgEd As String, ByVal Konta As String, _
                                          ByVal KupDob As KupuvacDobavuvac, ByVal TipDok As String, ByVal DatDokDo As String, ByVal DatNalDo As String, ByVal TipKup As String, _
                                          ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal KontraPod2 As DaNe, ByVal SifraZaZa As String, ByVal Nivo As String, ByVal GSifOrgEd As String, _
                                          ByVal Pat As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal KomercKako As String, ByVal KoiGradovi As String, _
                                          ByVal KoiRegioni As String, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal Div As String, ByVal Pod6 As String, ByVal KontraPod6 As DaNe, _
                                          ByVal Pod7 As String, ByVal KontraPod7 As DaNe)
        Dim Komanda As New SqlCommand
        Dim KrLista As IzvPreglFin
        Dim pStr$, ImeKomp$, ImeNivo$, ImeNaIzvestaj$, KontraPodat1$, KontraPodat2$, KontraPodat3$, KontraPodat4$, KontraPodat5$, KontraPodat6$, KontraPodat7$
        Dim BrGreska As Greski
        Dim pemKomercKako$, sSifra_Za$, SuperFiltri$, SifraNOD$, Orientacija$, Opis3$, Opis4$, Opis5$, Opis6$, Opis7$
        ' The same procedure name serves as CommandText and as the query name given to
        ' IzvPreglFin.
        Const ImeProcedura$ = "sp_Kart_IOS_DoDatum"
        Const ImeNaForma$ = "crNemaTakov"
        Const ImeVoSqlQ$ = "sp_Kart_IOS_DoDatum"
        pStr = "" : ImeNivo = ""
        KontraPodat1 = ""
        KontraPodat2 = ""
        KontraPodat3 = ""
        KontraPodat4 = ""
        KontraPodat5 = ""
        KontraPodat6 = ""
        KontraPodat7 = ""
        ImeKomp = ""
        ' Orientation is fixed to "P" here and is copied to KrLista.Orientacija before the report
        ' starts.
        Orientacija = "P"
        Opis3 = ""
        Opis4 = ""
        Opis5 = ""
        Opis6 = ""
        Opis7 = ""
        SifraNOD = ""
        SuperFiltri = "N"
        pemKomercKako = "S"

        ' Maps KupDob to the @Sifra_Za code: "1" for Kupuvac, "2" for Dobavuvac, and "0" for any
        ' other value. The "0" case still uses the buyer title. sSifra_Za therefore always holds
        ' one of these three values when the parameters are built.
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            ImeNaIzvestaj = UCase(resOpisi.GetStrRob("anal_kniga_kup"))
            sSifra_Za = "1"
        ElseIf KupDob = KupuvacDobavuvac.Dobavuvac Then
            ImeNaIzvestaj = UCase(resOpisi.GetStrRob("anal_kniga_dob"))
            sSifra_Za = "2"
        Else
            ImeNaIzvestaj = UCase(resOpisi.GetStrRob("anal_kniga_kup"))
            sSifra_Za = "0"
        End If

        ' Each set flag becomes "D", and an unset flag stays "". At @KFPod1–@KFPod7 that "" turns
        ' into DBNull, so the procedure receives either 'D' or NULL.
        If KontraPod1 = DaNe.Da Then KontraPodat1 = "D"
        If KontraPod2 = DaNe.Da Then KontraPodat2 = "D"
        If KontraPod3 = DaNe.Da Then KontraPodat3 = "D"
        If KontraPod4 = DaNe.Da Then KontraPodat4 = "D"
        If KontraPod5 = DaNe.Da Then KontraPodat5 = "D"
        If KontraPod6 = DaNe.Da Then KontraPodat6 = "D"
        If KontraPod7 = DaNe.Da Then KontraPodat7 = "D"

        ' Lines are prefixed with CRLF and appended. The leading CRLF is stripped later by Trim at
        ' construction. For example, with only DatDokDo set, pStr ends up as the label followed by
        ' the converted date.
        If DatDokDo <> "" Then pStr = pStr + Chr(13) + Chr(10) + resOpisi.GetStrRob("dokumenti_do") + DateTimeVoDat(DatDokDo)
        If DatNalDo <> "" Then pStr = pStr + Chr(13) + Chr(10) + resOpisi.GetStrRob("nalozi_do") + DateTimeVoDat(DatNalDo)
        ' An organisational unit takes precedence over an organisational group, so at most one of
        ' them is captioned. A caption line appears only when Podigni finds the record. If the
        ' lookup fails, nothing is added, but @Sifra_OE is still sent below.
        If SifOrgEd <> "" Then
            Dim OrgEd As New BazaOrgEd
            If OrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, BrGreska) Then ImeKomp = ImeKomp + Chr(13) + Chr(10) + SifOrgEd + " " + OrgEd.ImeOE
        ElseIf GSifOrgEd <> "" Then
            Dim GrOrg As New BazaGrOrg
            If GrOrg.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, BrGreska) Then ImeKomp = ImeKomp + Chr(13) + Chr(10) + GSifOrgEd + " " + GrOrg.ImeGrOrg
        End If

        ' One line covers the range whenever either bound is given, and an empty bound is printed
        ' as nothing between the labels.
        If KomintOd <> "" Or KomintDo <> "" Then
            pStr = pStr + Chr(13) + Chr(10) + resOpisi.GetStrRob("sifraod") + (KomintOd) + resOpisi.GetStrRob("p-do") + (KomintDo)
        End If

        If Nivo <> "" Then
            Dim BazNivo As New BazaNivo
            If BazNivo.Podigni(Nivo, PodigniOpcii.Postoecki, BrGreska) Then ImeKomp = ImeKomp + Chr(13) + Chr(10) + Nivo + " " + BazNivo.ImeNivo
        End If

        If Pat <> "" Then
            Dim BazaPat As New BazaPatnici
            Dim Komerc132 As String
            If BazaPat.Podigni(Pat, PodigniOpcii.Postoecki, BrGreska) Then
                ' The suffix is " (I)" only when KomercKako is exactly "I". Any other value,
                ' including "", shows " (T)".
                If KomercKako = "I" Then
                    Komerc132 = " (I)"
                Else
                    Komerc132 = " (T)"
                End If
                ImeKomp = ImeKomp + Chr(13) + Chr(10) + (Pat) + " " + (BazaPat.Ime) + Komerc132
            End If
        End If

        If Div <> "" Then
            Dim Divizija As New BazaDivizii
            If Divizija.Podigni(Div, PodigniOpcii.Postoecki, BrGreska) Then ImeKomp = ImeKomp + Chr(13) + Chr(10) + (Div) + " " + (Divizija.Ime)
        End If

        If TipKup <> "" Then
            ImeKomp = ImeKomp + Chr(13) + Chr(10) + resOpisi.GetStrRob("tipkup") + (TipKup)
        End If

        ' Each parameter below follows the same rule: an empty argument becomes DBNull, and
        ' anything else is sent, converted where needed.
        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear() 'Vo slucaj da ima napuleti parametri vo komandata pa foreach ili for.
            .CommandText = ImeProcedura
            If sSifra_Za = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", sSifra_Za))
            End If

            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@TipDok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDok", TipDok))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws FormatException on
                ' an unparseable string. The exception is raised here, before any report object is
                ' created, and the same holds for @Datum_Nal_Do.
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If

            If KomintOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", (KomintOd)))
            End If

            If KomintDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", (KomintDo)))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The caption lookup above uses SifOrgEd as text, but here it must parse as an
                ' integer. A non-numeric code makes Convert.ToInt32 throw.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If

            If Konta = "" Then
                .Parameters.Add(New SqlParameter("@KoiKta", DBNull.Value))
            Else
                ' The empty test runs before Trim. An all-blank Konta therefore passes the test
                ' and is sent as an empty string rather than NULL.
                .Parameters.Add(New SqlParameter("@KoiKta", (Konta.Trim)))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", (KoiGradovi)))
            End If

            If KoiRegioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", (KoiRegioni)))
            End If

            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@KPod1", DBNull.Value))
            Else
                ' Values Pod1–Pod7 go through TxtVoInt16. Each @KPodN pairs with the @KFPodN flag
                ' of the same number built from KontraPod1–KontraPod7.
                .Parameters.Add(New SqlParameter("@KPod1", TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@KPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@kPod2", TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@KPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KPod3", TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@KPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KPod4", TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@KPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KPod5", TxtVoInt16(Pod5)))
            End If

            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@KPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KPod6", TxtVoInt16(Pod6)))
            End If

            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@KPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KPod7", TxtVoInt16(Pod7)))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", (TipKup)))
            End If

            If KontraPodat1 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", KontraPodat1))
            End If

            If KontraPodat2 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", KontraPodat2))
            End If

            If KontraPodat3 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod3", KontraPodat3))
            End If

            If KontraPodat4 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod4", KontraPodat4))
            End If

            If KontraPodat5 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod5", KontraPodat5))
            End If

            If KontraPodat6 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod6", KontraPodat6))
            End If

            If KontraPodat7 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod7", KontraPodat7))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                ' The salesperson and division codes go through ObjVoInt, unlike the
                ' organisational unit, which uses Convert.ToInt32.
                .Parameters.Add(New SqlParameter("@Sifra_Pat", ObjVoInt(Pat)))
            End If

            ' This parameter has no empty-to-NULL mapping: KomercKako is always sent as given.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))

            If Div = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", ObjVoInt(Div)))
            End If

            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", (Nivo)))
            End If
        End With

        ' ImeKomp and pStr are trimmed here, which removes the CRLF each block starts with. The
        ' two blocks fill the fourth and fifth constructor arguments.
        KrLista = New IzvPreglFin(ImeNaForma, ImeVoSqlQ, ImeNaIzvestaj, ImeKomp.Trim, pStr.Trim)
        ' The partner side and organisational-unit code are set after construction and before
        ' Startuvaj.
        KrLista.gKupuvacDobavuvac = KupDob
        KrLista.gSifraOe = SifOrgEd

        KrLista.Text = ImeNaIzvestaj

        KrLista.OutPutNa = EkranPrinter
        KrLista.Orientacija = Orientacija
        KrLista.PostTekRep(Komanda)
        ' Opis4–Opis7 are all still "" at this point, so four empty strings are passed.
        KrLista.Opis3456(Opis4.Trim, Opis5.Trim, Opis6.Trim, Opis7.Trim)
        KrLista.Startuvaj()
        ' For any EkranPrinter value other than "E" or "G", the report is started but Show is not
        ' called here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then KrLista.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_OdFiTabelaKalk for one FiID over a date range and shows it in the crOdFiTabelaKalk
    ''' form. The header carries the period text and, when found, caption lines for the division and
    ''' article filters.
    ''' </summary>
    Public Shared Sub PrFiTabelaKalk(ByVal EkranPrinter As String, ByVal FiID As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal Sifra_OE_Tros As String, _
                                     ByVal Sif_GrOrg_Pogon As String, ByVal Sifra_OE_Priem As String, ByVal Sif_GrOrg_Priem As String, _
                                     ByVal DivizijaOd As String, ByVal Za_Sifra_Art As String, ByVal Za_Divizija As String)
        Dim Komanda As New SqlCommand
        Dim KrLista As IzvPreglFin
        Dim ImeNaIzvestaj$, vSuperFiltri$, pDatumOd$, ImeVoSqlQ$, ImeNaForma$
        Dim BrGreska As Greski

        ImeNaForma = "crOdFiTabelaKalk"
        ImeVoSqlQ = "sp_OdFiTabelaKalk"
        ImeNaIzvestaj = "KALKULACIJA"
        '----------------------------------------------------------------------------------------------------
        If Za_Divizija <> "" Then
            ' A caption line is added only when the division exists. The article lookup below
            ' appends after it in the same CRLF-prefixed way. If neither lookup succeeds,
            ' vSuperFiltri is never assigned.
            Dim BDiv As New BazaDivizii
            If BDiv.Podigni(Za_Divizija, PodigniOpcii.Postoecki, BrGreska) Then vSuperFiltri = vSuperFiltri + Chr(13) + Chr(10) + (Za_Divizija) + " " + BDiv.Ime
        End If

        If Za_Sifra_Art <> "" Then
            Dim BArtikl As New BazaArtikl
            If BArtikl.Podigni(Za_Sifra_Art, PodigniOpcii.Postoecki, BrGreska) Then vSuperFiltri = vSuperFiltri + Chr(13) + Chr(10) + (Za_Sifra_Art) + " " + BArtikl.ImeArt
        End If
        '----------------------------------------------------------------------------------------------------
        pDatumOd = "Vo periodot od " + DatOd.ToString("dd.MM.yyyy") + " do " + DatDo.ToString("dd.MM.yyyy")

        ' pDatumOd was formatted above with the fixed dd.MM.yyyy pattern for both ends of the
        ' period, whatever the current culture.
        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear() 'Vo slucaj da ima napuleti parametri vo komandata pa foreach ili for.
            .CommandText = ImeVoSqlQ

            ' FiID and both dates are always sent as given. Only the optional codes below are
            ' nullable.
            .Parameters.Add(New SqlParameter("@FiID", FiID))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            ' IIf evaluates both of its branches and returns Object. An empty code becomes DBNull;
            ' otherwise the code is sent as a string, with no numeric conversion.
            .Parameters.Add(New SqlParameter("@Sifra_OE_Tros", IIf(Sifra_OE_Tros = "", DBNull.Value, Sifra_OE_Tros)))
            .Parameters.Add(New SqlParameter("@Sif_GrOrg_Pogon", IIf(Sif_GrOrg_Pogon = "", DBNull.Value, Sif_GrOrg_Pogon)))
            .Parameters.Add(New SqlParameter("@Sifra_OE_Priem", IIf(Sifra_OE_Priem = "", DBNull.Value, Sifra_OE_Priem)))
            .Parameters.Add(New SqlParameter("@Sif_GrOrg_Priem", IIf(Sif_GrOrg_Priem = "", DBNull.Value, Sif_GrOrg_Priem)))
            .Parameters.Add(New SqlParameter("@DivizijaOd", IIf(DivizijaOd = "", DBNull.Value, DivizijaOd)))
            .Parameters.Add(New SqlParameter("@Za_Sifra_Art", IIf(Za_Sifra_Art = "", DBNull.Value, Za_Sifra_Art)))
            ' Same empty-to-DBNull rule as the IIf lines, written out as an If.
            If Za_Divizija = "" Then
                .Parameters.Add(New SqlParameter("@Za_Divizija", DBNull.Value))

            Else
                .Parameters.Add(New SqlParameter("@Za_Divizija", Za_Divizija))

            End If

        End With
        ' Here the period text and the filter captions take the fourth and fifth constructor
        ' positions, where OtvoreniDelumnoZatv passes ImeKomp and pStr.
        KrLista = New IzvPreglFin(ImeNaForma, ImeVoSqlQ, ImeNaIzvestaj, pDatumOd, vSuperFiltri)
        KrLista.Text = ImeNaIzvestaj
        KrLista.OutPutNa = EkranPrinter
        KrLista.PostTekRep(Komanda)
        KrLista.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then KrLista.Show()
    End Sub

    ''' <summary>
    ''' Runs sp_SpecOtvStv for one analytical account up to a cut-off date and shows it in the
    ''' crSpecOtvStv form. Neither parameter is mapped to DBNull, so an empty wKto is sent as an
    ''' empty string.
    ''' </summary>
    Public Shared Sub SpcOtvStv(ByVal EkranPrinter As String, ByVal DoDatum As Date, ByVal wKto As String)
        Dim Komanda As New SqlCommand
        Dim KrLista As IzvPreglFin
        Dim ImeNaIzvestaj$, pDatumOd$, ImeVoSqlQ$, ImeNaForma$, Filter$

        ImeNaForma = "crSpecOtvStv"
        ImeVoSqlQ = "sp_SpecOtvStv"
        ImeNaIzvestaj = "PREGLED NA OTVORENI STAVKI PO KONTO"

        ' The header states the cut-off date in dd.MM.yyyy form.
        pDatumOd = "Zaklu~no so " + DoDatum.ToString("dd.MM.yyyy")

        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear() 'Vo slucaj da ima napuleti parametri vo komandata pa foreach ili for.
            .CommandText = ImeVoSqlQ

            .Parameters.Add(New SqlParameter("@Kto_anal", wKto))
            .Parameters.Add(New SqlParameter("@Datum_Do", DoDatum))

        End With
        ' Follows the same construct, PostTekRep, Startuvaj and conditional Show sequence as the
        ' other two methods, but sets no orientation or extra properties.
        KrLista = New IzvPreglFin(ImeNaForma, ImeVoSqlQ, ImeNaIzvestaj, pDatumOd, Filter)
        KrLista.Text = ImeNaIzvestaj
        KrLista.OutPutNa = EkranPrinter
        KrLista.PostTekRep(Komanda)
        KrLista.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then KrLista.Show()
    End Sub

End Class
