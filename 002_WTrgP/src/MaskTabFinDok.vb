' Shows one financial document of a foreign-currency calculation as a tab page. It copies each
' edited field into the shared BazaFinDok object on Validated, and it refills the fields from that
' object when its DodeliOdObj event fires. The kind in VidDok ("M", "U", "C", "D") chooses the tab
' title and decides which tax, currency and extra fields are drawn. For kind "C" only, a
' two-column grid of rows is synchronised with MojFinDok.DevCar. DodeliStavki loads the grid and
' ProveriStavki writes it back.
Imports System.Data.OleDb
Public Class MaskTabFinDok
    Inherits OpstMaskTabPage

    ''' <summary>
    ''' True while one of the grid's editor boxes has focus. Pole_Enter1 sets it and Pole_Enter
    ''' clears it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Makes MaskTabFinDok_Enter start the grid only on the first entry into the tab.
    ''' </summary>
    Dim bVlezeEdnasManageGrid As Boolean = False
    ''' <summary>
    ''' One error provider is shared by every code and text field built below.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblSifOE As New Label, lblImeOrg As New Label, lblSifDok As New Label
    Private lblImeDok As New Label, lblBrDok As New Label, lblImePodTip As New Label
    Private lblExtBrDok As New Label, lblBrNal As New Label, lblDrNal As New Label
    Private lblKto As New Label, lblImeKto As New Label, lblSifKom As New Label
    Private lblImeKom As New Label, lblDatDok As New Label, lblRok As New Label
    Private lblIznos As New Label, lblDatDosp As New Label, lblOpis As New Label
    Private lblPodTip As New Label, lblDDV1 As New Label, lblDDV2 As New Label
    Private lblNeodanocen As New Label, lblOsnovica As New Label, lblOsn1 As New Label, lblOsn2 As New Label, lblND As New Label
    Private lblSifVal As New Label, lblImeVal As New Label, lblKurs As New Label
    ''' <summary>
    ''' Each code field is paired with the label that shows the name for its code. The form and
    ''' DodeliOdObj write to these labels.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, GreskaProv)
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtExtBrDok As New StrTextBox(25, "", True, GreskaProv)
    Private WithEvents txtRok As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatDosp As New DatumTextBox
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtDDV1 As New NumTextBox
    Private WithEvents txtDDV2 As New NumTextBox

    Private WithEvents txtBezDanok As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox(HorizontalAlignment.Right, "+0")
    Private WithEvents txtPodTip As New StrTextBox(1, "12", True, Nothing)
    Private lblCarOsn As New Label
    Private lblDodCarOsn As New Label
    Private WithEvents txtCarOsn As New StrTextBox(1, "DN", True, Nothing) 'Dodadeno 15 11 2005
    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox
    ''' <summary>
    ''' Sign taken from the document type in txtSifDok_Validated (-1 when bTDPlusMinus is "-"). It
    ''' is applied to amounts only when Sifra_DokDK is "132".
    ''' </summary>
    Private iZnak As Integer = 1
    ''' <summary>
    ''' Journal number remembered from MojFinDok after the document type is validated. DodeliOdObj
    ''' shows it when the object's own Broj_Nal is 0.
    ''' </summary>
    Private iBrNal As Integer
    ''' <summary>
    ''' Buffers that CuvajIminja fills and VratiIminja writes back.
    ''' </summary>
    Private sIOE, sIDok, sIKom, sIKto, TekKto As String
    ''' <summary>
    ''' Read once when the tab is constructed. "D" draws the subtype field for kind "D" and makes
    ''' DodeliOdObj load it from SlobText.
    ''' </summary>
    Private PodTipDali As String = TekParam.ZemiStr("DevKalk_PodTip").Trim
    Private WithEvents bMojTabCel As TabControl
    Private WithEvents txtOpisSt As New OpstTextBox
    Private WithEvents txtIznosSt As New NumTextBox(HorizontalAlignment.Right, "+0")
    Private WithEvents MojFinDok As BazaFinDok
    Private WithEvents bVoForma As MaskOpst
    Private WithEvents lstStavki As NasLstEd
    Private lblZbirStavki As New Label
    Private bGledajStavki As Boolean = False
    Private lblSifra_Div As New Label, lblImeDiv As New Label
    Private WithEvents txtSifra_Div As New TugaSifra("Divizii", 4, lblImeDiv, Nothing, True)


    ''' <summary>
    ''' AktMoznost is split on whitespace and needs at least five parts: OE code, calculation
    ''' number, currency, rate and Sifra_DokDK, in that order. Fewer parts throw an index error.
    ''' VidDok is assigned before NacrtajTab because the layout depends on it.
    ''' </summary>
    Sub New(ByVal LokObj As BazaFinDok, ByVal AktMoznost As String, ByVal VoForma As MaskOpst, ByVal MojTabCel As TabControl, ByVal PodTip As String)
        MyBase.New(LokObj, AktMoznost, VoForma, PodTip)
        VidDok = PodTip
        Dim strMoznost() As String
        strMoznost = AktMoznost.Split
        txtSifOE.Text = strMoznost(0)
        Broj_kalk = strMoznost(1)
        ValOdDevKalk = strMoznost(2)
        KursOdDevKalk = strMoznost(3)
        Sifra_DokDK = strMoznost(4)

        MojFinDok = LokObj
        bVoForma = VoForma
        bMojTabCel = MojTabCel
        NacrtajTab()
    End Sub
    ''' <summary>
    ''' Account text captured when txtKto gains focus.
    ''' </summary>
    Dim StKto As String
    ''' <summary>
    ''' Routes focus from every header field to Pole_Enter and from the grid editors to Pole_Enter1.
    ''' This keeps bGridAktiven current. NacrtajTab calls it only for kind "C", so for other kinds
    ''' the flag stays False.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtKto.Enter, AddressOf Pole_Enter
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter
        AddHandler txtKto.Enter, AddressOf Pole_Enter
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
        AddHandler txtExtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDosp.Enter, AddressOf Pole_Enter
        AddHandler txtIznos.Enter, AddressOf Pole_Enter
        AddHandler txtDDV1.Enter, AddressOf Pole_Enter
        AddHandler txtDDV2.Enter, AddressOf Pole_Enter
        AddHandler txtBezDanok.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtSifVal.Enter, AddressOf Pole_Enter
        AddHandler txtKurs.Enter, AddressOf Pole_Enter
        AddHandler txtPodTip.Enter, AddressOf Pole_Enter
        AddHandler txtCarOsn.Enter, AddressOf Pole_Enter

        AddHandler txtOpisSt.Enter, AddressOf Pole_Enter1
        AddHandler txtIznosSt.Enter, AddressOf Pole_Enter1

    End Sub


    ''' <summary>
    ''' The hosting form can ask this before navigating between records. It answers False while a
    ''' grid editor has focus, so keys used in the grid are not taken for navigation.
    ''' </summary>
    Public Function MozeTabPreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Callback registered on the grid. It re-sums the "iznos" column over rows 1 to BrojNaRedici
    ''' into decVkIznStav. For example, rows of 100 and 50 give 150. It returns True
    ''' unconditionally.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim iBrojRedici As Integer = lstStavki.BrojNaRedici
        Dim vsuma As Decimal = 0
        For i As Integer = 1 To iBrojRedici
            vsuma += Konv.TxtVoDec(lstStavki.Pole("iznos", i))

        Next
        decVkIznStav = vsuma
        Return True
    End Function

    ''' <summary>
    ''' Lays out the tab through the parent form's helpers: a group for keys, a group for partner
    ''' and dates, then ungrouped amount fields. Kinds "D" and "C" get two tax fields, with a third,
    ''' untaxed field only for "D". Every other kind gets rate and currency fields. The row grid is
    ''' created only for "C".
    ''' </summary>
    Sub NacrtajTab()
        Dim TabTeksti As String
        Select Case VidDok
            Case "M"
                TabTeksti = "m-devmat"
            Case "U"
                TabTeksti = "m-devusl"
            Case "C"
                TabTeksti = "m-cardok"
            Case Else
                TabTeksti = "m-domusl"
        End Select
        Dim FontStolbiOpis As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontStolbiData As New System.Drawing.Font(TekProm.fontTek, 10)
        With bVoForma
            .NovTabEden(TabTeksti, Me, bMojTabCel)
            .NovContainer(Me)
            .NovGroup(grboxOsn)
            .DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
            .DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
            .DodPole("m-brdok", 6, lblBrDok, txtBrDok)
            .DodPoleDesno("m-brnal", 6, lblBrNal, txtBrNal)
            .ZavrsiGroup(600)
            ' Pulls the groups up to close the gap the layout helpers leave.
            grboxOsn.Top -= 15

            .NovGroup(grboxDrPod)
            .DodPoleOpis("komint", 6, lblSifKom, txtSifKom, lblImeKom, 30)
            .DodPole("m-extbrdok", 25, lblExtBrDok, txtExtBrDok)
            .DodPole("m-datdok", 10, lblDatDok, txtDatDok)
            .DodPole("m-rok", 3, lblRok, txtRok)
            .DodPoleDesno("m-datdosp", 10, lblDatDosp, txtDatDosp)
            .ZavrsiGroup(600)
            grboxDrPod.Top -= 25

            .NovBezGroup()

            If VidDok = "D" OrElse VidDok = "U" Then
                ' The customs-base flag field appears only for kinds "D" and "U" and only when the
                ' DokCarOsn parameter is "D".
                If TekParam.DokCarOsn = "D" Then
                    .DodPoleMe("vleguva-car-osn", 2, lblCarOsn, txtCarOsn, lblDodCarOsn, "m-dod-dane")

                    lblCarOsn.Top -= 20
                    txtCarOsn.Top -= 20
                    lblDodCarOsn.Top -= 20
                End If

            End If

            If VidDok = "D" Then
                .NadoluTekMe(0.3)
            End If
            .DodPoleMe("m-iznos", 7, lblIznos, txtIznos)
            If VidDok = "D" Or VidDok = "C" Then
                .DodPoleMeDesnoTxt2Lbl(1, 8, lblIznos, txtDDV1, lblDDV1, "m-danok1", lblOsn1)
                .DodPoleMeDesnoTxt2Lbl(2, 8, lblIznos, txtDDV2, lblDDV2, "m-danok2", lblOsn2)
                If VidDok = "D" Then
                    .DodPoleMeDesnoTxt2Lbl(3, 8, lblIznos, txtBezDanok, lblNeodanocen, "m-bezdanok", lblND)
                    .DodLabelaMe("m-osnovica", lblOsnovica)
                End If

                lblOsn1.TextAlign = ContentAlignment.TopRight
                lblOsn2.TextAlign = ContentAlignment.TopRight
                lblND.TextAlign = ContentAlignment.TopRight
            Else
                .DodPoleMeDesno("m-kurs", 6, lblKurs, txtKurs)
                .DodPoleOpisMe("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 20)
            End If
            .DodPoleOpisMe("m-kto", 7, lblKto, txtKto, lblImeKto, 30)
            If VidDok = "D" AndAlso PodTipDali = "D" Then
                .DodPoleMe("pred-po-car", 2, lblPodTip, txtPodTip, lblImePodTip, "1-pred-2-po-car")
            End If

            .DodPoleMe("m-opis", 30, lblOpis, txtOpis)
            .DodPoleOpisMe("p-divizija", 4, lblSifra_Div, txtSifra_Div, lblImeDiv, 20)

            ' The organisational unit, document type and document number are marked as parts of
            ' the key.
            txtSifOE.DelOdKluc = True
            txtSifDok.DelOdKluc = True
            txtBrDok.DelOdKluc = True
            If VidDok = "C" Then
                ' The grid is placed relative to the description field, so it sits below that
                ' field whatever the earlier rows added.
                lstStavki = New NasLstEd(resTek.GetStrRob("m-stavki"), lblOpis.Left + 60, txtOpis.Top + 60, 380, 80, Nothing, True, FontStolbiOpis, FontStolbiData)
                lstStavki.MozeBrisenjeRed = True
                With lstStavki
                    .PocniCrtanje()


                    .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpisSt, 220)
                    .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznosSt, 100)
                    ' Starts the grid with one empty row ready for entry.
                    .DodajRedica()
                    .ZavrsiCrtanje()

                    .PostaviCallBackRutini(AddressOf OdiVoNovRed)

                    DodajHandleri()

                    .Pocni()
                End With
                Me.Controls.AddRange(New Control() {lstStavki, txtOpisSt, txtIznosSt})

            End If
            If VidDok = "C" Then
            End If
        End With
        txtOpisSt.MozeReadOnly = False
        txtIznosSt.MozeReadOnly = False
        ' Command buttons receive tab indexes following the grid's amount editor.
        CmdStaviNovTabIndex(txtIznosSt.TabIndex + 1)
    End Sub

    ''' <summary>
    ''' decVkIznStav is the running total of the grid amounts. decPrethSost keeps that total as it
    ''' was just after the grid was loaded.
    ''' </summary>
    Dim decVkIznStav, decPrethSost As Decimal
    ''' <summary>
    ''' Working copy of the grid rows that is later assigned to MojFinDok.DevCar.
    ''' </summary>
    Dim StavkiFak() As StavkiFakt
    ''' <summary>
    ''' Document kind passed in as PodTip. Any value other than "M", "U" or "C" gets the "m-domusl"
    ''' title and the layout of the Else branches.
    ''' </summary>
    Dim VidDok As String
    Dim Broj_kalk, ValOdDevKalk, KursOdDevKalk, Sifra_DokDK As String

    ''' <summary>
    ''' Resets the object. If the three key fields are already filled, the fields are refilled from
    ''' the object, passing the current name labels. Otherwise only the kind is recorded on the
    ''' object. The sign goes back to +1 until a document type is validated again.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojFinDok.Odnovo()
        If txtSifOE.Text <> "" And txtSifDok.Text <> "" And txtBrDok.Text <> "" Then
            MojTabFinDok_DodeliOdObj(lblImeOrg.Text, lblImeDok.Text, lblImeKom.Text, lblImeKto.Text, "", "")
        Else
            MojFinDok.TipDevKalk = VidDok
        End If

        iZnak = 1
        AktivirajPrvoPole()
    End Sub

    ''' <summary>
    ''' Focus goes to the document type when it can take it, otherwise to the partner. Currency and
    ''' rate are defaulted from the values given to the constructor only while they are still empty.
    ''' </summary>
    Public Overrides Sub AktivirajPrvoPole()
        If txtSifDok.Visible And txtSifDok.Enabled Then
            bVoForma.ActiveControl = txtSifDok
        Else
            bVoForma.ActiveControl = txtSifKom
        End If
        If txtSifVal.Text = "" Then
            txtSifVal.Text = ValOdDevKalk
        End If
        If txtKurs.Text = "" Then
            txtKurs.Text = KursOdDevKalk
        End If
    End Sub

    ''' <summary>
    ''' When the base tab raises IzbrisanTab, the amount and partner are cleared on the object.
    ''' </summary>
    Public Sub MojTabFinDok_Brisi(ByVal mojtabfindok As OpstTabPage) Handles MyBase.IzbrisanTab
        MojFinDok.Iznos = 0
        MojFinDok.Sifra_Kup = ""
    End Sub

    ''' <summary>
    ''' Handler for MojFinDok.DodeliOdObj that copies the object's properties into the fields. The
    ''' partner name is looked up again through BazaKomint.ImeDaj instead of using ImeKom.
    ''' </summary>
    Public Sub MojTabFinDok_DodeliOdObj(ByVal ImeOrg As String, ByVal ImeDok As String, ByVal ImeKom As String, ByVal ImeKto As String, ByVal ImeVal As String, ByVal ImePat As String) Handles MojFinDok.DodeliOdObj
        With MojFinDok
            txtSifOE.Text = CStr(.Sifra_OE)
            txtSifDok.Text = CStr(.Sifra_Dok)
            txtBrDok.Text = CStr(.Broj_dok)
            txtKto.Text = .Kto
            txtSifKom.Text = .Sifra_Kup
            Dim iBr As Integer = .Broj_Nal
            ' A Broj_Nal of 0 shows the journal number remembered in iBrNal instead.
            If iBr = 0 Then
                txtBrNal.Text = CStr(iBrNal)
            Else
                txtBrNal.Text = CStr(iBr)
            End If

            txtExtBrDok.Text = CStr(.Brojdok)
            txtRok.Text = CStr(.Rok)
            txtDatDok.Value = .Datum_Dok
            ' The due date is recomputed from the loaded Rok, not read from the object.
            PresmDospevanje(True)

            Dim DecDol, DecPob As Decimal
            ' Kinds "D" and "C" show domestic amounts and the other kinds show foreign-currency
            ' amounts. The debit side wins when it is non-zero. For example, Dolzi 0 and Pobaruva
            ' 300 shows 300.
            If VidDok = "D" Or VidDok = "C" Then
                DecDol = .Dolzi
                DecPob = .Pobaruva
            Else
                DecDol = .Dev_Dolzi
                DecPob = .Dev_Pobaruva
            End If
            If DecDol <> 0 Then
                txtIznos.Text = CStr(DecDol)
            Else
                txtIznos.Text = CStr(DecPob)
            End If
            txtDDV1.Text = CStr(.Danok1)
            txtDDV2.Text = CStr(.Danok2)

            txtOpis.Text = .Opis
            txtSifVal.Text = .KojaVal
            txtKurs.Text = CStr(.Kurs)

            txtSifra_Div.Text = Konv.ObjVoStr(.Sifra_Div)

            If VidDok = "D" Then PresmOsnovici()

            lblImeOrg.Text = ImeOrg
            lblImeDok.Text = ImeDok
            lblImeKom.Text = BazaKomint.ImeDaj(.Sifra_Kup)
            lblImeKto.Text = ImeKto

            If PodTipDali = "D" Then
                txtPodTip.Text = .SlobText
            End If
            If VidDok = "D" OrElse VidDok = "U" Then
                If TekParam.DokCarOsn = "D" Then
                    ' The flag is "D" exactly when the contra account is the "CAROSN" marker that
                    ' txtCarOsn_Validated writes.
                    If .Kto_Kontra.Trim = "CAROSN" Then
                        txtCarOsn.Text = "D"
                    Else
                        txtCarOsn.Text = "N"
                    End If
                End If
            End If
            ' Only a newly defined object gets the type's default account proposed.
            If .SostObj = SostDataObj.DefiniranNov Then
                VidiDefKto()
            End If
            PredlValKurs()
            .OdKojaMaska = "DK"

        End With
        If MojFinDok.TipDevKalk = "C" Then
            DodeliStavki()
        End If
    End Sub

    ''' <summary>
    ''' Copies DevCar into StavkiFak and rebuilds the grid from it. Rows with a zero amount are
    ''' skipped, and one empty row is appended for entry. The sum of the shown amounts goes into
    ''' both decVkIznStav and decPrethSost. For example, amounts 100, 0 and 40 give two rows and a
    ''' total of 140.
    ''' </summary>
    Private Sub DodeliStavki()
        decVkIznStav = 0
        Dim VkTemp As Integer
        With MojFinDok
            ' UBound is the last index, so the copy takes VkTemp + 1 elements.
            VkTemp = UBound(.DevCar)
            ReDim StavkiFak(VkTemp)
            Array.Copy(.DevCar, StavkiFak, VkTemp + 1)
        End With
        Dim str() As String
        Dim i As Integer
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        For i = 0 To VkTemp
            If MojFinDok.DevCar(i).Iznos = 0 Then Continue For
            ReDim str(1)
            str(0) = MojFinDok.DevCar(i).Opis
            str(1) = MojFinDok.DevCar(i).Iznos.ToString
            lstStavki.DodajRedica(str)
            decVkIznStav += MojFinDok.DevCar(i).Iznos
        Next
        lstStavki.DodajRedica()

        ' The grid is redrawn and started without taking focus, so loading a record leaves focus
        ' where it was.
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        decPrethSost = decVkIznStav
    End Sub

    ''' <summary>
    ''' Splits the gross amount into the parts for each rate. Each tax is divided by its rate as a
    ''' fraction to get that part's base. What is left of the amount after both bases and both taxes
    ''' goes to the untaxed field. The rates start at 18 and 5 and are passed with the document date
    ''' to BazaDDVStapki.VazeckiStapkiZaDatum.
    ''' </summary>
    Private Sub PresmOsnovici()
        Dim decOsnovica, decDan1, decDan2, decOsn1, decOsn2, decIznos As Decimal
        Dim decST1 As Decimal = 18, decST2 As Decimal = 5
        BazaDDVStapki.VazeckiStapkiZaDatum(txtDatDok.Value, decST1, decST2)

        If txtDDV1.Text.Trim <> "" Then
            decDan1 = CType(txtDDV1.Text, Decimal)
        End If
        If txtDDV2.Text.Trim <> "" Then
            decDan2 = CType(txtDDV2.Text, Decimal)
        End If
        If txtIznos.Text.Trim <> "" Then
            decIznos = CType(txtIznos.Text, Decimal)
        End If

        ' A second rate of 0 drops the second base from the formula, which also avoids dividing by
        ' zero.
        If decST2 = 0 Then
            decOsnovica = decIznos - decDan1 / (decST1 / 100) - decDan1 - decDan2
        Else
            ' Example with rates 18 and 5, amount 1000 and taxes 18 and 5. The bases are 100 and
            ' 100, so the untaxed part is 1000 - 200 - 18 - 5 = 777.
            decOsnovica = decIznos - (decDan1 / (decST1 / 100) + decDan2 / (decST2 / 100)) - decDan1 - decDan2
        End If

        ' A remainder under 10 in either direction is treated as rounding noise and set to 0.
        If Math.Abs(decOsnovica) < 10 Then decOsnovica = 0

        decOsnovica = Math.Round(decOsnovica, 2)

        txtBezDanok.Text = CType(decOsnovica, String)

        decOsn1 = Math.Round((decDan1 / (decST1 / 100)), 2)
        If decST2 = 0 Then
            decOsn2 = 0
        Else
            decOsn2 = Math.Round((decDan2 / (decST2 / 100)), 2)
        End If

        lblOsn1.Text = CType(decOsn1, String)
        lblOsn2.Text = CType(decOsn2, String)
        ' Sums the parts back for the total label. In the example that gives 18 + 5 + 100 + 100 +
        ' 777 = 1000. When the remainder was zeroed, the total differs from the entered amount by
        ' that remainder.
        decIznos = decDan1 + decDan2 + decOsn1 + decOsn2 + decOsnovica
        lblND.Text = resTek.GetStrRob("vkupno") & " " & decIznos.ToString
    End Sub

    ''' <summary>
    ''' True computes the due date as the document date plus Rok days. For example, Rok 30 puts it
    ''' 30 days after the document date. False computes Rok back from the two dates.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum Then
            txtDatDosp.Value = DateAdd(DateInterval.Day, Konv.TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            txtRok.Text = CType(DateDiff(DateInterval.Day, txtDatDok.Value, txtDatDosp.Value), String)
        End If
    End Sub

    ''' <summary>
    ''' Extra check run by the base class before saving. Only kind "C" has more to do, which is
    ''' collecting the grid rows.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If VidDok <> "C" Then
            Return True
        End If
        Return ProveriStavki()

    End Function

    ''' <summary>
    ''' Only rows whose amount is above zero are kept. They are packed to the front of StavkiFak,
    ''' and the array is trimmed to their count before it replaces DevCar. For example, rows 100, 0
    ''' and 50 keep two entries. With no grid rows at all it returns before DevCar is touched.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        Dim iBrojRedici As Integer = lstStavki.BrojNaRedici
        ReDim StavkiFak(-1)
        If iBrojRedici <= 0 Then Return True
        ReDim StavkiFak(iBrojRedici)

        Dim decBr As Decimal, iBrojac As Integer, CurrInt As Integer = -1
        For iBrojac = 0 To iBrojRedici - 1
            ' Grid fields are addressed from 1, so loop index 0 reads row 1.
            decBr = Konv.TxtVoDec(lstStavki.Pole("iznos", iBrojac + 1))
            If decBr > 0 Then
                CurrInt += 1
                StavkiFak(CurrInt).Iznos = Konv.TxtVoDec(lstStavki.Pole("iznos", iBrojac + 1))
                StavkiFak(CurrInt).Opis = lstStavki.Pole("opis", iBrojac + 1)
            End If
        Next
        ReDim Preserve StavkiFak(CurrInt)
        MojFinDok.DevCar = StavkiFak
        Return True
    End Function

    ''' <summary>
    ''' An empty document number is proposed from MojFinDok.SledenBroj when the field is entered.
    ''' </summary>
    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If txtBrDok.Text = "" Then
            txtBrDok.Text = MojFinDok.SledenBroj()
        End If
    End Sub

    ''' <summary>
    ''' The four name labels and the account text are saved first and restored afterwards. Whatever
    ''' MojFinDok does when Broj_dok and Kto are set, those fields therefore come out as they were.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        CuvajIminja()
        MojFinDok.Broj_dok = txtBrDok.Text
        MojFinDok.Kto = txtKto.Text
        VratiIminja()
    End Sub

    ''' <summary>
    ''' When empty on entry, the document type is defaulted from the parameter for this kind. A
    ''' parameter of 0 or less leaves it empty.
    ''' </summary>
    Private Sub txtSifDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Enter
        If txtSifDok.Text.Trim = "" Then
            If VidDok = "U" Then
                If TekParam.DevkTipdStrUsl > 0 Then
                    txtSifDok.Text = TekParam.DevkTipdStrUsl.ToString
                End If

            ElseIf VidDok = "D" Then
                If TekParam.DevkTipdDomFra > 0 Then
                    txtSifDok.Text = TekParam.DevkTipdDomFra.ToString
                End If
            ElseIf VidDok = "C" Then
                If TekParam.DevkTipdCarFra > 0 Then
                    txtSifDok.Text = TekParam.DevkTipdCarFra.ToString
                End If
            ElseIf VidDok = "M" Then
                If TekParam.DevkTipdMatFra > 0 Then
                    txtSifDok.Text = TekParam.DevkTipdMatFra.ToString
                End If
            End If
        End If
    End Sub
    Private Sub CuvajIminja()
        sIOE = lblImeOrg.Text
        sIDok = lblImeDok.Text
        sIKom = lblImeKom.Text
        sIKto = lblImeKto.Text
        TekKto = txtKto.Text

    End Sub

    Private Sub VratiIminja()
        lblImeOrg.Text = sIOE
        lblImeDok.Text = sIDok
        lblImeKom.Text = sIKom
        lblImeKto.Text = sIKto
        txtKto.Text = TekKto
    End Sub

    ''' <summary>
    ''' Besides the partner code, this pushes the calculation context from the constructor to the
    ''' object: calculation number, Sifra_DokDK, the Odnadvor flag and the kind.
    ''' </summary>
    Private Sub txtSifKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated
        CuvajIminja()
        txtSifKom.Text = txtSifKom.Text.Trim
        With MojFinDok
            .Sifra_Kup = txtSifKom.Text
            .Broj_kalk = Konv.TxtVoInt(Broj_kalk)
            .Sifra_DokDK = Sifra_DokDK
            .Odnadvor = "D"
            .TipDevKalk = VidDok
        End With

    End Sub


    Private Sub txtKto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Enter
        StKto = txtKto.Text
    End Sub
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        MojFinDok.Kto = txtKto.Text
    End Sub

    ''' <summary>
    ''' Reloads open rows from the database over cn and shows them through DodeliStavki.
    ''' </summary>
    Private Sub DajStavki()
        MojFinDok.PodigniOtvStavki(cn)
        DodeliStavki()
    End Sub

    ''' <summary>
    ''' A journal number that converts to 0 is shown as "0" and flagged through the shared error
    ''' provider. Any other value clears the error.
    ''' </summary>
    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        MojFinDok.Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
        If MojFinDok.Broj_Nal = 0 Then
            txtBrNal.Text = "0"

            GreskaProv.SetError(txtBrNal, resTek.GetStrRob("otvorinal"))
        Else
            GreskaProv.SetError(txtBrNal, "")
        End If
    End Sub


    Private Sub txtExtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExtBrDok.Validated
        MojFinDok.Brojdok = txtExtBrDok.Text
    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        PresmDospevanje(True)
        MojFinDok.Rok = Konv.TxtVoInt(txtRok.Text)
    End Sub
    ''' <summary>
    ''' The due date follows a changed document date, keeping Rok fixed.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        PresmDospevanje(True)
        MojFinDok.Datum_Dok = txtDatDok.Value
    End Sub
    ''' <summary>
    ''' For Sifra_DokDK "132" the amount is forced to the document type's sign. With iZnak -1, both
    ''' 250 and -250 become -250. Kind "D" then recomputes the bases before the amount is stored.
    ''' For type flag bTDTipDok "2", focus jumps to the account.
    ''' </summary>
    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        If Sifra_DokDK = "132" Then
            txtIznos.Text = CType(Math.Abs(Konv.TxtVoDec(txtIznos.Text)) * iZnak, String)
        End If
        If VidDok = "D" Then PresmOsnovici()
        MojFinDok.Iznos = Konv.TxtVoDec(txtIznos.Text)
        If MojFinDok.bTDTipDok = "2" Then
            bVoForma.ActiveControl = txtKto
        End If
    End Sub
    ''' <summary>
    ''' Uses the same sign rule and recomputation as the amount field.
    ''' </summary>
    Private Sub txtDDV1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV1.Validated
        If Sifra_DokDK = "132" Then
            txtDDV1.Text = CType(Math.Abs(CType(txtDDV1.Text, Decimal)) * iZnak, String)
        End If
        If VidDok = "D" Then
            PresmOsnovici()

        End If
        MojFinDok.Danok1 = CType(txtDDV1.Text, Decimal)
    End Sub

    Private Sub txtDDV2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV2.Validated
        If Sifra_DokDK = "132" Then
            txtDDV2.Text = CType(Math.Abs(CType(txtDDV2.Text, Decimal)) * iZnak, String)
        End If
        If VidDok = "D" Then PresmOsnovici()
        MojFinDok.Danok2 = CType(txtDDV2.Text, Decimal)
    End Sub
    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojFinDok.Opis = txtOpis.Text

    End Sub

    Private Sub txtPodTip_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodTip.Validated
        MojFinDok.SlobText = txtPodTip.Text.Trim
    End Sub
    ''' <summary>
    ''' Editing the due date recomputes Rok instead of the date.
    ''' </summary>
    Private Sub txtDatDosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDosp.Validated

        PresmDospevanje(False)
        MojFinDok.Rok = Konv.TxtVoInt(txtRok.Text)

    End Sub

    ''' <summary>
    ''' Recomputes the split, so the field always ends up holding the computed untaxed part, not the
    ''' typed value.
    ''' </summary>
    Private Sub txtBezDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBezDanok.Validated
        PresmOsnovici()

    End Sub

    ''' <summary>
    ''' Once the unit and document type are on the object, the type's flags are read back. bTDSifZa
    ''' "1" labels the partner as a customer and otherwise as a supplier. bTDPlusMinus sets iZnak.
    ''' This step also fills the default account, the document number and the remembered journal
    ''' number, then proposes currency and rate.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        With MojFinDok
            .Sifra_OE = txtSifOE.Text
            .Sifra_Dok = txtSifDok.Text

            If .bTDSifZa = "1" Then lblSifKom.Text = resTek.GetStrRob("m-kupuvac") Else lblSifKom.Text = resTek.GetStrRob("m-dobavuvac")
            If .bTDPlusMinus = "-" Then iZnak = -1 Else iZnak = 1
            VidiDefKto()
            txtBrDok.Text = .Broj_dok
            iBrNal = CInt(.Broj_Nal)
            PredlValKurs()
        End With
    End Sub
    Private Sub txtSifra_Div_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Div.Validated
        MojFinDok.Sifra_Div = txtSifra_Div.Text.Trim
    End Sub



    ''' <summary>
    ''' Takes the text of bTDKoeKto up to and including its first space. The appended space ensures
    ''' there is one. For example, "1200 4000" gives "1200 ". The value is then pushed to the object
    ''' as if the user had validated it.
    ''' </summary>
    Private Sub VidiDefKto()
        If txtKto.Text.Trim = "" Then
            Dim strKol1 As String = MojFinDok.bTDKoeKto & " "
            txtKto.Text = Mid(strKol1, 1, InStr(strKol1, " "))
            txtKto_Validated(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' For kinds "M" and "U" only, and only while the currency is empty, currency and rate are
    ''' taken from the parent calculation. The cast requires bVoForma to be a MaskDevKalk.
    ''' </summary>
    Private Sub PredlValKurs()
        If VidDok = "M" OrElse VidDok = "U" Then
            Dim MoeDevKalk As MaskDevKalk = CType(bVoForma, MaskDevKalk)
            If txtSifVal.Text.Trim = "" Then
                txtSifVal.Text = MoeDevKalk.MojDevKalk.KojaVal
                txtSifVal_Validated(Nothing, Nothing)
                txtKurs.Text = MoeDevKalk.MojDevKalk.Kurs.ToString
                txtKurs_Validated(Nothing, Nothing)
            End If
        End If

    End Sub
    ''' <summary>
    ''' F11 in the journal number opens a new journal form as an MDI child of oForm, so a journal
    ''' can be opened.
    ''' </summary>
    Private Sub txtBrNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNal.KeyDown
        If e.KeyCode = Keys.F11 Then
            Dim MojFinNal As BazaNalozi
            Dim MaskaNal As MaskNalozi
            MojFinNal = New BazaNalozi
            MaskaNal = New MaskNalozi(MojFinNal, "a-vnesnal")
            MaskaNal.MdiParent = oForm
            MaskaNal.Show()
        End If
    End Sub

    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated
        MojFinDok.KojaVal = txtSifVal.Text
    End Sub

    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojFinDok.Kurs = Konv.TxtVoDec(txtKurs.Text)
    End Sub
    ''' <summary>
    ''' Leaving the tab writes the grid rows to the object for kind "C".
    ''' </summary>
    Private Sub MaskTabFinDok_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If VidDok = "C" Then
            ProveriStavki()
        End If

    End Sub
    Private Sub txtSifVal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Enter
        PredlValKurs()
    End Sub
    Private Sub txtKurs_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Enter
        PredlValKurs()
    End Sub

    ''' <summary>
    ''' The grid is started without focus only the first time the tab is entered.
    ''' </summary>
    Private Sub MaskTabFinDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        If VidDok <> "C" Then Exit Sub
        If bVlezeEdnasManageGrid Then Exit Sub
        bVlezeEdnasManageGrid = True
        lstStavki.PocniBezFokus()
    End Sub



    ''' <summary>
    ''' For kind "M", a new object whose amount is still 0 takes the parent calculation's DevSuma
    ''' and stores it through the amount's validation.
    ''' </summary>
    Private Sub txtIznos_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Enter
        If VidDok <> "M" Then Exit Sub
        If MojFinDok.SostObj = SostDataObj.DefiniranNov AndAlso Konv.TxtVoDec(txtIznos.Text) = 0 Then
            Dim MoeDevKalk As MaskDevKalk = CType(bVoForma, MaskDevKalk)
            txtIznos.Text = MoeDevKalk.DevSuma.ToString
            txtIznos_Validated(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' "D" (in either case) marks the document by setting the contra account to "CAROSN". Anything
    ''' else clears it.
    ''' </summary>
    Private Sub txtCarOsn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCarOsn.Validated
        If txtCarOsn.Text.ToUpper = "D" Then
            MojFinDok.Kto_Kontra = "CAROSN"
        Else
            MojFinDok.Kto_Kontra = ""
        End If
    End Sub

End Class
