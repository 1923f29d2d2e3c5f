' A header dialog built on NorrelorOpst for a document. It collects the identifier, dispatch note,
' document date, term, due date, partner, amount, account and a VAT checkbox. The term and
' due-date validators keep those two fields consistent with the document date. When an account is
' entered, it is checked against the document type loaded through wSifDok, and the value it had on
' entry is restored if the check fails. On confirm, the items of the caller-set wMojDokr are
' compared with the account, the outcome goes into bIzbra, and the form closes.
Partial Public Class NorrelorSMLikv
    Inherits NorrelorOpst

    Public wMojDokr As BazaDokr
    Public wSifDok As String
    Public wBeseKonto As String

    Public Sub New(ByVal AktMoznost As String, ByVal wSifKup As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("m-interen", 13, lblInterenBroj, lbltxtInterenBroj)
        ' The interen-number label keeps its font name and grows by 3 points in regular style, so
        ' it stands out from the other fields.
        lbltxtInterenBroj.Font = New System.Drawing.Font(lbltxtInterenBroj.Font.Name, lbltxtInterenBroj.Font.Size + 3, System.Drawing.FontStyle.Regular)

        NadoluTekMe(1)
        DodPoleMe("mp-Identif_br", 13, Me.lblIdentif_br, Me.txtIdentif_br)
        DodPoleMeDesno("mp-Ispratnica", 13, Me.lblIspratnica, Me.txtIspratnica)

        DodPoleMe("mp-Datum_dok", 8, Me.lblDatum_dok, Me.txtDatum_dok)
        DodPoleMe("mp-Rok", 4, Me.lblRok, Me.txtRok)
        txtRok.PostaviFormat(0, 0, 270, Nothing)

        DodPoleMeDesno("mp-Datum_dosp", 8, Me.lblDatum_dosp, Me.txtDatum_dosp)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleMe("m-iznos", 7, Me.lblToc200, Me.txtToc200)

        DodPoleMeDesnoTxt(1, 8, lblToc200, Me.lbltxtPoPresmToc200)
        lbltxtPoPresmToc200.BorderStyle = BorderStyle.FixedSingle


        DodPoleOpisMe("mp-Kto", 5, Me.lblKto, txtKto, lblImeKto, 15)
        DodPoleMe("mp-platen-ddv", 2, lblImaDDV, chkPlatenDDV)


        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()

        ForsirajNajlevo()
        Me.Width = 900
        ' Focus starts on the identifier field.
        Me.ActiveControl = txtIdentif_br
    End Sub


    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        PresmDospevanje(True)
    End Sub

    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
        PresmDospevanje(False)
    End Sub

    Private Sub txtDatum_dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Validated
        PresmDospevanje(True)
    End Sub
    ''' <summary>
    ''' When True, the due date is the document date plus the term in days: day 10 with a term of 30
    ''' gives day 40. When False, the term is the day difference between the two dates, so a due
    ''' date 5 days before the document date gives -5.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)

        If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, Konv.TxtVoDouble(txtRok.Text), txtDatum_dok.Value)
        Else
            txtRok.Text = Convert.ToString(DateDiff(DateInterval.Day, txtDatum_dok.Value, txtDatum_dosp.Value))
            ' A negative term is set to 0, and the due date is pulled back to the document date.
            If Konv.ObjVoInt(txtRok.Text) < 0 Then
                txtRok.Text = "0"
                txtDatum_dosp.Value = txtDatum_dok.Value
            End If
        End If

    End Sub

    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        ' If the account is unchanged since txtKto_Enter stored it, the document-type lookup is
        ' skipped.
        If wBeseKonto = txtKto.Text.Trim Then
            Exit Sub
        End If
        'Proveri vo tip na dokumentot dali txtKto.Tex vo koeKonto
        Dim wTipDok As New BazaTipDok
        Dim wKoe As String
        Dim DelKon() As String
        Dim greska As Greski
        Dim OdstapiOd As Integer
        Dim WrbrOdstap As Integer
        ' If the document type cannot be loaded, no check is made and the typed account stays.
        If wTipDok.Podigni(wSifDok, PodigniOpcii.Postoecki, greska) Then
            wKoe = wTipDok.KoeKto.Trim
            ' KoeKto holds the allowed accounts separated by whitespace, and each entry is
            ' compared trimmed.
            DelKon = wKoe.Split
            WrbrOdstap = UBound(DelKon)
            Dim Najden As Boolean = False
            For OdstapiOd = 0 To WrbrOdstap
                If txtKto.Text.Trim = DelKon(OdstapiOd).Trim Then
                    Najden = True
                    Exit For
                End If
            Next
            If Not Najden Then
                ' A rejected account is reported and replaced by the value it had on entry.
                Msg.Kazi("neokkonto-cisto")
                txtKto.Text = wBeseKonto
            End If
        End If
    End Sub
    Private Sub txtKto_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKto.Enter
        wBeseKonto = txtKto.Text.Trim
    End Sub


    ''' <summary>
    ''' A checked box maps to " " and an unchecked one to "C". The setter clears the box only for a
    ''' trimmed "C" and checks it for any other value.
    ''' </summary>
    Public Property Kod_Danok() As String
        Get
            If chkPlatenDDV.Checked = True Then
                Return " "
            Else
                Return "C"
            End If
        End Get
        Set(ByVal value As String)
            If value.Trim = "C" Then
                chkPlatenDDV.Checked = False
            Else
                chkPlatenDDV.Checked = True
            End If
        End Set
    End Property
    Private wKodDanok As String
    ''' <summary>
    ''' Both a click and a "1" or "0" key press show the same notice and raise the flag read through
    ''' SmenetKodDanok. The shown code never sets it back to False.
    ''' </summary>
    Private Sub chkPlatenDDV_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPlatenDDV.Click
        Msg.Por("prom-sts-koddanok")
        bSmenetKodDanok = True
    End Sub

    Private Sub chkPlatenDDV_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles chkPlatenDDV.KeyPress
        If e.KeyChar = "1" OrElse e.KeyChar = "0" Then
            Msg.Por("prom-sts-koddanok")
            bSmenetKodDanok = True
        End If
    End Sub
    Private bSmenetKodDanok As Boolean = False
    Public ReadOnly Property SmenetKodDanok() As Boolean
        Get
            Return bSmenetKodDanok
        End Get
    End Property

    Protected Overrides Sub IzvrsiPrikaz()
        ' Without a document, the choice is accepted outright, and the form closes in both cases.
        If Not wMojDokr Is Nothing Then
            bIzbra = ProveriDob()
        Else
            bIzbra = True
        End If
        Close()
    End Sub

    ''' <summary>
    ''' Each item's article is loaded and its account compared with the typed one. Articles that are
    ''' not found, or have a blank account, are skipped. No items or no mismatch gives True.
    ''' </summary>
    Private Function ProveriDob() As Boolean
        ProveriDob = True

        Dim txkt As String = txtKto.Text.Trim
        Dim i As Integer
        Dim Razlicen As Boolean = False
        Dim ArtKto As String
        Dim grk As Greski

        For i = 0 To wMojDokr.Stavki.Length - 1
            Dim mArt As New BazaArtikl
            ArtKto = ""
            If mArt.Podigni(wMojDokr.Stavki(i).STSifra_Art, PodigniOpcii.Postoecki, grk) Then
                ArtKto = mArt.Kto.Trim
            End If
            If ArtKto <> "" Then
                If (txkt <> ArtKto) Then
                    Razlicen = True
                    Exit For
                End If
            End If
        Next
        If Razlicen Then
            ' Exit For leaves i on the first mismatched item, which the question names. The user's
            ' yes or no, defaulting to yes, becomes the result.
            If Msg.Norrelor("razl-kto", "art. " & wMojDokr.Stavki(i).STSifra_Art, DaNe.Da) Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If

    End Function
End Class
