' Builds a parameter form for a report, collects its filters and hands them to
' IzvNal.KartTrosMesto. NacrtajEkran lays out the controls in a left and a right panel. DrugoLoad
' then fills in default dates, shows the year picker as a year-only spinner and sets up the
' privilege filter for the two account fields. The Validated handlers keep the filters consistent:
' an organisational unit clears the unit group and the other way round, and an account range
' clears the synthetic account and the other way round. IzvrsiPrikaz checks the date ranges, turns
' the checkboxes into arguments and calls the report.
Imports KonBaza.Konverzija
Imports KonBaza.TekovnaTrgovija
Imports KonBaza.Mesg
Imports KonBaza.Ulazi
Imports System.Windows.Forms
Imports KonBaza.ReportEngine
Imports System.Drawing.Printing

Public Class PodgKartVidTros

    ''' <summary>
    ''' Passes an empty first argument and the menu option to the base form, and only then creates
    ''' the designer components.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeIzvestaj() As String
    End Function
    ''' <summary>
    ''' One error provider is shared by several code fields. NacrtajEkran sets its container to this
    ''' form before any field is laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

#Region "KontrolaDec11-Fali"
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    ''' <summary>
    ''' This field and txtOrgEd are meant to be used one at a time; see their Validated handlers.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblKto As New Label, lblImeKto As New Label
    ''' <summary>
    ''' txtKto and txtKtoDo give an analytic account range, and txtSKto gives a synthetic account
    ''' instead of that range.
    ''' </summary>
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, True, GreskaProv)
    Private lblKtoDo As New Label, lblImeKtoDo As New Label
    Private WithEvents txtKtoDo As New TugaSifra("Anal", 10, lblImeKtoDo, True, GreskaProv)
    Private lblSKto As New Label, lblSImeKto As New Label
    Private WithEvents txtSKto As New TugaSifra("Sint", 3, lblSImeKto, True, GreskaProv)
    Private lblTipNal As New Label, lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)
    Private lblDatNalOd As New Label, lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox _
            (DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private grboxDoluGore As New GroupBox
    Private grboxKojIzv As New GroupBox
    Private grboxOpt As New GroupBox
    Private grpStavki As New GroupBox
    Private chPrikStavki As New OpstCheckBox
#End Region
    Private KoiKonta() As SiteKonta

    Private Structure SiteKonta
        Public SifraKonto As String
        Public ImeKonto As String
    End Structure
#Region "KontrolaDec11-Fali"
    Private lblVal As New Label, lblImeVal As New Label
    Private WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal, Nothing)
    Private lblGodina As New Label
    Private WithEvents txtGodina As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
#End Region
    ''' <summary>
    ''' Read once, when the form object is built. Zero means DrugoLoad leaves the year picker at its
    ''' default value.
    ''' </summary>
    Private DelovGodina As Integer = Konv.ObjVoInt(TekParam.DelovGod)

#Region "KontrolaDec11-Fali"
    Private lblDivizija As New Label, lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, _
            lblImeDivizija, GreskaProv)

    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
#End Region
    Private lblTrosMesto As New Label, lblImeTrosMesto As New Label
    Private WithEvents txtTrosMesto As New TugaSifra _
            ("TrosokMesto", 4, lblImeTrosMesto, GreskaProv)
    Private sAnalSint As String

#Region "KontrolaDec11-Fali"
    Private lblSiteDatumi As New Label, chkSiteDatumi As New OpstCheckBox
#End Region
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kartanal", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ' The cost-place field is placed only when one of these parameters is set. The control
        ' exists either way, and its Text is still passed to the report.
        If TekParam.DivizSpec = "T" OrElse TekParam.AnalMestoTros = "D" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-imetrosm"), 3, lblTrosMesto, txtTrosMesto, lblImeTrosMesto, 20)
        End If
        DodPoleOpisMe("m-kto", 9, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("prazen", 9, lblKtoDo, txtKtoDo, lblImeKtoDo, 10)
        DodPoleOpisMe("m-sint", 4, lblSKto, txtSKto, lblSImeKto, 10)
        NadoluTekMe(1.0F)
        DodPoleMe("m-godina", 5, lblGodina, txtGodina)

        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        ' Puts the end date of the order-date range on the same row as the start date.
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        ZavrsiNovBezGroup()
#Region "KontrolaDec11-Fali"

        NovGroupRadio(grpStavki, pnlLev, "p-prik")
        DodPoleCheckBox("m-stavki", chPrikStavki)
        ZavrsiGroupRadio(190)

#End Region
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1F)
#Region "KontrolaDec11-Fali"
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("m-val", 6, lblVal, txtVal, lblImeVal, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 15, lblSiteDatumi, chkSiteDatumi)
#End Region
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        ' Sets the starting focus here. NaknPoPotv returns focus here again after a confirm.
        Me.ActiveControl = txtDivizija
        ' Both start dates default to the first date of the current year. The end dates keep their
        ' control defaults.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now())
        txtOd.Value = DatVre.PrvDatumGod(Now())
        If DelovGodina <> 0 Then
            ' Day and month are both 01, so this string parses to the same date whether the
            ' culture reads day first or month first.
            txtGodina.Value = Convert.ToDateTime("01/01/" & Konv.ObjVoStr(DelovGodina))
        End If
        ' Shows only the year with a spinner. IzvrsiPrikaz uses only the year part of this value.
        txtGodina.Format = DateTimePickerFormat.Custom
        txtGodina.CustomFormat = "yyyy"
        txtGodina.ShowUpDown = True
        chkSiteDatumi.Text = resTek.GetStrRob("site-dat-dok")
