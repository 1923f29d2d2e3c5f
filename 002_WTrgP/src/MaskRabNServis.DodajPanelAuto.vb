' Builds an extra panel of labelled fields on the form and keeps the record MojRabNal in step with
' what the user enters there. DodPanelAuto lays out text fields, three-state checkboxes and three
' shortcut buttons inside grBoxAuto1. The Validated and CheckStateChanged handlers then copy each
' control's value into MojRabNal as the user leaves or toggles it. Start and end times typed as
' HH:MM are turned into a duration that fills txtDolzMin and MojRabNal.Potros_EdVreme. The article
' and item code fields decide on exit whether their name fields may be edited, and RekalkRed
' recomputes each cost-grid row's prices from MojRabNal.FixDDVProc.
Partial Public Class MaskRabNServis
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Lays out the panel row by row with the DodPole helpers, between NovGroup and ZavrsiGroup.
    ''' Each side-by-side control is then moved by hand so that it starts 5 pixels after the control
    ''' to its left, which keeps a row compact. It must run after grboxDrugo has its final position,
    ''' because the group is placed below it at the end.
    ''' </summary>
    Private Sub DodajPanelAuto()

        NovGroup(grBoxAuto1)

        DodPole(EkranOpst.PrefixNeKod & "Demet e identifikuara ne karoserin e automjetit", 35, lblRNPole17, txtRNPole17)
        DodPoleDesno(EkranOpst.PrefixNeKod & "Te rregullohen", 2, lblRNPole9, chRNPole9)
        ' The label is placed 5 pixels after the right edge of txtRNPole17 and narrowed by 20. The
        ' checkbox is then set 2 pixels after the label's new right edge, so it follows the label
        ' rather than its original spot. For example, a text box at Left 100 with Width 200 puts
        ' the label at 305.
        lblRNPole9.Left = txtRNPole17.Left + txtRNPole17.Width + 5
        lblRNPole9.Width -= 20
        chRNPole9.Left = lblRNPole9.Left + lblRNPole9.Width + 2

        DodPole(EkranOpst.PrefixNeKod & "Vajmotori", 12, lblRNPole11, txtRNPole11)
        DodPoleDesno(EkranOpst.PrefixNeKod & "Klasa e viskositetit", 8, lblRNPole12, txtRNPole12)
        ' The same chaining is used for the oil row: each label starts 5 pixels after the previous
        ' text box, and the box after it starts 5 pixels after the narrowed label. Each label is
        ' narrowed by a different amount (7 here, 50 for the next one) to fit its shorter text.
        lblRNPole12.Left = txtRNPole11.Left + txtRNPole11.Width + 5
        lblRNPole12.Width -= 7
        txtRNPole12.Left = lblRNPole12.Left + lblRNPole12.Width + 5
        DodPoleDesno(EkranOpst.PrefixNeKod & "Sasia (lit)", 6, lblRNPole13, txtRNPole13)
        lblRNPole13.Left = txtRNPole12.Left + txtRNPole12.Width + 5
        lblRNPole13.Width -= 50
        txtRNPole13.Left = lblRNPole13.Left + lblRNPole13.Width + 5

        ' Called with 0.2 here and with -0.2 after the last checkbox row, so it brackets the four
        ' checkbox rows.
        NadoluTek(0.2)
        ' Extra width given to each of the four full-width checkboxes chRNPole1 to chRNPole4, so
        ' their long captions are not cut off before the right-hand column.
        Dim nCheckWidth As Integer = 145

        DodPoleCheckBox(EkranOpst.PrefixNeKod & "Pastruest e Xhamit n.g.s. jane te demtur, ndrro", chRNPole1)
        chRNPole1.Width += nCheckWidth 'kozmeticka popravka
        DodPoleDesno(EkranOpst.PrefixNeKod & "Autolarje", 5, lblRNPole5, chRNPole5)

        DodPoleCheckBox(EkranOpst.PrefixNeKod & "Antifrizi me u kufizu ne -25 C", chRNPole2)
        chRNPole2.Width += nCheckWidth 'kozmeticka popravka
        DodPoleDesno(EkranOpst.PrefixNeKod & "Pastrimi i automjetit", 5, lblRNPole6, chRNPole6)

        ' Vertical offset for the first button: it starts 15 pixels higher than the row it is
        ' added on.
        Dim nShiftChecks As Integer = -15
        DodPoleDesnoBezLbl(10, btnStavkiDog, lblGarancija, 35)
        btnStavkiDog.Text = "Pozicioni i punes (F5)"
        btnStavkiDog.Height = 40
        ' TabStop is off on all three buttons, so tabbing through the data fields skips them.
        btnStavkiDog.TabStop = False
        ' The button sits 5 pixels to the right of chRNPole6. The other two buttons take their X
        ' from this one, so moving it moves the whole stack.
        btnStavkiDog.Location = New Point(chRNPole6.Left + chRNPole6.Width + 5, btnStavkiDog.Top + nShiftChecks)
        btnStavkiDog.BackColor = Color.LightPink


        DodPoleDesnoBezLbl(10, btnTrosoci, lblGarancija, 35)
        btnTrosoci.Text = resTek.GetStrRob("m-trosok") & "/ Dalje  (F6)"
        btnTrosoci.TabStop = False
        btnTrosoci.Height = 40
        ' Stacked 3 pixels under btnStavkiDog. With both buttons 40 pixels high, a first button at
        ' Y gives this one Y+43 and btnFaktura Y+86.
        btnTrosoci.Location = New Point(btnStavkiDog.Location.X, btnStavkiDog.Location.Y + btnStavkiDog.Height + 3)
        btnTrosoci.BackColor = Color.LightPink

        DodPoleCheckBox(EkranOpst.PrefixNeKod & "Shampon (Antifrost) per Xhama", chRNPole3)
        chRNPole3.Width += nCheckWidth 'kozmeticka popravka
        DodPoleDesno(EkranOpst.PrefixNeKod & "Larja motorit", 5, lblRNPole7, chRNPole7)

        DodPoleCheckBox(EkranOpst.PrefixNeKod & "Additiv per karburant", chRNPole4)
        chRNPole4.Width += nCheckWidth 'kozmeticka popravka
        DodPoleDesno(EkranOpst.PrefixNeKod & "Autopolitur", 5, lblRNPole8, chRNPole8)
        NadoluTek(-0.2)

        DodPole(EkranOpst.PrefixNeKod & "Cmimi sipas marrveshjes:", 20, lblRNPole14, txtRNPole14)
        DodPole(EkranOpst.PrefixNeKod & "Zgjerimi i Kontrates:", 30, lblRNPole15, txtRNPole15)

        DodPoleDesnoBezLbl(10, btnFaktura, lblRNPole5, 35)
        btnFaktura.Text = resTek.GetStrRob("p-faktura") & " (F9)"
        btnFaktura.TabStop = False
        btnFaktura.Height = 40
        btnFaktura.Location = New Point(btnTrosoci.Location.X, btnTrosoci.Location.Y + btnTrosoci.Height + 3)
        btnFaktura.BackColor = Color.LightPink


        DodPole(EkranOpst.PrefixNeKod & "Marrveshje me", 14, lblRNPole18, txtRNPole18)
        DodPoleDesno(EkranOpst.PrefixNeKod & "Data", 8, lblRNPole19, txtRNPole19)
        lblRNPole19.Left = txtRNPole18.Left + txtRNPole18.Width + 5
        lblRNPole19.Width -= 27
        txtRNPole19.Left = lblRNPole19.Left + lblRNPole19.Width + 5
        DodPoleDesno(EkranOpst.PrefixNeKod & "Ora", 6, lblRNPole20, txtRNPole20)
        lblRNPole20.Left = txtRNPole19.Left + txtRNPole19.Width + 5
        lblRNPole20.Width -= 80
        txtRNPole20.Left = lblRNPole20.Left + lblRNPole20.Width + 5

        DodPole(EkranOpst.PrefixNeKod & "Cmimi sipas marrveshjes pas zgjerimit te Kontrates:", 40, lblRNPole16, txtRNPole16)

        ' Set on all nine checkboxes, chRNPole1 to chRNPole9, both the four full-width ones and
        ' the five placed beside other fields.
        chRNPole1.BlokBoiNaEnter = True
        chRNPole2.BlokBoiNaEnter = True
        chRNPole3.BlokBoiNaEnter = True
        chRNPole4.BlokBoiNaEnter = True
        chRNPole5.BlokBoiNaEnter = True
        chRNPole6.BlokBoiNaEnter = True
        chRNPole7.BlokBoiNaEnter = True
        chRNPole8.BlokBoiNaEnter = True
        chRNPole9.BlokBoiNaEnter = True

        ' The group is closed with width 715 and then placed 2 pixels below grboxDrugo.
        ZavrsiGroup(715)
        grBoxAuto1.Top = grboxDrugo.Top + grboxDrugo.Height + 2

    End Sub

