' Builds and runs the parameter screen for a sales-by-period report, with two variants selected by
' sKojIzv. NacrtajEkran lays out the article range, the date range, an all-dates checkbox, the
' organisational-unit inputs and the document-type list. DrugoLoad fills the lists and sets
' defaults. IzvrsiPrikaz resolves the unit selection and calls either IzvEdnost.FondZaVodi or
' IzvMater.ProdVoPer. The three unit inputs (single code, group code, checked list) are kept
' mutually exclusive by their Validated handlers, and IzvrsiPrikaz ranks them in that same order.
' sKojIzv must be set before the screen is drawn and loaded, because both steps branch on it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports WTrgP.OpstiIzvestai

Public Class PodgProdPer
    Inherits PodgOpst

#Region " Deklaracija na Globalni Promenlivi "
    ''' <summary>
    ''' Marks the group-code field when its group cannot be loaded; the mark is cleared whenever any
    ''' of the unit inputs is validated or the load succeeds.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)

    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Dim lblLstOE As New Label
    Dim WithEvents lstOrgEd As New OpstChkListBox

    Dim lblOd, lblDo, lblCh As New Label

    Dim WithEvents txtOd As New DatumTextBox
    Dim WithEvents txtDo As New DatumTextBox

    Dim chSite As New OpstCheckBox

    Dim lblDetalnoPoArt As New Label
    Dim WithEvents chDetalnoPoArt As New OpstCheckBox

    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Dim WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)

    Dim lblArtDo As New Label
    Dim lblImeArtDo As New Label
    Dim WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)

    Dim lblTipDok As New Label
    Dim WithEvents lstTipDok As New OpstChkListBox

    Dim grboxOrgEd As New System.Windows.Forms.GroupBox

    ''' <summary>
    ''' "VODI" adds the detail-by-article checkbox, defaults to screen output with unit "1" and
    ''' document type "1", and runs FondZaVodi. Any other value defaults to XLS output and runs
    ''' ProdVoPer.
    ''' </summary>
    Public sKojIzv As String = ""

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

#Region " Sifri za opstiot del od Param "
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot + "ProgProdPer"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-kniganasl", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(Me.pnlLev)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblCh, chSite)
        ' For the other variant the detail checkbox is never placed on the form, and its value is
        ' only read in the VODI branch of IzvrsiPrikaz.
        If sKojIzv = "VODI" Then
            DodPoleMe("prazen", 15, lblDetalnoPoArt, chDetalnoPoArt)
            chDetalnoPoArt.Text = resTek.GetStrRob("po-art")
        End If

        ZavrsiNovBezGroup()

        '=== Vo sledniot group box tipa se sifrite 
        NovGroup(grboxOrgEd)
        ' The single unit code, the group code and the checked list below are three alternative
        ' ways of choosing units, and only one of them is used per run.
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(3.5)
        ZavrsiGroup(390)
        '=====================[Kraj na sifrite]

        '===== Desen Kontejner ===========
        NovContainer(Me.pnlDesen)

        NovBezGroup()
        DodPoleMe("p-izlez", 10, lblTipDok, lstTipDok)
        ZavrsiNovBezGroup()

        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtArtOd
        '--(5.6.2008)---------------
        Me.chSite.Top = Me.chSite.Top - 10
        Me.chSite.Text = resTek.GetStrRob("p-check")
        '------------------------------
        Me.txtOd.Value = DatVre.PrvDatumGod(Now)

        Me.lstOrgEd.Height = 130
        Me.lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        Me.lstTipDok.Height = 150
        Me.lstTipDok.Width = 200
        lstTipDok.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        If sKojIzv = "VODI" Then
            Me.btnEkran.Checked = True
            Me.txtOrgEd.Text = "1"

            ' The VODI variant starts with only document type "1" ticked.
            Me.lstTipDok.CekirajOdLista(New String() {"1"})

        Else ' Odi 
            Me.btnXLS.Checked = True
        End If

        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Assigns fixed names to the inputs and output buttons after they have all been created in
    ''' NacrtajEkran and filled in DrugoLoad.
    ''' </summary>
    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtGOrgEd.Name = "tGOrgEd"
        Me.txtArtOd.Name = "tArtOd"
        Me.txtArtDo.Name = "tArtDo"

        Me.btnEkran.Name = "bEkran"
        Me.btnPreview.Name = "bPreview"
        Me.btnPrint.Name = "bPrint"
        Me.btnXLS.Name = "bXLS"

        Me.txtOd.Name = "dtOd"
        Me.txtDo.Name = "dtDo"

        Me.chSite.Name = "cSite"

        Me.lstOrgEd.Name = "chkOrgEd"
        Me.lstTipDok.Name = "chkTipDok"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtArtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed form height in pixels, returned to the base form.
        Return 610  'vo pikseli
    End Function
