' Collects the filters for an article cost-price calculation and hands them to
' IzvKomerc.KalkCenaCinenjeArt. It inherits PodgOpst and fills in its hooks: NacrtajEkran lays out
' the label and field pairs, DrugoLoad sets up the month pickers and names the controls, and
' IzvrsiPrikaz checks the month range before passing every field value on. The two month pickers
' are shared state: IzvrsiPrikaz stretches them to whole months, and it resets both to the current
' month when a check fails. GreskaProv is handed to the two group fields when they are built and
' is bound to the form only when the screen is drawn.
Partial Public Class PodgCenaCinenjeArt

    Inherits PodgOpst

#Region "Deklaracii"

    Private GreskaProv As New ErrorProvider

#Region "Artikal Od"

    Private lblArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing, True)

#End Region

#Region "Artikal Do"

    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing, True)

#End Region

#Region "Org Edinica AVR"

    Private lblOeTros As New Label
    Private lblImeOeTros As New Label
    Private WithEvents txtOeTros As New TugaSifra("OrgEd", 4, lblImeOeTros, Nothing, True)

#End Region

#Region "Grupa Org Edinica AVR"

    Private lblGOrgEdTros As New Label
    Private lblGImeOrgEdTros As New Label
    Private WithEvents txtGOrgEdTros As New TugaSifra("GrOrg", 6, lblGImeOrgEdTros, True, GreskaProv, False)

#End Region

#Region "Org Edinica Surov"

    Private lblOePriem As New Label
    Private lblImeOePriem As New Label
    Private WithEvents txtOePriem As New TugaSifra("OrgEd", 4, lblImeOePriem, Nothing, True)

#End Region

#Region "Grupa Org Edinica Surov"

    Private lblGOrgEdPriem As New Label
    Private lblGImeOrgEdPriem As New Label
    Private WithEvents txtGOrgEdPriem As New TugaSifra("GrOrg", 6, lblGImeOrgEdPriem, True, GreskaProv, False)

#End Region

#Region "Datum"

    Private lblGodMes As New Label
    ''' <summary>
    ''' DrugoLoad makes both pickers show only month and year with an up-down spinner. Any day they
    ''' hold is therefore replaced in IzvrsiPrikaz.
    ''' </summary>
    Private WithEvents txtGodMes As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtGodMesDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

#End Region

#Region " BroevVrab"

    Private lblBrVrabOe As New Label
    Private WithEvents txtBrVrabOe As New NumTextBox("0+")
    Private lblBrVrabOst As New Label
    Private WithEvents txtBrVrabOst As New NumTextBox("0+")