#Region "=== TEKOVNA TABELA ==="
    ''' <summary>
    ''' The text fields map to record fields offset by ten: txtRNPole11 to txtRNPole20 store into
    ''' RNPole1 to RNPole10. Each value is trimmed and stored only when the control's Validated
    ''' event fires.
    ''' </summary>
    Private Sub txtRNPole11_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole11.Validated
        MojRabNal.RNPole1 = txtRNPole11.Text.Trim
    End Sub

    Private Sub txtRNPole12_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole12.Validated
        MojRabNal.RNPole2 = txtRNPole12.Text.Trim
    End Sub

    Private Sub txtRNPole13_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole13.Validated
        MojRabNal.RNPole3 = txtRNPole13.Text.Trim
    End Sub

    Private Sub txtRNPole14_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole14.Validated
        MojRabNal.RNPole4 = txtRNPole14.Text.Trim
    End Sub

    Private Sub txtRNPole15_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole15.Validated
        MojRabNal.RNPole5 = txtRNPole15.Text.Trim
    End Sub

    Private Sub txtRNPole16_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole16.Validated
        MojRabNal.RNPole6 = txtRNPole16.Text.Trim
    End Sub

    Private Sub txtRNPole17_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole17.Validated
        MojRabNal.RNPole7 = txtRNPole17.Text.Trim
    End Sub

    Private Sub txtRNPole18_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole18.Validated
        MojRabNal.RNPole8 = txtRNPole18.Text.Trim
    End Sub

    Private Sub txtRNPole19_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole19.Validated
        MojRabNal.RNPole9 = txtRNPole19.Text.Trim
    End Sub

    Private Sub txtRNPole20_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRNPole20.Validated
        MojRabNal.RNPole10 = txtRNPole20.Text.Trim
    End Sub

    ''' <summary>
    ''' Stores the three checkbox states as one-letter codes: Checked gives "D", Unchecked gives "X"
    ''' and Indeterminate gives "N". AdjState turns these codes back into states, so this mapping
    ''' and AdjState must change together. The checkbox colour is refreshed after every change.
    ''' </summary>
    Private Sub chRNPole1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole1.CheckStateChanged
        If chRNPole1.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl1 = "D"
        ElseIf chRNPole1.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl1 = "X"
        Else
            MojRabNal.RNStikl1 = "N"
        End If
        CHBoja(chRNPole1)
    End Sub

    Private Sub chRNPole2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole2.CheckStateChanged
        If chRNPole2.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl2 = "D"
        ElseIf chRNPole2.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl2 = "X"
        Else
            MojRabNal.RNStikl2 = "N"
        End If
        CHBoja(chRNPole2)
    End Sub


    Private Sub chRNPole3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole3.CheckStateChanged
        If chRNPole3.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl3 = "D"
        ElseIf chRNPole3.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl3 = "X"
        Else
            MojRabNal.RNStikl3 = "N"
        End If
        CHBoja(chRNPole3)
    End Sub

    Private Sub chRNPole4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole4.CheckStateChanged
        If chRNPole4.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl4 = "D"
        ElseIf chRNPole4.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl4 = "X"
        Else
            MojRabNal.RNStikl4 = "N"
        End If
        CHBoja(chRNPole4)
    End Sub

    Private Sub chRNPole5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole5.CheckStateChanged
        If chRNPole5.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl5 = "D"
        ElseIf chRNPole5.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl5 = "X"
        Else
            MojRabNal.RNStikl5 = "N"
        End If
        ' From chRNPole5 on, the overload that also takes a label is used, so the label beside the
        ' checkbox shares its colour. chRNPole1 to chRNPole4 carry their caption on the checkbox
        ' itself.
        CHBoja(chRNPole5, lblRNPole5)
    End Sub

    Private Sub chRNPole6_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole6.CheckStateChanged
        If chRNPole6.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl6 = "D"
        ElseIf chRNPole6.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl6 = "X"
        Else
            MojRabNal.RNStikl6 = "N"
        End If
        CHBoja(chRNPole6, lblRNPole6)
    End Sub

    Private Sub chRNPole7_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole7.CheckStateChanged
        If chRNPole7.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl7 = "D"
        ElseIf chRNPole7.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl7 = "X"
        Else
            MojRabNal.RNStikl7 = "N"
        End If
        CHBoja(chRNPole7, lblRNPole7)
    End Sub

    Private Sub chRNPole8_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole8.CheckStateChanged
        If chRNPole8.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl8 = "D"
        ElseIf chRNPole8.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl8 = "X"
        Else
            MojRabNal.RNStikl8 = "N"
        End If
        CHBoja(chRNPole8, lblRNPole8)
    End Sub

    Private Sub chRNPole9_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRNPole9.CheckStateChanged
        If chRNPole9.CheckState = CheckState.Checked Then
            MojRabNal.RNStikl9 = "D"
        ElseIf chRNPole9.CheckState = CheckState.Unchecked Then
            MojRabNal.RNStikl9 = "X"
        Else
            MojRabNal.RNStikl9 = "N"
        End If
        CHBoja(chRNPole9, lblRNPole9)
    End Sub
