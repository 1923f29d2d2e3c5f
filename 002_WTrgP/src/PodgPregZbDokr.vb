' Builds and runs a parameter form for reports on grouped documents, in one of two modes chosen by
' the constructor's second argument: "Z" (summary invoices) or "D" (dispatch notes). The mode,
' kept in KojIzv, decides which fields NacrtajEkran lays out, which defaults DrugoLoad fills in,
' and which filters IzvrsiPrikaz passes on. When the form opens, DrugoLoad prefills the org unit
' and document types, sets captions, fills the sort list and then renames the controls.
' IzvrsiPrikaz joins up to three document types into a comma list. It then either prints one
' document per match or runs the overview report.
Option Explicit On 

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports WTrgP.UnvAccr


Public Class PodgPregZbDokr
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    ''' <summary>
    ''' Mode code compared against "Z" and "D" throughout. It is assigned after InitializeComponent
    ''' in the constructor.
    ''' </summary>
    Dim KojIzv As String

    Public Sub New(ByVal AktMoznost As String, ByVal wKojIzv As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        KojIzv = wKojIzv
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name combines user, mode and a fixed suffix, so each user and mode pair
        ' gets its own name, e.g. user "MK" in mode "Z" gives "MKZPregZbDok".
        Return ImeNaUserot + KojIzv + "PregZbDok"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        If KojIzv = "Z" Then
            Return "PREGLED NA ZBIRNI FAKTURI"
        ElseIf KojIzv = "D" Then
            Return "PREGLED NA ISPRATNICI"
        End If
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_fin_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev) : NovBezGroup()
        ' Only summary-invoice mode offers the two per-document print checkboxes. The
        ' CheckedChanged handlers at the end of the class keep them mutually exclusive.
        If KojIzv = "Z" Then
            DodPoleMe("prazen", 20, lblPecTovList, chPecTovList)
            DodPoleMe("prazen", 20, lblPecKomdokHrana, chPecKomDokHrana)
        End If

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        ' All three document-type fields use one lookup key, chosen by mode.
        If KojIzv = "D" Then
            DodPoleOpisMe("p-TD-ispr", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
            DodPoleOpisMe("p-TD-ispr", 6, lblTipDok2, txtTipDok2, lblImeTipDok2, 10)
            DodPoleOpisMe("p-TD-ispr", 6, lblTipDok3, txtTipDok3, lblImeTipDok3, 10)
        Else
            DodPoleOpisMe("p-TD-fra", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
            DodPoleOpisMe("p-TD-fra", 6, lblTipDok2, txtTipDok2, lblImeTipDok2, 10)
            DodPoleOpisMe("p-TD-fra", 6, lblTipDok3, txtTipDok3, lblImeTipDok3, 10)
        End If
        ' Date range: the "to" box is placed to the right of the "from" box on the same row.
        DodPoleMe("m-datdok", 8, lblOd, txtOd) : DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleOpisMe("prevoznik", 6, lblPrev, txtPrev, lblImePrev, 20)
        DodPoleOpisMe("markirani", 2, lblMarkiran, txtMarkiran, lblMarkiranOpis, 5)
        lblMarkiranOpis.Text = resTek.GetString("m-dod-dane")
        DodPoleOpisMe("m-komint", 6, lblKomint, txtKomint, lblImeKomint, 10)

        ' Mode "Z" adds sales-rep, items, signature and sort-by-carrier fields. Mode "D" adds
        ' city, the extra-code checkbox and the sort list instead.
        If KojIzv = "Z" Then
            DodPoleOpisMe(NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)
            DodPoleMe("prazen", 20, lblStavki, chStavki) : DodPoleMe("prazen", 20, lblPotpis, chPotpis)
            DodPoleMe("prazen", 20, lblPodrPoPrev, chPodrPoPrev)

        Else
            DodPoleOpisMe(NajdiOpcImeMaska("p-grad"), 4, lblGrad, txtGrad, lblImeGrad, 10)
            DodPoleMe("prazen", 20, lblPrikKDrugo1, chPrikKDrugo1)
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        End If


        ZavrsiNovBezGroup()

        ' The right panel holds the document-number range, plus title, carrier and destination
        ' text in mode "Z".
        NovContainer(pnlDesen) : NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-brdok", 8, lblBrDok, txtBrDokOd) : DodPoleMeDesnoTxt(1, 8, lblBrDok, txtBrDokDo)
        If KojIzv = "Z" Then
            NadoluTekMe(1)
            DodPoleMe("p-naslov", 25, lblNaslov, txtNaslov)
            DodPoleMe("m-imeprev", 25, lblPrevoznik, txtPrevoznik)
            DodPoleMe("m-krdest", 25, lblDest, txtDest)
        End If

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()

        Dim ImeIzv As String = ""
        ' Maps the mode to the accrual combination key: "D" stays "D" and "Z" becomes "A". Any
        ' other mode leaves ImeIzv empty and skips the prefill.
        If KojIzv = "D" Then
            ImeIzv = "D"
        ElseIf KojIzv = "Z" Then
            ImeIzv = "A"
        End If

        Dim Tipd, Tipd2, Tipd3, SOrgEd, Grpri, Grpri2 As String

        If ImeIzv <> "" Then
            ' Fills the locals by reference. Grpri and Grpri2 come back but are not used on this
            ' form.
            UnvAccr.DajAccrKombinacii(ImeIzv, SOrgEd, Tipd, Grpri, Tipd2, Grpri2, Tipd3)
            txtOrgEd.Text = SOrgEd : txtTipDok.Text = Tipd : txtTipDok2.Text = Tipd2 : txtTipDok3.Text = Tipd3
        End If


        ' Captions and defaults are set for controls of both modes, including ones the current
        ' mode did not lay out.
        ActiveControl = txtOrgEd
        chStavki.Text = resTek.GetStrRob("p-prik_ispr")
        chPotpis.Text = resTek.GetStrRob("p-prik_potp")
        chStavki.Checked = True
        chPotpis.Checked = True
        chPrikKDrugo1.Text = resTek.GetStrRob(NajdiOpcImeMaska("p-prik_kdrugo1"))
        chPodrPoPrev.Text = resTek.GetStrRob("podr-po-prev")
        txtNaslov.Text = "PREGLED PO ZBIRNI FAKTURI"
        chPecTovList.Text = resTek.GetStrRob("pec-tov-list")
        chPecKomDokHrana.Text = resTek.GetStrRob("pec-komdok-hrana")
        lstPodr.Height += 5

        ' The list is bound before the controls are renamed, so lstPodr already has its data when
        ' it becomes "olbPodr".
        PopolniListi()
        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Replaces designer names with short fixed ones. Code that looks controls up by name sees
    ''' these names after load.
    ''' </summary>
    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtPrev.Name = "tPrev"
        Me.txtMarkiran.Name = "tMarkiran"
        Me.chStavki.Name = "cStavki"
        Me.chPotpis.Name = "cPotpis"
        Me.lstPodr.Name = "olbPodr"
        Me.chPrikKDrugo1.Name = "cPrikKDrugo1"
        Me.txtPat.Name = "tPat"
        Me.txtKomint.Name = "tKomint"
        Me.txtGrad.Name = "tGrad"
        Me.chPodrPoPrev.Name = "cPodrPoPrev"
        Me.txtNaslov.Name = "tNaslov"
        Me.txtPrevoznik.Name = "tPrevoznik"
        Me.txtDest.Name = "tDest"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Index 0 is the city entry and index 1 the document entry. IzvrsiPrikaz reads only index 0,
    ''' as sort by city.
    ''' </summary>
    Private Sub PopolniListi()
        Dim alLst As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)
        With alLst
            .Add(New ArrListBox(resTek.GetStrRob("p-grad"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-dok"), ""))


        End With

        With lstPodr
            .DataSource = alLst
            .DisplayMember = "getIme" : .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)

    End Function
    Protected Overrides Sub IzvrsiPrikaz()

        ' BrTipd starts at -1 and is shared by the three DodajTipd calls below, which fill
        ' TipDokAux in field order.
        Dim PrikStavki As DaNe = DaNe.Da, TipDokAux() As String = {"", "", ""}, PrikPotpis As DaNe = DaNe.Da
        Dim Tipd As String, PrikKodDrugo1 As DaNe = DaNe.Ne
        Dim I As Integer, OeDok() As OeDokBroj, Dlzina As Integer
        Dim Podred As Podreduvanje = Podreduvanje.Nema
        Dim BrTipd As Integer = -1

        ObrZbMarkPrev.DodajTipd(txtTipDok.Text, TipDokAux, BrTipd)
        ObrZbMarkPrev.DodajTipd(txtTipDok2.Text, TipDokAux, BrTipd)
        ObrZbMarkPrev.DodajTipd(txtTipDok3.Text, TipDokAux, BrTipd)
        Tipd = TipDokAux(0)
        ' Without a first type the report cannot run, so a message keyed "VnTipDok" is shown
        ' instead.
        If Tipd = "" Then Por("VnTipDok") : Exit Sub
        ' Appends the remaining non-empty slots, e.g. slots "10", "", "12" give "10,12".
        For I = 1 To UBound(TipDokAux)
            If TipDokAux(I) <> "" Then
                Tipd += "," + TipDokAux(I)
            End If
        Next
        If chStavki.Checked = False Then PrikStavki = DaNe.Ne

        If chPotpis.Checked = False Then PrikPotpis = DaNe.Ne
        If chPrikKDrugo1.Checked = True Then PrikKodDrugo1 = DaNe.Da
        ' Sort defaults to none. In mode "Z" a checked sort-by-carrier box overrides the city sort
        ' from the list.
        If lstPodr.SelectedIndex = 0 Then Podred = Podreduvanje.PoGrad
        If KojIzv = "Z" Then
            If chPodrPoPrev.Checked = True Then Podred = Podreduvanje.PoPatnik
        End If

        ' The print checkboxes are tested in order: loading list first, then food commercial
        ' document, otherwise the overview report. Only one print path runs per call.
        If chPecTovList.Checked = True Then
            ' Fetches the matching documents into OeDok with the same filters as the report. When
            ' nothing matches, OeDok stays Nothing and nothing is printed.
            IzvMater.VratiZbDokr(txtOrgEd.Text, txtOd.Value, txtDo.Value, txtBrDokOd.Text, txtBrDokDo.Text, _
                    Tipd, txtPrev.Text, txtMarkiran.Text, "", "", txtGrad.Text, txtPat.Text, txtKomint.Text, OeDok)

            If OeDok IsNot Nothing Then
                Dlzina = UBound(OeDok)
                For I = 0 To Dlzina
                    ' Prints one loading list per document, keyed by org unit, document type and
                    ' number taken from each OeDok entry.
                    IzvMater.TovarenList(KadeIzv, OeDok(I).Sifra_OE.ToString, OeDok(I).Sifra_Dok.ToString, OeDok(I).Broj_dok.ToString, "", True, 1, DaNe.Ne, DaNe.Da)
                Next
            End If

        ElseIf chPecKomDokHrana.Checked = True Then
            IzvMater.VratiZbDokr(txtOrgEd.Text, txtOd.Value, txtDo.Value, txtBrDokOd.Text, txtBrDokDo.Text, _
                      Tipd, txtPrev.Text, txtMarkiran.Text, "", "", txtGrad.Text, txtPat.Text, txtKomint.Text, OeDok)
            If OeDok IsNot Nothing Then
                Dlzina = UBound(OeDok)
                For I = 0 To Dlzina
                    ' Prints the food commercial document for each match, using the same three
                    ' keys.
                    IzvMater.KomercDokHrana(KadeIzv, OeDok(I).Sifra_OE.ToString, OeDok(I).Sifra_Dok.ToString, OeDok(I).Broj_dok.ToString, True, 1)

                Next
            End If

        Else
            ' The overview report also gets the mode, the display flags, the sort choice and the
            ' trimmed title, carrier and destination texts.
            IzvMater.PregZbDokr(KadeIzv, _
             txtOrgEd.Text, txtOd.Value, txtDo.Value, txtBrDokOd.Text, txtBrDokDo.Text, _
             Tipd, txtPrev.Text, txtMarkiran.Text, KojIzv, PrikStavki, PrikPotpis, "", _
             "", txtGrad.Text, Podred, txtPat.Text, txtKomint.Text, PrikKodDrugo1, txtNaslov.Text.Trim, txtPrevoznik.Text.Trim, txtDest.Text.Trim, "", "")
        End If

    End Sub

    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function

    Private Sub chPecTovList_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPecTovList.CheckedChanged
        ' Checking one print option in mode "Z" clears the other, so IzvrsiPrikaz never sees both
        ' set by the user.
        If KojIzv = "Z" AndAlso chPecTovList.Checked = True Then chPecKomDokHrana.Checked = False
    End Sub

    Private Sub chPecKomDokHrana_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPecKomDokHrana.CheckedChanged
        If KojIzv = "Z" AndAlso chPecKomDokHrana.Checked = True Then chPecTovList.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Menu keys listed on the left side of the form.
        Return New String() {"a-zb-mark-prev", "a-zb-prev-form", "a-pregl-zbdok", "a-pregl-obicdokr", "a-KontrZbDok"}
    End Function
End Class
