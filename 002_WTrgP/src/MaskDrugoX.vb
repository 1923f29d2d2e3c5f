' Data-entry form for one category of "other" records held in a BazaDrugoX object; the category
' code passed to the constructor selects which fields are shown. NacrtajEkran builds the layout
' from that code and global parameters, and DodeliOdObj copies the object's values into the
' controls. Each editable field's Validated handler writes its value back to the object, so the
' object holds the record state. Before an action is accepted, DrugoProveriAkc runs
' category-specific checks; for code "2" with AvtoDelPL, it derives Sirina from the key.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing

Public Class MaskDrugoX
    Inherits MaskOpst

    Private mKoeDrugo As String

    ''' <summary>
    ''' Copy of the object's Karakt array. It is resized and filled in DodeliOdObj and replaced by
    ''' the checked list entries when lstKarakt is validated.
    ''' </summary>
    Private sKarakt() As String

    ''' <summary>
    ''' Read once per form instance when the field initialises. The value "D" switches on the
    ''' m-skroznaka fields for codes "2" and "4" and hides the compression field for code "1".
    ''' </summary>
    Private bTextilOptim As String = TekParam.ZemiStr("textil_optim").Trim()

    Private WithEvents MoiDrugoX As BazaDrugoX

    Public Sub New(ByVal LokObj As BazaDrugoX, ByVal AktMoznost As String, ByVal KoeDrugo As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        MoiDrugoX = LokObj

        ' Built after InitializeComponent so the navigation buttons already exist. The same 4 is
        ' passed to SrediSifra when Sifra is displayed.
        txtSifra = New Kluc("Drugo" & KoeDrugo, 4, MoiDrugoX, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

        ' The object is told its category so it works on the same set of records. The local copy
        ' drives every layout and check decision in this form.
        MoiDrugoX.KoeDrugo = KoeDrugo
        mKoeDrugo = KoeDrugo

    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPole("Sifra", 5, lblSifra, txtSifra)

        DodPole("Ime", 30, lblIme, txtIme)
        If TekParam.KirLatPodelArt = "L" Then txtIme.Font = TekProm.FontMaskiUnicode

        ' CalsaRio special masks take precedence. Only for other installations do codes "2" and
        ' "4" depend on textil_optim being "D".
        If TekParam.PosebniMaski = PosebniMaskiMozni.CalsaRio Then
            If mKoeDrugo = "2" Then
                DodPole("p-sirina", 5, lblSirina, txtSirina)
                DodPole("p-visina", 5, lblVisina, txtVisina)
                DodPole("dod-ozn", 10, lblDodOzn2, txtDodOzn2)
            ElseIf mKoeDrugo = "3" Then
                DodPole("tezina", 5, LblTezina, txtTezina)
            End If
        ElseIf mKoeDrugo = "2" AndAlso bTextilOptim = "D" Then
            DodPole("m-skroznaka", 5, lblDodOzn2, txtDodOzn2)
            txtDodOzn2.Font = TekProm.FontMaskiUnicode
        ElseIf mKoeDrugo = "4" AndAlso bTextilOptim = "D" Then
            DodPole("m-skroznaka", 5, lblPoraka, txtPoraka)
            txtPoraka.Font = TekProm.FontMaskiUnicode
        End If

        ' For code "1", the two price fields are added when KonvZelezo is "D" or Kgr_AltKolic is
        ' "P". Otherwise the compression field is added unless AutoAuto is set or textile
        ' optimisation is on.
        If mKoeDrugo = "1" AndAlso (TekParam.KonvZelezo = "D" OrElse TekParam.Kgr_AltKolic = "P") Then
            DodPole("cenatez", 10, lblCenaParam, txtCenaParam)
            DodPole("cenatez-mal", 10, lblCenaParam2, txtCenaParam2)

        ElseIf mKoeDrugo = "1" Then
            If Not TekParam.AutoAuto AndAlso bTextilOptim <> "D" Then
                DodPole("kompr-vo-izv", 2, lblKompr, txtKompr)
                lblKompr.Height += 10

                NadoluTek(1)
            End If


        ElseIf mKoeDrugo = "7" AndAlso TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
            DodPole("m-form", 40, lblFormulaP, txtFormulaP)

        End If

        ZavrsiGroup(624)

        ' The characteristics list sits outside the bordered group and exists only for the
        ' characteristics category.
        If mKoeDrugo = BazaDrugoX.KoeDrugoZaKarakeristiki Then

            NovBezGroup()

            DodPoleMe("p-karakt", 15, lblKarakt, lstKarakt)
        End If


    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Fonts are rebuilt from fontTekNum at the current sizes, whether or not the fields were
        ' added. txtFormulaP shares the same font object as txtDodOzn2.
        txtDodOzn2.Font = New System.Drawing.Font(TekProm.fontTekNum, txtDodOzn2.Font.Size)
        txtPoraka.Font = New System.Drawing.Font(TekProm.fontTekNum, txtPoraka.Font.Size)
        txtFormulaP.Font = txtDodOzn2.Font
        Me.ActiveControl = Me.txtSifra

        If mKoeDrugo = BazaDrugoX.KoeDrugoZaKarakeristiki Then
            lstKarakt.Height = 200
            lstKarakt.PopolniLista("Karakterist")
        End If

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        TocnaVisina = 375

    End Function

    Protected Overrides Sub OdPocetok()

        ' Clears the object first, then unchecks the list, then repaints the controls by calling
        ' the handler directly instead of waiting for the event.
        MoiDrugoX.Odnovo()

        If mKoeDrugo = BazaDrugoX.KoeDrugoZaKarakeristiki Then
            lstKarakt.Decekiraj()
        End If

        MoiDrugoX_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra

    End Sub

    Private Sub MoiDrugoX_DodeliOdObj() Handles MoiDrugoX.DodeliOdObj

        With MoiDrugoX

            ' Sizes sKarakt to the source's upper bound so the Array.Copy below fits exactly. For
            ' example, an upper bound of 2 gives three slots, and three elements are copied.
            ReDim sKarakt(UBound(.Karakt))

            Me.txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime

            txtSirina.Text = Konv.ObjVoStr(.Sirina)
            txtVisina.Text = Konv.ObjVoStr(.Visina)
            txtTezina.Text = Konv.ObjVoStr(.Tezina)
            Me.txtDodOzn2.Text = .DodOzn2

            txtCenaParam.Text = Konv.ObjVoStr(.CenaParam)
            txtCenaParam2.Text = Konv.ObjVoStr(.CenaParam2)

            Me.txtFormulaP.Text = .FormulaP

            txtKompr.Text = .Kompr
            Me.txtPoraka.Text = .Poraka4

            If mKoeDrugo = BazaDrugoX.KoeDrugoZaKarakeristiki Then

                ' The list is checked from the object's array, while sKarakt keeps a separate
                ' copy.
                System.Array.Copy(.Karakt, sKarakt, UBound(.Karakt) + 1)
                lstKarakt.CekirajOdLista(.Karakt)

            End If

        End With

    End Sub

    ''' <summary>
    ''' Each Validated handler pushes one control's text to the object; numeric fields go through
    ''' Konv.ObjVoDec.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiDrugoX.Ime = txtIme.Text
    End Sub

    Private Sub txtSirina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSirina.Validated
        MoiDrugoX.Sirina = Konv.ObjVoDec(txtSirina.Text)
    End Sub

    Private Sub txtVisina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisina.Validated
        MoiDrugoX.Visina = Konv.ObjVoDec(txtVisina.Text)
    End Sub

    Private Sub txtTezina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTezina.Validated
        MoiDrugoX.Tezina = Konv.ObjVoDec(txtTezina.Text)
    End Sub

    Private Sub txtDodOzn2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDodOzn2.Validated
        MoiDrugoX.DodOzn2 = txtDodOzn2.Text
    End Sub

    Private Sub txtFormulaP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFormulaP.Validated
        MoiDrugoX.FormulaP = txtFormulaP.Text
    End Sub

    Private Sub txtKompr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKompr.Validated
        MoiDrugoX.Kompr = txtKompr.Text
    End Sub

    Private Sub txtPoraka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPoraka.Validated
        MoiDrugoX.Poraka4 = txtPoraka.Text
    End Sub

    Private Sub txtCenaParam_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCenaParam.Validated
        MoiDrugoX.CenaParam = Konv.ObjVoDec(txtCenaParam.Text)
    End Sub

    Private Sub txtCenaParam2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCenaParam2.Validated
        MoiDrugoX.CenaParam2 = Konv.ObjVoDec(txtCenaParam2.Text)
    End Sub


    Private Sub lstKarakt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKarakt.Validated

        ReDim sKarakt(0)
        ' The checked entries replace the array just allocated and become the object's Karakt.
        sKarakt = lstKarakt.DajListaCekirani
        MoiDrugoX.Karakt = sKarakt

    End Sub

    ''' <summary>
    ''' Always returns True. ProverkaElementi's outcome is discarded by Call, so these checks never
    ''' block the action here.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        If mKoeDrugo = "7" Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
                Call MaskFormulaDef.ProverkaElementi(MoiDrugoX.FormulaP)
            End If

        ElseIf mKoeDrugo = "2" Then
            If TekParam.AvtoDelPL Then
                Call SmestiBrend()
            End If
        End If

        Return True

    End Function

    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"a-podel_art1", "a-podel_art2", "a-podel_art3", "a-podel_art4", "a-podel_art5", "a-podel_art6", "a-podel_art7", "-", "a-drgpodel", "a-drgpodel1"}

    End Function

    Private Sub SmestiBrend()

        Dim RedenBrojBrend As Integer

        ' "/" is floating-point division, so the key is divided by 100 and floored. For example,
        ' 1234 gives 12.34, then 12, which is stored in Sirina. Keys below 100 give 0, and
        ' negative keys are clamped to 0 by the next test.
        RedenBrojBrend = Convert.ToInt32(Math.Floor(Konv.ObjVoInt(txtSifra.Text) / 100))
        If RedenBrojBrend <= 0 Then
            RedenBrojBrend = 0
        End If

        MoiDrugoX.Sirina = RedenBrojBrend

    End Sub

End Class