#End Region

#Region "===== DOGOVARANJE-STAVKI za servis =======+"

    ''' <summary>
    ''' Confirm button of the work-items area, passing False to CistoStavkiDogVnesi.
    ''' </summary>
    Private Sub btnDogPotv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDogPotv.Click
        CistoStavkiDogVnesi(False)
    End Sub

    Private Sub btnTrosPotv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTrosPotv.Click
        CistoTrosociVnesi(False)
    End Sub

    ''' <summary>
    ''' Shows or hides pnlFaktura and moves the focus. When the panel is shown, it is brought in
    ''' front of the other controls and txtRabotnik2 gets the focus. When it is hidden, the focus
    ''' goes to txtGarancija if TekParam.AutoAuto is set, and to txtOpis otherwise. btnFaktura opens
    ''' the panel and btnFaktPotv closes it.
    ''' </summary>
    Private Sub CistoFaktVnesi(ByVal wPrikazi As Boolean)
        pnlFaktura.Visible = wPrikazi
        If wPrikazi Then
            pnlFaktura.BringToFront()
            Me.ActiveControl = txtRabotnik2
        ElseIf TekParam.AutoAuto Then
            Me.ActiveControl = txtGarancija
        Else
            Me.ActiveControl = txtOpis
        End If
    End Sub

    Private Sub btnFaktura_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFaktura.Click
        CistoFaktVnesi(True)
    End Sub

    Private Sub btnFaktPotv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFaktPotv.Click
        CistoFaktVnesi(False)
    End Sub

    ''' <summary>
    ''' Turns a typed time into an HHMM integer by removing colons, dots and commas before
    ''' conversion with Konv.ObjVoInt. For example, "08:30", "08.30" and "08,30" all become "0830"
    ''' and then 830.
    ''' </summary>
    Private Function VremeVoInt(ByVal wSpecVreme As String) As Integer
        Dim wVreme As String
        wVreme = wSpecVreme.Replace(":", "").Replace(".", "").Replace(",", "")
        Return Konv.ObjVoInt(wVreme)
    End Function

    ''' <summary>
    ''' Turns an HHMM number back into "HH:MM". The value is rounded to a whole number, padded to
    ''' four digits and cut to the first four. So 145 gives "0145" and then "01:45", and a
    ''' five-digit 12345 gives "12:34".
    ''' </summary>
    Private Function FormSpecVreme(ByVal wPotrosEdVreme As Decimal) As String
        Dim wVreme As String
        wVreme = wPotrosEdVreme.ToString("0").PadLeft(4, "0"c).Substring(0, 4)
        Return wVreme.Substring(0, 2) & ":" & wVreme.Substring(2, 2)
    End Function

    ''' <summary>
    ''' The start time is kept in MojRabNal.Kolic_Energ_Aktuel as an HHMM number. The duration is
    ''' then recomputed, because it depends on both times.
    ''' </summary>
    Private Sub txtPocMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPocMin.Validated
        MojRabNal.Kolic_Energ_Aktuel = New Decimal(VremeVoInt(txtPocMin.Text))
        PresmSpecVreme()
    End Sub

    ''' <summary>
    ''' The end time is kept in MojRabNal.Kolic_Energ_Alt_Aktuel, and the duration is recomputed in
    ''' the same way.
    ''' </summary>
    Private Sub txtKrMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKrMin.Validated
        MojRabNal.Kolic_Energ_Alt_Aktuel = New Decimal(VremeVoInt(txtKrMin.Text))
        PresmSpecVreme()
    End Sub

    ''' <summary>
    ''' A duration typed straight into the field is stored as HHMM. Validating the start or end time
    ''' again replaces it with the computed value.
    ''' </summary>
    Private Sub txtDolzMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDolzMin.Validated
        MojRabNal.Potros_EdVreme = New Decimal(VremeVoInt(txtDolzMin.Text))
    End Sub

    ''' <summary>
    ''' Computes the duration from the start and end fields. Both HHMM values are turned into
    ''' minutes, the start is subtracted from the end, and the result is written back in HH:MM form
    ''' to txtDolzMin and MojRabNal.Potros_EdVreme.
    ''' </summary>
    Private Sub PresmSpecVreme()
        Dim wDolzVreme As Integer
        Dim wPocVreme As Integer
        Dim wKrVreme As Integer
        wPocVreme = VremeVoInt(txtPocMin.Text)
        wKrVreme = VremeVoInt(txtKrMin.Text)
        ' Hours times 60 plus minutes, for each time. For example, start 830 gives 510 minutes and
        ' end 1015 gives 615, so the difference is 105.
        wDolzVreme = ((wKrVreme \ 100) * 60 + wKrVreme Mod 100) - ((wPocVreme \ 100) * 60 + wPocVreme Mod 100)
        ' If the end is before the start, the old duration is kept and neither the field nor the
        ' record is changed.
        If wDolzVreme < 0 Then Exit Sub
        ' Turns minutes back into HHMM: 105 gives 1*100 + 45 = 145, which FormSpecVreme shows as
        ' "01:45".
        wDolzVreme = (wDolzVreme \ 60) * 100 + wDolzVreme Mod 60
        txtDolzMin.Text = FormSpecVreme(wDolzVreme)
        MojRabNal.Potros_EdVreme = New Decimal(VremeVoInt(txtDolzMin.Text))
    End Sub

    ''' <summary>
    ''' Loads the article by its code with BazaArtikl.Podigni and returns True only when its SMatUsl
    ''' is "U". A failed load returns False. A loaded article with any other code falls through to
    ''' the function's default value, False.
    ''' </summary>
    Private Function UslugaLiE(ByVal wSifArt As String) As Boolean
        Dim wGreski As Greski
        Dim wBazaArt As New BazaArtikl
        If wBazaArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreski) Then
            If wBazaArt.SMatUsl = "U" Then Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "    ==== TEKSTUALNI POLJA POVEZANI SO PECATEN REPORT ====   "

    ' ========================     3) POLJE DODATOCNO VO DOGOVARANJE

    Private Function txtPozDog_Izlez() As Boolean

        ' Only when the field is editable: the item name is copied into the description if the
        ' code was changed or the description is blank. A description the user typed therefore
        ' survives leaving the code field unchanged. The function always returns True.
        If Not txtPozDog.ReadOnly Then
            If txtPozDog.ImaPromena OrElse txtOpisDog.Text.Trim = "" Then
                txtOpisDog.Text = txtImeDog.Text
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Raised by the ImamPrivrVrednost event. Unlike the exit check, it overwrites the description
    ''' unconditionally, unless the field is read-only.
    ''' </summary>
    Private Sub txtPozDog_ImamVrednost() Handles txtPozDog.ImamPrivrVrednost
        If txtPozDog.ReadOnly Then Exit Sub
        txtOpisDog.Text = txtImeDog.Text
    End Sub
#End Region

#Region "ZABELESKA za AUTO SERVIS"

    ''' <summary>
    ''' In TekParam.AutoAuto mode, leaving the name field sets its read-only flag back to match the
    ''' code field, undoing any unlock made on entry.
    ''' </summary>
    Private Function txtImeArt_Izlez() As Boolean

        If TekParam.AutoAuto Then txtImeArt.ReadOnly = txtSifArt.ReadOnly

        Return True

    End Function


    ''' <summary>
    ''' On leaving the article code: the linked name is copied in when the code changed or the name
    ''' is empty. The extra fields are then looked up and shown, and the packaging is recalculated.
    ''' The editability check runs after these calls, so it reads bTekSmatUsl only once the lookup
    ''' has been done.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean

        If Not txtSifArt.ReadOnly Then
            If txtSifArt.ImaPromena OrElse txtImeArt.Text.Trim = "" Then
                txtImeArt.Text = txtImeArtVrzan.Text
            End If
        End If

        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
        PresmPakuv()
        ' In TekParam.AutoAuto mode with an editable code, the name stays editable only when
        ' bTekSmatUsl is "U". Otherwise the name stays as looked up.
        If TekParam.AutoAuto Then
            If Not txtSifArt.ReadOnly Then
                If bTekSmatUsl = "U" Then
                    txtImeArt.ReadOnly = False
                Else
                    txtImeArt.ReadOnly = True
                End If
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Same copy and extra-field lookup as on exit, but without the packaging recalculation or the
    ''' read-only change.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        If txtSifArt.ReadOnly Then Exit Sub
        txtImeArt.Text = txtImeArtVrzan.Text
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
    End Sub

    ''' <summary>
    ''' On entering the name field: it is read-only whenever the code is read-only, and otherwise
    ''' editable only when bTekSmatUsl is "U". It always returns True so entry is allowed.
    ''' </summary>
    Private Function txtImeArt_Vlez() As Boolean
        If txtSifArt.ReadOnly Then
            txtImeArt.ReadOnly = True
        Else
            If bTekSmatUsl = "U" Then
                txtImeArt.ReadOnly = False
            Else
                txtImeArt.ReadOnly = True
            End If
        End If
        Return True
    End Function

#Region " OPREDELBA NA KOSI NAVOD "

    ''' <summary>
    ''' Reverse of the checkbox handlers: "D" becomes Checked and "N" becomes Indeterminate. "X" and
    ''' any other stored value, including an empty one, become Unchecked.
    ''' </summary>
    Private Function AdjState(ByVal wVoBaza As String) As System.Windows.Forms.CheckState
        If wVoBaza = "D" Then
            Return CheckState.Checked
        ElseIf wVoBaza = "N" Then
            Return CheckState.Indeterminate
        Else
            Return CheckState.Unchecked
        End If
    End Function

#End Region

#Region " BOJA NA CHECKBOX "

    ''' <summary>
    ''' Colours a checkbox by its state: light pink for Indeterminate and light green for Checked.
    ''' For Unchecked it copies chkPlatenDDV's background, so an unchecked box looks like the form's
    ''' ordinary checkbox.
    ''' </summary>
    Private Sub CHBoja(ByVal wCheckBox As OpstCheckBox)
        With wCheckBox
            Select Case .CheckState
                Case Is = CheckState.Indeterminate : .BackColor = Color.LightPink
                Case Is = CheckState.Checked : .BackColor = Color.LightGreen
                Case Else : .BackColor = chkPlatenDDV.BackColor
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Same colouring, also applied to the label beside the checkbox. For Unchecked, the label
    ''' takes lblPlatenDDV's background so it matches an ordinary label.
    ''' </summary>
    Private Sub CHBoja(ByVal wCheckBox As OpstCheckBox, ByVal wLabel As System.Windows.Forms.Label)
        With wCheckBox
            Select Case .CheckState
                Case Is = CheckState.Indeterminate
                    .BackColor = Color.LightPink
                    wLabel.BackColor = Color.LightPink
                Case Is = CheckState.Checked
                    .BackColor = Color.LightGreen
                    wLabel.BackColor = Color.LightGreen
                Case Else
                    .BackColor = chkPlatenDDV.BackColor
                    wLabel.BackColor = lblPlatenDDV.BackColor
            End Select
        End With
    End Sub

