' Edits one BazaOperatori record. The constructor creates the login and password boxes, whose
' third argument depends on the oper_blanko_imepwd parameter, and builds the key box. When the
' object raises DodeliOdObj, every box, the group list and the org-unit label are filled from it.
' If the current user has an org unit, loaded records from other units are rejected, and new
' records are forced into the user's unit. Each Validated handler copies one box back to the
' object. The discount is clamped, and the login name is checked for uniqueness.
Imports WTrgP.Opsti
Imports WTrgP.TP

Public Class MaskOperatori

    ''' <summary>
    ''' Read once per form instance. VB runs field initializers after MyBase.New, so the value is
    ''' ready when the constructor body tests it.
    ''' </summary>
    Private OperBlankoPwd As String = TekParam.ZemiStr("oper_blanko_imepwd")
    Private WithEvents MoiOperatori As BazaOperatori

    Public Sub New(ByVal LokObj As BazaOperatori, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MoiOperatori = LokObj
        ' Only the exact value "D" passes True as the third argument. Any other value, including
        ' blank, passes False.
        If OperBlankoPwd = "D" Then
            txtLozinka = New WTrgP.StrTextBox(20, "", True, GreskaProv)
            txtLogin_Ime = New WTrgP.StrTextBox(20, "", True, GreskaProv)
        Else
            txtLozinka = New WTrgP.StrTextBox(20, "", False, GreskaProv)
            txtLogin_Ime = New WTrgP.StrTextBox(20, "", False, GreskaProv)
        End If
        txtSifra = New Kluc("Operatori", MoiOperatori, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-podgr", 550, fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-sifra", 4, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPoleOpis("m-SifOE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOrg, 30)
        NadoluTek(0.5)
        DodPole("maxpopust", 6, lblMaxPopust, txtMaxPopust)
        NadoluTek(0.5)
        DodPole("m-loginime", 20, lblLogin_Ime, txtLogin_Ime)
        DodPole("m-lozinka", 20, lblLozinka, txtLozinka)
        DodPole("m-groper", 20, lblSifra_GrOper, lstSifra_GrOper)
        DodPoleOpis("m-aktiven", 2, lblAktiven, txtAktiven, lblAktivenIme, 20)

        ZavrsiGroup(624)
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' When the user has an org unit, it is prefilled and the box is disabled so it cannot be
        ' changed.
        txtLozinka.PasswordChar = "*"
        If Zemi.MojaOrgEd.Trim <> "" Then
            txtSifra_Oe.Text = Zemi.MojaOrgEd.Trim
            txtSifra_Oe.Enabled = False
        End If
        Me.ActiveControl = txtSifra
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function
    Protected Overrides Sub OdPocetok()
        MoiOperatori.Odnovo()
        txtAktiven.Text = "D"
        MoiOperatori_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    Private Sub MoiOperatori_DodeliOdObj() Handles MoiOperatori.DodeliOdObj
        With MoiOperatori
            txtSifra.Text = .Sifra_Oper
            txtIme.Text = .Ime_Oper
            txtLozinka.Text = .Lozinka
            txtLogin_Ime.Text = .Login_Ime
            txtSifra_Oe.Text = .Sifra_Oe
            txtSif_GrOrg.Text = .Sif_GrOrg
            txtMaxPopust.Text = .MaxPopust.ToString
            txtAktiven.Text = .Aktiven
            lstSifra_GrOper.NajdiPrikazi(.Sifra_GrOper, .ImeGrpOper)
            lblImeOrg.Text = OdrImeOrg(.Sifra_Oe)
        End With
        ' Access rule for stored records. For example, with MojOrgEd "01" and a record whose
        ' Sifra_Oe is "02", NemaPriv runs and the action is cancelled. When MojOrgEd is blank, the
        ' check is skipped.
        If MoiOperatori.SostObj = SostDataObj.DefiniranOdBaza AndAlso Zemi.MojaOrgEd.Trim <> "" AndAlso txtSifra_Oe.Text.Trim <> Zemi.MojaOrgEd.Trim Then
            Korisnik.NemaPriv()
            Ponisti_Akc(True)
        ElseIf MoiOperatori.SostObj = SostDataObj.DefiniranNov Then
            If Zemi.MojaOrgEd.Trim <> "" Then
                txtSifra_Oe.Text = Zemi.MojaOrgEd.Trim
            End If
            ' Setting Text in code does not raise Validated, so the handler is called by hand to
            ' push the org unit into the object.
            txtSifra_Oe_Validated(Nothing, Nothing)
        End If
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiOperatori.Ime_Oper = txtIme.Text
    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MoiOperatori.Sifra_Oe = txtSifra_Oe.Text
    End Sub

    Private Sub txtLozinka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLozinka.Validated
        MoiOperatori.Lozinka = txtLozinka.Text
    End Sub
    Private Sub txtMaxPopust_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxPopust.Validated
        With MoiOperatori
            ' Values outside 0 to 100 become 0. For example, 150 is stored as 0, while 100 is
            ' kept. The box is then rewritten to show the stored value.
            .MaxPopust = Konv.TxtVoDec(txtMaxPopust.Text)
            If .MaxPopust < 0 OrElse .MaxPopust > 100 Then
                .MaxPopust = 0
            End If
            txtMaxPopust.Text = .MaxPopust.ToString
        End With
    End Sub
    Private Sub txtLogin_Ime_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogin_Ime.Validated
        Dim Pom As String = ""
        ' A blank login is stored without a lookup. Otherwise, an existing login is accepted only
        ' if Pom, after the call, equals this operator's code. This lets a record keep its own
        ' login.
        If txtLogin_Ime.Text.Trim <> "" AndAlso BazaOperatori.DaliPostoiLogin(txtLogin_Ime.Text.Trim, Pom) Then
            If Pom.Trim = txtSifra.Text.Trim Then
                MoiOperatori.Login_Ime = txtLogin_Ime.Text
            Else
                ' On a clash, the object keeps its previous login and focus returns to the box.
                Msg.Por("postoilogin")
                txtLogin_Ime.Focus()
            End If
        Else
            MoiOperatori.Login_Ime = txtLogin_Ime.Text
        End If
    End Sub

    Private Sub lstSifra_GrOper_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifra_GrOper.Validated
        MoiOperatori.Sifra_GrOper = lstSifra_GrOper.SelektiranaSifra
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An empty array means no left-menu entries for this form.
        Return New String() {}
    End Function

    ''' <summary>
    ''' Returns "" for an empty code without a database call. It also returns "" when Podigni fails
    ''' to load an existing org unit. Otherwise it returns the trimmed ImeOE.
    ''' </summary>
    Private Function OdrImeOrg(ByVal wOe As String) As String
        If wOe = "" Then
            Return ""
        End If
        Dim BazaOE As New BazaOrgEd
        Dim mKoriGres As Greski
        If BazaOE.Podigni(wOe, PodigniOpcii.Postoecki, mKoriGres) Then
            Return BazaOE.ImeOE.Trim
        Else
            Return ""
        End If
    End Function

    Private Sub txtSif_GrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSif_GrOrg.Validated
        MoiOperatori.Sif_GrOrg = txtSif_GrOrg.Text
    End Sub
    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        ' Trimmed before storing, unlike the other text fields.
        MoiOperatori.Aktiven = txtAktiven.Text.Trim
    End Sub
End Class