#Region "KontrolaDec11-Fali"

        chPrikStavki.Checked = False

#End Region
        ' Must run after NacrtajEkran has created the account controls, because it attaches the
        ' filter object to them.
        PostaviPrivFilt()

    End Sub
    Protected Overrides Sub NaknPoPotv()
#Region "KontrolaDec11-Fali"
        Me.ActiveControl = txtDivizija
#End Region
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed form height that the base form uses when sizing.
        TocnaVisina = 625
    End Function
    ''' <summary>
    ''' Checks both date ranges, builds the string arguments and calls the report once. It stops
    ''' early and moves focus to the first bad date if a check fails.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sDatOd, sDatDo As String
        Dim Sgodina As Integer, sDatNalOd As String, sDatNalDo As String
        Dim StavkiSoniPogor As String
        Sgodina = DatePart(DateInterval.Year, txtGodina.Value)

        ' Both order dates must fall in one year, for example the first and last day of the same
        ' year. Otherwise a message is shown and nothing runs.
        If DaliIstaGodina(txtDatNalOd.Value, txtDatNalDo.Value) = False Then
            por("IstaGodina")
            txtDatNalOd.Focus()
            Return
        End If
        ' This check runs even when chkSiteDatumi is ticked and the document dates would be
        ' ignored.
        If DaliIstaGodina(txtOd.Value, txtDo.Value) = False Then
            por("IstaGodina")
            txtOd.Focus()
            Return
        End If
        ' Ticking the all-dates box sends empty strings in place of the document dates. The order
        ' dates are always sent.
        If chkSiteDatumi.Checked = True Then
            sDatOd = String.Empty
            sDatDo = String.Empty
        Else
            sDatOd = ObjVoStr(txtOd.Value)
            sDatDo = ObjVoStr(txtDo.Value)
        End If
        sDatNalOd = ObjVoStr(txtDatNalOd.Value)
        sDatNalDo = ObjVoStr(txtDatNalDo.Value)
        ' The report receives the items option as the text flag "D" or "N", not as a Boolean.
        StavkiSoniPogor = "N"
#Region "KontrolaDec11-Fali"

        If chPrikStavki.Checked = True Then StavkiSoniPogor = "D"

#End Region
        ' Argument order matters: the account range comes first, then order dates, document dates,
        ' unit, year, order type, currency, division, unit group, synthetic account, cost place
        ' and the items flag.
        IzvNal.KartTrosMesto(KadeIzv, txtKto.Text, txtKtoDo.Text, sDatNalOd, sDatNalDo, sDatOd, sDatDo, txtOrgEd.Text, Sgodina, txtTipNal.Text, txtVal.Text, txtDivizija.Text, txtGOrgEd.Text, txtSKto.Text, txtTrosMesto.Text, StavkiSoniPogor)
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' A filled unit wipes the group, so at most one of the two reaches the report.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub
    ''' <summary>
    ''' Copies the start account into the end field, so one typed account gives a one-account range.
    ''' It also clears the synthetic account.
    ''' </summary>
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        If txtKto.Text.Trim <> "" Then
            txtKtoDo.Text = txtKto.Text.Trim
            txtSKto.Text = ""
        End If
    End Sub
    Private Sub txtKtoDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoDo.Validated
        If txtKtoDo.Text.Trim <> "" Then txtSKto.Text = ""
    End Sub
    Private Sub txtSKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSKto.Validated
        ' A synthetic account empties both range fields, so the report gets either a range or a
        ' synthetic account.
        If txtSKto.Text.Trim <> "" Then
            txtKtoDo.Text = ""
            txtKto.Text = ""
        End If
    End Sub
#Region " Privilegirana Filtracija "
    Private cPrivFilt As PrivFilt
    ''' <summary>
    ''' The privilege name is set on both account fields before RazresiPrivil runs. The shared
    ''' filter object is attached to them only after it has been created and resolved.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        ' Ako ima maska na kontrola nema problem kontrolata sama ke ja napolni maskata
        txtKto.PrivFiltIme = PrivFilt.IminjaPrivil.Kto_Anal
        txtKtoDo.PrivFiltIme = PrivFilt.IminjaPrivil.Kto_Anal
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
        ' Pred da ja setiram ObjektPriv. za ove kontroli kreirano e objektot
        txtKto.PrivFiltObjekt = cPrivFilt
        txtKtoDo.PrivFiltObjekt = cPrivFilt
    End Sub
#End Region
    ''' <summary>
    ''' Returns the menu codes for the left menu. The entries are kept in the order given here.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-gknal", "", "a-preglnalog", "a-kartanal", "a-kartsint", "a-pregl_nalozi", _
                             "a-brutobilans", "", "a-pregtipnal", "a-ktoan", "h-F8p", "h-F12"}
    End Function

End Class
