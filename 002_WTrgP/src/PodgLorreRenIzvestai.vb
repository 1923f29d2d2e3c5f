' A report filter form gathers a date range, article and customer ranges, a report layout, a price
' mode and several code filters, then hands them all to IzvMater.IzvestaiLorreto in one call.
' NacrtajEkran builds the layout, DrugoLoad sets the defaults, and IzvrsiPrikaz turns the radio
' choices into code strings. The object combo is filled from SP_PregledKObjekti and shown only
' when the customer fields name one customer who has objects. Editing either date clears the "all
' dates" check box.
#Region "Imports"
Imports System.Data.SqlClient
#End Region

Public Class PodgLorreRenIzvestai
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' The base constructor gets an empty first argument, the passed option and True, and it runs
    ''' before InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Deklaracii"
    ''' <summary>
    ''' The form is set as its container in NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider 'Ja koristime vo slucaj da napravat greska va unosot
    Dim grboxOsn As New GroupBox
    Dim grboxIzv As New GroupBox
    Dim grboxKoiCeni As New GroupBox
    Dim lblOd As New Label
    Dim lblDo As New Label
    ''' <summary>
    ''' These are declared WithEvents so that their ValueChanged handlers can uncheck chSite.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Dim lblArt As New Label
    Dim lblImeArt As New Label
    ''' <summary>
    ''' Each code field is built with a table name, a length and the label that DodPoleOpis places
    ''' next to it.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo As New Label
    Dim lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim lblKupOd As New Label
    Dim lblKupDo As New Label
    Dim lblImeKupOd As New Label
    Dim lblImeKupDo As New Label
    ''' <summary>
    ''' The Validated handlers of the two customer fields decide whether the object combo is shown.
    ''' </summary>
    Private WithEvents txtKupOd As New TugaSifra("Komint", 6, lblImeKupOd, Nothing)
    Private WithEvents txtKupDo As New TugaSifra("Komint", 6, lblImeKupDo, Nothing)
    Dim optArt As New OpstRadioButton
    Dim optKupArt As New OpstRadioButton
    Dim optArtKg As New OpstRadioButton
    Dim optKupArtKg As New OpstRadioButton
    Dim optZbArt As New OpstRadioButton
    Dim optZbKupArt As New OpstRadioButton
    Dim optKupObjArtKg As New OpstRadioButton
    Dim lblPod1 As New Label
    Dim lblImePod1 As New Label
    ''' <summary>
    ''' The seven KDrugo fields differ only in table name and label, and each is passed through
    ''' unchanged as its own report filter.
    ''' </summary>
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2 As New Label
    Dim lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3 As New Label
    Dim lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4 As New Label
    Dim lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5 As New Label
    Dim lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblPod6 As New Label
    Dim lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Dim lblPod7 As New Label
    Dim lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Dim lblGr As New Label
    Dim lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblKto As New Label
    Dim lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Komint", 6, lblImeKto, Nothing)
    Dim optSoDDV As New OpstRadioButton
    Dim optBezDDV As New OpstRadioButton
    Dim lblSifra_Obj As New Label
    ''' <summary>
    ''' This combo stays hidden from DrugoLoad until IspolniObjSporedKomint loads at least one
    ''' object for a single customer.
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblchObj As New Label
    ''' <summary>
    ''' This is declared WithEvents so that its CheckedChanged handler can lock or unlock lstObj.
    ''' </summary>
    Private WithEvents chSiteObj As New OpstCheckBox
    Private WithEvents lblPatnik As New System.Windows.Forms.Label
    Private WithEvents lblImePatnik As New System.Windows.Forms.Label
    Private WithEvents txtPatnik As New TugaSifra("Patnici", 6, lblImePatnik, Nothing, True)
    Private bBeseKom As String
#End Region

#Region "Override"
    ''' <summary>
    ''' The form's name is prefixed with ImeNaUserot, so each user gets a separate key.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot + "PodgLorreRenIzvestai"
    End Function
    ''' <summary>
    ''' Placement follows call order: each DodPole call goes under the previous one inside the group
    ''' that is open, and NadoluTek adds vertical space.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me 'Containerot na greskata e Forma-ta
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        'Levo
        NovContainer(pnlLev)
        NovGroup(grboxOsn, pnlLev)
        DodPole("m-datdok", 8, lblOd, txtOd)
        ' txtDo goes on the same row as txtOd and shares lblOd instead of having a label of its
        ' own.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        NadoluTek(1)
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        ZavrsiGroup(390)
        ' IzvrsiPrikaz maps these seven layout options to Tip_Pres codes "1" to "7".
        NovGroupRadio(grboxIzv, pnlLev, "p-prik") '" Podatoci za izvestajot "
        DodPoleRadio("p-po_art", optArt)
        DodPoleRadio("po_komint_artikli", optKupArt)
        DodPoleRadio("po_artikli_kg", optArtKg)
        DodPoleRadio("po_komint_artikli_kg", optKupArtKg, 200)
        DodPoleRadio("p-zb_poart", optZbArt, 200)
        DodPoleRadio("zbirno_po_komint_artikli", optZbKupArt, 240)
        DodPoleRadio("po_komint_obj_artikli", optKupObjArtKg, 240)
        ZavrsiGroupRadio(260)
        NovGroupRadio(grboxKoiCeni, pnlLev, "meni-cena") '" Koi cena ?"
        DodPoleRadio("mp-So_danok", optSoDDV)
        DodPoleRadio("p-bez_ddv", optBezDDV)
        ZavrsiGroupRadio(190)

        'Desno
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-kup-od", 6, lblKupOd, txtKupOd, lblImeKupOd, 15)
        DodPoleOpisMe("p-kup-do", 6, lblKupDo, txtKupDo, lblImeKupDo, 15)
        DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
        DodPoleMe("prazen", 9, lblchObj, chSiteObj)
        NadoluTekMe(0.5)
        DodPoleOpisMe("m-patnik", 4, lblPatnik, txtPatnik, lblImePatnik, 15)
        NadoluTekMe(1)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' Caption keys go through AltIm.NajdiOpcImeMaska, while the left side passes its keys
        ' straight through.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-dobavuvac"), 6, lblKto, txtKto, lblImeKto, 15)
        NadoluTekMe(1)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 15)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    ''' <summary>
    ''' With these defaults IzvrsiPrikaz sends Tip_Pres "2" and VoValuta "2", starting from
    ''' DatVre.PrvDatumGod(Today). The object controls start hidden until a customer is validated.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Today)
        optArt.Checked = True
        optBezDDV.Checked = True
        lstObj.Visible = False
        lblSifra_Obj.Visible = False
        chSiteObj.Visible = False
        lstObj.Width = 200
        lstObj.Height = 60
        chSiteObj.Text = resTek.GetStrRob("site-obj")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub
    ''' <summary>
    ''' Each input control gets a short fixed Name here.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOd.Name = "tOd"
        txtDo.Name = "tDo"
        chSite.Name = "cSite"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKupOd.Name = "tKupOd"
        txtKupDo.Name = "tKupDo"
        optArt.Name = "oArt"
        optArtKg.Name = "oArtKg"
        optKupArt.Name = "oKupArt"
        optKupArtKg.Name = "oKupArtKg"
        optZbArt.Name = "oZbArt"
        optZbKupArt.Name = "oZbKupArt"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtKto.Name = "tKto"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        optSoDDV.Name = "oSoDDV"
        optBezDDV.Name = "oBezDDV"
        lstObj.Name = "olbObj"
        txtPatnik.Name = "tPatnik"
        optKupObjArtKg.Name = "oKupObjArtKg"
    End Sub
    ''' <summary>
    ''' Example: with optKupArt and optSoDDV checked and chSite unchecked, Od and Do hold the two
    ''' dates as text, Tip_Pres is "4" and VoValuta stays "1". If no layout option matches, Tip_Pres
    ''' keeps its initial "1", the same code optArtKg gives.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim Od, Do_, VoValuta As String
        Dim Tip_Pres As String = "1"
        VoValuta = "1"
        If Not chSite.Checked Then
            Od = Convert.ToString(txtOd.Value)
            Do_ = Convert.ToString(txtDo.Value)
        Else
            ' With "all" checked, empty strings are sent in place of the dates.
            Od = ""
            Do_ = ""
        End If
        If optArtKg.Checked Then
            Tip_Pres = "1"
        ElseIf optArt.Checked Then
            Tip_Pres = "2"
        ElseIf optKupArtKg.Checked Then
            Tip_Pres = "3"
        ElseIf optKupArt.Checked Then
            Tip_Pres = "4"
        ElseIf optZbArt.Checked Then
            Tip_Pres = "5"
        ElseIf optZbKupArt.Checked Then
            Tip_Pres = "6"
        ElseIf optKupObjArtKg.Checked Then
            Tip_Pres = "7"
        End If
        If optBezDDV.Checked Then
            VoValuta = "2"
        End If

        Dim Sifra_Obj As String = ""
        If lstObj.SelektiranaSifra() <> "" Then
            Sifra_Obj = lstObj.SelektiranaSifra()
        End If

        ' In VB, Not binds looser than =, so this reads as "list hidden or all objects checked".
        ' It stops a selection left over from an earlier customer from reaching the report.
        If Not lstObj.Visible = True Or chSiteObj.Checked = True Then Sifra_Obj = ""

        ' Only the Patnik code is trimmed. The other code fields are passed as typed.
        IzvMater.IzvestaiLorreto("G", Od, Do_, _
           txtArtOd.Text, txtArtDo.Text, _
           txtKupOd.Text, txtKupDo.Text, _
           Tip_Pres, _
           txtGr.Text, _
           txtPodg.Text, _
           txtKto.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, VoValuta, Sifra_Obj, txtPatnik.Text.Trim)
    End Sub
#End Region

    ''' <summary>
    ''' Choosing a date implies a date range, so the "all" flag is cleared.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtKupOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKupOd.Validated
        Dim Ispolnuvanje As Boolean = True
        ' The list is loaded only when exactly one customer is meant: From filled and To blank, or
        ' To filled and equal to From. For example, "000123" with a blank To loads objects, while
        ' "000123" with To "000200" hides them. Emptiness is checked on trimmed text, but equality
        ' is checked on the raw text.
        If (Not txtKupOd.Text.Trim = String.Empty And txtKupDo.Text.Trim = String.Empty) Or (Not txtKupDo.Text.Trim = String.Empty And txtKupOd.Text = txtKupDo.Text) Then
            If IspolniObjSporedKomint(txtKupOd.Text.Trim) = Ispolnuvanje Then
                lstObj.Visible = True
                lblSifra_Obj.Visible = True
                chSiteObj.Visible = True
            Else
                lstObj.Visible = False
                lblSifra_Obj.Visible = False
                chSiteObj.Visible = False
            End If
        Else
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
            chSiteObj.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' This repeats the From handler so that leaving either customer field brings the object
    ''' controls up to date. It always queries by the trimmed From code.
    ''' </summary>
    Private Sub txtSifraDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKupDo.Validated
        Dim Ispolnuvanje As Boolean = True
        If (Not txtKupOd.Text.Trim = String.Empty And txtKupDo.Text.Trim = String.Empty) Or (Not txtKupDo.Text.Trim = String.Empty And txtKupOd.Text = txtKupDo.Text) Then
            If IspolniObjSporedKomint(txtKupOd.Text.Trim) = Ispolnuvanje Then
                lstObj.Visible = True
                lblSifra_Obj.Visible = True
                chSiteObj.Visible = True
            Else
                lstObj.Visible = False
                lblSifra_Obj.Visible = False
                chSiteObj.Visible = False
            End If
        Else
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
            chSiteObj.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' When all objects are chosen, the combo is only disabled and keeps its selection.
    ''' IzvrsiPrikaz ignores that selection while the box is checked.
    ''' </summary>
    Private Sub chSiteObj_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSiteObj.CheckedChanged
        If chSiteObj.Checked = True Then
            lstObj.Enabled = False
        Else
            lstObj.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' The list is cleared first, so a customer with no objects leaves it empty, and the False
    ''' result makes both callers hide it.
    ''' </summary>
    Private Function IspolniObjSporedKomint(ByVal komint As String) As Boolean
        lstObj.BrisiCelaLista()
        Dim Objekt As String
        Dim ImeObj As String
        Dim KomandaObjekt As New SqlClient.SqlCommand
        Dim AdapterObjekt As New SqlClient.SqlDataAdapter
        Dim DataTableObjekt As New DataTable
        Dim DataRowObjekt As DataRow

        With KomandaObjekt
            ' The query uses the shared connection cn. Fill opens and closes it if it is closed.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_PregledKObjekti"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", komint))
        End With

        AdapterObjekt.SelectCommand = KomandaObjekt

        AdapterObjekt.Fill(DataTableObjekt)

        If DataTableObjekt.Rows.Count = 0 Then
            Return False
        End If

        For Each DataRowObjekt In DataTableObjekt.Rows
            Objekt = Konv.ObjVoStr(DataRowObjekt("Sifra_Obj"))
            ImeObj = Konv.ObjVoStr(DataRowObjekt("ImeObj"))
            lstObj.Dodaj(Objekt, ImeObj)
            ' Setting SelectedIndex on every pass leaves the first loaded object selected.
            lstObj.SelectedIndex = 0
        Next
        Return True
    End Function
    ''' <summary>
    ''' The form height is fixed at 600.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function
    ''' <summary>
    ''' "G" is the same value IzvrsiPrikaz passes as the first argument to IzvestaiLorreto.
    ''' </summary>
    Protected Overrides Function PregledKadeFors() As String
        Return "G"
    End Function

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

End Class
