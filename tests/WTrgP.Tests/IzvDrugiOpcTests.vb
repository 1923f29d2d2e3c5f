Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The other report screens: the options, groupings and outputs of a menu code's report
''' that called a procedure the stand-in lacked, or a grid layout the program did not ship, run
''' through the screen as a user chooses them (seed/99d-izvdrugi.sql, unit 89).
''' </summary>
<Collection("WTrgP")>
Public Class IzvDrugiOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Vrednost As Boolean = True)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is RadioButton Then CType(Pole, RadioButton).Checked = Vrednost Else CType(Pole, CheckBox).Checked = Vrednost
    End Sub

    ''' <summary>
    ''' Opens the code's screen, lets Izberi fill it, shows the report in the grid ("Ekran") and
    ''' gives its rows (the named columns joined by spaces; the total rows left out).
    ''' </summary>
    Private Function VoMreza(Of T As Form)(ByVal Kod As String, ByVal Izberi As Action(Of T), ParamArray Koloni As String()) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Izberi(p)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().LastOrDefault()
                If Izv Is Nothing Then Return
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' A report without rows leaves its grid unbound.
                Redovi = If(Mreza.DataSource Is Nothing, New String() {}, CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Not IsDBNull(r(Koloni(0))) AndAlso Convert.ToString(r(Koloni(0))).Trim() <> "").
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Format(r(k))))).ToArray())
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    ''' <summary>A cell as the assertions write it: numbers without trailing zeros, dates as yyyy-MM-dd.</summary>
    Private Shared Function Format(ByVal v As Object) As String
        If TypeOf v Is Decimal OrElse TypeOf v Is Double Then Return CDec(v).ToString("0.##", Globalization.CultureInfo.InvariantCulture)
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd")
        Return Convert.ToString(v).Trim()
    End Function

    <Fact>
    Public Sub SostojbaPoLotoviSoOpcii()
        ' a-mag_sost for unit 89: "Nov sistem" with the SSCC pallets apart (sp_SostojbaMag_po_Lotovi_Lokacii10),
        ' grouped by group (its _G layout) and on 2.3.2027, before the issue of 15 kg (sp_SoMag_Datum).
        Dim Nov As String() = VoMreza(Of WTrgP.PodgWHM)("a-mag_sost",
            Sub(p)
                Vnesi(p, "txtOrgEd", "89")
                Stikliraj(p, "chWHM10")
                Stikliraj(p, "chZbirno", False)
            End Sub, "Sifra_Art", "LotBr", "SSCC_Oznaka", "Kolic")
        Dim PoGrupa As String() = VoMreza(Of WTrgP.PodgWHM)("a-mag_sost",
            Sub(p)
                Vnesi(p, "txtOrgEd", "89")
                Stikliraj(p, "optPoGrupa")
            End Sub, "Sifra_Art", "LotBr", "Kolic")
        Dim NaDatum As String() = VoMreza(Of WTrgP.PodgWHM)("a-mag_sost",
            Sub(p)
                Vnesi(p, "txtOrgEd", "89")
                Stikliraj(p, "chNaDatum")
                CType(SqlStandIn.Kontrola(p, "txtDatum"), DateTimePicker).Value = New Date(2027, 3, 2)
            End Sub, "Sifra_Art", "LotBr", "Sostojba")

        Assert.Empty(Poraki)
        Assert.Equal({"890001 L-8901  25", "890002 L-8902 389000000000000011 6", "890002 L-8902 389000000000000028 6"}, Nov)
        Assert.Equal({"890001 L-8901 25", "890002 L-8902 12"}, PoGrupa)
        Assert.Equal({"890001 L-8901 40", "890002 L-8902 6", "890002 L-8902 6"}, NaDatum)
    End Sub

    <Fact>
    Public Sub SporedbaMagacinMaterijalnoNovSistem()
        ' a-mag_sporedba in a site on the new warehouse system (Konfig poc_dat_whm10): unit 89's
        ' documents against its warehouse items by article, only the differences
        ' (sp_Sporedba_Magacinsko_Materijalno_WHM): the issue 10/1 booked 16 kg of rice, the warehouse took 15.
        Izvrsi("UPDATE Konfig SET poc_dat_whm10 = '2027-01-01'")
        Dim Redovi As String()
        Try
            Redovi = VoMreza(Of WTrgP.PodgWHM)("a-mag_sporedba",
                Sub(p)
                    Vnesi(p, "txtOrgEd", "89")
                    Vnesi(p, "txtOrgEdMat", "89")
                    Stikliraj(p, "chPoArt")
                    Stikliraj(p, "chSamoRazl")
                    CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2027, 3, 1)
                    CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2027, 3, 31)
                End Sub, "Sifra_Dok", "Broj_Dok", "Sifra_Art", "KolMat", "KolMag", "Razlika")
        Finally
            Izvrsi("UPDATE Konfig SET poc_dat_whm10 = NULL")
        End Try

        Assert.Empty(Poraki)
        Assert.Equal({"10 1 890001 -16 -15 -1"}, Redovi)
    End Sub

    ''' <summary>Runs one statement on the stand-in (the site's settings in Konfig), as KartExpTests does.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub PotrosokPoNormativSpecifikacijaIKonfig()
        ' a-potr_norm for work order 89/1 (requisitions 50, receipts 60): "Vrednosna specifikacija" with
        ' the purchase price of the materials (sp_PreglRabNalozi): 20 pies were due 10 kg of rice, 11 kg
        ' were issued at 60; in a site whose work orders make one article (Konfig RabNSamo1Art,
        ' sp_PotrosokPoNormativGotovProiz) the same use valued at the document price 80; in a site
        ' issuing by control number (KontrSer_PotrSur, sp_PotrosokPoNormativReceptura).
        Dim Izberi = Sub(p As WTrgP.PodgPvoPoRabNal, Vrednosna As Boolean)
                         Vnesi(p, "txtOrgEd", "89")
                         Vnesi(p, "txtOrgEdPvo", "89")
                         Stikliraj(p, "chSite")
                         Vnesi(p, "txtTipDokTros", "50")
                         Vnesi(p, "txtTipDok", "60")
                         If Vrednosna Then
                             Stikliraj(p, "chVrSpor")
                             Stikliraj(p, "chCenaOdSur")
                         End If
                     End Sub
        Dim Spec As String() = VoMreza(Of WTrgP.PodgPvoPoRabNal)("a-potr_norm", Sub(p) Izberi(p, True),
            "Broj_RabN", "Sifra_Art", "Proizvedeno", "Sifra_Sur", "PoNormativ", "Potroseno", "Vrednost", "CenaPoEd")
        Dim Gotov, Recept As String()
        Izvrsi("UPDATE Konfig SET RabNSamo1Art = 'D'")
        Try
            Gotov = VoMreza(Of WTrgP.PodgPvoPoRabNal)("a-potr_norm", Sub(p) Izberi(p, False),
                "Broj_RabN", "Sifra_Art", "Sifra_Sur", "PoNormativ", "Potroseno", "VrednPotroseno")
        Finally
            Izvrsi("UPDATE Konfig SET RabNSamo1Art = NULL")
        End Try
        Izvrsi("UPDATE Konfig SET KontrSer_PotrSur = 'D'")
        Try
            Recept = VoMreza(Of WTrgP.PodgPvoPoRabNal)("a-potr_norm", Sub(p) Izberi(p, False),
                "Broj_RabN", "Sifra_Sur", "PoNormativ", "Potroseno", "Razlika")
        Finally
            Izvrsi("UPDATE Konfig SET KontrSer_PotrSur = NULL")
        End Try

        Assert.Empty(Poraki)
        Assert.Equal({"1 890010 20 890001 10 11 660 33"}, Spec)
        Assert.Equal({"1 890010 890001 10 11 880"}, Gotov)
        Assert.Equal({"1 890001 10 11 1"}, Recept)
        Assert.Contains("EXEC sp_PotrosokPoNormativReceptura @Sifra_OE_Tros=89", Sql.Log())
    End Sub

    <Fact>
    Public Sub PrometNaSuroviniIRandeman()
        ' a-prom_sur for the raw-material store 89 from 2.3 to 30.4.2027 (sp_Promet_Surovini_GotovProiz):
        ' 40 kg of rice before, 27 kg out (16 + 11), 13 left; the pies made came in. a-rand for the
        ' plant 89 in April (sp_Randeman): 20 pies out of the 11 kg of rice issued then.
        Dim Period = Sub(p As Form, Od As Date, Do_ As Date)
                         CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = Od
                         CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = Do_
                     End Sub
        Dim Promet As String() = VoMreza(Of WTrgP.PodgProizv)("a-prom_sur",
            Sub(p)
                Vnesi(p, "txtOrgEd", "89")
                Period(p, New Date(2027, 3, 2), New Date(2027, 4, 30))
            End Sub, "Sifra_Art", "PocSostojba", "Vlez", "Izlez", "Sostojba")
        Dim Rand As String() = VoMreza(Of WTrgP.PodgProizv)("a-rand",
            Sub(p)
                Dim Pogon As ComboBox = CType(SqlStandIn.Kontrola(p, "lstGrOrg"), ComboBox)
                Pogon.SelectedIndex = Enumerable.Range(0, Pogon.Items.Count).First(Function(i) CStr(CallByName(Pogon.Items(i), "Sifra", CallType.Get)).Trim() = "89")
                Period(p, New Date(2027, 4, 1), New Date(2027, 4, 30))
            End Sub, "Sifra_Art", "Kolic", "Randeman", "PotrosSur")

        Assert.Empty(Poraki)
        Assert.Equal({"890001 40 0 27 13", "890002 12 0 0 12", "890010 0 20 0 20"}, Promet)
        Assert.Equal({"890010 20 181.82 11"}, Rand)
        Assert.Contains("EXEC sp_Randeman @KoiOEPogon='89'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ServisSpecifikacijaIAvtoServis()
        ' a-servis_rn_kartica with "Specifikacija" for unit 89's rice (sp_Specif_RabNal_Servis): 11 kg at
        ' 80 on work order 89/1; a-servis_rn_pregl in a car-service site (Konfig autoauto,
        ' sp_Pregl_RabNal_AutoAuto): the open order 89/1 with its kind of work and vehicle.
        Dim Specif As String() = VoMreza(Of WTrgP.PodgPreglServis)("a-servis_rn_kartica",
            Sub(p)
                Vnesi(p, "txtOrgEd", "89")
                Stikliraj(p, "chSite")
                Stikliraj(p, "chSpecif")
                Vnesi(p, "txtArt", "890001")
            End Sub, "Sifra_Art", "Izlez", "Cena", "Iznos")
        Dim Auto As String()
        Izvrsi("UPDATE Konfig SET autoauto = 'D'")
        Try
            Auto = VoMreza(Of WTrgP.PodgPreglServis)("a-servis_rn_pregl",
                Sub(p)
                    Vnesi(p, "txtOrgEd", "89")
                    Stikliraj(p, "chSite")
                End Sub, "Broj_RabN", "Sifra_Kup", "Tip_Operacija", "AltSerBr1")
        Finally
            Izvrsi("UPDATE Konfig SET autoauto = NULL")
        End Try

        Assert.Empty(Poraki)
        Assert.Equal({"890001 11 80 880"}, Specif)
        Assert.Equal({"1 008901 S SK-8901-AB"}, Auto)
    End Sub

    <Fact>
    Public Sub KarticaNaLotNaEkran()
        ' a-kart_nalot with "Ekran" (its layout sp_Kartica_LotBroevi): lot L-8901 in unit 89, all dates:
        ' 40 kg of rice received with 20/1, 16 kg issued with 10/1, 24 left.
        Dim Redovi As String() = VoMreza(Of WTrgP.PodgKartLot)("a-kart_nalot",
            Sub(p)
                Vnesi(p, "txtLot", "L-8901")
                Vnesi(p, "txtOrgEd", "89")
                Stikliraj(p, "chSite")
            End Sub, "Sifra_Dok", "Broj_Dok", "Vlez", "Izlez", "Saldo")

        Assert.Empty(Poraki)
        Assert.Equal({"20 1 40 0 40", "10 1 0 16 24"}, Redovi)
    End Sub

    <Fact>
    Public Sub NedelnaProdazbaPoPlanKanaliITop10()
        ' a-plan_real_period, the "Nedelen" tab, the week 1 .. 7.3.2027 of unit 89 against PLAN89: the
        ' week's plan of rice, 14 kg of March's 62, and the 16 kg sold on Friday (sp_PlanVoPeriod);
        ' "Po tip na kupuvac": the market channel MAR (sp_ProdPoTipKup); "Top 10": buyer 008902 (sp_ProdTop10).
        Dim Nedela = Sub(p As WTrgP.PodgPlanRealiz, Opcija As String)
                         CType(SqlStandIn.Kontrola(p, "MojTabCel"), TabControl).SelectedIndex = 1
                         CType(SqlStandIn.Kontrola(p, "txtNedOd"), DateTimePicker).Value = New Date(2027, 3, 1)
                         CType(SqlStandIn.Kontrola(p, "txtNedDo"), DateTimePicker).Value = New Date(2027, 3, 7)
                         Vnesi(p, "txtPOrgEd2", "89")
                         Vnesi(p, "txtImePlan2", "PLAN89")
                         Vnesi(p, "txtOrgEd", "89")
                         If Opcija <> "" Then Stikliraj(p, Opcija)
                     End Sub
        Dim Plan As String() = VoMreza(Of WTrgP.PodgPlanRealiz)("a-plan_real_period", Sub(p) Nedela(p, ""),
            "Sifra_Art", "PlanKolic", "Den5", "RealKolic", "Proc")
        Dim Kanali As String() = VoMreza(Of WTrgP.PodgPlanRealiz)("a-plan_real_period", Sub(p) Nedela(p, "chTipKup"),
            "TipKup", "Sifra_Art", "Kolic", "Vrednost", "PlanKolic")
        Dim Top10 As String() = VoMreza(Of WTrgP.PodgPlanRealiz)("a-plan_real_period", Sub(p) Nedela(p, "chTop10"),
            "Rbr", "Sifra_Kup", "Kolic", "Vrednost")

        Assert.Empty(Poraki)
        Assert.Equal({"890001 14 16 16 114.29"}, Plan)
        Assert.Equal({"MAR 890001 16 1280 62"}, Kanali)
        Assert.Equal({"1 008902 16 1280"}, Top10)
    End Sub

    <Fact>
    Public Sub Top10JaDobivaRazbivkataEdnas()
        ' a-plan_real_period, "Nedelen" with "Top 10": sp_ProdTop10 gets @RazbijSostav once, since
        ' SQL Server refuses a call that names a parameter twice.
        VoMreza(Of WTrgP.PodgPlanRealiz)("a-plan_real_period",
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "MojTabCel"), TabControl).SelectedIndex = 1
                CType(SqlStandIn.Kontrola(p, "txtNedOd"), DateTimePicker).Value = New Date(2027, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtNedDo"), DateTimePicker).Value = New Date(2027, 3, 7)
                Vnesi(p, "txtPOrgEd2", "89")
                Vnesi(p, "txtImePlan2", "PLAN89")
                Vnesi(p, "txtOrgEd", "89")
                Stikliraj(p, "chTop10")
            End Sub, "Sifra_Kup")
        Dim Povik As String = Sql.Log().Split(ChrW(10)).Last(Function(r) r.Contains("EXEC sp_ProdTop10"))
        Assert.Equal(2, Povik.Split({"@RazbijSostav="}, StringSplitOptions.None).Length)
    End Sub

    <Fact>
    Public Sub SpecijalnaPopisnaListaZaPeriod()
        ' a-blan_pop_lista in a site with the special list (Konfig Spec_Pop_Lista), unit 89 for
        ' 2 .. 31.3.2027 (sp_spec_pop_lista): 40 kg of rice before, 16 kg out, 24 left at 80 + 5 % VAT.
        Dim Redovi As String()
        Izvrsi("UPDATE Konfig SET Spec_Pop_Lista = 'D'")
        Try
            Redovi = VoMreza(Of WTrgP.PodgBlanPopLista)("a-blan_pop_lista",
                Sub(p)
                    Vnesi(p, "txtOrgEd", "89")
                    CType(SqlStandIn.Kontrola(p, "txtPocDat"), DateTimePicker).Value = New Date(2027, 3, 2)
                    CType(SqlStandIn.Kontrola(p, "txtDatSost"), DateTimePicker).Value = New Date(2027, 3, 31)
                End Sub, "Sifra_Art", "PocZaliha", "Vlez", "Izlez", "Zaliha", "Cena", "Vrednost")
        Finally
            Izvrsi("UPDATE Konfig SET Spec_Pop_Lista = NULL")
        End Try

        Assert.Empty(Poraki)
        Assert.Equal({"890001 40 0 16 24 84 2016", "890002 12 0 0 12 126 1512"}, Redovi)
    End Sub

    ''' <summary>Opens the code's screen, presses Pregled and gives the grid's first row whose Kolona is Vrednost (the named columns joined).</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Kolona As String, ByVal Vrednost As String, ParamArray Koloni As String()) As String
        Dim Najden As String = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(m)
                CType(SqlStandIn.Kontrola(m, "cmdPreg"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Najden = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Format(r(Kolona)) = Vrednost).
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Format(r(k))))).FirstOrDefault()
                Izv.Close()
            End Sub)
        Return Kod & ": " & Najden
    End Function

    <Fact>
    Public Sub PregledNaSifrarniciteVoMreza()
        ' The Pregled button of the code screens lists their table in the grid (sp_list_* and
        ' sp_PregledPrivilegii*, each with its layout): the rows of seed/99d-izvdrugi.sql.
        Dim Redovi As String() = {
            Pregled(Of WTrgP.MaskEkvivArt)("a-ekvivart", "Sifra_Art", "890002", "IdEkviv", "Rbr", "ImeArt"), Pregled(Of WTrgP.MaskFormulaDef)("a-formuladef", "Sifra_Formula", "F89", "Ime_Formula", "Formula1"),
            Pregled(Of WTrgP.MaskKomintPat)("a-komintpat", "Sifra_Pat", "89", "ImePat", "Sifra_Kup", "ImeKup"), Pregled(Of WTrgP.MaskKreditOpomena)("a-opomenakredit", "Sifra_oe", "89", "Broj_kredit", "ImeTipOpomena", "Kratok_Opis_Opomena"),
            Pregled(Of WTrgP.MaskKreditStatus)("a-kreditstatus", "Status_Kredit", "89", "ImeStatusKredit"), Pregled(Of WTrgP.MaskKreditTipOpomena)("a-kredittipopomena", "Tip_Opomena", "89", "ImeTipOpomena"),
            Pregled(Of WTrgP.MaskProekt)("a-proekt", "Broj_Proekt", "008900", "ImeProekt"), Pregled(Of WTrgP.MaskVozila)("a-vozila", "Sifra_Art", "890020", "ImeArt", "KomOznaka", "BrSasija"),
            Pregled(Of WTrgP.MaskWhmLokacGrupi)("a-whmlokacgrupi", "Sifra_Oe", "89", "Ime_Gr", "Lokac_ID"), Pregled(Of WTrgP.MaskPriv)("a-privil", "Sifra_GrKor", "grupa89", "Operacija", "Vnes", "Izmena"),
            Pregled(Of WTrgP.MaskPrivOrgTip)("a-privorgtip", "Sifra_GrKor", "grupa89", "ImeOrg", "Sifra_Dok", "Vnes"), Pregled(Of WTrgP.MaskRabKalendar)("a-rabkalendar", "Datum", "2027-03-08", "Sto")}

        Assert.Empty(Poraki)
        Assert.Equal({
            "a-ekvivart: E89 2 Grav 89 1kg",
            "a-formuladef: Formula 89 A*2",
            "a-komintpat: Patnik 89 008902 Market 89",
            "a-opomenakredit: 1 Opomena 89 Prva opomena 89",
            "a-kreditstatus: Status 89",
            "a-kredittipopomena: Opomena 89",
            "a-proekt: Proekt 89",
            "a-vozila: Kombi 89 Kombi 89 L2 SAS8900020",
            "a-whmlokacgrupi: Prehrana M-89",
            "a-privil: a-proekt D N",
            "a-privorgtip: Magacin 89 10 D",
            "a-rabkalendar: N"}, Redovi)
    End Sub

    ''' <summary>The option (from 1) that the print choice (IzborOpstGrp) is answered with.</summary>
    Private Opcija As Integer

    ''' <summary>Runs Rabota in the main window; the print choice it raises is answered with Opcija.</summary>
    Private Sub SoIzbor(ByVal Rabota As Action)
        Sql.VoEkran(Of WTrgP.IzborOpstGrp)(Poraki, Rabota,
            Sub(f)
                f.Controls.OfType(Of WTrgP.OpstRadioButton)().ToList().ForEach(Sub(r) r.Checked = (r.KojPoRed = Opcija - 1))
                f.DialogResult = DialogResult.Yes
            End Sub)
    End Sub

    ''' <summary>Presses the screen's print button with option Izbor of its choice; the grid's rows as the named columns.</summary>
    Private Function PecatiIzbor(ByVal Ekran As Form, ByVal Izbor As Integer, ParamArray Koloni As String()) As String()
        Opcija = Izbor
        Application.DoEvents()
        CType(SqlStandIn.Kontrola(Ekran, "cmdPecati"), Button).PerformClick()
        Return RedoviNaMreza(Koloni)
    End Function

    ''' <summary>The rows of the report last shown in the grid (the named columns joined), and the report closed.</summary>
    Private Shared Function RedoviNaMreza(ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Not IsDBNull(r(Koloni(0))) AndAlso Convert.ToString(r(Koloni(0))).Trim() <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Format(r(k))))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub CenovniciPecatenjeIndeksiIAkcii()
        ' a-sm-cendob, print the index of supplier 008901's lists (sp_Sm_Pregl_CenDob_Index);
        ' a-sm-cenartprod for rice 890001: its lists (sp_Sm_Pregl_CenArtProd), the index of all
        ' (sp_Sm_Pregl_CenArtProd_Index), the grouped lists valid today (sp_Sm_Pregl_CenProdGrupen)
        ' and the actions' articles (sp_Sm_Pregl_CenProdGrupenDetalno); a-katart's history of the
        ' rice's purchase prices (sp_PregledCeniArtEff, its _1 layout).
        Dim Dobav As String() = Nothing, Art As String() = Nothing, Indeks As String() = Nothing
        Dim Grupni As String() = Nothing, Akcii As String() = Nothing, Istorija As String() = Nothing
        SoIzbor(Sub()
                    Dim o As Form = WTrgP.MeniAktSite.MeniAkt("a-sm-cendob", "", "", "", Nothing, Nothing)
                    Vnesi(o, "txtKom", "008901")
                    Dobav = PecatiIzbor(o, 3, "Sifra_Kup", "SmCenDob_Ime", "Rok_Plak", "BrGrupi")
                    o.Close()
                End Sub)
        SoIzbor(Sub()
                Dim o As Form = WTrgP.MeniAktSite.MeniAkt("a-sm-cenartprod", "", "", "", Nothing, Nothing)
                ' The article's price lists come up to choose from (frmSelektCena): a new regular one is begun.
                Using Odgovor As New Timer With {.Interval = 20}
                    AddHandler Odgovor.Tick, Sub() Application.OpenForms.OfType(Of WTrgP.frmSelektCena)().Where(Function(f) f.Tag Is Nothing).ToList().ForEach(
                        Sub(f)
                            f.Tag = "D"
                            f.BeginInvoke(New Action(Sub() CType(SqlStandIn.Kontrola(f, "btnNovRedoven"), Button).PerformClick()))
                        End Sub)
                    Application.DoEvents()
                    Odgovor.Start()
                    Vnesi(o, "txtWArt", "890001")
                End Using
                Art = PecatiIzbor(o, 1, "SmCenArtProd_Ime", "CenaProd", "Sif_GrOrg", "CenaProdOrg")
                Indeks = PecatiIzbor(o, 3, "Sifra_Art", "SmCenArtProd_Ime", "CenaProd", "BrGrOrg").Where(Function(r) r.StartsWith("890001")).ToArray()
                Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(o, "MojTabCel"), TabControl)
                Tabovi.SelectedIndex = 3
                Grupni = PecatiIzbor(o, 1, "SmCenArtProdGrupenID", "OpisCenArtProd", "BrArtikli").Where(Function(r) r.StartsWith("89 ")).ToArray()
                Tabovi.SelectedIndex = 1
                Akcii = PecatiIzbor(o, 2, "SmCenArtProdGrupenID", "Sifra_Art", "RedovnaCena", "CenaProd").Where(Function(r) r.StartsWith("89 ")).ToArray()
                ' An article left in its field would be validated, and its lists offered, again as the screen closes.
                SqlStandIn.Kontrola(o, "txtWArt").Text = ""
                o.Close()
            End Sub)
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-katart", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra", "890001")
                CType(SqlStandIn.Kontrola(m, "cmdIstorNabC"), Button).PerformClick()
                Istorija = RedoviNaMreza("Sifra_Kup", "SmCenArtNab_Ime", "CenaNab", "RabatProc1", "NetoNabavna")
                m.Close()
            End Sub, Sub(m) CType(SqlStandIn.Kontrola(m, "KopceDA"), Button).PerformClick())

        Assert.Empty(Poraki)
        Assert.Equal({"008901 Uslovi 89 30 1"}, Dobav)
        Assert.Equal({"Akcija 89 72  ", "Redovna 89 80 89 78"}, Art)
        Assert.Equal({"890001 Akcija 89 72 0", "890001 Redovna 89 80 1"}, Indeks)
        Assert.Equal({"89 Akcija 89 1"}, Grupni)
        Assert.Equal({"89 890001 80 72"}, Akcii)
        Assert.Equal({"008901 Nabavna 89 60 10 54"}, Istorija)
    End Sub

    <Fact>
    Public Sub KalkulacijaNaNivelacija()
        ' a-kalk for 89/891/1, a document of a type that only changes prices (TipDok.SamoNivel):
        ' the price change in the grid (sp_KalkNivelacija), 24 kg of rice from 80 to 85.
        Dim Redovi As String() = VoMreza(Of WTrgP.PodgFraKalk)("a-kalk",
            Sub(p)
                Vnesi(p, "txtOrgEd", "89")
                Vnesi(p, "txtSifraDok", "891")
                Vnesi(p, "txtBrDok", "1")
            End Sub, "Sifra_Art", "Kolic", "StaraCena", "NovaCena", "VrednRazlika")

        Assert.Empty(Poraki)
        Assert.Equal({"890001 24 80 85 120"}, Redovi)
    End Sub

    <Fact>
    Public Sub PresmetkaOtkupVoSrbija()
        ' a-pec_presm_otkup in a site of Konfig drzava SR, for 89/20/1 (sp_IsplListOtkupSR): the
        ' purchase list of 40 kg of rice at 60 and 12 kg of beans at 90 from 008901.
        Dim Redovi As String()
        Izvrsi("UPDATE Konfig SET drzava = 'SR'")
        Try
            Redovi = VoMreza(Of WTrgP.PodgPecDok3Param)("a-pec_presm_otkup",
                Sub(p)
                    Vnesi(p, "txtOrgEd", "89")
                    Vnesi(p, "txtTipDok", "20")
                    Vnesi(p, "txtBrDokOd", "1")
                End Sub, "Sifra_Art", "Kolic", "Cena", "Iznos", "Sifra_Kup")
        Finally
            Izvrsi("UPDATE Konfig SET drzava = NULL")
        End Try

        Assert.Empty(Poraki)
        Assert.Equal({"890001 40 60 2400 008901", "890002 12 90 1080 008901"}, Redovi)
    End Sub

    <Fact>
    Public Sub SpecifikacijaNaPrometBezKlubKartiIAdh()
        ' a-spec_prod_po_kor_jalvarex for unit 89, all dates: with "Klub karti" cleared the sales by
        ' article (rk_Specif_Korisnici_PoArt, its _Z layout): 16 + 11 kg of rice for 2160; with the club's
        ' cards in a site of Konfig JalvarexKlubADH (rk_Specif_Korisnici_PoArt_KLUB_SPrometADH) none
        ' of unit 89's sales went to a card.
        Dim Izberi = Sub(p As WTrgP.PodgSpecPromKor, Klub As Boolean)
                         Vnesi(p, "txtOrgEd", "89")
                         Stikliraj(p, "chSite")
                         Stikliraj(p, "chKlubKart", Klub)
                     End Sub
        Dim PoArt As String() = VoMreza(Of WTrgP.PodgSpecPromKor)("a-spec_prod_po_kor_jalvarex", Sub(p) Izberi(p, False),
            "Sifra_Art", "Kolic", "Vrednost")
        Dim Adh As String()
        Izvrsi("UPDATE Konfig SET JalvarexKlubADH = 'D'")
        Try
            Adh = VoMreza(Of WTrgP.PodgSpecPromKor)("a-spec_prod_po_kor_jalvarex", Sub(p) Izberi(p, True), "Sifra_Art", "Kolic")
        Finally
            Izvrsi("UPDATE Konfig SET JalvarexKlubADH = NULL")
        End Try

        Assert.Empty(Poraki)
        Assert.Equal({"890001 27 2160"}, PoArt)
        Assert.Empty(Adh)
        Assert.Contains("EXEC rk_Specif_Korisnici_PoArt_KLUB_SPrometADH @Sifra_Oe=89", Sql.Log())
    End Sub

    <Fact>
    Public Sub ListaZaNarackaZalihaPoOrgEdinici()
        ' a-podg_narac for unit 89 in March 2027 (both periods), in the grid: a click on the rice's stock column
        ' (vkzal) opens its sales and stock by unit (sp_ProdIZalPoOEZaArt): 16 kg sold in 89, 24 left.
        Dim PoOe As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-podg_narac"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "89")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2027, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2027, 3, 31)
                CType(SqlStandIn.Kontrola(p, "txtProdOd"), WTrgP.DatumTextBox).Value = New Date(2027, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtProdDo"), WTrgP.DatumTextBox).Value = New Date(2027, 3, 31)
                Vnesi(p, "txtArtOd", "890001")
                Vnesi(p, "txtArtDo", "890001")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Lista As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Lista, "dgIzv"), DataGrid)
                Dim Red As Integer = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    ToList().FindIndex(Function(r) Convert.ToString(r("Sifra_Art")).Trim() = "890001")
                GetType(WTrgP.IzvPreglOpst).GetMethod("TojNestoIzbra", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Lista, New Object() {Red, "vkzal"})
                PoOe = RedoviNaMreza("Sifra_OE", "Prodazba", "Zaliha")
                Lista.Close()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal({"89 16 24"}, PoOe)
    End Sub

End Class