#End Region

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Metodi"

    Protected Overrides Function ImeIzvestaj() As String
        Return "" 'Ekstenzijata e defaultno .rpt
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Adds the current user's name from modPrv as a prefix, so this internal name differs for
        ' each user.
        Return modPrv.ImeNaUserot & "CenaCinenjeArt"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Binds the provider to this form before the group fields that already hold it are placed
        ' on the screen.
        GreskaProv.ContainerControl = Me

        'Label za velicina na forma-Nacrtaj deklaracii Referentno za stil=9
        OpstiPodatociForma("p-kniganasl", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Sets pnlLev as the container for the fields added after this call.
        NovContainer(pnlLev)

        'Artikal  OD do
        DodPoleOpisMe("p-art_od", 5, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 5, lblArtDo, txtArtDo, lblImeArtDo, 10)
        NadoluTekMe(0.5)

        'Org edinica i 'Grupa Org Edinica AVR
        DodPoleOpisMe("m-orged_surov_tros", 3, lblOeTros, txtOeTros, lblImeOeTros, 15)
        DodPoleOpisMe("m-gorged_surov_tros", 6, lblGOrgEdTros, txtGOrgEdTros, lblGImeOrgEdTros, 10)
        NadoluTekMe(0.5)

        'Org edinica i 'Grupa Org Edinica Surov
        DodPoleOpisMe("m-orged_priem", 3, lblOePriem, txtOePriem, lblImeOePriem, 15)
        DodPoleOpisMe("m-gorged_priem", 6, lblGOrgEdPriem, txtGOrgEdPriem, lblGImeOrgEdPriem, 10)
        NadoluTekMe(0.5)

        'Datum  OD do
        DodPoleMe("p-mes_god", 7, lblGodMes, txtGodMes)
        ' Puts the end-month picker to the right of the start picker, and both share lblGodMes as
        ' their caption.
        DodPoleMeDesnoTxt(1, 7, lblGodMes, txtGodMesDo)

        'broev vraboteni OE i ostanati
        DodPoleMe("p-brvrab_oe", 3, lblBrVrabOe, txtBrVrabOe)
        DodPoleMe("p-brvrab_ost", 4, lblBrVrabOst, txtBrVrabOst)

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtArtOd

        txtGodMes.Format = DateTimePickerFormat.Custom
        txtGodMes.CustomFormat = "MM/yyyy"
        txtGodMes.ShowUpDown = True
        ' Each picker starts on the first day of the current month, so a new form covers one
        ' month.
        txtGodMes.Value = DatVre.PrvDatumMesec(Now)

        txtGodMesDo.Format = DateTimePickerFormat.Custom
        txtGodMesDo.CustomFormat = "MM/yyyy"
        txtGodMesDo.ShowUpDown = True
        txtGodMesDo.Value = DatVre.PrvDatumMesec(Now)


        'Kreiranje na iminjata koi Se specifikuvaat i vo report-ot
        '(zatoa sto Ne vo sekoe pregled Ne gi polnime site vo EvidBroj 
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        '"tArtOd"
        txtArtOd.Name = "tArtOd"
        '"tArtDo"
        txtArtDo.Name = "tArtDo"
        '"tOrgEd"
        txtOeTros.Name = "tOrgEd"
        '"tGOrgEdTros"
        txtGOrgEdTros.Name = "tGOrgEdTros"
        '"tOrgEdPriem"
        txtOePriem.Name = "tOrgEdPriem"
        '"tGOrgEdPriem"
        txtGOrgEdPriem.Name = "tGOrgEdPriem"
        '"tBrVrabOe"
        txtBrVrabOe.Name = "tBrVrabOe"
        '"tBrVrabst"
        txtBrVrabOst.Name = "tBrVrabst"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the first article field.
        Me.ActiveControl = txtArtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' Years and the start month are read from the pickers before they are normalised below.
        ' Only the start month is passed on its own; the end month travels only inside
        ' txtGodMesDo.Value.
        Dim GodDatOd As Integer = txtGodMes.Value.Year
        Dim GodDatDo As Integer = txtGodMesDo.Value.Year
        Dim MesDatOd As Integer = txtGodMes.Value.Month

        ' Widens the range to whole months. For example, 03/2024 to 03/2024 becomes the first to
        ' the last day of March 2024.
        txtGodMes.Value = DatVre.PrvDatumMesec(txtGodMes.Value)
        txtGodMesDo.Value = DatVre.PosledenDatumMesec(txtGodMesDo.Value)

        ' A reversed range shows a message and resets both pickers to the current month. Nothing
        ' is passed to the report.
        If txtGodMes.Value > txtGodMesDo.Value Then
            Msg.Por("datumprob")
            txtGodMes.Value = DatVre.PrvDatumMesec(Now)
            txtGodMesDo.Value = DatVre.PrvDatumMesec(Now)

            Return

        End If
        ' Rejects a start year below 2000 or an end year above 2050; for example, a start of 1999
        ' or an end of 2051 fails. It also rejects an end year below 2000 combined with a start
        ' year above 2050. This branch also moves focus to the start picker.
        If ((GodDatOd < 2000) OrElse ((((GodDatDo < 2000) AndAlso (GodDatOd > 2050)) OrElse (GodDatDo > 2050)))) Then
            Msg.Por("godina_perion")

            txtGodMes.Value = DatVre.PrvDatumMesec(Now)
            txtGodMesDo.Value = DatVre.PrvDatumMesec(Now)
            txtGodMes.Focus()
            Return
        End If

        'Izvestajot da ja proveri i samata tocnost na peridot
        'na istiot nacin kako sto e napravena datumska provera
        ' '--Popolnuvanje na Izv_Komerc koj vo sebe gi zadrzuva ulaznite parametri za tekovniot izvestaj

        IzvKomerc.KalkCenaCinenjeArt(KadeIzv, txtOePriem.Text, txtGOrgEdPriem.Text, txtArtOd.Text.Trim, _
                                        txtArtDo.Text.Trim, txtOeTros.Text, txtGOrgEdTros.Text, _
                                        CStr(GodDatOd), CStr(MesDatOd), txtGodMes.Value, txtGodMesDo.Value, _
                                        txtBrVrabOe.Text, txtBrVrabOst.Text)
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

#End Region

End Class
