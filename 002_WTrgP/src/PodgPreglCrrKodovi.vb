''' <summary>
''' A report parameter form built on PodgOpst that gathers an organisational unit, a unit group, a
''' date range, an article code range and a subgroup, then hands their raw text to
''' IzvMater.PreglCrrKodovi along with KadeIzv. NacrtajEkran lays the fields out in the left panel
''' in three blocks, each opened by NadoluTekMe. DrugoLoad and NaknPoPotv both return focus to the
''' unit field.
''' </summary>
Public Class PodgPreglCrrKodovi
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

    Dim GreskaProv As New ErrorProvider
    Dim lblDatDo As New Label
    Private WithEvents txtDatDo As New DatumTextBox

    Dim lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox

    Dim lblSifra_Oe As New Label
    Dim lblIme_Oe As New Label
    ''' <summary>
    ''' Field initializers run in declaration order, so lblIme_Oe, declared just above, already
    ''' exists when it is passed to TugaSifra as the label that shows the looked-up name; moving a
    ''' label below its TugaSifra would pass Nothing instead.
    ''' </summary>
    Private WithEvents txtOe As New TugaSifra("OrgEd", 6, lblIme_Oe, Nothing)

    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    ''' <summary>
    ''' Only this lookup passes the extra True argument.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Dim lblSifra_Art_Od As New Label
    Dim lblIme_Art_Od As New Label
    Private WithEvents txtSifra_Art_Od As New TugaSifra("KatArt", 6, lblIme_Art_Od, Nothing)

    Dim lblSifra_Art_Do As New Label
    Dim lblIme_Art_Do As New Label
    ''' <summary>
    ''' Both ends of the article range use the same "KatArt" lookup, so each end resolves its name
    ''' the same way.
    ''' </summary>
    Private WithEvents txtSifra_Art_Do As New TugaSifra("KatArt", 6, lblIme_Art_Do, Nothing)

    Protected Overloads Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overloads Overrides Function ImeInterno() As String
        ' The internal name is the user name plus a fixed suffix, so user "ana" gives
        ' "anaPreglRes".
        Return ImeNaUserot & "PreglRes"
    End Function

    Protected Overloads Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "Izve[taj za CRR kodovi"
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleOpisMe("p-OE", 6, lblSifra_Oe, txtOe, lblIme_Oe, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        NadoluTekMe(1)

        DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)

        NadoluTekMe(1)

        DodPoleOpisMe("p-art_od", 6, lblSifra_Art_Od, txtSifra_Art_Od, lblIme_Art_Od, 10)
        DodPoleOpisMe("p-art_do", 6, lblSifra_Art_Do, txtSifra_Art_Do, lblIme_Art_Do, 10)

        ' The subgroup label key comes from NajdiOpcImeMaska at runtime, while every other field
        ' uses a fixed key.
        DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)


        ' The right panel is opened but gets no fields before DefContainer.
        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOe
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()

    End Sub
    Protected Overloads Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9)
    End Function

    Protected Overloads Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOe
    End Sub

    Protected Overloads Overrides Sub IzvrsiPrikaz()

        ' Values go through as typed text with no checks here, so empty fields arrive as empty
        ' strings; the argument order must match PreglCrrKodovi: unit, group, dates from/to,
        ' articles from/to, subgroup.
        IzvMater.PreglCrrKodovi(KadeIzv, txtOe.Text, txtGOrgEd.Text, txtDatOd.Text, txtDatDo.Text, txtSifra_Art_Od.Text, txtSifra_Art_Do.Text, txtPodg.Text)


    End Sub

    Protected Overloads Overrides Function DefMeniLevo() As String()
        DefMeniLevo = {""}
    End Function

End Class
