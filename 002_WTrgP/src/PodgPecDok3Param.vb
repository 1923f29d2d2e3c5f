' Prints a run of documents one number at a time from a unit code, a document type, a from/to
' number range and a second document type on the right panel. The caller must set KojIzv, because
' IzvrsiPrikaz prints only when it equals "PresmOtkup" and DefMeniLevo builds its menu from the
' same value. For each number in the range, IzvrsiPrikaz calls IzvProizvodstvo.PecPresmOtkupSR
' when TekParam.Drzava is "SR". Otherwise it calls PecPresmOtkup, which also receives the
' right-panel type.
Partial Public Class PodgPecDok3Param
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.BridanoSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblTipDok As New Label, lblImeTipDok As New Label
    Private WithEvents txtTipDok As New WTrgP.BridanoSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblBrDok As New Label

    Private WithEvents txtBrDokOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblKTipDok As New Label, lblImeKTipDok As New Label
    Private WithEvents txtKTipDok As New BridanoSifra("TipDok", 6, lblImeKTipDok, Nothing)
    ''' <summary>
    ''' Backing field for KojIzv, read by both IzvrsiPrikaz and DefMeniLevo; with any value other
    ''' than "PresmOtkup" the print loop runs but prints nothing.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        '
        'Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PecDok3Param"
    End Function

    Protected Overrides Sub NacrtajEkran()

        'neophodno za margini da ne
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)


        '****** LEVO
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

        ZavrsiNovBezGroup()

        '***** Desno
        NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("iskl-tip-dok", 6, lblKTipDok, txtKTipDok, lblImeKTipDok, 10)

        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        IminjataPostavi()
    End Sub
    Private Sub IminjataPostavi()
        ' txtTipDok and txtKTipDok are built with the same "TipDok" lookup, so these Name values
        ' are the only difference between them.
        txtKTipDok.Name = "tKTipDok"
        txtTipDok.Name = "tTipDok"
        txtOrgEd.Name = "tOrgEd"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1.5)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Despite its name, BrDokOd holds the number of documents to print, not a document number.
        Dim iBrDok As Integer, BrDok As String, BrDokOd As Integer
        Dim Pecati As Boolean = True

        ' A blank "to" prints one document, the "from" number; from 10 to 14 gives 14 - 10 + 1 =
        ' 5, printing 10 through 14, while "to" below "from" (14 to 10 gives -3) makes the loop
        ' run zero times.
        If txtBrDokDo.Text.Trim = "" Then
            BrDokOd = 1
        Else
            BrDokOd = Konv.TxtVoInt(txtBrDokDo.Text.Trim) - _
                Konv.TxtVoInt(txtBrDokOd.Text.Trim) + 1
        End If
        ' From 50 documents up the user is asked first, and printing goes on only if Norrelor returns
        ' True.
        If BrDokOd >= 50 Then Pecati = Norrelor("p-brdok", DaNe.Ne)

        If Pecati Then
            For iBrDok = 0 To BrDokOd - 1
                ' Each document number is the parsed "from" value plus the loop offset, turned
                ' back into a string for the print call.
                BrDok = Convert.ToString(Konv.TxtVoInt(txtBrDokOd.Text.Trim) + iBrDok)

                If sKojIzv = "PresmOtkup" Then
                    ' The "SR" branch does not receive txtKTipDok, so the right-panel type has
                    ' effect only in the other branch.
                    If TekParam.Drzava = "SR" Then
                        IzvProizvodstvo.PecPresmOtkupSR(KadeIzv, txtOrgEd.Text, _
                            txtTipDok.Text, BrDok)
                    Else
                        IzvProizvodstvo.PecPresmOtkup(KadeIzv, txtOrgEd.Text, _
                        txtTipDok.Text, BrDok, txtKTipDok.Text)
                    End If
                End If
            Next
        End If
    End Sub
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Protected Overrides Function DefMeniLevo() As String()
        ' The menu array is assigned only for "PresmOtkup".
        If sKojIzv = "PresmOtkup" Then
            DefMeniLevo = New String() {"", "a-merenjazaart", "a-obrzbpri", "a-pregmlek", _
                "a-pec_presm_otkup", "h-F8p", "h-F11", "h-F12"}
        End If
    End Function
End Class
