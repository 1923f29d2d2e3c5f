' Builds a panel of filter, grouping and ordering combo boxes, optional period date boxes, a show
' button and two check boxes from an FLXGDefinicija, and turns the user's choices into filter,
' grouping and ordering strings for a report. NacrtajPanel creates the controls and tags each
' combo and check box with an AtrKontrola, which DajFilter_i_Grp, DajKontrVredn and
' Postavi_KontrVredn later read while walking the control tree recursively. DajKontrVredn saves
' control values as a KontrVredn array, which can be passed back to NacrtajPanel to restore them
' by Id; FLXG_Def_Grp_Podr_Najdi builds such an array from the definition's defaults. The
' BaraIzvestaj event asks the host to rebuild the report: the button raises it at once, while
' auto-refresh combos and the check boxes raise it only after drawing has finished, because
' MozeEventi gates them.
Imports WTrgP.Konv
Imports WTrgP.UnvDataTable
Imports WTrgP.DatVre

Public Class FLXGIfc

    ''' <summary>
    ''' VoFLXG_Kontrola maps text codes onto these values, but the drawing methods here create an
    ''' OpstSifComboBox for every filter, grouping and ordering element whatever UI_Kontrola holds.
    ''' </summary>
    Public Enum FLXG_Kontroli
        RadioButtonGroup
        CheckListBox
        CheckBox
        ComboBox
    End Enum

    ''' <summary>
    ''' Input to NacrtajPanel: FLXGElem holds filter elements, FLXGGrp grouping choices, FLXGPodr
    ''' ordering choices and FLXGPeriod the optional date range; any of the three arrays may be
    ''' Nothing.
    ''' </summary>
    Public Structure FLXGDefinicija
        Public FLXG_Ima As Boolean ' ova e prazno ako ne treba filtriranje so flexigrid
        Public Grupiranje As String ' ova e prazno ako ne treba filtriranje so flexigrid
        Public Podreduvanje As String ' ova e prazno ako ne treba filtriranje so flexigrid
        ''' <summary>
        ''' Also serves as the lookup table for the display names of the ids listed in the
        ''' ListaImeId of grouping and ordering elements.
        ''' </summary>
        Public FLXGElem() As FLXGElement
        Public FLXGGrp() As FLXGElement
        Public FLXGPodr() As FLXGElement
        Public FLXGPeriod As FLXGElement
    End Structure

    ''' <summary>
    ''' Describes one control: PozX, PozY, Sirina and Visina are panel pixels, and the label is
    ''' drawn to the left of PozX, so PozX must leave room for LblSirina (100 when not positive)
    ''' plus 2 pixels.
    ''' </summary>
    Public Structure FLXGElement
        Public FLXG_Elem_Ima As Boolean
        Public FLXG_Filter_Ima As Boolean
        ''' <summary>
        ''' For filter elements this is the dataset column whose distinct values fill the combo and
        ''' the column named in the filter expression; for every element it is the key that
        ''' KontrVredn.IdKontr is matched against.
        ''' </summary>
        Public Elem_ID As String
        ''' <summary>
        ''' Comma-separated ids offered by grouping and ordering combos, e.g. "Grad,Iznos" gives the
        ''' items Grad and Iznos; items are not trimmed, so spaces after commas stay part of the
        ''' ids.
        ''' </summary>
        Public ListaImeId As String
        Public Vidliv As Boolean
        Public ImeMaska As String
        Public RefSifra As String
        Public RefIme As String
        Public UI_Kontrola As FLXG_Kontroli
        Public DodajOpcSite As String
        Public DodajOpcNema As String
        Public Vrednost_CB As String
        Public KontraFilter As String
        Public Redosled As String
        Public Sirina As Integer
        Public Visina As Integer
        Public PozX As Integer
        Public PozY As Integer
        Public LblSirina As Integer 'dozvolena sirina na labelata
        Public AutoRefresh As Boolean 'refresh po promena na filter kontrolata
        Public Naslov As String
        ''' <summary>
        ''' With "N" filter values are written unquoted as numbers; any other value quotes them as
        ''' text.
        ''' </summary>
        Public KojTip As String
        Public FormulaTek As String
        Public Pole2Off As Integer 'offset na vtoroto pole
        Public KolonaDataSet As String 'naziv od kolona vo dsOrig
        Public TipDatOpseg As DatVre.TipDatOpseg 'none ako ne e datum
        ''' <summary>
        ''' These three defaults are read only by FLXG_Def_Grp_Podr_Najdi, and only from the first
        ''' grouping or ordering element whose FLXG_Elem_Ima is set.
        ''' </summary>
        Public FLXG_DefId As String
        Public FLXG_DefZbiren As Boolean
        Public FLXG_DefRastecki As Boolean
    End Structure

    ''' <summary>
    ''' Tells DajFilter_i_Grp what a tagged combo contributes; Opsta marks the two fixed check
    ''' boxes, which it ignores.
    ''' </summary>
    Private Enum KakvaKontrola
        Opsta
        Filter
        Grupiranje
        Podreduvanje
    End Enum

    ''' <summary>
    ''' Stored in the Tag of every tagged combo and of chkZbirno and chkOpagacki; the tree walkers
    ''' recognise controls only through it, so a control without this Tag gives no filter and is
    ''' saved with no Id.
    ''' </summary>
    Private Structure AtrKontrola
        Public KakvaKontr As KakvaKontrola
        Public IdKontr As String
        Public KojTip As String
        Public FormulaTek As String
    End Structure

    Private Structure KodIme
        Public Kod As String
        Public Ime As String
    End Structure

    ''' <summary>
    ''' One saved control value, matched back to a control by IdKontr; combos use SodrzinaTekst (the
    ''' selected code) and check boxes SodrzinaBool.
    ''' </summary>
    Public Structure KontrVredn
        Public IdKontr As String
        Public SodrzinaTekst As String
        Public SodrzinaDatum As String ' vo format "yyyy-MM-dd HH:mm:ss"
        Public SodrzinaBool As Boolean
    End Structure

    ''' <summary>
    ''' Raised by the button at once, and by Park_i_Javi for auto-refresh combos and the two check
    ''' boxes once MozeEventi is True.
    ''' </summary>
    Public Event BaraIzvestaj()

    ''' <summary>
    ''' Default panel size, used when NacrtajPanel gets a width or height of zero.
    ''' </summary>
    Public FLXG_SirinaPanel As Integer = 1200
    Public FLXG_VisinaPanel As Integer = 100
    Private WithEvents btnPrikazi As New Button
    ''' <summary>
    ''' Small text box beside the button that takes focus before an automatic request raises
    ''' BaraIzvestaj.
    ''' </summary>
    Private WithEvents txtPark As New OpstTextBox
    ''' <summary>
    ''' The panel built by the last NacrtajPanel call, also settable through Panelot.
    ''' </summary>
    Private bPanel As Panel
    Private bPrethGrupiranje As String = ""
    Private bPrethFilter As String = ""
    Private bPrethMasterFilter As String = ""
    Private WithEvents chkZbirno As New OpstCheckBox
    Private WithEvents chkOpagacki As New OpstCheckBox
    Private txtPocDatum As New DatumTextBox
    Private txtKrDatum As New DatumTextBox
    ''' <summary>
    ''' Set while drawing the period: the Od flag for any period type, the Do flag only for Range;
    ''' NacrtajPanel never clears them.
    ''' </summary>
    Private bImaDatumOd As Boolean
    Private bImaDatumDo As Boolean
    ''' <summary>
    ''' False while NacrtajPanel builds and restores controls, so value changes made by code there
    ''' do not raise BaraIzvestaj.
    ''' </summary>
    Private MozeEventi As Boolean = False

    ''' <summary>
    ''' Creates a new panel, returned through wPanel and kept in bPanel, then draws filter,
    ''' grouping, ordering and period elements in that order, places the fixed controls and restores
    ''' saved values from acKontrVredn. The button, park box and check boxes are fields, so each
    ''' call moves the same instances onto the new panel.
    ''' </summary>
    Public Sub NacrtajPanel(ByRef wPanel As Panel, ByVal FLXGDef As FLXGDefinicija, ByVal wXKoor As Integer, ByVal wYKoor As Integer, ByVal wSir As Integer, ByVal wVis As Integer, ByVal dsOrig As DataSet, ByVal acKontrVredn() As KontrVredn)
        Dim j, k As Integer
        Dim acElem() As FLXGElement
        Dim acGrp() As FLXGElement
        Dim acPodr() As FLXGElement
        Dim NemaGreski As Boolean
        Dim SirinaZaParkiranje As Integer
        Dim nBroj As Integer

        MozeEventi = False

        wPanel = New Panel
        bPanel = wPanel
        ' A zero width or height falls back to FLXG_SirinaPanel or FLXG_VisinaPanel, e.g. 0 x 0
        ' gives 1200 x 100.
        If wSir = 0 Then wSir = FLXG_SirinaPanel
        If wVis = 0 Then wVis = FLXG_VisinaPanel
        With wPanel
            .Size = New Size(wSir, wVis)
        End With
        nBroj = 0
        acElem = FLXGDef.FLXGElem
        If Not acElem Is Nothing Then nBroj = acElem.Length
        For j = 0 To nBroj - 1
            k = j
            ' Filter combos need both FLXG_Elem_Ima and FLXG_Filter_Ima; grouping and ordering
            ' combos need only FLXG_Elem_Ima.
            If acElem(k).FLXG_Elem_Ima Then
                If acElem(k).FLXG_Filter_Ima Then NacrtajFilterElement(wPanel, acElem(j), dsOrig, FLXGDef)
            End If
        Next

        nBroj = 0
        acGrp = FLXGDef.FLXGGrp
        If Not acGrp Is Nothing Then nBroj = acGrp.Length
        For j = 0 To nBroj - 1
            k = j
            If acGrp(k).FLXG_Elem_Ima Then
                NacrtajGrpElement(wPanel, acGrp(j), dsOrig, FLXGDef)
            End If
        Next
        nBroj = 0
        acPodr = FLXGDef.FLXGPodr
        If Not acPodr Is Nothing Then nBroj = acPodr.Length
        For j = 0 To nBroj - 1
            k = j
            If acPodr(k).FLXG_Elem_Ima Then
                NacrtajPodrElement(wPanel, acPodr(j), dsOrig, FLXGDef)
            End If
        Next

        ' The period is drawn only when its element is present and its TipDatOpseg is not None.
        If FLXGDef.FLXGPeriod.FLXG_Elem_Ima AndAlso FLXGDef.FLXGPeriod.TipDatOpseg <> DatVre.TipDatOpseg.None Then
            NacrtajPeriodElement(wPanel, FLXGDef.FLXGPeriod, FLXGDef)
        End If

        ' The fixed controls start at x 900, or at x 500 when the definition holds only a period:
        ' all three arrays Nothing, not merely empty, and a period element present. In that case
        ' only the button is added, without the park box and the two check boxes.
        SirinaZaParkiranje = 900
        NemaGreski = False
        If FLXGDef.FLXGElem Is Nothing And FLXGDef.FLXGGrp Is Nothing And FLXGDef.FLXGPodr Is Nothing AndAlso FLXGDef.FLXGPeriod.FLXG_Elem_Ima Then
            SirinaZaParkiranje = 500
            NemaGreski = True
        End If

        With btnPrikazi
            .Size = New Size(100, 30)
            .Location = New Drawing.Point(SirinaZaParkiranje, 5)
            .Text = "Prikaz"
        End With

        With chkZbirno
            .Size = New Size(100, 20)
            .Location = New Drawing.Point(SirinaZaParkiranje, 5 + btnPrikazi.Height + 5)
            .Text = "Zbirno"
            TagirajCheckBox(chkZbirno, "fix_fix_zbirno")
        End With

        With chkOpagacki
            .Size = New Size(200, 20)
            .Location = New Drawing.Point(chkZbirno.Left + chkZbirno.Width + 5, chkZbirno.Top)
            .Text = "Opa|a~ki redosled"
            ' Descending order is the default; a saved or default fix_fix_opagacki entry restored
            ' below can clear it.
            .Checked = True
            TagirajCheckBox(chkOpagacki, "fix_fix_opagacki")
        End With

        With txtPark
            .Size = New Size(30, 30)
            .Left = btnPrikazi.Left + btnPrikazi.Width + 7
            .Top = btnPrikazi.Top
        End With

        With wPanel
            .Location = New Drawing.Point(wXKoor, wYKoor)
            .Size = New Size(wSir, wVis)
            .BackColor = Color.LightYellow
            .Controls.Add(btnPrikazi)
            If Not NemaGreski Then
                .Controls.Add(txtPark)

                .Controls.Add(chkZbirno)
                .Controls.Add(chkOpagacki)

            End If
        End With

        ' Restoring runs while MozeEventi is still False, so selections made here do not ask for a
        ' report.
        Postavi_KontrVredn(wPanel, acKontrVredn)

        MozeEventi = True

    End Sub

    ''' <summary>
    ''' Places the control at PozX, PozY with size Sirina x Visina and puts a label of width
    ''' LblSirina (100 when not positive) ending 2 pixels left of it; e.g. PozX 150 with LblSirina 0
    ''' gives a label from x 48 to x 148. The label shows ImeMaska, or Naslov when ImeMaska is
    ''' blank.
    ''' </summary>
    Private Sub CistoNacrtajElement(ByVal ctrlElem As Control, ByVal wPanel As Panel, ByVal wFLXGElement As FLXGElement)
        Dim NovLabel As New Label
        Dim NazivZaLbl As String
        Dim SirinaZaLbl As Integer = 100

        With ctrlElem
            .Location = New Drawing.Point(wFLXGElement.PozX, wFLXGElement.PozY)
            .Size = New Size(wFLXGElement.Sirina, wFLXGElement.Visina)
        End With
        wPanel.Controls.Add(ctrlElem)

        If wFLXGElement.LblSirina > 0 Then SirinaZaLbl = wFLXGElement.LblSirina

        NazivZaLbl = wFLXGElement.ImeMaska.Trim
        If NazivZaLbl = "" Then NazivZaLbl = wFLXGElement.Naslov.Trim

        With NovLabel
            .Width = SirinaZaLbl
            .Left = ctrlElem.Left - 2 - SirinaZaLbl
            .Top = ctrlElem.Top
            .Text = NazivZaLbl
            wPanel.Controls.Add(NovLabel)
        End With
    End Sub

    ''' <summary>
    ''' Same layout as CistoNacrtajElement plus an optional second control of the same size to the
    ''' right of the first, Pole2Off pixels away or 3 when Pole2Off is 0; e.g. PozX 150, Sirina 100
    ''' and Pole2Off 0 on a Range period put it at x 253.
    ''' </summary>
    Private Sub CistoNacrtajElementPole2(ByVal ctrlElem As Control, ByVal wPanel As Panel, ByVal wFLXGElement As FLXGElement, ByVal ctrlDodElem As Control)
        Dim NovLabel As New Label
        Dim NazivZaLbl As String
        Dim SirinaZaLbl As Integer = 100
        Dim OffsetP2 As Integer


        With ctrlElem
            .Location = New Drawing.Point(wFLXGElement.PozX, wFLXGElement.PozY)
            .Size = New Size(wFLXGElement.Sirina, wFLXGElement.Visina)
        End With
        wPanel.Controls.Add(ctrlElem)

        If wFLXGElement.LblSirina > 0 Then SirinaZaLbl = wFLXGElement.LblSirina

        NazivZaLbl = wFLXGElement.ImeMaska.Trim
        If NazivZaLbl = "" Then NazivZaLbl = wFLXGElement.Naslov.Trim

        ' Without a positive Pole2Off the second control is added only for a Range period.
        If wFLXGElement.Pole2Off > 0 OrElse wFLXGElement.TipDatOpseg = DatVre.TipDatOpseg.Range Then
            OffsetP2 = wFLXGElement.Pole2Off
            If OffsetP2 = 0 Then OffsetP2 = 3
            With ctrlDodElem
                .Location = New Drawing.Point(wFLXGElement.PozX + wFLXGElement.Sirina + OffsetP2, wFLXGElement.PozY)
                .Size = ctrlElem.Size
                wPanel.Controls.Add(ctrlDodElem)
            End With
        End If

        With NovLabel
            .Width = SirinaZaLbl
            .Left = ctrlElem.Left - 2 - SirinaZaLbl
            .Top = ctrlElem.Top
            .Text = NazivZaLbl
            wPanel.Controls.Add(NovLabel)
        End With
    End Sub
    ''' <summary>
    ''' Fills a grouping combo from ListaImeId: each item's code is the id and its shown name comes
    ''' from NajdiID_Elem, falling back to the id itself. The blank first item means no grouping,
    ''' and DajFilter_i_Grp skips it because its code and name are empty.
    ''' </summary>
    Private Sub NacrtajGrpElement(ByVal wPanel As Panel, ByVal wFLXGElement As FLXGElement, ByVal dsOrig As DataSet, ByVal FLXGDef As FLXGDefinicija)
        Dim aNiza() As String
        Dim j As Integer

        Dim lstKontrol As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False, 20)
        Dim NovAtr As AtrKontrola

        Dim s As String
        Dim kolku As Integer
        Dim sNeShortenedString As String

        CistoNacrtajElement(lstKontrol, wPanel, wFLXGElement)

        ' Auto-refresh elements ask for a report on each selection change through
        ' Lst_SelectedIndexChanged.
        If wFLXGElement.AutoRefresh Then AddHandler lstKontrol.SelectedIndexChanged, AddressOf Lst_SelectedIndexChanged

        s = wFLXGElement.ListaImeId

        aNiza = s.Split(","c)
        If aNiza Is Nothing Then kolku = 0 Else kolku = aNiza.Length
        lstKontrol.Dodaj("", "")
        For j = 0 To kolku - 1
            s = aNiza(j)
            sNeShortenedString = NajdiID_Elem(s, FLXGDef.FLXGElem)
            If sNeShortenedString = "" Then sNeShortenedString = s
            lstKontrol.Dodaj(s, sNeShortenedString)
        Next
        With NovAtr
            .KakvaKontr = KakvaKontrola.Grupiranje
            .IdKontr = wFLXGElement.Elem_ID
            .KojTip = wFLXGElement.KojTip
            .FormulaTek = wFLXGElement.FormulaTek
        End With
        ' The Grupiranje kind makes DajFilter_i_Grp add the selected code to the grouping list.
        lstKontrol.Tag = NovAtr
    End Sub
    ''' <summary>
    ''' Builds an ordering combo the same way NacrtajGrpElement builds a grouping one; only the
    ''' Podreduvanje kind in the tag differs, which sends the selected code to the ordering list.
    ''' </summary>
    Private Sub NacrtajPodrElement(ByVal wPanel As Panel, ByVal wFLXGElement As FLXGElement, ByVal dsOrig As DataSet, ByVal FLXGDef As FLXGDefinicija)
        Dim aNiza() As String
        Dim j As Integer

        Dim lstKontrol As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False, 20)
        Dim NovAtr As AtrKontrola

        Dim s As String
        Dim kolku As Integer
        Dim sNeShortenedString As String

        CistoNacrtajElement(lstKontrol, wPanel, wFLXGElement)

        If wFLXGElement.AutoRefresh Then AddHandler lstKontrol.SelectedIndexChanged, AddressOf Lst_SelectedIndexChanged

        s = wFLXGElement.ListaImeId

        aNiza = s.Split(","c)
        If aNiza Is Nothing Then kolku = 0 Else kolku = aNiza.Length
        lstKontrol.Dodaj("", "")
        For j = 0 To kolku - 1
            s = aNiza(j)
            sNeShortenedString = NajdiID_Elem(s, FLXGDef.FLXGElem)
            If sNeShortenedString = "" Then sNeShortenedString = s
            lstKontrol.Dodaj(s, sNeShortenedString)
        Next
        With NovAtr
            .KakvaKontr = KakvaKontrola.Podreduvanje
            .IdKontr = wFLXGElement.Elem_ID
            .KojTip = wFLXGElement.KojTip
            .FormulaTek = wFLXGElement.FormulaTek
        End With
        lstKontrol.Tag = NovAtr
    End Sub

    ''' <summary>
    ''' txtPocDatum holds the start date and txtKrDatum the second field; OdrDatFilter later reads
    ''' both boxes when it builds the date condition.
    ''' </summary>
    Private Sub NacrtajPeriodElement(ByVal wPanel As Panel, ByVal wFLXGElement As FLXGElement, ByVal FLXGDef As FLXGDefinicija)
        CistoNacrtajElementPole2(txtPocDatum, wPanel, wFLXGElement, txtKrDatum)
        bImaDatumOd = True
        If wFLXGElement.TipDatOpseg = DatVre.TipDatOpseg.Range Then bImaDatumDo = True
    End Sub
    ''' <summary>
    ''' Fills a filter combo with the distinct values of column Elem_ID in the first table of
    ''' dsOrig. Codes are the 1-based positions "1", "2" and so on, names are the values as text,
    ''' and the filter expression uses the name.
    ''' </summary>
    Private Sub NacrtajFilterElement(ByVal wPanel As Panel, ByVal wFLXGElement As FLXGElement, ByVal dsOrig As DataSet, ByVal FLXGDef As FLXGDefinicija)
        Dim j As Integer
        Dim lstKontrol As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False, 20)
        Dim NovAtr As AtrKontrola

        Dim s As String
        Dim kolku As Integer
        Dim k As Integer

        CistoNacrtajElement(lstKontrol, wPanel, wFLXGElement)

        If wFLXGElement.AutoRefresh Then AddHandler lstKontrol.SelectedIndexChanged, AddressOf Lst_SelectedIndexChanged

        'od originalniot dataset napravi DataTable so UNIKATNI vrednosti od ovaa kolona:
        'soodvetniot SELECT DISTINCT elemid IzTabele
        Dim MojDT As DataTable = dsOrig.Tables(0)
        Dim dtDist As DataTable
        dtDist = SelectDistinct(MojDT, New String() {wFLXGElement.Elem_ID})

        ' With no rows the combo stays on the panel empty, and the method returns before it sets
        ' the Tag.
        If dtDist.Rows Is Nothing Then Exit Sub
        kolku = dtDist.Rows.Count
        If kolku <= 0 Then Exit Sub

        lstKontrol.Dodaj("", "")
        For j = 0 To kolku - 1
            ' e.g. distinct values A and B give the items ("1","A") and ("2","B") after the blank
            ' item.
            k = j + 1
            s = k.ToString
            lstKontrol.Dodaj(s, ObjVoStr(dtDist.Rows(j).Item(0)))
        Next

        With NovAtr
            .IdKontr = wFLXGElement.Elem_ID
            .KakvaKontr = KakvaKontrola.Filter
            .KojTip = wFLXGElement.KojTip
            .FormulaTek = wFLXGElement.FormulaTek
        End With


        lstKontrol.Tag = NovAtr


    End Sub

    ''' <summary>
    ''' The fixed Ids fix_fix_zbirno and fix_fix_opagacki are the ones FLXG_Def_Grp_Podr_Najdi
    ''' writes, so default and saved values reach these boxes through Postavi_KontrVredn.
    ''' </summary>
    Private Sub TagirajCheckBox(ByVal chkNekoj As OpstCheckBox, ByVal wIdKontr As String)
        Dim NovAtr As AtrKontrola

        With NovAtr
            .KakvaKontr = KakvaKontrola.Opsta
            .IdKontr = wIdKontr
            .KojTip = "B"
            .FormulaTek = ""
        End With


        chkNekoj.Tag = NovAtr
    End Sub

    Private Sub ZemiAktuelniSodrzini(ByVal dsOrig As DataSet, ByVal wFLXGElement As FLXGElement, ByVal acKOdIme() As KodIme)
        Dim MojDT As DataTable = dsOrig.Tables(0)
        Dim acMojRed() As DataRow
        acMojRed = MojDT.Select("select distinct " & wFLXGElement.Elem_ID)
    End Sub

    ''' <summary>
    ''' The button raises the event directly, without the MozeEventi check and without moving focus.
    ''' </summary>
    Private Sub btnPrikazi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrikazi.Click
        CistoJaviBaraIzvestaj()
    End Sub
    ''' <summary>
    ''' DoEvents lets the combo finish handling its selection change before focus moves to the park
    ''' box.
    ''' </summary>
    Private Sub JaviBaraIzvestaj(ByVal wLst As OpstSifComboBox)
        System.Windows.Forms.Application.DoEvents()
        Park_i_Javi()
    End Sub
    Private Sub CistoJaviBaraIzvestaj()
        RaiseEvent BaraIzvestaj()
    End Sub
    ''' <summary>
    ''' Moves focus onto txtPark and lets pending messages, including those from the focus change,
    ''' run before BaraIzvestaj is raised.
    ''' </summary>
    Private Sub Park_i_Javi()
        If Not MozeEventi Then Exit Sub
        txtPark.Focus()
        System.Windows.Forms.Application.DoEvents()
        CistoJaviBaraIzvestaj()
    End Sub
    ''' <summary>
    ''' Matches the trimmed, upper-cased code, so " combo " maps to ComboBox; any other text falls
    ''' through the Select and the function returns the enum's default value, RadioButtonGroup.
    ''' </summary>
    Public Shared Function VoFLXG_Kontrola(ByVal wFLXG_UI_Kontrola As String) As FLXG_Kontroli
        wFLXG_UI_Kontrola = ObjVoStr(wFLXG_UI_Kontrola).Trim.ToUpper

        Select Case wFLXG_UI_Kontrola
            Case "CLBOX"
                Return FLXG_Kontroli.CheckListBox
            Case "RBTN"
                Return FLXG_Kontroli.RadioButtonGroup
            Case "CHBOX"
                Return FLXG_Kontroli.CheckBox
            Case "COMBO"
                Return FLXG_Kontroli.ComboBox
        End Select
    End Function

    ''' <summary>
    ''' Case-insensitive search on Elem_ID; the first match returns its trimmed ImeMaska, or its
    ''' trimmed Naslov when ImeMaska is blank. Returns "" when the array is Nothing or no id
    ''' matches, and the callers then show the id itself.
    ''' </summary>
    Private Shared Function NajdiID_Elem(ByVal wKluc As String, ByVal acFLXGElem() As FLXGElement) As String
        Dim j As Integer
        Dim kolku As Integer
        Dim k As Integer

        If acFLXGElem Is Nothing Then Return ""

        kolku = acFLXGElem.Length
        wKluc = wKluc.ToUpper
        For j = 0 To kolku - 1
            k = j
            If acFLXGElem(k).Elem_ID.ToUpper = wKluc Then
                If ObjVoStr(acFLXGElem(k).ImeMaska).Trim <> "" Then
                    Return acFLXGElem(k).ImeMaska.Trim
                Else
                    Return ObjVoStr(acFLXGElem(k).Naslov).Trim
                End If
            End If
        Next
        Return ""
    End Function

    Public Property Panelot() As Panel
        Get
            Return bPanel
        End Get
        Set(ByVal Value As Panel)
            bPanel = Value
        End Set
    End Property
    ''' <summary>
    ''' DatumOd and DatumDo read and write the date boxes directly, whether or not the period
    ''' element was drawn.
    ''' </summary>
    Public Property DatumOd() As Date
        Get
            Return txtPocDatum.Value
        End Get
        Set(ByVal Value As Date)
            txtPocDatum.Value = Value
        End Set
    End Property
    Public Property DatumDo() As Date
        Get
            Return txtKrDatum.Value
        End Get
        Set(ByVal Value As Date)
            txtKrDatum.Value = Value
        End Set
    End Property

    Public ReadOnly Property ImaDatumOd() As Boolean
        Get
            Return bImaDatumOd
        End Get
    End Property

    Public ReadOnly Property ImaDatumDo() As Boolean
        Get
            Return bImaDatumDo
        End Get
    End Property

    ''' <summary>
    ''' Walks MojContainer's controls and turns tagged combo selections into strings: filter values
    ''' go to wMasterFilter joined by " and ", grouping codes to wGrupiranje joined by commas, and
    ''' ordering codes to wPodreduvanje. wFilter and wMasterFilter are only appended to, so the
    ''' caller sets their starting text; the function always returns True.
    ''' </summary>
    Public Function DajFilter_i_Grp(ByVal wPrvVlez As Boolean, ByVal MojContainer As Control, ByRef wFilter As String, ByRef wGrupiranje As String, ByRef wMasterFilter As String, ByRef wPodreduvanje As String, ByRef wDetalniRediciGrupa As String, ByVal wTipDatOpseg As DatVre.TipDatOpseg, ByVal wOpisDat As String) As Boolean
        Dim wKontrola As Control
        ' Hold the trimmed grouping and ordering codes seen in this call; each array has room for
        ' 101 entries, indexes 0 to 100.
        Dim Grupiranje2() As String = New String(100) {}
        Dim Grupiranje3() As String = New String(100) {}
        Dim GrupiranjeCount2 As Integer
        Dim GrupiranjeCount3 As Integer
        Dim wDodaj As String
        Dim i As Integer
        Dim sTipKontrola As String
        Dim NovAtr As AtrKontrola
        Dim lst As OpstSifComboBox

        ' Each call, recursive ones included, starts these two outputs from empty, and the arrays
        ' above are local, so the check that drops grouped columns from the ordering compares only
        ' controls within one container.
        wGrupiranje = ""
        wPodreduvanje = ""

        ' The date condition is added only when wPrvVlez is True, so the recursive calls, which
        ' pass False, do not repeat it; it also needs a column name in wOpisDat and a period type
        ' other than None.
        If wPrvVlez AndAlso
        wOpisDat <> "" AndAlso
        wTipDatOpseg <> DatVre.TipDatOpseg.None Then
            If wMasterFilter = "" Then
            Else
                wMasterFilter = wMasterFilter & " and "
            End If
            wMasterFilter = wMasterFilter & OdrDatFilter(wTipDatOpseg, wOpisDat)
        End If


        GrupiranjeCount2 = 0
        GrupiranjeCount3 = 0

        ' wDetalniRediciGrupa is "N" when chkZbirno is checked and "D" otherwise.
        If chkZbirno.Checked Then wDetalniRediciGrupa = "N" Else wDetalniRediciGrupa = "D"

        For Each wKontrola In MojContainer.Controls
            sTipKontrola = wKontrola.GetType.Name
            ' Type names are compared exactly, so a subclass of Panel or GroupBox under another
            ' name is not searched.
            If sTipKontrola = "GroupBox" _
                OrElse sTipKontrola = "OpstMaskTabPage" _
                OrElse sTipKontrola = "OpstEdenTabPage" _
                OrElse sTipKontrola = "TabControl" _
                OrElse sTipKontrola = "Panel" Then
                DajFilter_i_Grp(False, wKontrola, wFilter, wGrupiranje, wMasterFilter, wPodreduvanje, wDetalniRediciGrupa, wTipDatOpseg, wOpisDat)
            ElseIf sTipKontrola = "Button" Then
            Else
                ' An exception for one control is swallowed and the walk goes on with the next
                ' control.
                Try
                    If TypeOf wKontrola Is OpstSifComboBox Then
                        lst = CType(wKontrola, OpstSifComboBox)

                        ' The blank first item has an empty code and name, so a combo left on it
                        ' adds nothing.
                        If lst.SelektiranaSifra.Trim <> "" _
                        AndAlso lst.SelektiranoIme.Trim <> "" Then
                            NovAtr = wKontrola.Tag
                            If NovAtr.KakvaKontr = KakvaKontrola.Filter Then
                                If NovAtr.KojTip = "N" Then wDodaj = "" Else wDodaj = "'"
                                If True OrElse ObjVoStr(NovAtr.FormulaTek).Trim <> "" Then
                                    If wMasterFilter = "" Then
                                    Else
                                        wMasterFilter = wMasterFilter & " and "
                                    End If

                                    ' e.g. IdKontr Grad, a KojTip other than "N" and the selected
                                    ' name A'B give Grad = 'A''B'; with KojTip "N" the value is
                                    ' written without quotes. The name is used rather than the
                                    ' code because filter codes are only positions.
                                    wMasterFilter = wMasterFilter & NovAtr.IdKontr & " = " & wDodaj & lst.SelektiranoIme.Trim.Replace("'", "''") & wDodaj
                                Else
                                    If wFilter = "" Then
                                    Else
                                        wFilter = wFilter & " and "
                                    End If

                                    wFilter = wFilter & NovAtr.IdKontr & " = " & wDodaj & lst.SelektiranoIme.Trim.Replace("'", "''") & wDodaj
                                End If

                            ElseIf NovAtr.KakvaKontr = KakvaKontrola.Grupiranje Then
                                If wGrupiranje = "" Then
                                Else
                                    wGrupiranje = wGrupiranje & ","
                                End If

                                ' The untrimmed code goes into wGrupiranje, while the trimmed copy
                                ' in Grupiranje2 serves the ordering check below.
                                wGrupiranje = wGrupiranje & lst.SelektiranaSifra
                                GrupiranjeCount2 = GrupiranjeCount2 + 1
                                Grupiranje2(GrupiranjeCount2 - 1) = lst.SelektiranaSifra.Trim
                            ElseIf NovAtr.KakvaKontr = KakvaKontrola.Podreduvanje Then
                                GrupiranjeCount3 = GrupiranjeCount3 + 1
                                Grupiranje3(GrupiranjeCount3 - 1) = lst.SelektiranaSifra.Trim
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next


        ' An ordering column is dropped when it is also a grouping column, and " DESC" follows
        ' each kept column when chkOpagacki is checked; e.g. grouping Grad with ordering Grad and
        ' Iznos gives wPodreduvanje "Iznos DESC".
        If GrupiranjeCount3 > 0 Then wPodreduvanje = ""
        For i = 0 To GrupiranjeCount3 - 1
            If Array.IndexOf(Grupiranje2, Grupiranje3(i)) < 0 Then
                If wPodreduvanje = "" Then
                Else
                    wPodreduvanje = wPodreduvanje & ","
                End If
                wPodreduvanje = wPodreduvanje & Grupiranje3(i)
                If chkOpagacki.Checked Then wPodreduvanje = wPodreduvanje & " DESC"
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Wired only to combos whose element has AutoRefresh set.
    ''' </summary>
    Private Sub Lst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lst As OpstSifComboBox = sender
        JaviBaraIzvestaj(lst)
    End Sub
    ''' <summary>
    ''' Both check boxes ask for a report on each change once drawing is done.
    ''' </summary>
    Private Sub chkZbirno_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZbirno.CheckedChanged
        Park_i_Javi()
    End Sub

    Private Sub chkOpagacki_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOpagacki.CheckedChanged
        Park_i_Javi()
    End Sub
    ''' <summary>
    ''' Appends one KontrVredn for each combo (selected code) and each check box (checked state)
    ''' under MojContainer, recursing into containers as DajFilter_i_Grp does. wKolku is both the
    ''' count so far and the next index, so pass 0 with a Nothing or empty array, or the length of
    ''' an array being extended.
    ''' </summary>
    Public Sub DajKontrVredn(ByVal MojContainer As Control, ByRef acKontrVredn() As KontrVredn, ByRef wKolku As Integer)
        Dim wKontrola As Control
        Dim sTipKontrola As String
        Dim NovAtr As AtrKontrola
        Dim NovProtok As KontrVredn

        For Each wKontrola In MojContainer.Controls
            sTipKontrola = wKontrola.GetType.Name
            If sTipKontrola = "GroupBox" _
                OrElse sTipKontrola = "OpstMaskTabPage" _
                OrElse sTipKontrola = "OpstEdenTabPage" _
                OrElse sTipKontrola = "TabControl" _
                OrElse sTipKontrola = "Panel" Then
                DajKontrVredn(wKontrola, acKontrVredn, wKolku)
            ElseIf sTipKontrola = "Button" Then
            Else
                Try
                    If TypeOf wKontrola Is OpstSifComboBox Then
                        With CType(wKontrola, OpstSifComboBox)
                            NovAtr = wKontrola.Tag
                            With NovProtok
                                .IdKontr = NovAtr.IdKontr
                                ' For filter combos the code is the value's position in the
                                ' distinct list, so a restore picks the same value only while the
                                ' data gives its distinct values in the same order.
                                .SodrzinaTekst = CType(wKontrola, OpstSifComboBox).SelektiranaSifra
                            End With
                            ' The array grows by one element per control.
                            ReDim Preserve acKontrVredn(wKolku)
                            acKontrVredn(wKolku) = NovProtok
                            wKolku = wKolku + 1
                        End With
                    ElseIf TypeOf wKontrola Is OpstCheckBox Then
                        With CType(wKontrola, OpstCheckBox)
                            NovAtr = wKontrola.Tag
                            With NovProtok
                                .IdKontr = NovAtr.IdKontr
                                .SodrzinaBool = CType(wKontrola, OpstCheckBox).Checked
                            End With
                            ReDim Preserve acKontrVredn(wKolku)
                            acKontrVredn(wKolku) = NovProtok
                            wKolku = wKolku + 1
                        End With
                    End If
                Catch ex As Exception
                    ' An error here is shown to the user, and the walk continues with the next
                    ' control.
                    MsgBox(ex.Message)
                End Try
            End If
        Next

    End Sub
    ''' <summary>
    ''' Sets each combo and check box under MojContainer from the entry with the same IdKontr;
    ''' controls without a matching entry keep their current value, and a Nothing array leaves
    ''' everything as it is.
    ''' </summary>
    Private Sub Postavi_KontrVredn(ByVal MojContainer As Control, ByVal acKontrVredn() As KontrVredn)
        Dim wKontrola As Control
        Dim sTipKontrola As String
        Dim NovAtr As AtrKontrola
        Dim nProtok As KontrVredn

        If acKontrVredn Is Nothing Then Exit Sub

        For Each wKontrola In MojContainer.Controls
            sTipKontrola = wKontrola.GetType.Name
            If sTipKontrola = "GroupBox" _
                OrElse sTipKontrola = "OpstMaskTabPage" _
                OrElse sTipKontrola = "OpstEdenTabPage" _
                OrElse sTipKontrola = "TabControl" _
                OrElse sTipKontrola = "Panel" Then
                Postavi_KontrVredn(wKontrola, acKontrVredn)
            ElseIf sTipKontrola = "Button" Then
            Else
                Try
                    If TypeOf wKontrola Is OpstSifComboBox Then
                        With CType(wKontrola, OpstSifComboBox)
                            NovAtr = wKontrola.Tag
                            If NajdiKontrVredn(NovAtr.IdKontr, acKontrVredn, nProtok) Then
                                ' The stored code is trimmed before it is passed to
                                ' OdberiZapisTocnaSifra.
                                .OdberiZapisTocnaSifra(nProtok.SodrzinaTekst.Trim)
                            End If
                        End With
                    ElseIf TypeOf wKontrola Is OpstCheckBox Then
                        With CType(wKontrola, OpstCheckBox)
                            NovAtr = wKontrola.Tag
                            If NajdiKontrVredn(NovAtr.IdKontr, acKontrVredn, nProtok) Then
                                .Checked = nProtok.SodrzinaBool
                            End If
                        End With
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        Next

    End Sub
    ''' <summary>
    ''' Linear search that copies the first entry whose IdKontr equals wIdKontr into cKontrVredn, so
    ''' with duplicate Ids the earliest entry wins; on False cKontrVredn is left unchanged.
    ''' </summary>
    Private Function NajdiKontrVredn(ByVal wIdKontr As String, ByVal acKontrVredn() As KontrVredn, ByRef cKontrVredn As KontrVredn) As Boolean
        Dim j As Integer
        Dim kolku As Integer = acKontrVredn.Length

        For j = 0 To kolku - 1
            If acKontrVredn(j).IdKontr = wIdKontr Then
                cKontrVredn = acKontrVredn(j)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Builds a condition on column wOpisDat with dates formatted by VoSqlDat inside single quotes:
    ''' Range bounds it by both boxes, e.g. Datum &gt;= '&lt;start&gt;' and Datum &lt;=
    ''' '&lt;end&gt;', every other type compares against txtPocDatum only, and None gives an empty
    ''' string.
    ''' </summary>
    Private Function OdrDatFilter(ByVal wTipDatOpseg As DatVre.TipDatOpseg, ByVal wOpisDat As String) As String
        Dim wApos As String
        wApos = "'"
        If wTipDatOpseg = DatVre.TipDatOpseg.Range Then
            Return wOpisDat & " >= " & wApos & VoSqlDat(txtPocDatum.Value) & wApos & " and " & wOpisDat & " <= " & wApos & VoSqlDat(txtKrDatum.Value) & wApos
        ElseIf wTipDatOpseg = DatVre.TipDatOpseg.GreaterEqual Then
            Return wOpisDat & " >= " & wApos & VoSqlDat(txtPocDatum.Value) & wApos
        ElseIf wTipDatOpseg = DatVre.TipDatOpseg.LessEqual Then
            Return wOpisDat & " <= " & wApos & VoSqlDat(txtPocDatum.Value) & wApos
        ElseIf wTipDatOpseg = DatVre.TipDatOpseg.GreaterThan Then
            Return wOpisDat & " > " & wApos & VoSqlDat(txtPocDatum.Value) & wApos
        ElseIf wTipDatOpseg = DatVre.TipDatOpseg.LessThan Then
            Return wOpisDat & " < " & wApos & VoSqlDat(txtPocDatum.Value) & wApos
        ElseIf wTipDatOpseg = DatVre.TipDatOpseg.Equal Then
            Return wOpisDat & " = " & wApos & VoSqlDat(txtPocDatum.Value) & wApos
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Appends default entries from the definition to bFLXG_KontrVredn. For grouping only the first
    ''' element with FLXG_Elem_Ima counts: FLXG_DefZbiren adds fix_fix_zbirno = True, and a
    ''' non-empty FLXG_DefId adds that element's Elem_ID with FLXG_DefId as the combo code. Ordering
    ''' works the same way, with FLXG_DefRastecki adding fix_fix_opagacki = False for ascending
    ''' order.
    ''' </summary>
    Public Shared Sub FLXG_Def_Grp_Podr_Najdi(ByVal wFLXGDef As FLXGDefinicija, ByRef bFLXG_KontrVredn() As KontrVredn)
        Dim i As Integer
        Dim j As Integer
        Dim acMatrGrp() As FLXGElement
        Dim acMatrPodr() As FLXGElement
        Dim wKolku As Integer
        Dim KolkuPrv As Integer

        acMatrGrp = wFLXGDef.FLXGGrp
        wKolku = 0
        If Not acMatrGrp Is Nothing Then wKolku = acMatrGrp.Length
        KolkuPrv = 0
        ' A Nothing input becomes an empty array; existing entries are kept and new ones go after
        ' them.
        If bFLXG_KontrVredn Is Nothing Then
            ReDim bFLXG_KontrVredn(-1)
        Else
            KolkuPrv = bFLXG_KontrVredn.Length
        End If

        ' e.g. an empty start and a first present grouping element with FLXG_DefZbiren set and
        ' FLXG_DefId Grad give two entries: fix_fix_zbirno = True, then the element's Elem_ID with
        ' code Grad.
        For i = 0 To wKolku - 1
            j = i
            If acMatrGrp(j).FLXG_Elem_Ima Then
                If acMatrGrp(j).FLXG_DefZbiren Then
                    KolkuPrv = KolkuPrv + 1
                    ReDim Preserve bFLXG_KontrVredn(KolkuPrv - 1)
                    With bFLXG_KontrVredn(KolkuPrv - 1)
                        .IdKontr = "fix_fix_zbirno"
                        .SodrzinaBool = True
                    End With
                End If
                ' An empty FLXG_DefId still ends the search, after any summary entry was added.
                If acMatrGrp(j).FLXG_DefId = "" Then Exit For
                KolkuPrv = KolkuPrv + 1
                ReDim Preserve bFLXG_KontrVredn(KolkuPrv - 1)

                With bFLXG_KontrVredn(KolkuPrv - 1)
                    .IdKontr = acMatrGrp(i).Elem_ID
                    ' FLXG_DefId must equal one of the ids in that element's ListaImeId to match a
                    ' combo code when Postavi_KontrVredn restores it.
                    .SodrzinaTekst = acMatrGrp(j).FLXG_DefId
                End With
                Exit For
            End If
        Next

        acMatrPodr = wFLXGDef.FLXGPodr
        wKolku = 0
        If Not acMatrPodr Is Nothing Then wKolku = acMatrPodr.Length

        For i = 0 To wKolku - 1
            j = i
            If acMatrPodr(j).FLXG_Elem_Ima Then
                If acMatrPodr(j).FLXG_DefRastecki Then
                    KolkuPrv = KolkuPrv + 1
                    ReDim Preserve bFLXG_KontrVredn(KolkuPrv - 1)

                    With bFLXG_KontrVredn(KolkuPrv - 1)
                        .IdKontr = "fix_fix_opagacki"
                        .SodrzinaBool = False
                    End With
                End If
                If acMatrPodr(j).FLXG_DefId = "" Then Exit For
                KolkuPrv = KolkuPrv + 1
                ReDim Preserve bFLXG_KontrVredn(KolkuPrv - 1)


                With bFLXG_KontrVredn(KolkuPrv - 1)
                    .IdKontr = acMatrPodr(i).Elem_ID
                    .SodrzinaTekst = acMatrPodr(j).FLXG_DefId
                End With
                Exit For
            End If
        Next

        ' An array that ends with no entries, given or added, is returned as Nothing, which
        ' Postavi_KontrVredn treats as nothing to restore.
        If KolkuPrv <= 0 Then
            bFLXG_KontrVredn = Nothing
        End If
    End Sub
End Class
