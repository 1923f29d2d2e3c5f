' Collects an organisational unit, a date range, a document type, a customer, an article range and
' a summary-or-per-customer choice, then passes them to IzvMater.PreglZalPoCenaAmb with the output
' target. NacrtajEkran builds the left panel top to bottom and ends it with a two-button radio
' group. DrugoLoad then picks defaults and moves that group below the last article field.
' IzvrsiPrikaz reads every field as text and passes both radio states.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Public Class PodgZalihaPoCenaiAmb
    Inherits PodgOpst

#Region "ErrorProvider"
    Dim GreskaProv As New ErrorProvider
#End Region

#Region "Constructor"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' Required for Windows Form Designer support
        txtOe = New TugaSifra("OrgEd", 6, lblIme_Oe, Nothing)
        txtSifra_Dok = New TugaSifra("TipDok", 6, lblImeDok, Nothing)
        txtSifra_Kup = New TugaSifra("Komint", 6, lblImeKup, Nothing)
        txtSifra_Art_Od = New TugaSifra("KatArt", 6, lblIme_Art_Od, Nothing)
        txtSifra_Art_Do = New TugaSifra("KatArt", 6, lblIme_Art_Do, Nothing)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub
#End Region

#Region "Metodi"
    ''' <summary>
    ''' Always returns True, so every run of this report reports that it may be interrupted.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & "PreglRes"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return "Zaliha po cena i ambalaza"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, _
        TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        ' Moves the layout cursor down one step before the first field, leaving a gap at the top
        ' of the panel.
        NadoluTekMe(1)
        DodPoleOpisMe("p-OE", 6, lblSifra_Oe, txtOe, lblIme_Oe, 10)
        DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)
        DodPoleOpisMe("m-SifDok", 6, lblSifra_Dok, txtSifra_Dok, lblImeDok, 10)

        DodPoleOpisMe("komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 10)

        DodPoleOpisMe("p-art_od", 6, lblSifra_Art_Od, txtSifra_Art_Od, lblIme_Art_Od, 10)
        DodPoleOpisMe("p-art_do", 6, lblSifra_Art_Do, txtSifra_Art_Do, lblIme_Art_Do, 10)

        ' The radio group is created inside pnlLev, so it sits in the same column as the fields
        ' above it.
        NovGroupRadio(grboxOpc, pnlLev, "prazen")
        DodPoleRadio("p-zbirno", rbZbirno)
        DodPoleRadio("p-po_komint", rbKomint)

        ZavrsiGroupRadio(190)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOe

        btnEkran.Checked = True
        ' Starting with rbZbirno set means one option is already chosen before the user changes
        ' anything.
        rbZbirno.Checked = True
        ' Places the group 20 pixels below the bottom edge of the article-to box. This runs in
        ' DrugoLoad, after the layout, so it overrides where NacrtajEkran put the group.
        grboxOpc.Top = txtSifra_Art_Do.Top + txtSifra_Art_Do.Height + 20
    End Sub

    Private Sub IminjataPostavi()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOe
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Both radio states go as separate booleans, so the callee gets (True, False) for the
        ' summary and (False, True) for per-customer.
        Call IzvMater.PreglZalPoCenaAmb(KadeIzv, txtOe.Text, txtDatOd.Text, txtDatDo.Text, txtSifra_Dok.Text, txtSifra_Kup.Text, _
        rbZbirno.Checked, rbKomint.Checked, txtSifra_Art_Od.Text, txtSifra_Art_Do.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' A new eleven-entry key array is built on each call, and its first element is blank.
        Dim menMenu() As String = {"", "a-vlizl", "a-prisutnost", "a-popravivlizl", "a-rabkalendar", _
        "a-pregvlzil", "a-rekapsati", "a-edenkod", "h-F8p", _
        "h-F11", "h-F12"}
        Return menMenu
    End Function


#End Region

#Region "Validiranje"
    'Form Specific

#End Region

End Class
