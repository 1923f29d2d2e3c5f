''' <summary>
''' A form closes one credit whose organisational unit, credit number, balance, exchange rate and
''' status are handed in by the caller. The constructor stores these values, NacrtajEkran shows them
''' mostly read-only, and DrugoLoad fills in the credit's user. While the returned-money field is
''' edited, its validation handler adds the entry to the passed-in balance and redisplays the
''' balance. On confirmation, IzvrsiObrabotka first requires a status that counts as closed. It then
''' posts the negated returned money as a payment and the negated displayed balance as a debit, each
''' only when nonzero. The credit status is set only if every posting succeeded.
''' </summary>
Public Class ObrZatvKredit

    'se polnat odnadvor
    'firma
    Private bOdnadvorSifOe As String
    Private bOdnadvorBrKredit As String
    ''' <summary>
    ''' Balance received from the caller; it never changes and is the base that each edit of the
    ''' returned-money field adds to.
    ''' </summary>
    Private bOdnadvorSaldo As Decimal
    Private bOdnadvorPlateno As Decimal
    Private bOdnadvorKurs As Decimal
    Private bOdnadvorStatusKredit As String

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' All credit values must be supplied here, because NacrtajEkran and DrugoLoad read the stored
    ''' fields to prefill the screen.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal wOdnadvorSifOe As String, ByVal wOdnadvorBrKredit As String, ByVal wOdnadvorSaldo As Decimal, ByVal wOdnadvorPlateno As Decimal, ByVal wOdnadvorKurs As Decimal, ByVal wOdnadvorStatusKredit As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        bOdnadvorSifOe = wOdnadvorSifOe
        bOdnadvorBrKredit = wOdnadvorBrKredit
        bOdnadvorSaldo = wOdnadvorSaldo
        bOdnadvorPlateno = wOdnadvorPlateno
        bOdnadvorKurs = wOdnadvorKurs
        bOdnadvorStatusKredit = wOdnadvorStatusKredit
    End Sub

#End Region

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim wFont As New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOe, 30)
        txtSifra_Oe.Text = bOdnadvorSifOe
        txtSifra_Oe.ReadOnly = True
        DodPoleMe("m-brkredit", 8, lblBrKredit, txtBrKredit)
        txtBrKredit.Text = bOdnadvorBrKredit
        txtBrKredit.ReadOnly = True
        DodPoleOpisMe("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 20)
        txtSifra_Kor.ReadOnly = True
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        DodPoleMe("m-imestat", 20, lblKreditStatus, lstKreditStatus)
        ' An empty incoming status leaves the list unselected, so the user must pick one before
        ' processing passes ProveriMozeZatvaranje.
        If bOdnadvorStatusKredit <> "" Then
            lstKreditStatus.NajdiPrikazi(bOdnadvorStatusKredit, BazaKreditStatus.ImeDaj(bOdnadvorStatusKredit))
        End If

        NadoluTekMe(1)
        DodPoleMe("m-vratenizn", 8, lblVrateniPari, txtVrateniPari)
        DodPoleMe("p-saldo", 8, lblSaldo, txtSaldo)
        ' Shown to at most two decimals, yet IzvrsiObrabotka later reads the amount back from this
        ' text, so the posted debit is the displayed figure.
        txtSaldo.Text = bOdnadvorSaldo.ToString("0.##") 'za prikaz
        txtSaldo.ReadOnly = True

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Extra width and the placed message area make room for the right-hand panel and the
        ' processing messages.
        Me.Width += 330
        'popolni korisnik
        PrikaziKorisnik()

        TekstPoraki.Visible = True
        TekstPoraki.Top = 240
        TekstPoraki.Height = 150
        Me.ActiveControl = txtSifra_Oe
    End Sub

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function


    Protected Overrides Sub IzvrsiObrabotka()
        Dim wStatus As String
        Dim wVratenizn, wSaldo As Decimal

        'sredi gi broevite
        wStatus = lstKreditStatus.SelektiranaSifra.Trim
        ' Nothing is posted unless the chosen status is non-empty and flagged as closed.
        If Not ProveriMozeZatvaranje(wStatus) Then
            Exit Sub
        End If

        Dim wUspesno As Boolean = True
        ' The sign is flipped, so a returned-money entry of 20 is posted as a payment of -20.
        wVratenizn = -(Konv.TxtVoDec(txtVrateniPari.Text))
        If wVratenizn <> 0 Then 'ima vrateni pari
            ' VB's And does not short-circuit, so the debit below is still attempted even when
            ' this payment fails; only the status update depends on both succeeding.
            wUspesno = wUspesno And BazaKreditTrans.CistaUplataMoze_i_Negativna(bOdnadvorSifOe, bOdnadvorBrKredit, wVratenizn, Today, bOdnadvorKurs)
        End If

        ' Example: a passed balance of 100 and a returned entry of 20 display 120, which is posted
        ' here as a debit of -120.
        wSaldo = -(Konv.TxtVoDec(txtSaldo.Text))
        If wSaldo <> 0 Then 'ima nenulto zadolzenie, imam pravo
            wUspesno = wUspesno And BazaKreditTrans.CistoZadolzenieMoze_i_Negativno(bOdnadvorSifOe, bOdnadvorBrKredit, wSaldo, Today, bOdnadvorKurs)
        End If

        ' The status changes only when every posting attempted above returned True.
        If wUspesno Then
            wUspesno = wUspesno And BazaKredit.StaviStatusKredit(bOdnadvorSifOe, bOdnadvorBrKredit, wStatus)
        End If

        If wUspesno Then
            Msg.Kazi("uspesno")
        End If

        Exit Sub

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.Close()
        Exit Sub
    End Sub

    Private Sub PrikaziKorisnik()
        ' The two key properties are set before Sifra_kor and ImeKor are read from this object.
        Dim wBazaKredit As New BazaKredit
        With wBazaKredit
            .Sifra_OE = bOdnadvorSifOe
            .Broj_kredit = Konv.TxtVoInt(bOdnadvorBrKredit)

            txtSifra_Kor.Text = .Sifra_kor
            lblImeKor.Text = .ImeKor
        End With
    End Sub

    Private Sub txtVrateniPari_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVrateniPari.Validated
        Dim wVrateniPari As Decimal
        Dim wSaldo As Decimal
        wVrateniPari = Konv.ObjVoDec(txtVrateniPari.Text)
        ' Example: a balance of 100 with an entry of -30 gives 70, and an entry of 30 gives 130,
        ' so the sign the user types decides the direction.
        wSaldo = bOdnadvorSaldo + wVrateniPari 'vratena mora da ima bilo kakv memljiv znak, odnosno brojka
        txtSaldo.Text = wSaldo.ToString("0.###")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Proveruva dali ima svriv so zatvtaranje ovoj STATUS NA KREDIT
    ''' </summary>
    Private Function ProveriMozeZatvaranje(ByVal wSelStatus As String) As Boolean
        If wSelStatus = "" Then
            MsgBox("Ne e vnesen STATUS NA KREDIT")
            Return False
        Else
            ' Only a status whose closed flag is exactly "D" permits closing.
            If BazaKreditStatus.DaliZatvorenDaj(wSelStatus) <> "D" Then
                MsgBox("Nesoodveten STATUS NA KREDIT")
                Return False
            End If
        End If

        Return True
    End Function

End Class
