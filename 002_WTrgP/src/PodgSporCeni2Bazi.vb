' Builds a filter form for comparing retail prices between the current database and a second
' database picked from a list, then passes the filters to IzvFin.SporCeni2Bazi. NacrtajEkran lays
' out the unit, second-database, price-option and article filter fields, and DrugoLoad then sets
' their defaults and fills the database list. IzvrsiPrikaz reads the controls, turns the checkbox
' into a DaNe value and the selected radio button into a one-letter comparison code, and passes
' everything on with KadeIzv.
Imports System.ComponentModel

Public Class PodgSporCeni2Bazi
    Inherits PodgOpst

    ''' <summary>
    ''' Bound to this form in NacrtajEkran; only the five Drugo code boxes and nothing else here
    ''' report through it.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private ImeParBaza As String = TekParam.ZemiStr("Paralelna_Baza").Trim

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call    
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPOREDBA NA MALOPRODA@NI CENI"
    End Function

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "SporCeni2Bazi"
    End Function

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label

    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label

    ''' <summary>
    ''' Unlike the other lookup boxes in this form, which pass Nothing, these five share GreskaProv
    ''' for their error display.
    ''' </summary>
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private lblDanok As New Label
    Private WithEvents chDanok As New OpstCheckBox

    Private lblImeBaza2 As New Label
    Private WithEvents cboImeBaza2 As New OpstComboBox(ComboBoxStyle.DropDown, True, True)

    Private lblOrgEd2 As New Label
    Private WithEvents txtOrgEd2 As New NumTextBox(True)

    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optPog As New OpstRadioButton
    Private WithEvents optPom As New OpstRadioButton
    Private WithEvents optEdn As New OpstRadioButton
    Private WithEvents optRazl As New OpstRadioButton

    Private grboxOpt As New GroupBox
    Private grboxOrgEd As New GroupBox
    Protected Overrides Sub NacrtajEkran()
        ' Setting the container first ties the error icons to this form before any field that uses
        ' GreskaProv is added to the layout.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)


        ' The left panel holds the unit and second-database group and the price-option radio
        ' group; the right panel holds the article range and the classification filters.
        NovContainer(pnlLev)
        NovGroup(grboxOrgEd, pnlLev, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(1)
        DodPole("p-baza2", 12, lblImeBaza2, cboImeBaza2)
        DodPole("p-orged2", 6, lblOrgEd2, txtOrgEd2)
        ZavrsiGroup(390)

        NovGroupRadio(grboxOpt, pnlLev, "meni-cena")
        DodPoleCheckBox("mp-So_danok", chDanok)
        DodPoleRadio("p-site", optSite)
        DodPoleRadio("prazen", optPog)
        DodPoleRadio("prazen", optPom)
        DodPoleRadio("prazen", optEdn)
        DodPoleRadio("prazen", optRazl)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("p-sif_art", 6, lblArt, txtArtOd)
        ' Puts the upper article bound beside txtArtOd on the same row, reusing lblArt, so both
        ' bounds share one caption.
        DodPoleMeDesnoTxt(1, 6, lblArt, txtArtDo)
        DodPoleMe("prazen", 30, lblImeArt, lblImeArt)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Lines up the article name label under the article caption, since it was added through
        ' the layout helper with itself as both label and field.
        lblImeArt.Left = lblArt.Left

        PostaviDefSifBrand(txtBrandOd)
        ' optSite is the default, which IzvrsiPrikaz maps to code "S"; the other four radio
        ' buttons show their comparison operator as text.
        optSite.Checked = True
        optPog.Text = ">"
        optPom.Text = "<"
        optEdn.Text = "="
        optRazl.Text = "<>"

        chDanok.Checked = True
        cboImeBaza2.Font = New Font(fontTekNum, 9)

        IminjataPostavi()
        ' Runs after the controls exist, so the combo box is filled only once the form has been
        ' drawn.
        PopolniBazi()
    End Sub

    Private Sub IminjataPostavi()
        ' Only the controls listed here get fixed names; txtOrgEd2 and cboImeBaza2 keep their
        ' default names.
        txtOrgEd.Name = "tOrgEd"
        chDanok.Name = "cDanok"
        optSite.Name = "oSite"
        optRazl.Name = "oRazl"
        optEdn.Name = "oEdn"
        optPog.Name = "oPog"
        optPom.Name = "oPom"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtBrandOd.Name = "tBrandOd"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
    End Sub

    Private Sub PopolniBazi()
        Dim cmd As New SqlClient.SqlCommand
        Dim ImeBaza As String
        Dim rsCit As SqlClient.SqlDataReader

        ' The empty first entry lets the second database be left blank; IzvrsiPrikaz then passes
        ' an empty trimmed string.
        cboImeBaza2.Items.Add("")

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Vrati_Bazi"

            ' ExecuteReader needs the shared connection cn to be open; rows whose ImeBaza converts
            ' to an empty string are skipped.
            rsCit = .ExecuteReader

            While rsCit.Read()
                ImeBaza = ObjVoStr(rsCit("ImeBaza"))
                If ImeBaza <> "" Then
                    cboImeBaza2.Items.Add(ImeBaza)
                End If
            End While
        End With

        ' Closing the reader frees cn for the next command that runs on the same connection.
        rsCit.Close()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        'postavi fokus prvo bidejki messagebox vraka fokus na komponenta od 
        'forma procedurata KesirajPodatoci()    
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' "S" is the fallback code, used when optSite or no other radio button is checked.
        Dim CenaPogolem As String = "S"
        Dim Danok As DaNe = DaNe.Da
        ' Only the database name is trimmed before the call; every other text field is passed
        ' exactly as typed.
        Dim ImeBaza As String = cboImeBaza2.Text

        If Not chDanok.Checked Then
            Danok = DaNe.Ne
        End If

        ' The checks run in order and the first checked option wins, so for example optPom gives
        ' "M" and optRazl gives "R".
        If optPog.Checked = True Then
            CenaPogolem = "G"
        ElseIf optPom.Checked = True Then
            CenaPogolem = "M"
        ElseIf optEdn.Checked = True Then
            CenaPogolem = "E"
        ElseIf optRazl.Checked = True Then
            CenaPogolem = "R"
        End If

        IzvFin.SporCeni2Bazi(KadeIzv, txtOrgEd.Text, txtOrgEd2.Text, ImeBaza.Trim, _
            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
            txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtBrandOd.Text, Danok, CenaPogolem)
    End Sub

End Class