#End Region

#Region "Akcii"
    Protected Overrides Sub IzvrsiPrikaz()
        Dim Sostoj As Boolean = True
        Dim sTipDokNiza As String
        Dim sOrgEdIzbrana, dDatOd, dDatdo As String


        sTipDokNiza = Me.lstTipDok.DajCekiraniPoNovo   'Dali ke ima prazni "" ako ne izbere
        ' When chSite is checked, both date strings stay Nothing, so ProdVoPer receives no period
        ' bounds. FondZaVodi instead gets the checkbox state together with the raw date values.
        If Not Me.chSite.Checked Then
            dDatOd = System.Convert.ToString(Me.txtOd.Value)  'Pocetna vrednsot    ' Trebe da e megju Kojaod i Kojado
            dDatdo = System.Convert.ToString(Me.txtDo.Value)
        End If

        Dim gorgEd As BazaGrOrg
        Dim gJavnoPredupreduvanje As Greski

        '--- Ako ima napiano vo polinjata na Organizaciona edinica 
        '   toa ima prednost, ako ne go zema toa 
        If Me.txtOrgEd.Text.Trim <> "" Then
            sOrgEdIzbrana = Me.txtOrgEd.Text.Trim
        ElseIf Me.txtGOrgEd.Text.Trim <> "" Then
            ' Used only when the single-unit field is empty and the group field is not; the group
            ' is loaded from its code and expanded into a unit string.
            gorgEd = New BazaGrOrg

            '--- Zosto treba da go najde koj tip na sifarnik i dali ke go dodade prefixot
            '   ne e netocno toa, de e odvoeno
            With gorgEd
                ' If the group cannot be loaded, the field is marked and the report does not run.
                If .Podigni(Me.txtGOrgEd.Text, PodigniOpcii.Postoecki, gJavnoPredupreduvanje) = Sostoj Then
                    GreskaProv.SetError(Me.txtGOrgEd, "")
                    ' The unit selection becomes whatever string the loaded group returns,
                    ' replacing both the single code and the list.
                    sOrgEdIzbrana = .DajNizaOrgEd
                Else
                    GreskaProv.SetError(Me.txtGOrgEd, Me.lblGOrgEd.Text)
                    Me.ActiveControl = Me.txtGOrgEd
                    Exit Sub
                End If
            End With

        Else
            ' Neither code field is filled, so the units ticked in the list are used.
            sOrgEdIzbrana = lstOrgEd.DajCekiraniPoNovo
        End If

        If sKojIzv = "VODI" Then

            ' Only this branch passes the detail-by-article flag.
            IzvEdnost.FondZaVodi(KadeIzv, sOrgEdIzbrana, Me.txtArtOd.Text, Me.txtArtDo.Text, chSite.Checked, Me.txtOd.Value, Me.txtDo.Value, sTipDokNiza, Me.chDetalnoPoArt.Checked)
        Else
            IzvMater.ProdVoPer(KadeIzv, sOrgEdIzbrana, Me.txtArtOd.Text, Me.txtArtDo.Text, dDatOd, dDatdo, sTipDokNiza)
        End If

    End Sub

#End Region

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Editing either date turns off the all-dates checkbox, so a typed period takes effect
        ' instead of being ignored.
        Me.chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Entering a unit code clears the group code, its error mark and the list ticks, which
        ' leaves the code as the only unit input.
        If Me.txtOrgEd.Text.Trim <> "" Then
            Me.txtGOrgEd.Text = ""
            GreskaProv.SetError(Me.txtGOrgEd, "")
            Me.lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Clears the error even when the field is empty, so a stale mark from a failed load goes
        ' away once the field is left.
        GreskaProv.SetError(Me.txtGOrgEd, "")
        If Me.txtGOrgEd.Text.Trim <> "" Then
            Me.txtOrgEd.Text = ""
            Me.lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim Vistina As Boolean = True
        ' Ticking any list item empties both code fields, so IzvrsiPrikaz falls through to the
        ' list.
        If Me.lstOrgEd.DaliECekirano = Vistina Then
            Me.txtGOrgEd.Text = ""
            GreskaProv.SetError(Me.txtGOrgEd, "")
            Me.txtOrgEd.Text = ""
        End If

    End Sub

#Region " Opcii Meni Levo "
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-ispfakt", "a-kalk", "a-pregtipnal", "a-pregkomint", "a-pregart", "a-pregtipdok"}
    End Function
#End Region

End Class
