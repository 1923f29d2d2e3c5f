' Collects an org-unit code, a year and a month on a parameter form and passes them to
' PreglProdKomFond when the display action runs. NacrtajEkran lays out the three fields, DrugoLoad
' makes the year picker year-only and focuses the code field, and IzvrsiPrikaz checks the code and
' reads the values.
Imports System.Data.OleDb
Imports WTrgP.Konstanti
Imports WTrgP.IzvMater
Imports WTrgP.TekProm

Public Class PodgAPFKomerc
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' The name label and error provider are passed in, so they are declared above this field,
    ''' since field initializers run in declaration order.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGodina As New Label
    Private WithEvents txtGodina As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblMesec As New Label
    Private WithEvents txtMesec As New NumTextBox("+0")
    Private sKojIzv As String = ""
    Private WithEvents txtPodTipParam As New OpstTextBox


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PodgB2Sistem"
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("-", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        Me.NovBezGroup()
        Me.NadoluTekMe(0.5)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-godina", 5, lblGodina, Me.txtGodina)
        DodPoleMe("p-mesec", 3, lblMesec, Me.txtMesec)

        Me.ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtOrgEd
        ' Only the Year of Value is read later, so the picker shows just the year with a spinner.
        Me.txtGodina.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.txtGodina.CustomFormat = "yyyy"
        Me.txtGodina.ShowUpDown = True
        IminjataPostavi()
        Me.btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()


    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()


        If Me.txtOrgEd.Text <> "" Then
            ' The year goes in as text, for example "2024", and the month text goes through
            ' Konv.ObjVoInt, so "3" becomes 3.
            PreglProdKomFond(KadeIzv, Me.txtOrgEd.Text, Me.txtGodina.Value.Year.ToString(), Konv.ObjVoInt(Me.txtMesec.Text))

        Else
            MsgBox("Vnesete Org.Ed")
        End If
    End Sub


End Class
