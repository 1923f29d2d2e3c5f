' Holds three forms built on ObrOpst, each overriding layout (NacrtajEkran), load (DrugoLoad) and
' run (IzvrsiObrabotka). ObrBlokKom sends an optional customer-code range to sp_Blokiraj_Komint.
' ObrBlok_1_Kom works on one customer. When that customer's code box is validated, the form loads
' the stored MozeIsporaka code and shows it as one of four radio buttons. On run it calls
' sp_Blokiraj_1_Komint only if the chosen code differs from the loaded one. ObrBezParam lays out a
' single txtOrgEd field with its description label and trims that field on validation.
Imports System.Data.SqlClient

Public Class ObrBlokKom
    Inherits ObrOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.7F)
        DodPoleOpisMe("p-kom_od", 6, lblSifraKup, txtSifraKup, lblImeKup, 25)
        DodPoleOpisMe("p-kom_do", 6, lblSifraKupDo, txtSifraKupDo, lblImeKupDo, 25)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "AVTOMATSKO BLOKIRAWE NA KOMINTENTI"
    End Function

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Height = 50
        Me.ActiveControl = txtSifraKup
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        Dim SifraKupOD As String
        Dim SifraKupDO As String
        Dim Cmd As SqlCommand
        SifraKupOD = txtSifraKup.Text.Trim
        SifraKupDO = txtSifraKupDo.Text.Trim
        Cmd = New SqlCommand
        With Cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Blokiraj_Komint"
            ' Uses TimeOutPogolem rather than the default command timeout, since the range may
            ' cover many customers.
            .CommandTimeout = TekOpc.TimeOutPogolem()
            .Parameters.Clear()
            ' A blank trimmed bound is sent as DBNull, so the procedure receives NULL for it.
            ' Example: from "100" and to blank gives @Sifra_Kup_Od = "100" and @Sifra_Kup_Do =
            ' NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(SifraKupOD = "", DBNull.Value, SifraKupOD)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(SifraKupDO = "", DBNull.Value, SifraKupDO)))
            ' There is no Try here, so a failing procedure raises out of IzvrsiObrabotka before
            ' the completion line is appended.
            .ExecuteNonQuery()
            ' Appends rather than replaces, so repeated runs stack lines until txtSifraKup's
            ' Validated handler clears the text.
            TekstPoraki.Text &= "Postapkata e zavr{ena" & vbCrLf
        End With
        ' Clears only the name labels; the two code boxes keep their values for another run.
        BlanPolinja()
        Me.ActiveControl = txtSifraKup
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifraKup
    End Sub
    Private Sub BlanPolinja()
        lblImeKup.Text = ""
        lblImeKupDo.Text = ""
    End Sub
    Private Sub txtSifraKup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraKup.Validated
        TekstPoraki.Text = ""
    End Sub

End Class

