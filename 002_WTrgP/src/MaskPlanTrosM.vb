' A data-entry form for one plan record held in a BazaPlanTrosM object, with fields for year,
' cost-centre code, division code, harvest number, capacity and yield quantities, and a note.
' NacrtajEkran lays out the controls. Each text box's Validated handler then copies its trimmed or
' converted value into the shared object, and the object's DodeliOdObj event pushes the quantities
' and note back into the form. The capacity field is checked against a BazaTrosokMesto record
' loaded by the code in txtSifra_TrosM, and for a new object it is prefilled from that record.
Partial Public Class MaskPlanTrosM

    Private bGridAktiven As Boolean = False

    Private WithEvents MojPlanTrosM As BazaPlanTrosM

    Public Sub New(ByVal LokObj As BazaPlanTrosM, ByVal AktMoznost As String)

        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        ' The field is assigned after InitializeComponent so that the WithEvents handler for
        ' DodeliOdObj is attached to the same object that was passed to the base constructor.
        MojPlanTrosM = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontLabela As New Font(TekProm.fontTekNum, 10)
        Dim fontPolinja As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)

        DodPole("m-godina", 4, lblGodina, txtGodina)
        DodPoleOpis("m-imetrosm", 4, lblSifra_TrosM, txtSifra_TrosM, lblIme_TrosM, 30)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 4, lblSifra_Div, txtSifra_Div, lblIme_Div, 30)
        DodPole("rbr-zetva", 2, lblRbrZetva, txtRbrZetva)
        NadoluTek(0.8)
        DodPole("kolic-kapac", 6, lblKolicKapac, txtKolicKapac)
        DodPole("kolic-prinos", 6, lblKolicPrinos, txtKolicPrinos)
        DodPole("p-zabel", 45, lblZabeleska, txtZabeleska)
        NadoluTek(1)

        ZavrsiGroup(520)

        NovBezGroup() 'Mora zatoa sto grbox e posleden kontrol (circular order)

        txtGodina.DelOdKluc = True
        txtSifra_TrosM.DelOdKluc = True
        txtSifra_Div.DelOdKluc = True
        txtRbrZetva.DelOdKluc = True

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGodina

        ' Runs after layout and moves the group 10 pixels lower than the position NacrtajEkran
        ' gave it.
        grboxOsn.Top += 10
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bRet As Boolean = True

        ' The result decides whether the base form accepts the entry; ProveriStavki returns True
        ' as written.
        bRet = ProveriStavki()

        DrugoProveriAkc = bRet
    End Function

    Private Function ProveriStavki() As Boolean
        Dim bRet As Boolean = True

        ProveriStavki = bRet
    End Function

    Protected Overrides Sub OdPocetok()
        ' Order matters: the object is reset first, its values are copied into the fields, and
        ' then resetControls blanks every text box and both description labels. As a result, the
        ' form always ends empty with the focus on the year.
        MojPlanTrosM.Odnovo()
        MojPlanTrosM_DodeliOdObj()

        resetControls()

        Me.ActiveControl = txtGodina
    End Sub

    Private Sub resetControls()
        txtGodina.Text = ""
        txtSifra_TrosM.Text = ""
        txtSifra_Div.Text = ""
        txtRbrZetva.Text = ""
        txtKolicKapac.Text = ""
        txtKolicPrinos.Text = ""
        txtZabeleska.Text = ""

        lblIme_TrosM.Text = ""
        lblIme_Div.Text = ""
    End Sub

    Private Sub MojPlanTrosM_DodeliOdObj() Handles MojPlanTrosM.DodeliOdObj
        txtKolicKapac.Text = Konv.ObjVoStr(MojPlanTrosM.KolicKapac)
        txtKolicPrinos.Text = Konv.ObjVoStr(MojPlanTrosM.KolicPrinos)
        txtZabeleska.Text = MojPlanTrosM.Zabeleska

        ' For an object in the DefiniranNov state, the capacity shown is replaced by the capacity
        ' of the cost centre loaded by the code currently typed in txtSifra_TrosM.
        If MojPlanTrosM.SostObj = SostDataObj.DefiniranNov Then
            Dim MojTrosokMesto As New BazaTrosokMesto
            MojTrosokMesto.Podigni(txtSifra_TrosM.Text.Trim, PodigniOpcii.PoSifra)

            txtKolicKapac.Text = Konv.ObjVoStr(MojTrosokMesto.Kapacitet)
        End If
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False

    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False

        Return True
    End Function

    Private Sub txtGodina_ValidatedByVal(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        ' The Validated handlers run only after a control has passed validation, so the object
        ' receives trimmed text and never the raw input.
        MojPlanTrosM.Godina = txtGodina.Text.Trim
    End Sub

    Private Sub txtSifra_TrosM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_TrosM.Validated
        MojPlanTrosM.Sifra_TrosM = txtSifra_TrosM.Text.Trim
    End Sub

    Private Sub txtSifra_Div_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Div.Validated
        MojPlanTrosM.Sifra_Div = txtSifra_Div.Text.Trim
    End Sub

    Private Sub txtRbrZetva_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbrZetva.Validated
        MojPlanTrosM.RbrZetva = txtRbrZetva.Text.Trim
    End Sub

    Private Sub txtKolicKapac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicKapac.Validated
        ' An over-capacity value is never stored: the field is reset to the cost centre's capacity
        ' and the object takes that capacity as its KolicKapac.
        If Not NadminatKapacitet() Then
            MojPlanTrosM.KolicKapac = Konv.ObjVoDec(txtKolicKapac.Text.Trim)
        Else
            Dim MojTrosokMesto As New BazaTrosokMesto
            MojTrosokMesto.Podigni(txtSifra_TrosM.Text.Trim, PodigniOpcii.PoSifra)

            txtKolicKapac.Text = Konv.ObjVoStr(MojTrosokMesto.Kapacitet)
            MojPlanTrosM.KolicKapac = Konv.ObjVoDec(txtKolicKapac.Text.Trim)
        End If
    End Sub

    Private Sub txtKolicKapac_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicKapac.Enter
        ' Entering the field on a new record overwrites whatever it held with the cost centre's
        ' capacity.
        If MojPlanTrosM.SostObj = SostDataObj.DefiniranNov Then
            Dim MojTrosokMesto As New BazaTrosokMesto
            MojTrosokMesto.Podigni(txtSifra_TrosM.Text.Trim, PodigniOpcii.PoSifra)

            txtKolicKapac.Text = Konv.ObjVoStr(MojTrosokMesto.Kapacitet)
        End If
    End Sub

    Private Sub txtKolicPrinos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicPrinos.Validated
        MojPlanTrosM.KolicPrinos = Konv.ObjVoDec(txtKolicPrinos.Text.Trim)
    End Sub

    Private Sub txtZabeleska_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabeleska.Validated
        MojPlanTrosM.Zabeleska = txtZabeleska.Text.Trim
    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        ' The form keeps a fixed height of 420.
        Return 420

    End Function

    Private sPoraka As String = ""

    Protected Overrides Sub CistPregled()
        ' Opens the preview through IzvMatic with the argument "G".
        IzvMatic.PreglPlanTrosM("G")
    End Sub

    Private Function NadminatKapacitet() As Boolean
        NadminatKapacitet = False

        Dim MojTrosokMesto As New BazaTrosokMesto
        Dim nKapac As Decimal

        Dim sSif As String = txtSifra_TrosM.Text.Trim
        ' Konv.ObjVoDec converts the text, so the comparison is always made on decimals.
        Dim nKolic As Decimal = Konv.ObjVoDec(txtKolicKapac.Text.Trim)

        ' If no cost centre matches the code, nKapac stays 0 and any positive quantity counts as
        ' exceeding capacity.
        If MojTrosokMesto.Podigni(sSif, PodigniOpcii.PoSifra) Then
            nKapac = MojTrosokMesto.Kapacitet
        End If

        ' The limit is inclusive: a quantity equal to the capacity passes, and only a strictly
        ' larger one triggers the message and a True result.
        If nKolic > nKapac Then
            Msg.Por("nadm-kapac")
            NadminatKapacitet = True
        End If

    End Function

End Class
