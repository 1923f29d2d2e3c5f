' Builds and drives the extra-detail strips of a two-list entry form: each of the two item lists,
' lstStavki and lstStavki2, gets a group box of labels beneath it. The labels are filled from the
' list's current row. NacrtajDodStavki and NacrtajDodStavki2 place their boxes relative to their
' list, so each must run after that list has been sized and positioned. The Enter handlers keep
' two flags, bGridAktiven and bGridAktiven2, that record which area last took focus;
' MozePreviewNavig reads them. Entering a field of either list also resets that list's column
' widths and lot columns from work-order and warehouse settings.
Partial Public Class MaskZapPrerab
    Inherits MaskOpst
    'izvedeni polinja
#Region "Dodadeni kontroli na Masken Stil"


#End Region

    ''' <summary>
    ''' Lays out the detail strip for the first list inside its group box, then adds the box to
    ''' VoPanel; label texts come from resTek and resMat resource lookups, and values are filled
    ''' later by PrikDodPolinja.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim fontDPNaslov As New Font(TekProm.fontTek, 10)
        Dim fontDPNum As New Font(TekProm.fontTekNum, 9)

        With grboxDodStavki
            ' The box sits a fixed 123 pixels below the list's top rather than at its bottom, so
            ' changing the list height does not move it.
            .Location = New Point(5, lstStavki.Top + 123)  '(5, 285)
            .Size = New Size(900, 40)   '(940, 35)
        End With
        With lblSifTar
            .Text = resTek.GetStrRob("tarifa")
            .Location = New Point(6, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With
        With txtDSifTar
            .Location = New Point(56, 12)
            .Size = New Size(30, 18)
        End With
        With lblDDvProc
            .Text = resTek.GetStrRob("m-ProcOsn")
            .Location = New Point(104, 13)
            .Size = New Size(55, 18)
            .Font = fontDPNum
        End With
        With lblDPOsn
            .Location = New Point(164, 13)
            .Size = New Size(30, 17)
            ' BorderStyle 1 is FixedSingle, framing the value labels so they read as fields next
            ' to their AutoSize captions.
            .BorderStyle = 1
            .Font = fontDPNum
        End With
        With lblpTekSost
            .Text = resMat.GetStrRob("md-teksost")
            .Location = New Point(209, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With
        With lblTekSost
            .Location = New Point(255, 12)
            .Size = New Size(70, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With
 
        ' pglLeft shifts the price and quantity group right: with 50, the price caption lands at
        ' 335, the price value at 371 and the quantity value at 485.
        Dim pglLeft As Integer = 50
        With lblpTekCena
            .Text = resMat.GetStrRob("md-tekcena")
            .Location = New Point(285 + pglLeft, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With

        With lblTekCena
            .Location = New Point(321 + pglLeft, 12)
            .Size = New Size(60, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With

        With lblpTekKolic
            .Text = resMat.GetStrRob("md-tek-kolic")
            .Location = New Point(388 + pglLeft, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With

        ' The quantity label is positioned and sized but set hidden again afterwards, so it ends
        ' up not shown.
        lblTekKolic.Visible = True

        With lblTekKolic
            .Location = New Point(425 + pglLeft + 10, 12)
            .Size = New Size(60, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With

        lblTekKolic.Visible = False

        With lblTekCenaCinenje
            ' Placed from the price label's width, which was just set to 60, giving 380 + 50 + 60
            ' = 490.
            .Location = New Point(380 + pglLeft + lblTekCena.Width, 12)
            .Size = New Size(70, 18)
            .BorderStyle = 1
            .Font = fontDPNum
            .BackColor = Color.LightPink
            ' Only the exact string "D" shows this pink label; any other value, including empty,
            ' hides it.
            If bZapPrerabPrikCenaCinenje = "D" Then
                .Visible = True
            Else
                .Visible = False
            End If

        End With

        ' A further 60 pixels moves the value group: pglLeft becomes 110, so the document-value
        ' label spans 630 to 720 and the warehouse-value label spans 777 to 867, inside the
        ' 900-wide box.
        pglLeft = pglLeft + 60
        With lblpDokVr
            .Text = resMat.GetStrRob("md-nabvr")
            .Location = New Point(468 + pglLeft, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With

        With lblDokVr
            .Location = New Point(520 + pglLeft, 12)
            .Size = New Size(90, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With

        With lblpMagVr
            .Text = resMat.GetStrRob("md-magvr")
            .Location = New Point(618 + pglLeft, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With

        With lblMagVr
            .Location = New Point(667 + pglLeft, 12)
            .Size = New Size(90, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With
        ' The children go into the group box first and the box into the panel last, so the panel
        ' receives one finished container.
        grboxDodStavki.Controls.AddRange(New Control() {lblSifTar, txtDSifTar, _
          lblDDvProc, lblDPOsn, lblpDokVr, lblDokVr, lblpMagVr, lblMagVr, lblpTekSost, lblTekSost, _
          lblpTekCena, lblTekCena, lblTekCenaCinenje, lblpTekKolic, lblTekKolic})
        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})
    End Sub

    ''' <summary>
    ''' Mirrors NacrtajDodStavki for the second list, adding a yellow date label beside the stock
    ''' label and no quantity or pink price labels.
    ''' </summary>
    Private Sub NacrtajDodStavki2(ByVal VoPanel As Panel)
        Dim fontDPNaslov As New Font(TekProm.fontTek, 10)
        Dim fontDPNum As New Font(TekProm.fontTekNum, 9)

        With grboxDodStavki2
            ' The box is anchored to the list's bottom edge and overlaps it by 5 pixels, so it
            ' follows any change to lstStavki2's height made before this call.
            .Location = New Point(5, lstStavki2.Top + lstStavki2.Height - 5)  '(5, 285)
            .Size = New Size(900, 35)   '(940, 35)
        End With
        With lblSifTar2
            .Text = resTek.GetStrRob("tarifa")
            .Location = New Point(6, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With
        With txtDSifTar2
            .Location = New Point(56, 12)
            .Size = New Size(30, 18)
        End With
        With lblDDvProc2
            .Text = resTek.GetStrRob("m-ProcOsn")
            .Location = New Point(104, 13)
            .Size = New Size(55, 18)
            .Font = fontDPNum
        End With
        With lblDPOsn2
            .Location = New Point(164, 13)
            .Size = New Size(30, 17)
            .BorderStyle = 1
            .Font = fontDPNum
        End With
        With lblpTekSost2
            .Text = resMat.GetStrRob("md-teksost")
            .Location = New Point(209, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With
        With lblTekSost2
            .Location = New Point(255, 12)
            .Size = New Size(65, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With
        ' Starts at 320, exactly where the stock label ends (255 + 65), so the two read as one
        ' pair; it is shown only when bZapPrerabKolicDat is "D".
        With lblTekSostDat2
            .Location = New Point(320, 12)
            .Size = New Size(65, 18)
            .BorderStyle = 1
            .Font = fontDPNum
            .BackColor = Color.Yellow
            If bZapPrerabKolicDat = "D" Then
                .Visible = True
            Else
                .Visible = False
            End If
        End With

        ' With pglLeft 50 and no later shift, the price value spans 430 to 500, the document value
        ' 570 to 660 and the warehouse value 732 to 822.
        Dim pglLeft As Integer = 50
        With lblpTekCena2
            .Text = resMat.GetStrRob("md-tekcena")
            .Location = New Point(344 + pglLeft, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With

        With lblTekCena2
            .Location = New Point(380 + pglLeft, 12)
            .Size = New Size(70, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With

        With lblpDokVr2
            .Text = resMat.GetStrRob("md-nabvr")
            .Location = New Point(468 + pglLeft, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With

        With lblDokVr2
            .Location = New Point(520 + pglLeft, 12)
            .Size = New Size(90, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With

        With lblpMagVr2
            .Text = resMat.GetStrRob("md-magvr")
            .Location = New Point(633 + pglLeft, 13)
            .AutoSize = True
            .Font = fontDPNum
        End With

        With lblMagVr2
            .Location = New Point(682 + pglLeft, 12)
            .Size = New Size(90, 18)
            .BorderStyle = 1
            .Font = fontDPNum
        End With
        grboxDodStavki2.Controls.AddRange(New Control() {lblSifTar2, txtDSifTar2, _
          lblDDvProc2, lblDPOsn2, lblpDokVr2, lblDokVr2, lblpMagVr2, lblMagVr2, _
          lblpTekSost2, lblTekSost2, lblTekSostDat2, _
          lblpTekCena2, lblTekCena2})
        VoPanel.Controls.AddRange(New Control() {grboxDodStavki2})
    End Sub

    ''' <summary>
    ''' Copies the current row's tariff, base percent, stock and current price from lstStavki into
    ''' the strip; the document, warehouse and pink price labels are not set here.
    ''' </summary>
    Private Sub PrikDodPolinja()
        With lstStavki
            txtDSifTar.Text = .Pole("ptar")
            lblDPOsn.Text = .Pole("posn")
            lblTekSost.Text = .Pole("zaliha")
            lblTekCena.Text = .Pole("tekcena")
        End With
    End Sub
    ''' <summary>
    ''' Same as PrikDodPolinja for the second list, also copying the "zaldat" value into the date
    ''' label even when that label is hidden.
    ''' </summary>
    Private Sub PrikDodPolinja2()
        With lstStavki2
            txtDSifTar2.Text = .Pole("ptar")
            lblDPOsn2.Text = .Pole("posn")
            lblTekSost2.Text = .Pole("zaliha")
            lblTekCena2.Text = .Pole("tekcena")
            lblTekSostDat2.Text = .Pole("zaldat")
        End With
    End Sub
    ''' <summary>
    ''' Wires focus and key handlers for the header fields and the first list's entry fields;
    ''' AddHandler attaches again on each call, so calling this twice would run every handler twice
    ''' per event.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        ' Header fields use Pole_Enter, which clears both grid flags.
        AddHandler txtSifOETros.Enter, AddressOf Pole_Enter
        AddHandler txtSifOEProiz.Enter, AddressOf Pole_Enter
        AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_PFaza.Enter, AddressOf Pole_Enter

        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrGotovi.Enter, AddressOf Pole_Enter
        AddHandler txtSifSmena.Enter, AddressOf Pole_Enter
        AddHandler txtKolicTopli.Enter, AddressOf Pole_Enter
        AddHandler txtBrRab.Enter, AddressOf Pole_Enter
        AddHandler txtAltBrRN.Enter, AddressOf Pole_Enter

        ' First-list entry fields use Pole_Enter1, which marks that list active and reapplies its
        ' column setup each time one is entered.
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1

        AddHandler txtPCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtDSifTar.Enter, AddressOf Pole_Enter1
        AddHandler txtAltKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviKontrSer.Enter, AddressOf Pole_Enter1
        AddHandler txtTokenKontr.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviSostDat.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviRokRed.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviKatSts.Enter, AddressOf Pole_Enter1
        AddHandler txtLokac.Enter, AddressOf Pole_Enter1

        ' Key presses in the first list's fields go to Pole_KeyDown; the header fields get no key
        ' handler here.
        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDSifTar.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtAltKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviKontrSer.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtTokenKontr.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviRokRed.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviKatSts.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtLokac.KeyDown, AddressOf Pole_KeyDown

    End Sub
    ''' <summary>
    ''' Second-list counterpart of DodajHandleriGlavni, routing to Pole_Enter2 and Pole_KeyDown2;
    ''' the same call-once rule applies.
    ''' </summary>
    Private Sub DodajHandleriLista2()
        AddHandler txtSifArt2.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic2.Enter, AddressOf Pole_Enter2
        AddHandler txtCena2.Enter, AddressOf Pole_Enter2
        AddHandler txtPCena2.Enter, AddressOf Pole_Enter2
        AddHandler txtPakuv2.Enter, AddressOf Pole_Enter2
        AddHandler txtDSifTar2.Enter, AddressOf Pole_Enter2
        AddHandler txtAltKolic2.Enter, AddressOf Pole_Enter2
        AddHandler txtTokenKontr2.Enter, AddressOf Pole_Enter2
        AddHandler txtPloviSostDat2.Enter, AddressOf Pole_Enter2
        AddHandler txtPloviRokRed2.Enter, AddressOf Pole_Enter2
        AddHandler txtPloviKatSts2.Enter, AddressOf Pole_Enter2
        AddHandler txtLokac2.Enter, AddressOf Pole_Enter2

        AddHandler txtSifArt2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKolic2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtCena2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPCena2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPakuv2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtDSifTar2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtAltKolic2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtTokenKontr2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPloviRokRed2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPloviKatSts2.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtLokac2.KeyDown, AddressOf Pole_KeyDown2

    End Sub

    ''' <summary>
    ''' Returns True only when TekParam.ListajDokrMaska is exactly "D".
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        If TekParam.ListajDokrMaska = "D" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the same "D" test as MozeKopceNavig, so the two answers always match.
    ''' </summary>
    Protected Overrides Function SamHandleNavig() As Boolean
        If TekParam.ListajDokrMaska = "D" Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False 'koga nema zapis - nema pregled - da ne bi zabunil...
    End Function

    ''' <summary>
    ''' Returns False while focus last entered a field of either list and True after a header field,
    ''' since the Enter handlers here are what set and clear both flags.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If (bGridAktiven OrElse bGridAktiven2) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Clearing both flags re-enables preview navigation through MozePreviewNavig.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False
    End Sub
    ''' <summary>
    ''' Sets the first flag and clears the second, so the Enter handlers never leave both set; the
    ''' column setup then runs on every entry, not once.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False
        NapredStavki1()
        NapredStavkiProiz()

    End Sub
    ''' <summary>
    ''' Counterpart of Pole_Enter1 for the second list, followed by NapredStavki2 and
    ''' NapredStavkiTrosok.
    ''' </summary>
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven2 = True
        bGridAktiven = False
        NapredStavki2()
        NapredStavkiTrosok()
    End Sub

    ''' <summary>
    ''' Resets the first list's columns: the altkolic column is shown and editable at width 55, with
    ''' imeart at 310, when AltKolicDaliTros is "D"; otherwise it is collapsed to width 0,
    ''' read-only, and imeart widens to 340.
    ''' </summary>
    Private Sub NapredStavki1()
        If MojRabNal.AltKolicDaliTros = "D" Then
            lstStavki.PoleSetSirina("altkolic", 55)
            lstStavki.PoleSetReadOnly("altkolic", False)
            lstStavki.PoleSetSirina("imeart", 310)
        Else
            lstStavki.PoleSetSirina("altkolic", 0)
            lstStavki.PoleSetReadOnly("altkolic", True)
            lstStavki.PoleSetSirina("imeart", 340)
        End If

        'Proverka za lotovite

        If MojRabNal.LotoviEvidProiz <> "X" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            ' Lot columns are switched on with "P" only when lot tracking is not "X", the WHMNov10
            ' setting is on and its start date is later than Konv.DefDatum.
            SrediKoloniZaWHM(lstStavki, True, "P")
        ElseIf LotVoZPrerab <> "D" AndAlso Zemi.OrgTrosSoLot = "" Then
            SrediKoloniZaWHM(lstStavki, False, "P")
        End If

    End Sub
    ''' <summary>
    ''' Same rule as NapredStavki1, applied to the second list with AltKolicDaliProiz and the same
    ''' 55/310 versus 0/340 widths.
    ''' </summary>
    Private Sub NapredStavki2()
        If MojRabNal.AltKolicDaliProiz = "D" Then
            lstStavki2.PoleSetSirina("altkolic", 55)
            lstStavki2.PoleSetReadOnly("altkolic", False)
            lstStavki2.PoleSetSirina("imeart", 310)
        Else
            lstStavki2.PoleSetSirina("altkolic", 0)
            lstStavki2.PoleSetReadOnly("altkolic", True)
            lstStavki2.PoleSetSirina("imeart", 340)
        End If

        'Proverka za lotovite

        If MojRabNal.LotoviEvidTros <> "X" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            ' Uses LotoviEvidTros and the "T" mode, under the same settings and date test as the
            ' first list.
            SrediKoloniZaWHM(lstStavki2, True, "T")
        ElseIf LotVoZPrerab <> "D" AndAlso Zemi.OrgTrosSoLot = "" Then
            SrediKoloniZaWHM(lstStavki2, False, "T")
        End If


    End Sub

End Class
