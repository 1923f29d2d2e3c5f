' A report-parameter form that asks for a traveller code and a date range, then calls
' IzvKomerc.PreglAnalAkt when the report is shown. NacrtajEkran builds the fields and DrugoLoad
' seeds both dates. IzvrsiPrikaz passes the fixed first argument "G", the typed code and the two
' date values.
Imports System.Data.OleDb

Public Class PodgAnalAkt
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider
#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'Required by the Windows Form Designer
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub	'New

    Protected Overrides Function ImeInterno() As String
        ' No internal name is supplied; the override returns Nothing.
        ImeInterno = Nothing
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "Analiza na Aktivnosti"
    End Function

#End Region

#Region "Dizajn forma"

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        'First screen
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleOpisMe("m-patnik", 8, lblPat, txtPat, lblImePat, 10)
        NadoluTekMe(1)
        DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)


        DefContainer()


    End Sub	'NacrtajEkran

#End Region	' Dizajn forma

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPat
        ' Both dates start as today, so the default range begins and ends on the same day.
        txtDatOd.Value = Now.Today
        txtDatDo.Value = Now.Today
    End Sub	'DrugoLoad

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes to the start date rather than to the traveller field that
        ' has focus on load.
        Me.ActiveControl = txtDatOd
    End Sub	'NaknPoPotv

    'Overrides PodgOpst - exact height
    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 400
    End Function

    'Overrides PodgOpst - shows the report
    Protected Overrides Sub IzvrsiPrikaz()
        ' The date values are passed as they are, with no day added to the upper bound.
        IzvKomerc.PreglAnalAkt("G", txtPat.Text, txtDatOd.Value, txtDatDo.Value)
    End Sub 'IzvrsiPrikaz

End Class	'PodgAnalAkt
