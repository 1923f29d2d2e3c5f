''' <summary>
''' Parameter form built on PodgOpst whose layout and report call both depend on the KojIzv string.
''' ImeInterno, NacrtajEkran and IzvrsiPrikaz all read it, so a value changed after NacrtajEkran has
''' run leaves the layout and the report call out of step. Only exactly "PREGL" adds the m-patnik
''' field and runs IzvMatic.PreglKomintPat. Any other value, including Nothing, runs
''' IzvMatic.KomintBezKomintPat with just the p-kom_od/p-kom_do range.
''' </summary>
Public Class PodgKomintPat
    Inherits PodgOpst

    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub


    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function ImeInterno() As String
        ' sKojIzv sits between the user name and the fixed suffix, so each KojIzv value produces a
        ' different internal name.
        Return modPrv.ImeNaUserot & sKojIzv & "KomintPat" ' - на корисникот
    End Function


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("p-kom_od", 6, lblKom, txtKom, lblImeKom)
        DodPoleOpisMe("p-kom_do", 6, lblKomDo, txtKomDo, lblImeKomDo)

        If sKojIzv = "PREGL" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat)
        End If

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKom

        grpKadePrikazi.Visible = False

        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives the three boxes fixed short names, and txtPat is renamed even when the PREGL field was
    ''' not laid out.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtKom.Name = "tKom"
        txtKomDo.Name = "tKomDo"
        txtPat.Name = "tPat"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKom
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        If sKojIzv = "PREGL" Then
            ' Only the lower bound is trimmed, while the upper bound and the m-patnik value are
            ' passed exactly as typed.
            IzvMatic.PreglKomintPat("G", txtKom.Text.Trim, txtKomDo.Text, txtPat.Text)
        Else 'bez patnik
            IzvMatic.KomintBezKomintPat("G", txtKom.Text.Trim, txtKomDo.Text)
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

End Class
