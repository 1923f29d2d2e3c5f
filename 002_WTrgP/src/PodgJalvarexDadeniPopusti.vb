' Collects filters for the discount report and passes them to IzvKomerc.JalvarexDadeniPopusti. The
' filters are organisational unit or unit group, a date range and an article. NacrtajEkran places
' the fields. DrugoLoad sets the start date, shifts two inherited group boxes, renames the text
' boxes and selects screen output. The two Validated handlers keep unit and unit group exclusive:
' entering one clears the other.
#If Almahahaha Then
#Else
#End If

Partial Public Class PodgJalvarexDadeniPopusti : Inherits PodgOpst

    ''' <summary>
    ''' Splits the TekParam.TipDokProd setting on commas with a binary, case-sensitive comparison.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",", , CompareMethod.Binary)
    Private WithEvents MojTabOsnoven As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabArt As OpstEdenTabPage = New OpstEdenTabPage("", TipoviEkrani.Podg)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Postavki "

    Protected Overrides Function ImeInterno() As String
        ' Prefixes the user name, so user X gets "XDadeniPOpusti" as the internal name.
        Return modPrv.ImeNaUserot & "DadeniPOpusti"
    End Function


    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

#End Region

#Region " Nacrtaj Ekran "

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        ''Ovie prethoodnite e ono sto ni treba za se postavuvanja
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleOpisMe("p-art", 6, lblArt, txtArtOd, lblImeArt, 10)

        ZavrsiNovBezGroup()

    End Sub

#End Region

#Region " Setiranja "

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        ' Defaults the start date to DatVre.PrvDatumGod of today.
        txtOd.Value = DatVre.PrvDatumGod(Date.Today)

        ' Moves the inherited group boxes up by 20 and 30 pixels. The article box is brought to
        ' the front so it draws over anything it now overlaps.
        grboxPodKom.Top -= 20
        grboxPodArt.Top -= 30
        grboxPodArt.BringToFront()

        IminjataPostavi()
        ' Selects on-screen output by default.
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

#End Region 'Setiranja

#Region "Prikaz Izvestaj"

    Protected Overrides Sub IzvrsiPrikaz()

        Dim vidReport As KakovReport
        vidReport = KakovReport.PoArtikl

        ' Passes the date pickers' Value directly, without converting to strings. Only the first
        ' article box goes to the report.
        IzvKomerc.JalvarexDadeniPopusti(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtOd.Value, txtDo.Value, txtArtOd.Text)

    End Sub

#End Region 'Prikaz Izvestaj

    ''' <summary>
    ''' Only a non-empty unit clears the group. Blanking the unit leaves any group entry in place.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the handler above: a non-empty group clears the unit.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns a two-element array whose entries are both empty strings.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeniLevo(1) As String
        sMeniLevo(0) = ""
        sMeniLevo(1) = ""
        DefMeniLevo = sMeniLevo
    End Function

End Class

#If Almahahaha Then
#Else
#End If