#End Region

#Region " ROTIRANJE NA CHECKOVITE "

    '================= Samo labelite rotiraat stanja . Checkot ja zema svoeto stanje so tocka na ENT ==========
    Private Sub lblRNPole5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRNPole5.Click
        SmeniChk(chRNPole5)
    End Sub

    Private Sub lblRNPole6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRNPole6.Click
        SmeniChk(chRNPole6)
    End Sub

    Private Sub lblRNPole7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRNPole7.Click
        SmeniChk(chRNPole7)
    End Sub

    Private Sub lblRNPole8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRNPole8.Click
        SmeniChk(chRNPole8)
    End Sub
    Private Sub lblRNPole9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRNPole9.Click
        SmeniChk(chRNPole9)
    End Sub
    ''' <summary>
    ''' Cycles a checkbox through its three states: Checked, then Indeterminate, then Unchecked,
    ''' then Checked again. Setting CheckState raises CheckStateChanged, so the record code and
    ''' colour update through the handlers above.
    ''' </summary>
    Private Sub SmeniChk(ByVal wChkPole As OpstCheckBox)
        If wChkPole.CheckState = CheckState.Checked Then
            wChkPole.CheckState = CheckState.Indeterminate
        ElseIf wChkPole.CheckState = CheckState.Indeterminate Then
            wChkPole.CheckState = CheckState.Unchecked
        Else
            wChkPole.CheckState = CheckState.Checked
        End If
    End Sub

#End Region

#End Region

#Region " ================== REKALK NA CENI SO PROMENA NA DDV  ====================  "
    ''' <summary>
    ''' Recalculates every row of the given grid, but only in TekParam.AutoAuto mode. The list is
    ''' refreshed and the totals are shown only after all rows have been rewritten, so the display
    ''' and sums reflect the new values.
    ''' </summary>
    Private Sub RekalkGridTros(ByVal lstOpst As NasLstEd)
        If Not TekParam.AutoAuto Then Exit Sub
        Dim wBrRedoviNaGridot As Integer = lstOpst.BrojNaRedici
        Dim i As Integer
        ' Rows are visited from 1 to BrojNaRedici inclusive, and that number is read once before
        ' the loop.
        For i = 1 To wBrRedoviNaGridot
            RekalkRed(lstOpst, i)
        Next i
        lstOpst.OsveziOdLista()
        PrikSumi(lstOpst)
    End Sub

    ''' <summary>
    ''' Recomputes one row's prices from its quantity, base price and discount percent, using
    ''' MojRabNal.FixDDVProc.
    ''' </summary>
    Private Sub RekalkRed(ByVal lstOpst As NasLstEd, ByVal KojRed As Integer)
        Dim wSmatUsl As String
        Dim wCenaPP, wCenaP, wCenaR, wKolic, wCenaF, wPrRab As Decimal
        With lstOpst
            wSmatUsl = .Pole("sifart", KojRed).Trim
            ' Rows with an empty article code are skipped and left as they are.
            If wSmatUsl = "" Then Exit Sub
            wKolic = Konv.TxtVoDec(.Pole("kolic", KojRed))
            wCenaF = Konv.TxtVoDec(.Pole("cena", KojRed))
            wPrRab = Konv.TxtVoDec(.Pole("rabtros", KojRed))
            ' For example, with quantity 2, price 100, discount 10 and FixDDVProc 18, the
            ' discounted unit price is 100 * 0.9 = 90.
            wCenaP = wCenaF * (1 - wPrRab / 100)
            ' The discounted price with the percentage added: 90 * 1.18 = 106.2.
            wCenaPP = wCenaP * (1 + MojRabNal.FixDDVProc / 100)
            ' The row total is quantity times price with the percentage added and the discount
            ' taken off, rounded to 2 decimals: 2 * 100 * 1.18 * 0.9 = 212.4.
            wCenaR = Decimal.Round(wKolic * wCenaF * (1 + MojRabNal.FixDDVProc / 100) * (1 - wPrRab / 100), 2)
            ' The unit price is written with up to four decimals. The other two values are written
            ' with up to two, so in the example the row gets "90", "106.2" and "212.4".
            lstOpst.Stavi("cenaR", KojRed, wCenaP.ToString("0.####"))
            lstOpst.Stavi("cenporab", KojRed, wCenaPP.ToString("0.##")) ' ovoj iznos ne ja zema predvid cena franco
            lstOpst.Stavi("krvredn", KojRed, wCenaR.ToString("0.##"))
        End With
    End Sub

#End Region

End Class
