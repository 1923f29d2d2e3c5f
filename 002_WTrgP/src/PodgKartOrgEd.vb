''' <summary>
''' Kartica na organizacioni edinici: filter za IzvFin.KartOrgEd (sp_Kart_Oe). Bara org. edinica
''' ili grupa org. edinici; komintent, konto i datumi se neobvrzni.
''' </summary>
Partial Public Class PodgKartOrgEd
    Inherits WTrgP.PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' This error provider is passed only to txtOrgEd; the other lookups get Nothing in that slot.
    ''' It must stay declared above txtOrgEd, because field initializers run top to bottom.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Each name label must be declared before the TugaSifra that takes it in its constructor.
    ''' Otherwise that lookup would receive Nothing.
    ''' </summary>
    Dim lblOrgEd, lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblGOrgEd, lblGImeOrgEd As New Label
    ''' <summary>
    ''' The group lookup uses a different constructor overload, with an extra True and no error
    ''' provider.
    ''' </summary>
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblKomint, lblImeKomint As New Label
    Dim WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Dim lblKomintDo, lblImeKomintDo As New Label
    Dim WithEvents txtKomintDo As New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)
    Dim lblKto, lblImeKto As New Label
    Dim WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Dim lblOd As New Label
    ''' <summary>
    ''' Both dates use OgranicuvanjaDatum.Nema, so nothing here forces From to be on or before To.
    ''' </summary>
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox, lblch As New Label
    Dim lblVklPren As New Label
    Dim chVklPren As New OpstCheckBox
    Dim lblPrikFakt As New Label
    Dim chPrikFakt As New OpstCheckBox

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "KartOrgEd"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return "KARTICA NA ORGANIZACIONI EDINICI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The provider is tied to the form before the fields are laid out.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-ios", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' Fields appear in the order they are added, so reordering these calls changes the screen
        ' layout.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpisMe("do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end date sits to the right of the start date and reuses lblOd, so the range shares
        ' one label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("prazen", 16, lblVklPren, chVklPren)
        DodPoleMe("prazen", 16, lblPrikFakt, chPrikFakt)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        ' The start date defaults to the first day of the current year. The end date is left
        ' unset.
        txtOd.Value = PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        ' The label is aligned to the checkbox only after layout has placed it.
        lblch.Top = chSite.Top
        chVklPren.Text = resTek.GetStrRob("p-vkl_pren")
        ' Including carried-over balances is on by default; showing invoices is off.
        chVklPren.Checked = True
        chPrikFakt.Text = resTek.GetStrRob("p-fakturi")
        ' Controls are renamed only after layout and captions are set.
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKto.Name = "tKto"
        txtKomint.Name = "tKomint"
        txtKomintDo.Name = "tKomintDo"
        chVklPren.Name = "cVklPren"
        chPrikFakt.Name = "cPrikFakt"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Bez org. edinica i grupa KartOrgEd sam javuva "VnOrgEd". So cekirano "site" datumite odat
    ''' prazni (DBNull vo procedurata).
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        ' Both dates stay empty strings when chSite is checked.
        Dim sOd As String = "", sDo As String = ""
        Dim VklPren As DaNe = DaNe.Ne, PrikFakt As DaNe = DaNe.Ne
        If Not chSite.Checked Then
            sOd = Convert.ToString(txtOd.Value)
            sDo = Convert.ToString(txtDo.Value)
        End If
        ' Each flag starts at Ne and becomes Da only when its checkbox is checked.
        If chVklPren.Checked Then VklPren = DaNe.Da
        If chPrikFakt.Checked Then PrikFakt = DaNe.Da

        ' Arguments are positional: the partner from and to, the unit, the account, the dates, the
        ' group, then the flags. All codes are trimmed.
        IzvFin.KartOrgEd(KadeIzv, txtKomint.Text.Trim, txtKomintDo.Text.Trim, txtOrgEd.Text.Trim, txtKto.Text.Trim, sOd, sDo, txtGOrgEd.Text.Trim, VklPren, PrikFakt)
    End Sub

    ''' <summary>
    ''' Changing either date unchecks chSite, so a date the user has just entered takes effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Org. edinica i grupa org. edinici se isklucuvaat: vnesenata ja brise drugata.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' This mirrors the handler above. Clearing one field never clears the other, so an empty
        ' validation leaves the other code in place.
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

End Class