Public Class ObrBlok_1_Kom
    Inherits ObrOpst

    ''' <summary>
    ''' The code Dodeli loaded for the last validated customer, or "" when none was found.
    ''' IzvrsiObrabotka compares against it to skip unchanged saves.
    ''' </summary>
    Private BeseMozeIsporaka As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.7F)
        DodPoleOpisMe("mp-Sifra_komint", 6, lblSifraKup, txtSifraKup, lblImeKup, 25)
        DodPoleMe("proverka", 2, lblProverka, txtProverka)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxMoze, pnlLev, "dozv-isporaka")
        DodPoleRadio("moze-tek", optMozeTek)
        DodPoleRadio("moze-trajno", optMozeTrajno)
        DodPoleRadio("blok-tek", optBlokTek)
        DodPoleRadio("blok-trajno", optBlokTrajno)
        ZavrsiGroupRadio(190)

        DefContainer()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "BLOKIRAWE NA KOMINTENT"
    End Function

    Protected Overrides Sub DrugoLoad()
        ' The box keeps its bottom edge above the buttons, so the options above it stay free.
        TekstPoraki.Top += TekstPoraki.Height - 50
        TekstPoraki.Height = 50
        Me.ActiveControl = txtSifraKup
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        Dim SifraKupOD As String
        Dim MozeIsporaka As String
        Dim Cmd As SqlCommand

        SifraKupOD = txtSifraKup.Text.Trim()
        ' A customer code is required; a blank one stops the run with a message and nothing is
        ' sent.
        If SifraKupOD = "" Then
            MessageBox.Show("Vnesete komintent")
            Return
        End If
        MozeIsporaka = OdrMozeIsporaka()

        ' Example: the loaded code is "B" and optBlokTek is still checked, so OdrMozeIsporaka
        ' returns "B" and no call is made. For an unknown customer, BeseMozeIsporaka is "" while
        ' the default option yields "D", so the procedure is still called.
        If MozeIsporaka = BeseMozeIsporaka Then
            TekstPoraki.Text = "Nema promena."
        Else
            Cmd = New SqlCommand

            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                ' No CommandTimeout is set, so the SqlCommand default of 30 seconds applies.
                .CommandText = "sp_Blokiraj_1_Komint"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifraKupOD))
                .Parameters.Add(New SqlParameter("@MozeIsporaka", MozeIsporaka))
                .ExecuteNonQuery()
                ' Reports the untrimmed box text, not the trimmed code that was sent.
                TekstPoraki.Text &= "Promeneto za komintent " & txtSifraKup.Text & vbCrLf
            End With
        End If
        ' Clears the code and name but leaves BeseMozeIsporaka and the checked option. Validating
        ' a blank box afterwards returns early in Dodeli without resetting them.
        BlanPolinja()
        Me.ActiveControl = txtSifraKup
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifraKup
    End Sub

    ''' <summary>
    ''' Every validation reloads the stored code, so the radio buttons follow the customer just
    ''' entered.
    ''' </summary>
    Private Sub txtSifraKup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraKup.Validated
        TekstPoraki.Text = ""
        Dodeli()
    End Sub

    ''' <summary>
    ''' A True result from Podigni copies the customer's MozeIsporaka. Any other result resets to
    ''' "", which PostaviOpc shows as optMozeTek.
    ''' </summary>
    Private Sub Dodeli()
        Dim SifraKup As String
        Dim objBazaKomint As BazaKomint
        Dim Gre As Greski

        SifraKup = txtSifraKup.Text.Trim()
        If SifraKup = "" Then
            Return
        End If

        objBazaKomint = New BazaKomint()
        With objBazaKomint
            If .Podigni(SifraKup, PodigniOpcii.Postoecki, Gre) = True Then
                BeseMozeIsporaka = .MozeIsporaka
            Else
                BeseMozeIsporaka = ""
            End If
            PostaviOpc(BeseMozeIsporaka)
        End With

    End Sub


    Private Sub BlanPolinja()
        txtSifraKup.Text = ""
        lblImeKup.Text = ""
    End Sub
    ''' <summary>
    ''' Codes other than "F", "N" and "B", including "" and "D", all select optMozeTek.
    ''' </summary>
    Private Sub PostaviOpc(ByVal MozeIsporaka As String)
        If MozeIsporaka = "F" Then
            optMozeTrajno.Checked = True
        ElseIf MozeIsporaka = "N" Then
            optBlokTrajno.Checked = True
        ElseIf MozeIsporaka = "B" Then
            optBlokTek.Checked = True
        Else
            optMozeTek.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Inverse of PostaviOpc. optMozeTek, or no option checked, gives "D", so a loaded "D"
    ''' round-trips unchanged.
    ''' </summary>
    Private Function OdrMozeIsporaka() As String
        If optMozeTrajno.Checked = True Then
            Return "F"
        ElseIf optBlokTrajno.Checked = True Then
            Return "N"
        ElseIf optBlokTek.Checked = True Then
            Return "B"
        Else
            Return "D"
        End If

    End Function

End Class

Public Class ObrBezParam
    Inherits ObrOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "OBRABOTKA BEZ PARAMETRI"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    Protected Overrides Sub IzvrsiObrabotka()

    End Sub

    ''' <summary>
    ''' Trims on Validating, so anything reading txtOrgEd afterwards sees no surrounding spaces.
    ''' </summary>
    Private Sub txtorged_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOrgEd.Validating
        txtOrgEd.Text = Trim(txtOrgEd.Text)
    End Sub
End Class
