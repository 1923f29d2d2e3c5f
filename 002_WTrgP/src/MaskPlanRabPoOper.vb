' Edits one work plan by operation: a header of organizational unit, plan number, plan date and
' year, and a grid of rows for realization date, cost center, division, operation, worker,
' machine, attached machine, hours and quantity. Header boxes push their values into the
' BazaPlanRabPoOper object as each one validates. The grid reaches the object's Stavki only when
' the base form's check calls ProveriStavki. The DodeliOdObj event runs the other way and refills
' header and grid from the object; OdPocetok raises the same refresh after a reset. Column exit
' callbacks check cost center ownership, quantity against capacity and operation phase order, and
' leaving the cost center can pull a division from a stored procedure.
Option Explicit On 

Imports System.Data.SqlClient
Imports WTrgP.BazaPlanRabPoOper

Public Class MaskPlanRabPoOper
    Inherits MaskOpst

    ''' <summary>
    ''' The constructor replaces this instance with the object passed in; because the field is
    ''' WithEvents, the DodeliOdObj handler follows the new object.
    ''' </summary>
    Private WithEvents MojPlanRabPoOper As New BazaPlanRabPoOper

    ''' <summary>
    ''' True while a grid editor has focus and False while a header box has it; MozePreviewNavig
    ''' refuses preview navigation while it is True.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' One ErrorProvider shared by the code boxes and the grid; NacrtajEkran sets its container and
    ''' ProveriStavki clears its message on lst.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblBrPlan As New Label
    Private lblDatumPlan As New Label
    Private lblOrgEd As New Label
    Private lblTrosMesto As New Label
    Private lblDivizija As New Label
    Private lblImeOrgEd As New Label

    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 4, lblImeOrgEd, GreskaProv)

    Private WithEvents txtImeTrosMesto As New OpstTextBox
    Private WithEvents txtTrosMesto As New TugaSifra("TrosokMesto", 6, txtImeTrosMesto, GreskaProv, False)

    Private WithEvents txtImeDivizija As New OpstTextBox
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 6, txtImeDivizija, GreskaProv, False)

    Private WithEvents txtBrPlan As New NumTextBox

    Private WithEvents txtDatumPlan As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumReal As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private txtImeMasina As New OpstTextBox
    Private WithEvents txtMasina As New TugaSifra("Masini", 15, txtImeMasina, True, GreskaProv, False)

    Private txtImePriklMasina As New OpstTextBox
    Private WithEvents txtPriklMasina As New TugaSifra("Masini", 15, txtImePriklMasina, True, GreskaProv, True)

    Private txtImeOperacija As New OpstTextBox
    Private WithEvents txtOperacija As New TugaSifra("Operac", 20, txtImeOperacija, True, GreskaProv, False)

    Private WithEvents txtImeRabotnik As New OpstTextBox
    Private WithEvents txtRabotnik As New TugaSifra("Rabotnik", 6, txtImeRabotnik, Nothing, False)

    Private WithEvents txtRabCasovi As New NumTextBox
    Private WithEvents txtKolicina As New NumTextBox

    Private grboxOsn As New GroupBox
    Private lblDelovGod As New Label
    Private WithEvents txtDelovGod As New NumTextBox(4)

    Private sPoraka As String = ""

    ''' <summary>
    ''' Row snapshot shared by ProveriStavki, which builds it from the grid, and DodeliOdObj, which
    ''' copies it from the object to fill the grid.
    ''' </summary>
    Private PlanRabPoOperSt() As PlanRabPoOperStav

    Private WithEvents lst As NasLstEd

    ''' <summary>
    ''' The base form receives the object first; only after InitializeComponent is it stored here,
    ''' which rewires the WithEvents handlers.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPlanRabPoOper, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()
        MojPlanRabPoOper = LokObj
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the header group, then the grid, whose columns reuse the editor boxes declared as
    ''' fields, and finally wires focus handlers and marks the two key boxes.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim lFont As New Font(TekProm.fontTekNum, 10)
        Dim lFont2 As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-zastoi", 550, TekProm.fontTekNum, 9, 1300)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovGroup(grboxOsn)

        DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("p-br_plan", 3, lblBrPlan, txtBrPlan)
        NadoluTek(0.2F)

        DodPole("m-DatPlan", 8, lblDatumPlan, txtDatumPlan)
        DodPoleDesno("m-godina", 4, lblDelovGod, txtDelovGod)

        ZavrsiGroup(624)

        ' The grid starts 20 pixels below the header group, so it has to be created after
        ' ZavrsiGroup has sized grboxOsn.
        lst = New NasLstEd("lst", 12, grboxOsn.Top + grboxOsn.Height + 20, 950, 300, Nothing, True, lFont, lFont2)

        With lst
            .PocniCrtanje()

            ' Each column gets a key, a caption, its editor box, a width, a flag that is True only
            ' for the name columns, and an optional exit callback; the keys are what lst.Pole
            ' reads back.
            .DodajKolona("DatumReal", resTek.GetStrRob("datum-real"), txtDatumReal, 90, False, Nothing)
            .DodajKolona("Sif_TrosM", resTek.GetStrRob("p-sif-prik"), txtTrosMesto, 60, False, AddressOf ProveriTrosMesto)
            .DodajKolona("ImeTrosM", resTek.GetStrRob("m-imetrosm"), txtImeTrosMesto, 100, True, Nothing)
            .DodajKolona("Sif_Div", resTek.GetStrRob("p-sif-prik"), txtDivizija, 60, False, Nothing)
            .DodajKolona("ImeDiv", AltIm.NajdiOpcImeMaskaCist("p-divizija"), txtImeDivizija, 100, True, Nothing)

            .DodajKolona("Sif_Oper", resTek.GetStrRob("p-op"), txtOperacija, 60, False, AddressOf txtOperacija_Izlez)
            .DodajKolona("ImeOper", resTek.GetStrRob("p-ime-op"), txtImeOperacija, 100, True, Nothing)

            .DodajKolona("Sifra_Rab", resTek.GetStrRob("m-sifrab"), txtRabotnik, 60, False, Nothing)

            .DodajKolona("ImeRab", resTek.GetStrRob("rabotnik"), txtImeRabotnik, 100, True, Nothing)

            .DodajKolona("Sifra_Mas", resTek.GetStrRob("p-mas"), txtMasina, 60, False, Nothing)
            .DodajKolona("ImeMas", resTek.GetStrRob("p-ime-m"), txtImeMasina, 100, True, Nothing)

            .DodajKolona("Sifra_Mas_Prikl", resTek.GetStrRob("p-sif-prik"), txtPriklMasina, 60, False, Nothing)
            .DodajKolona("ImeMas_Prikl", resTek.GetStrRob("ime-mas-prikl"), txtImePriklMasina, 100, True, Nothing)
            .DodajKolona("RabCasovi", resTek.GetStrRob("p-casovi"), txtRabCasovi, 60, False, Nothing)

            .DodajKolona("Kolicina", resTek.GetStrRob("p-kolicina"), txtKolicina, 60, False, AddressOf txtKolicina_Izlez)
            ' An empty row is added so a new plan opens with a row ready for entry.
            .DodajRedica()

            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so moving to another row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are added after the columns exist and before Pocni starts the grid.
            DodajHandleri()

            .Pocni()
            .MozeBrisenjeRed = True
        End With

        ' The grid editors are also added to the form's own Controls; the date column contributes
        ' both its wrapper and its inner DatumBox.
        Me.Controls.AddRange(New Control() {lst, _
                                            txtDatumReal, txtDatumReal.DatumBox, _
                                            txtDivizija, txtImeDivizija, _
                                            txtTrosMesto, txtImeTrosMesto, _
                                            txtOperacija, txtImeOperacija, _
                                            txtRabotnik, txtImeRabotnik, _
                                            txtMasina, txtImeMasina, _
                                            txtPriklMasina, txtImePriklMasina, _
                                            txtRabCasovi, _
                                            txtKolicina})

        ' Organizational unit and plan number are the two boxes flagged with DelOdKluc.
        txtOrgEd.DelOdKluc = True
        txtBrPlan.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Cost center and division get both handlers; .NET runs them in the order added, so
    ''' Pole_Enter1 runs last and bGridAktiven ends True for them.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtBrPlan.Enter, AddressOf Pole_Enter
        AddHandler txtTrosMesto.Enter, AddressOf Pole_Enter
        AddHandler txtDivizija.Enter, AddressOf Pole_Enter
        AddHandler txtDatumPlan.Enter, AddressOf Pole_Enter
        AddHandler txtDelovGod.Enter, AddressOf Pole_Enter
        AddHandler txtDatumReal.Enter, AddressOf Pole_Enter1
        AddHandler txtDivizija.Enter, AddressOf Pole_Enter1
        AddHandler txtTrosMesto.Enter, AddressOf Pole_Enter1

        AddHandler txtOperacija.Enter, AddressOf Pole_Enter1
        AddHandler txtRabotnik.Enter, AddressOf Pole_Enter1

        AddHandler txtMasina.Enter, AddressOf Pole_Enter1

        AddHandler txtRabCasovi.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Puts focus on the organizational unit box only when it can take it, so a read-only or hidden
    ''' header is left alone.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If txtOrgEd.Visible And txtOrgEd.Enabled Then
            Me.ActiveControl = txtOrgEd
        End If
    End Sub

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The form's acceptance check rests only on ProveriStavki, which also writes the grid rows
    ''' into the object.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bIspravni As Boolean

        bIspravni = ProveriStavki()

        Return bIspravni
    End Function

    ''' <summary>
    ''' Copies the grid into PlanRabPoOperSt and hands it to the object, keeping only rows that have
    ''' both a division and a cost center.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim wBrPlan As Integer
        Dim i As Integer

        Dim GridBrRed As Integer
        Dim BrStav As Integer
        Dim wSifraOrgEd As Integer

        wSifraOrgEd = Konv.ObjVoInt(txtOrgEd.Text.Trim)
        wBrPlan = Konv.ObjVoInt(txtBrPlan.Text.Trim)

        ' Konv.ObjVoInt is relied on to give 0 for empty text, so a missing organizational unit or
        ' plan number fails the check before the grid is read.
        If wSifraOrgEd = 0 Or wBrPlan = 0 Then Return False
        GridBrRed = lst.BrojNaRedici


        ' Novo 08.03.2005
        GreskaProv.SetError(lst, "")
        oForm.staPrv.Panels(0).Text = ""
        ' Starting from an empty array means that, with no grid rows, nothing is assigned and the
        ' object's Stavki keeps what it held.
        ReDim PlanRabPoOperSt(-1)
        If GridBrRed > 0 Then
            ' Sized for every grid row; the ReDim Preserve after the loop trims it to the rows
            ' actually kept.
            ReDim PlanRabPoOperSt(GridBrRed)

            BrStav = -1

            For i = 0 To GridBrRed - 1
                ' Grid rows are numbered from 1, so loop index i reads row i + 1.
                If lst.Pole("Sif_Div", i + 1).Trim <> "" AndAlso lst.Pole("Sif_TrosM", i + 1).Trim <> "" Then

                    BrStav += 1
                    ' RbrPozic keeps the grid row number, not the position in the array: with
                    ' three rows where row 2 has no division, the array holds rows 1 and 3 with
                    ' RbrPozic 1 and 3.
                    PlanRabPoOperSt(BrStav).RbrPozic = i + 1

                    PlanRabPoOperSt(BrStav).Datum_ZaReal = Konv.ObjVoDate(lst.Pole("DatumReal", i + 1).Trim)

                    PlanRabPoOperSt(BrStav).Sifra_Div = Konv.ObjVoInt(lst.Pole("Sif_Div", i + 1).Trim)
                    PlanRabPoOperSt(BrStav).Sifra_TrosM = Konv.ObjVoInt(lst.Pole("Sif_TrosM", i + 1).Trim)
                    PlanRabPoOperSt(BrStav).Sif_Oper = lst.Pole("Sif_Oper", i + 1).Trim

                    PlanRabPoOperSt(BrStav).Sifra_Rab = lst.Pole("Sifra_Rab", i + 1).Trim

                    PlanRabPoOperSt(BrStav).Sifra_Mas = lst.Pole("Sifra_Mas", i + 1).Trim
                    PlanRabPoOperSt(BrStav).Sifra_Mas_Prikl = lst.Pole("Sifra_Mas_Prikl", i + 1).Trim

                    ' Hours and quantity are read without Trim and converted to Decimal;
                    ' DodeliOdObj writes them with a dot, which this read has to accept.
                    PlanRabPoOperSt(BrStav).RabCasoviPlan = Konv.ObjVoDec(lst.Pole("RabCasovi", i + 1))
                    PlanRabPoOperSt(BrStav).KolicinaPlan = Konv.ObjVoDec(lst.Pole("Kolicina", i + 1))


                End If
            Next i

            ' BrStav is the last filled index; if no row qualified it is -1 and the array becomes
            ' empty.
            ReDim Preserve PlanRabPoOperSt(BrStav)
            MojPlanRabPoOper.Stavki = PlanRabPoOperSt


        End If
        Return True
    End Function

    ''' <summary>
    ''' Resets the object and then calls the DodeliOdObj handler directly so the form shows the
    ''' cleared state before focus returns to the header.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPlanRabPoOper.Odnovo()
        MojPlanRabPoOper_DodeliOdObj()

        If txtOrgEd.Visible And txtOrgEd.Enabled Then
            Me.ActiveControl = txtOrgEd
        End If
    End Sub

    ''' <summary>
    ''' The event gives a 0-based row, hence the + 1; a row with no cost center is treated as new
    ''' and its realization date is prefilled with the plan date.
    ''' </summary>
    Private Sub lst_VoNovaRedica(ByVal KojaRedica As Integer) Handles lst.VoNovaRedica
        Dim Sifra_TrosM As String = lst.Pole("Sif_TrosM", KojaRedica + 1)

        If Sifra_TrosM = "" Then
            txtDatumReal.DatumBox.Value = txtDatumPlan.Value
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the whole form from the object: header values first, then a redrawn grid, then a
    ''' permission check on the organizational unit.
    ''' </summary>
    Private Sub MojPlanRabPoOper_DodeliOdObj() Handles MojPlanRabPoOper.DodeliOdObj
        Dim GridRedica As Integer
        Dim j As Integer
        Dim StavkiGrid() As String

        With MojPlanRabPoOper
            txtOrgEd.Text = Konv.IntVoStr(.Sifra_OE)
            txtBrPlan.Text = Konv.IntVoStr(.Broj_Plan)
            txtDatumPlan.Value = .Datum_Plan
            txtDelovGod.Text = .Delov_God

            ' For a newly defined plan the year comes from TekParam.Delov_God_Zemjod and is
            ' written to both the box and the object, so they agree without a Validated event.
            If .SostObj = SostDataObj.DefiniranNov Then
                txtDelovGod.Text = Konv.ObjVoStr(TekParam.Delov_God_Zemjod)
                .Delov_God = Konv.ObjVoStr(TekParam.Delov_God_Zemjod)

            End If

            ' UBound gives the last index, so the fill loop runs GridRedica + 1 times; an empty
            ' Stavki gives -1 and no rows are drawn.
            GridRedica = UBound(.Stavki)
            ReDim PlanRabPoOperSt(GridRedica)

            Array.Copy(.Stavki, PlanRabPoOperSt, GridRedica + 1)
        End With

        With lst

            .PocniCrtanje()
            .BrisiLista()

            For j = 0 To GridRedica
                ' Values must follow the column order given to DodajKolona in NacrtajEkran,
                ' fifteen in all. Hours and quantity keep up to four decimals with a dot, as
                ' ProveriStavki reads them back, and a zero shows as an empty cell.
                StavkiGrid = New String() {Konv.ObjVoStr(PlanRabPoOperSt(j).Datum_ZaReal), _
                                           Konv.ObjVoStr(PlanRabPoOperSt(j).Sifra_TrosM), _
                                           Konv.ObjVoStr(PlanRabPoOperSt(j).ImeTrosM), _
                                           Konv.ObjVoStr(PlanRabPoOperSt(j).Sifra_Div), _
                                           Konv.ObjVoStr(PlanRabPoOperSt(j).ImeDiv), _
                                           PlanRabPoOperSt(j).Sif_Oper, _
                                           PlanRabPoOperSt(j).ImeOper, _
                                           PlanRabPoOperSt(j).Sifra_Rab, _
                                           PlanRabPoOperSt(j).ImeRab, _
                                           PlanRabPoOperSt(j).Sifra_Mas, _
                                           PlanRabPoOperSt(j).ImeMas, _
                                           PlanRabPoOperSt(j).Sifra_Mas_Prikl, _
                                           PlanRabPoOperSt(j).ImeMas_Prikl, _
                                           PlanRabPoOperSt(j).RabCasoviPlan.ToString("#.####", Globalization.CultureInfo.InvariantCulture), _
                                           PlanRabPoOperSt(j).KolicinaPlan.ToString("#.####", Globalization.CultureInfo.InvariantCulture)}
                ' Each stored row is added in order; the trailing DodajRedica below leaves one
                ' blank row for entry.
                .DodajRedica(StavkiGrid)
            Next j
            .DodajRedica()

            ' The grid is finished and started without taking focus, so the focus set by DrugoLoad
            ' or OdPocetok stays on the header.
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

        ' Only a plan with a unit is checked; if the user lacks rights to that unit, a message is
        ' shown and the current action is cancelled.
        If MojPlanRabPoOper.Sifra_OE <> 0 Then
            If Not TekKorisnik.ProvDozvOrgTip(Konv.ObjVoStr(MojPlanRabPoOper.Sifra_OE), "", "", MojPlanRabPoOper.SostObj, False, "") Then
                Korisnik.NemaPriv()
                Ponisti_Akc(True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the typed unit in the object; a nonzero unit also overwrites the plan number with the
    ''' next one the object proposes for that unit.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        Dim wSifraOE As Integer

        wSifraOE = Konv.TxtVoInt(txtOrgEd.Text)
        MojPlanRabPoOper.Sifra_OE = wSifraOE

        If wSifraOE <> 0 Then
            txtBrPlan.Text = Konv.ObjVoStr(MojPlanRabPoOper.DajSledenBrPlan(wSifraOE))
        End If

    End Sub

    ''' <summary>
    ''' Writes the plan number back to the object; TxtVoInt turns the text into the integer stored
    ''' in Broj_Plan.
    ''' </summary>
    Private Sub txtBrPlan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrPlan.Validated
        MojPlanRabPoOper.Broj_Plan = Konv.TxtVoInt(txtBrPlan.Text)
    End Sub

    ''' <summary>
    ''' Exit callback of the quantity column: False keeps the user on the cell when the quantity
    ''' exceeds the cost center's capacity, for example 150 against a capacity of 120.
    ''' </summary>
    Private Function txtKolicina_Izlez() As Boolean
        Dim Kolicina As Decimal
        Dim KapacitetTM As Decimal
        Dim Sifra_Trosm As String

        Dim TM As BazaTrosokMesto
        Dim Gr As Greski

        Kolicina = Konv.ObjVoDec(txtKolicina.Text)

        Sifra_Trosm = txtTrosMesto.Text.Trim

        TM = New BazaTrosokMesto
        Gr = New Greski

        ' A zero quantity, or a cost center that BazaTrosokMesto cannot load, passes without
        ' comparison.
        If Kolicina <> 0 Then
            If TM.Podigni(Sifra_Trosm, PodigniOpcii.Postoecki, Gr) Then
                KapacitetTM = TM.Kapacitet
                If Kolicina > KapacitetTM Then
                    Msg.Por("nadm-kapac-trosm")
                    Return False
                End If
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes the plan date back to the object.
    ''' </summary>
    Private Sub txtDatumPlan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumPlan.Validated
        MojPlanRabPoOper.Datum_Plan = txtDatumPlan.Value
    End Sub

    ''' <summary>
    ''' Looks up a division only while the division cell is empty, so a division already chosen is
    ''' never overwritten by leaving the cost center.
    ''' </summary>
    Private Sub txtTroskMesto_Leave(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles txtTrosMesto.Leave


        If txtDivizija.Text.Trim = "" Then

            PrasajPlanRabPoOper(txtTrosMesto.Text.Trim, txtDelovGod.Text.Trim)
        End If

    End Sub

    ''' <summary>
    ''' Builds a call to sp_DajDivZaTrosM for the cost center, adding the year only when one is
    ''' given, and lets frmSelektPlanTrosM run it and pick a row.
    ''' </summary>
    Private Sub PrasajPlanRabPoOper(ByVal Sifra_TrosM As String, ByVal wGodina As String)
        ' 6.10.2003

        Dim mySqlCommand As New SqlCommand()
        Dim mySelect As frmSelektPlanTrosM
        Dim udSifra_Div As String
        Dim udRbr_Zetva As String
        Dim udKapacitet As String
        Dim udPrinos As String

        Try
            ' The command runs on the shared connection cn; SqlCommand parameters are passed by
            ' name to the stored procedure.
            With mySqlCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajDivZaTrosM"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_TrosM", Konv.ObjVoInt(Sifra_TrosM)))
                If wGodina <> "" Then
                    .Parameters.Add(New SqlParameter("@Godina", Konv.ObjVoInt(wGodina)))

                End If
            End With

            mySelect = New frmSelektPlanTrosM(mySqlCommand, Sifra_TrosM)
            ' With more than one candidate row the user chooses in a dialog; otherwise the first
            ' row is taken without showing the form.
            If mySelect.Kolku > 1 Then
                mySelect.ShowDialog()
            Else
                mySelect.PrvZapis()
            End If

            udSifra_Div = mySelect.OdbranaSifra_Div.Trim
            udRbr_Zetva = mySelect.OdbranaRbrZetva.Trim
            udKapacitet = mySelect.OdbranaKolicKapac.Trim
            udPrinos = mySelect.OdbranaKolicPrinos.Trim

            ' When a division came back it fills the division cell, and the quantity cell is set
            ' to that row's capacity.
            If udSifra_Div.Trim <> "" Then
                txtDivizija.Text = udSifra_Div.Trim

                txtKolicina.Text = udKapacitet
            End If
            mySelect.Close()

        Catch exp As Exception
            ' Any failure in the lookup is shown as a message and leaves both cells as they were.
            MessageBox.Show(exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fixed height of the form in pixels.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' Keys of the entries shown in the left menu of this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", _
                            "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
    End Function

    ''' <summary>
    ''' The three Leave handlers force the order plan number, plan date, year, then the realization
    ''' date cell of the grid.
    ''' </summary>
    Private Sub txtBrPlan_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrPlan.Leave
        Me.ActiveControl = txtDatumPlan
    End Sub

    Private Sub txtDatumPlan_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumPlan.Leave
        Me.ActiveControl = txtDelovGod
    End Sub

    Private Sub txtDelovGod_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDelovGod.Leave
        Me.ActiveControl = txtDatumReal.DatumBox
    End Sub

    ''' <summary>
    ''' Prints the plan for the unit and number currently typed, passing both as text with the mode
    ''' "P".
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim wOrgEd As String
        Dim wBrPlan As String

        wOrgEd = txtOrgEd.Text.Trim
        wBrPlan = txtBrPlan.Text.Trim

        IzvMater.IzvPlanRabPoOper("P", wOrgEd, wBrPlan)
    End Sub


    ''' <summary>
    ''' Same rule as txtTroskMesto_Leave: a division lookup runs only while the division cell is
    ''' empty.
    ''' </summary>
    Private Sub txtTrosMesto_Leave(ByVal sender As Object, _
                        ByVal e As System.EventArgs) Handles txtTrosMesto.Leave
        ' 6.10.2003

        If txtDivizija.Text.Trim = "" Then

            PrasajPlanRabPoOper(txtTrosMesto.Text.Trim, txtDelovGod.Text.Trim)
        End If

    End Sub

    ''' <summary>
    ''' Writes the year text back to the object.
    ''' </summary>
    Private Sub txtDelovGod_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDelovGod.Validated
        MojPlanRabPoOper.Delov_God = txtDelovGod.Text
    End Sub

    ''' <summary>
    ''' Exit callback of the cost center column: returns True only when both a unit and a cost
    ''' center are typed and the cost center belongs to that unit.
    ''' </summary>
    Private Function ProveriTrosMesto() As Boolean
        Dim Sifra_OE As String, Sifra_TrosM As String

        Sifra_OE = txtOrgEd.Text.Trim
        Sifra_TrosM = txtTrosMesto.Text.Trim

        If Sifra_OE <> "" And Sifra_TrosM <> "" Then

            If Not BazaTrosokMesto.DaliPostoiTrosokMesto(txtOrgEd.Text.Trim, txtTrosMesto.Text.Trim) Then
                Msg.Por("trosmest-orged")
                ' A cost center outside the unit is cleared so the row cannot keep it.
                txtTrosMesto.Text = ""
                Return False

            End If

            Return True
        End If
        ' An empty unit or empty cost center also returns False.
        Return False
    End Function


    ''' <summary>
    ''' Exit callback of the operation column; it may warn about phase order but always returns
    ''' True, so it never keeps the user on the cell.
    ''' </summary>
    Private Function txtOperacija_Izlez() As Boolean
        Dim FazaProces As Integer
        Dim RealenPovekje As Boolean
        Dim JaPomalaDod As Boolean
        Dim OperPlanPomalaDod As Integer

        Dim Sifra_Oper As String = Nothing
        Dim KoeficMasini As Integer
        Dim KoeficMasiniPlan As Integer

        Dim bPostoiProcesFaza As Boolean


        Dim MaksPredhodna As Integer
        Dim FazaPredhodna As Integer
        Dim RedenBr As Integer
        Dim MaksPlanRedica As Integer

        Dim OperacPred As String
        Dim DivizijaPred As String


        ' Without both an operation and a division there is nothing to check.
        If txtOperacija.Text.Trim = "" OrElse txtDivizija.Text.Trim = "" Then
            Return True
        End If

        ' Sifra_Oper starts as Nothing and the two coefficients start at 0; the check below uses
        ' whatever the call leaves in them.
        bPostoiProcesFaza = BazaPlanRabPoOper.ProveriProcesFazaNositel(txtOrgEd.Text.Trim, txtDelovGod.Text.Trim, txtDivizija.Text.Trim, txtOperacija.Text.Trim, Sifra_Oper, _
                                                                                        KoeficMasini, KoeficMasiniPlan, FazaProces, OperPlanPomalaDod)

        ' In VB a Nothing string compares equal to "", so Sifra_Oper must have been given real
        ' text for the check to go on.
        If bPostoiProcesFaza AndAlso Sifra_Oper <> "" Then


            MaksPredhodna = 0
            MaksPlanRedica = lst.BrojNaRedici
            If MaksPlanRedica > 0 Then
                For RedenBr = 0 To MaksPlanRedica - 1
                    OperacPred = Konv.ObjVoStr(lst.Pole("Sif_Oper", RedenBr + 1)).Trim
                    DivizijaPred = Konv.ObjVoStr(lst.Pole("Sif_Div", RedenBr + 1)).Trim

                    If OperacPred <> "" And DivizijaPred <> "" Then
                        ' The row being edited is skipped, since lst.TekovnaRedica counts from 1
                        ' like the loop's RedenBr + 1.
                        If RedenBr + 1 <> lst.TekovnaRedica Then
                            If BazaPlanRabPoOper.NajdiFaziProces(DivizijaPred, OperacPred, FazaPredhodna) Then
                                If FazaPredhodna > MaksPredhodna Then
                                    MaksPredhodna = FazaPredhodna
                                End If
                            End If
                        End If

                    End If
                Next RedenBr
            End If

            ' Warns only if the coefficient jumps more than one past both the highest phase in the
            ' other rows and the plan coefficient: with highest phase 2, plan coefficient 1 and
            ' coefficient 4, both 4 > 3 and 4 > 2 hold; a coefficient of 3 passes.
            If KoeficMasini > MaksPredhodna + 1 Then
                RealenPovekje = True
            End If

            If KoeficMasini > KoeficMasiniPlan + 1 Then
                JaPomalaDod = True
            End If

            If RealenPovekje Then
                If JaPomalaDod Then
                    Msg.Por("pogr_faza_proces", " " & KoeficMasini)
                End If
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Applies the same phase rule as txtOperacija_Izlez to given codes, but takes the highest
    ''' phase over every grid row through NajdiPoslFazaOdGrid without skipping the current one.
    ''' </summary>
    Private Overloads Function NajdiFaziProces(ByVal wSifra_Oe As String, ByVal wDelov_God As String, ByVal wSifra_Div As String, ByVal wSifra_Oper As String) As Boolean
        Dim FazaProces As Integer
        Dim OperPlanPomalaDod As Integer

        Dim Sifra_Oper As String = Nothing

        Dim KoeficMasini As Integer
        Dim KoeficMasiniPlan As Integer

        Dim bPostoiProcesFaza As Boolean

        Dim FazNaPlanOperacGrid As Integer

        bPostoiProcesFaza = BazaPlanRabPoOper.ProveriProcesFazaNositel(wSifra_Oe, wDelov_God, wSifra_Div, wSifra_Oper, Sifra_Oper, _
                                KoeficMasini, KoeficMasiniPlan, FazaProces, OperPlanPomalaDod)

        If bPostoiProcesFaza AndAlso Sifra_Oper <> "" Then

            NajdiPoslFazaOdGrid(FazNaPlanOperacGrid)

            ' Both conditions must hold, as in txtOperacija_Izlez: the coefficient is more than
            ' one past the grid's highest phase and more than one past the plan coefficient.
            If KoeficMasini > FazNaPlanOperacGrid + 1 AndAlso KoeficMasini > KoeficMasiniPlan + 1 Then
                Msg.Por("pogr_faza_proces", " " & KoeficMasini)
            End If

        End If
        Return True

    End Function


    ''' <summary>
    ''' Returns through PoslFazaGrid the highest phase found over grid rows that have both cells
    ''' read under the keys "operac" and "divizii"; it stays 0 when no row qualifies.
    ''' </summary>
    Private Sub NajdiPoslFazaOdGrid(ByRef PoslFazaGrid As Integer)
        Dim Oper As String
        Dim Divizija As String
        Dim RedenBr As Integer
        Dim MaksPlanRedica As Integer

        Dim FazaProces As Integer


        PoslFazaGrid = 0
        MaksPlanRedica = lst.BrojNaRedici
        If MaksPlanRedica > 0 Then
            For RedenBr = 0 To MaksPlanRedica - 1
                Oper = Konv.ObjVoStr(lst.Pole("operac", RedenBr + 1)).Trim
                Divizija = Konv.ObjVoStr(lst.Pole("divizii", RedenBr + 1)).Trim

                If Oper <> "" And Divizija <> "" Then
                    If BazaPlanRabPoOper.NajdiFaziProces(Divizija, Oper, FazaProces) Then
                        If FazaProces > PoslFazaGrid Then
                            PoslFazaGrid = FazaProces
                        End If
                    End If
                End If
            Next RedenBr
        End If
    End Sub

End Class
