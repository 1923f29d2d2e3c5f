''' <summary>
''' A form that collects group and subgroup codes, a rounding digit count, a percentage change and a
''' fixed price. DrugoLoad restores the last used group and subgroup from TekParam and defaults the
''' change and rounding fields to "0". Validation handlers keep the subgroup consistent with the
''' group and restrict the rounding value. IzvrsiPrikaz marks the form as chosen, saves the codes
''' back to TekParam and closes, and callers read the codes through Sifra_Gr and Sifra_PGr.
''' </summary>
Public Class NorrelorPromCenAv

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 350
    End Function

#Region " Nov Ekran "

    Dim GreskaProv As New ErrorProvider
    Protected Overrides Sub NacrtajEkran()

        'Ova treba da ja namesti greskata
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("Grupa", 6, lblTekGr, txtTekGr, lblImeTekGr, 20)

        DodPoleOpisMe("Podgrupa", 6, lblTekPGr, txtTekPGr, lblImeTekPGr, 20)

        DodPoleOpisMe("m-zaokr", 4, lblBrDec, txtBrDec, lblZaokOpis, 20)

        lblZaokOpis.Text = "0,1,2,3"

        DodPoleMe("m-proczgol", 6, lblZgolemiNamali, txtZgolemiNamali, lblOpisZgolNamal, "opis-zgol-namal")

        DodPoleMe("cena-site-art", 12, lblFiksnaCena, txtFiksnaCena)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub 'NacrtajEkran

    Protected Overloads Overrides Sub DrugoLoad()

        ' The width grows by 180 on every call.
        Me.Width += 180

        txtTekGr.Text = TekParam.TekGrPamti
        lblImeTekGr.Text = BazaGrupi.ImeDaj(txtTekGr.Text)

        txtTekPGr.Text = TekParam.TekPGrPamti
        lblImeTekPGr.Text = BazaPodgrupi.ImeDaj(txtTekPGr.Text)

        ' Both numeric fields start at "0", which is also the value txtBrDec falls back to after
        ' invalid input.
        txtZgolemiNamali.Text = "0"
        txtBrDec.Text = "0"

        Me.ActiveControl = txtTekGr

    End Sub 'DrugoLoad

#End Region

#Region " Retranslacija "

    Public Property Sifra_Gr() As String
        Get
            ' Values are trimmed on read but stored as given on write.
            Return txtTekGr.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtTekGr.Text = Value
        End Set
    End Property

    Public Property Sifra_PGr() As String
        Get
            Return txtTekPGr.Text.Trim()
        End Get
        Set(ByVal Value As String)
            txtTekPGr.Text = Value
        End Set
    End Property


#End Region

    Protected Overrides Sub IzvrsiPrikaz()
        ' bIzbra is set before Close so the caller can tell confirmation apart from cancel; the
        ' codes are saved exactly as typed, without trimming.
        bIzbra = True
        TekParam.TekGrPamti = txtTekGr.Text
        TekParam.TekPGrPamti = txtTekPGr.Text

        Me.Close()
    End Sub

    Private Sub txtTekGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekGr.Validated
        Try

            ' The subgroup filter follows the group text on every validation, including when the
            ' group is empty.
            txtTekPGr.SifKupKartFilt = txtTekGr.Text

            If txtTekGr.Text.Trim() = "" Then
                txtTekPGr.Text = ""
                lblImeTekPGr.Text = ""
                Exit Sub
            End If

            ' The subgroup survives only if its code starts with the trimmed group code, so group
            ' "12" keeps subgroup "1205" but clears "1305".
            If Not txtTekPGr.Text.StartsWith(txtTekGr.Text.Trim()) Then
                txtTekPGr.Text = ""
                lblImeTekPGr.Text = ""
            End If

        Catch Exc As Exception
        Finally
        End Try
    End Sub

    Private Sub txtBrDec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDec.Validated

        ' After trimming, only the single digits "0" to "4" pass; " 2 " passes, while "5" or an
        ' empty box triggers the message.
        If Not txtBrDec.Text.Trim() = "0" AndAlso Not txtBrDec.Text.Trim() = "1" _
                AndAlso Not txtBrDec.Text.Trim() = "2" AndAlso Not txtBrDec.Text.Trim() = "3" _
                AndAlso Not txtBrDec.Text.Trim() = "4" Then

            Msg.Por("NeDozVrednost", "vo pole zaokruzuvanje")
            ' The value resets to "0" after the message, so the field never keeps a rejected
            ' value.
            txtBrDec.Text = "0"

        End If
    End Sub


End Class 'NorrelorPromCenAv
