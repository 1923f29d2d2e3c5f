' Builds the parameter screen for a report on regular orders filtered by sales representative or
' representative group and a document-date range. NacrtajEkran lays out the fields, and DrugoLoad
' and NaknPoPotv focus the representative field. IzvrsiPrikaz passes the raw field values to
' IzvKomerc.EvidRedovnNaracki. The two Validated handlers make the representative and the group
' mutually exclusive.
#Region " Option,Options,Imports "
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
#End Region

Partial Public Class PodgEvidRedovnPatn
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Dim GreskaProv As New ErrorProvider
    Dim lblOd As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblKomerc, lblImeKomerc As New Label
    Dim WithEvents txtKomerc As New TugaSifra("Patnici", 3, lblImeKomerc, Nothing)
    Dim lblGrPat, lblImeGrPat As New Label
    Dim WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, Nothing)

    ''' <summary>
    ''' Returns an empty title.
    ''' </summary>
    Protected Overloads Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '********************** LEVA STRANA *******************************************************''
        '********************** LEVA STRANA *******************************************************''
        '********************** LEVA STRANA *******************************************************''
        NovBezGroup()
        ' Starts the field block lower than the lot screen does (0.8 against 0.01).
        NadoluTekMe(0.8)

        ' Both captions come from AltIm.NajdiOpcImeMaska, so they can differ from the plain
        ' resource keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblKomerc, txtKomerc, lblImeKomerc, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        ActiveControl = txtKomerc
        ' Defaults the start date to PrvDatumGod(Now), and the end date keeps its control default.
        txtOd.Value = PrvDatumGod(Now)
    End Sub

    Protected Overloads Overrides Sub NaknPoPotv()
        ActiveControl = txtKomerc
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    ''' <summary>
    ''' No field is required here, and both dates are sent as their ToString text with no "all
    ''' dates" option.
    ''' </summary>
    Protected Overloads Overrides Sub IzvrsiPrikaz()
        Dim sDo, sOd As String
        sOd = txtOd.Value.ToString
        sDo = txtDo.Value.ToString

        IzvKomerc.EvidRedovnNaracki(KadeIzv, txtKomerc.Text, txtGrPat.Text, sOd, sDo)
    End Sub

    ''' <summary>
    ''' Unlike the lot screen, the text is not trimmed, so a field holding only spaces still clears
    ''' the other one.
    ''' </summary>
    Private Sub txtKomerc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomerc.Validated
        If txtKomerc.Text <> "" Then
            txtGrPat.Text = ""
        End If
    End Sub

    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            txtKomerc.Text = ""
        End If
    End Sub

End Class
