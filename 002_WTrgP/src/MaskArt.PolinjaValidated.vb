' Copies each edited field of the article form into MojArtikl when that field's Validated event
' fires. Text is converted to numbers through Konv, and date boxes pass their Value as it is. Many
' handlers then write the stored value back, so the box shows what was actually kept. Weights go
' through BazaArtikl.PresmTezinaZaVoBaza on the way in and PresmTezinaZaPrikaz on the way out, and
' the item-count and weight handlers call PresmTransp to recompute gross weight. The three main
' price handlers can refuse to clear an existing price depending on
' TekParam.VrziNekojaCGrupaKojaCena, and the txtGotcena and txtFakturna handlers finish by calling
' dmNab.
Partial Public Class MaskArt
    Inherits MaskOpst

    ''' <summary>
    ''' Declaring these boxes WithEvents is what lets the Handles clauses below attach handlers to
    ''' their events.
    ''' </summary>
    Private WithEvents txtCarProcKata As NumTextBox
    Private WithEvents txtLokac As StrTextBox
    Private WithEvents txtSifKom As TugaSifra
    Private WithEvents txtSifAmb As TugaSifra
    Private WithEvents txtImabroevi As NumTextBox
    Private WithEvents txtSodrziEd As NumTextBox
    Private WithEvents txtRokKontrDali As StrTextBox
    Private WithEvents txtRokTraDen As NumTextBox
    Private WithEvents txtDogcena As NumTextBox
    Private WithEvents txtSpecRabatOd As DatumTextBox
    Private WithEvents txtVisina As NumTextBox

    Private Sub txtLokac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokac.Validated
        ' With bPocOeTend non-empty the location is upper-cased, stored and shown again; otherwise
        ' it is stored exactly as typed and the box is not touched.
        If bPocOeTend <> "" Then
            MojArtikl.Lokacija = txtLokac.Text.ToUpper
            txtLokac.Text = MojArtikl.Lokacija
        Else
            MojArtikl.Lokacija = txtLokac.Text
        End If
    End Sub

    Private Sub txtKtoAnal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoAnal.Validated
        MojArtikl.Kto_Anal = txtKtoAnal.Text
        ' The box is refilled from Kto_Anal, so it shows the value as MojArtikl returns it rather
        ' than as typed.
        txtKtoAnal.Text = MojArtikl.Kto_Anal
    End Sub

    Private Sub lstSifTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifTar.Validated
        ' Spaces around the selected code are trimmed before storing; the division list below does
        ' the same.
        MojArtikl.Sifra_Tar = lstSifTar.SelektiranaSifra.Trim
    End Sub
    Private Sub lstDivizija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDivizija.Validated
        MojArtikl.Sifra_div = lstDivizija.SelektiranaSifra.Trim
    End Sub

    Private Sub txtSifAmb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifAmb.Validated
        MojArtikl.Sifra_Amb = txtSifAmb.Text
    End Sub

    Private Sub txtSifKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated
        MojArtikl.Kto = txtSifKom.Text
    End Sub

    Private Sub txtSifra_ATC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_ATC.Validated
        MojArtikl.Sifra_ATC = txtSifra_ATC.Text
    End Sub

    Private Sub txtKolkuDrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolkuDrg.Validated
        ' KolkuDrg is converted with TxtVoSingle, unlike most numeric fields here, which use
        ' TxtVoDec.
        MojArtikl.KolkuDrg = Konv.TxtVoSingle(txtKolkuDrg.Text)
    End Sub

    Private Sub txtMatUsl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMatUsl.Validated
        MojArtikl.SMatUsl = txtMatUsl.Text
    End Sub

    Private Sub txtMakProiz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMakProiz.Validated
        MojArtikl.MakProiz = txtMakProiz.Text
    End Sub

    Private Sub txtCarBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCarBr.Validated
        MojArtikl.CarBroj = txtCarBr.Text
    End Sub

    Private Sub txtPopustM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPopustM.Validated
        MojArtikl.PopusMar = txtPopustM.Text
    End Sub

    Private Sub txtMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarza.Validated
        MojArtikl.Marza = Konv.TxtVoDec(txtMarza.Text)
    End Sub

    Private Sub txtDeklArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDeklArt.Validated
        MojArtikl.DeklArt = txtDeklArt.Text
    End Sub

    Private Sub txtSpecRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecRabat.Validated
        MojArtikl.SpecRabat = Konv.TxtVoDec(txtSpecRabat.Text)
    End Sub

    Private Sub txtSpecRabatOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecRabatOd.Validated
        ' The date is taken from the box's Value, not parsed from its text.
        MojArtikl.SpecRabatOd = txtSpecRabatOd.Value
    End Sub

    Private Sub txtSpecRabatDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecRabatDo.Validated
        MojArtikl.SpecRabatDo = txtSpecRabatDo.Value
    End Sub

    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MojArtikl.Uces = Konv.TxtVoDec(txtUces.Text)
    End Sub

    Private Sub txtMinS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinS.Validated
        MojArtikl.SMin_Sost = Konv.TxtVoDec(txtMinS.Text)
        ' Rewriting the box from the stored Decimal makes it display what was kept after
        ' conversion; the maximum, optimum and price handlers follow the same store-then-redisplay
        ' pattern.
        txtMinS.Text = MojArtikl.SMin_Sost.ToString
    End Sub

    Private Sub txtMaxS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxS.Validated
        MojArtikl.SMax_Sost = Konv.TxtVoDec(txtMaxS.Text)
        txtMaxS.Text = MojArtikl.SMax_Sost.ToString
    End Sub

    Private Sub txtOptS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOptS.Validated
        MojArtikl.SOpt_Sost = Konv.TxtVoDec(txtOptS.Text)
        txtOptS.Text = MojArtikl.SOpt_Sost.ToString
    End Sub

    Private Sub txtImabroevi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImabroevi.Validated
        ' Counts are converted with TxtVoInt rather than TxtVoDec.
        MojArtikl.Imabroevi = Konv.TxtVoInt(txtImabroevi.Text)
        txtImabroevi.Text = MojArtikl.Imabroevi.ToString
    End Sub

    Private Sub txtImakomerc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImakomerc.Validated
        MojArtikl.Imakomerc = Konv.TxtVoInt(txtImakomerc.Text)
        txtImakomerc.Text = MojArtikl.Imakomerc.ToString
        ' PresmTransp runs after the box is rewritten, because it reads txtImakomerc's text again.
        PresmTransp()
    End Sub

    Private Sub txtImaPaleti_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImaPaleti.Validated
        MojArtikl.ImaPaleta = Konv.TxtVoInt(txtImaPaleti.Text)
        txtImaPaleti.Text = MojArtikl.ImaPaleta.ToString
    End Sub

    Private Sub txtSodrziEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSodrziEd.Validated
        MojArtikl.SodrziEd = Konv.TxtVoDec(txtSodrziEd.Text)
    End Sub

    Private Sub txtRokKontrDali_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRokKontrDali.Validated
        ' A 'D' is therefore stored as 'S' only while TekParam.MatDokSoSerBr is also 'D'; for
        ' example, 'D' with MatDokSoSerBr 'N' is stored as 'D'.
        If TekParam.MatDokSoSerBr = "D" AndAlso txtRokKontrDali.Text = "D" Then ' kod matdok so seriski br ova ' D ' e povelba deka ima serliski br.
            MojArtikl.RokKontrDali = "S"
        Else
            MojArtikl.RokKontrDali = txtRokKontrDali.Text
        End If
    End Sub

    Private Sub txtRokTraDen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRokTraDen.Validated
        ' Days are converted with TxtVoInt and, unlike the stock limits, are not written back to
        ' the box.
        MojArtikl.RokTraDen = Konv.TxtVoInt(txtRokTraDen.Text)
    End Sub

    Private Sub txtProcAlkoh_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcAlkoh.Validated
        MojArtikl.ProcAlkoh = Konv.TxtVoDec(txtProcAlkoh.Text)
    End Sub

    Private Sub txtCarProcKata_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCarProcKata.Validated
        MojArtikl.CarProcKata = Konv.TxtVoDec(txtCarProcKata.Text)
    End Sub
    Private Sub txtMultiFaktor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMultiFaktor.Validated
        MojArtikl.ProcAlkoh = Konv.TxtVoDec(txtMultiFaktor.Text)
    End Sub

    Private Sub txtParcVoArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParcVoArt.Validated
        MojArtikl.SodrziEd = Konv.TxtVoDec(txtParcVoArt.Text)
    End Sub

    Private Sub txtDaliSurov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliSurov.Validated
        MojArtikl.DaliSurov = txtDaliSurov.Text
    End Sub

    ''' <summary>
    ''' Does nothing unless bTezTransp is "D". Gross weight is item count times unit weight divided
    ''' by 1000; for example, 24 items at 500 gives 24 * 500 / 1000 = 12, formatted with bFormatTez
    ''' into txtBruto. If either box converts to zero, txtBruto and BrutoTezina keep their previous
    ''' values.
    ''' </summary>
    Private Sub PresmTransp()
        Dim broevi, kolicina, tezina As Decimal
        If bTezTransp <> "D" Then
            Exit Sub
        End If
        broevi = Konv.TxtVoDec(txtImakomerc.Text)
        tezina = Konv.TxtVoDec(txtTezina.Text)
        If broevi <> 0 AndAlso tezina <> 0 Then
            kolicina = broevi * tezina / 1000
            txtBruto.Text = kolicina.ToString(bFormatTez)
            ' BrutoTezina is read back from the formatted txtBruto text rather than taken from
            ' kolicina, so the stored value carries the rounding of bFormatTez before
            ' PresmTezinaZaVoBaza converts it.
            MojArtikl.BrutoTezina = BazaArtikl.PresmTezinaZaVoBaza(Konv.TxtVoDec(txtBruto.Text))
        End If
    End Sub

    Private Sub txtTezina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTezina.Validated
        ' The typed weight is converted to its stored form, and the box is then refilled through
        ' PresmTezinaZaPrikaz and bFormatTez.
        MojArtikl.Tezina = BazaArtikl.PresmTezinaZaVoBaza(Konv.TxtVoDec(txtTezina.Text))
        txtTezina.Text = BazaArtikl.PresmTezinaZaPrikaz(MojArtikl.Tezina).ToString(bFormatTez)
        ' PresmTransp reads txtTezina's text, so it must run after the box has been rewritten.
        PresmTransp()
    End Sub

    Private Sub txtBruto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBruto.Validated
        MojArtikl.BrutoTezina = BazaArtikl.PresmTezinaZaVoBaza(Konv.TxtVoDec(txtBruto.Text))
        ' Gross weight goes through the same storage and display conversions as unit weight, but
        ' it does not trigger PresmTransp.
        txtBruto.Text = BazaArtikl.PresmTezinaZaPrikaz(MojArtikl.BrutoTezina).ToString(bFormatTez)
    End Sub

    Private Sub txtDogcena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDogcena.Validated
        ' With the setting at 1, a Dogcena already above zero can't be cleared. Msg.Por shows
        ' "nemoze-cena0" and the old price stays, and the write-back below restores it into the
        ' box. For example, an old price of 120 with 0 typed leaves 120. Any other setting, or an
        ' old price of zero, stores the typed value.
        If TekParam.VrziNekojaCGrupaKojaCena = 1 Then
            If MojArtikl.Dogcena > 0 AndAlso Konv.TxtVoDec(txtDogcena.Text) = 0 Then 'zosto vo  ovaa provera se smeni velicina na cena
                Msg.Por("nemoze-cena0")
            Else
                MojArtikl.Dogcena = Konv.TxtVoDec(txtDogcena.Text)
            End If
        Else
            MojArtikl.Dogcena = Konv.TxtVoDec(txtDogcena.Text)
        End If
        txtDogcena.Text = MojArtikl.Dogcena.ToString
    End Sub

    Private Sub txtMalcena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMalcena.Validated
        ' Same guard as for Dogcena, applied to Malcena when the setting is 2.
        If TekParam.VrziNekojaCGrupaKojaCena = 2 Then
            If MojArtikl.Malcena > 0 AndAlso Konv.TxtVoDec(txtMalcena.Text) = 0 Then
                Msg.Por("nemoze-cena0")
            Else
                MojArtikl.Malcena = Konv.TxtVoDec(txtMalcena.Text)
            End If
        Else
            MojArtikl.Malcena = Konv.TxtVoDec(txtMalcena.Text)
        End If
        txtMalcena.Text = MojArtikl.Malcena.ToString
    End Sub

    Private Sub txtGotcena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGotcena.Validated
        ' Same guard again, applied to Gotcena when the setting is 3.
        If TekParam.VrziNekojaCGrupaKojaCena = 3 Then
            If MojArtikl.Gotcena > 0 AndAlso Konv.TxtVoDec(txtGotcena.Text) = 0 Then
                Msg.Por("nemoze-cena0")
            Else
                MojArtikl.Gotcena = Konv.TxtVoDec(txtGotcena.Text)
            End If
        Else
            MojArtikl.Gotcena = Konv.TxtVoDec(txtGotcena.Text)
        End If
        txtGotcena.Text = MojArtikl.Gotcena.ToString
        ' dmNab is called after the price is stored and redisplayed, including when the guard kept
        ' the old price.
        dmNab()
    End Sub

    Private Sub txtPCena4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPCena4.Validated
        MojArtikl.PCena4 = Konv.TxtVoDec(txtPCena4.Text)
        txtPCena4.Text = MojArtikl.PCena4.ToString
    End Sub

    Private Sub txtPCena5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPCena5.Validated
        MojArtikl.PCena5 = Konv.TxtVoDec(txtPCena5.Text)
        txtPCena5.Text = MojArtikl.PCena5.ToString
    End Sub

    Private Sub txtPCena6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPCena6.Validated
        MojArtikl.PCena6 = Konv.TxtVoDec(txtPCena6.Text)
        txtPCena6.Text = MojArtikl.PCena6.ToString
    End Sub

    Private Sub txtSpecena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecena.Validated
        MojArtikl.Specena = Konv.TxtVoDec(txtSpecena.Text)
        txtSpecena.Text = MojArtikl.Specena.ToString
    End Sub

    Private Sub txtFakturna_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFakturna.Validated
        MojArtikl.Fakturna = Konv.TxtVoDec(txtFakturna.Text)
        txtFakturna.Text = MojArtikl.Fakturna.ToString
        ' As with Gotcena, dmNab follows the stored and redisplayed Fakturna value.
        dmNab()
    End Sub

    Private Sub txtVolumen_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVolumen.Enter
        ' A volume is suggested on entry only when TekParam.DM5 isn't "D" and UpMalArt is false,
        ' all three dimensions are non-zero and the volume box reads zero, so an existing volume
        ' is never replaced here.
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then
            If Konv.ObjVoDec(txtSirina.Text) <> 0 AndAlso Konv.ObjVoDec(txtVisina.Text) <> 0 AndAlso Konv.ObjVoDec(txtDolzina.Text) <> 0 AndAlso Konv.TxtVoDec(txtVolumen.Text) = 0 Then
                Dim vol As Decimal
                vol = PresmVolumen()
                txtVolumen.Text = Konv.ObjVoStr(vol)
                ' The computed volume is stored at once as well as shown in the box.
                MojArtikl.Volumen = vol
            End If
        End If
    End Sub

    Private Sub txtVolumen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVolumen.Validated
        ' On leaving, whatever the box holds replaces the stored volume, including a value
        ' suggested on entry.
        MojArtikl.Volumen = Konv.TxtVoDec(txtVolumen.Text)
        txtVolumen.Text = MojArtikl.Volumen.ToString
    End Sub

    Private Sub txtSif_Depoz_Amb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSif_Depoz_Amb.Validated
        MojArtikl.Sif_Depoz_Amb = txtSif_Depoz_Amb.Text
        ' As with Kto_Anal, the box is refilled from the stored property.
        txtSif_Depoz_Amb.Text = MojArtikl.Sif_Depoz_Amb
    End Sub
End Class
