' Keeps the client form's picture box and a set of client fields in step with the shared
' MoiKomintenti record. The picture box is placed on MojTabPodelba and switches between a small
' and a large layout. A context menu or a left click drives loading, deleting and resizing the
' picture. Each Validated handler copies one edited control into its matching MoiKomintenti field
' once the user leaves the control. The buttons open related windows or reports for the client
' code in txtSifra.
Imports WTrgP.Baza
Imports WTrgP.Konv
Imports WTrgP.VelMaska
Imports WTrgP.Ftns

Partial Public Class MaskKomint : Inherits MaskOpst



  ''' <summary>
  ''' WinForms shows a ContextMenu on right click, so this menu covers load, delete and both size
  ''' layouts while a left click only loads.
  ''' </summary>
  Private Sub SrediDesnoMeniSlika()
    With DesnoMeniSlika.MenuItems
      .Add(New MenuItem("Stavi slika", AddressOf CistoZemiSlika))
      .Add(New MenuItem("Brisi slika", AddressOf CistoBrisiSlika))
      .Add(New MenuItem("Zgolemi", AddressOf ZgolemiSlika))
      .Add(New MenuItem("Namali", AddressOf NamaliSlika))
    End With
    pboxSlika.ContextMenu = DesnoMeniSlika
  End Sub

  Private Sub pboxSlika_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pboxSlika.MouseDown
    ' Passes Nothing for both arguments because CistoZemiSlika has an event-handler signature but
    ' uses neither.
    If e.Button = MouseButtons.Left Then Call CistoZemiSlika(Nothing, Nothing)
  End Sub

  Private Sub ZgolemiSlika(sender As Object, e As EventArgs)
    Call LokSlikaGolema()
  End Sub

  Private Sub NamaliSlika(sender As Object, e As EventArgs)
    Call LokSlikaMala()
  End Sub

  ''' <summary>
  ''' The small layout is 200x120 with its bottom edge at 420. BringToFront keeps the box above the
  ''' other controls on the tab.
  ''' </summary>
  Private Sub LokSlikaMala()
    With pboxSlika
      .Location = New System.Drawing.Point(15, 300)
      .Size = New System.Drawing.Size(200, 120)
      .BringToFront()
    End With
  End Sub

  ''' <summary>
  ''' The large layout starts 30 pixels higher at 270 and grows to 340x200, so its bottom edge moves
  ''' from 420 to 470.
  ''' </summary>
  Private Sub LokSlikaGolema()
    With pboxSlika
      .Location = New System.Drawing.Point(15, 270)
      .Size = New System.Drawing.Size(340, 200)
      .BringToFront()
    End With
  End Sub

  Private Sub NacrtajSlika()
    ' The box must join the tab's controls before it is sized, and it always starts in the small
    ' layout.
    MojTabPodelba.Controls.Add(pboxSlika)
    With pboxSlika
      Call LokSlikaMala()
      .BorderStyle = BorderStyle.FixedSingle
      ' StretchImage scales the picture to whichever of the two sizes is active.
      .SizeMode = PictureBoxSizeMode.StretchImage
      .TabStop = False
      .BackColor = Color.Gray
    End With
  End Sub

  Private Sub cmdGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrKup.Click
    ' Passes "G" together with the client code as the report selector.
    Call IzvMatic.PregGrKupOdKomint("G", txtSifra.Text)
  End Sub


  Private Sub txtTolerDenaDosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTolerDenaDosp.Validated
    MoiKomintenti.TolerDenaDosp = ObjVoInt(txtTolerDenaDosp.Text)
  End Sub

  Private Sub txtIspMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIspMesto.Validated
    ' The upper-cased text is written back to the box, but only the record gets the trimmed copy.
    txtIspMesto.Text = UCase(txtIspMesto.Text)
    MoiKomintenti.IspMesto = txtIspMesto.Text.Trim
  End Sub

  Private Sub txtKtoAnal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoAnal.Validated
    MoiKomintenti.Kto_Anal = txtKtoAnal.Text
  End Sub

  Private Sub txtEMail2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEMail2.Validated
    MoiKomintenti.EMail2 = txtEMail2.Text.Trim
  End Sub

  Private Sub txtEMail3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEMail3.Validated
    MoiKomintenti.EMail3 = txtEMail3.Text.Trim
  End Sub

  Private Sub txtPatMan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatMan.Validated
    MoiKomintenti.Sifra_Kom_Man = txtPatMan.Text
  End Sub

  Private Sub txtPatRef_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatRef.Validated
    MoiKomintenti.Sifra_Kom_Ref = txtPatRef.Text
  End Sub

  Private Sub txtTipCenaDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipCenaDatum.Validated
    MoiKomintenti.TipCenaDatum = txtTipCenaDatum.Text
  End Sub

  Private Sub txtArtsabl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKupSabl.Validated
    MoiKomintenti.Sifra_Kup_Sablon = txtKupSabl.Text
  End Sub

  Private Sub txtDatKomPoc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatKomPoc.Validated
    ' Both dates come from the control's Value, not its Text.
    MoiKomintenti.Datum_Kom_Poc = txtDatKomPoc.Value
  End Sub

  Private Sub txtDatKomKr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatKomKr.Validated
    MoiKomintenti.Datum_Kom_Kr = txtDatKomKr.Value
  End Sub


  Private Sub cmdKomercUsl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKomercUsl.Click
    ' Opens the window as an MDI child of oForm, passing AktMoznost and the trimmed client code.
    Dim frm As New ObrSMCenDob(AktMoznost, txtSifra.Text.Trim)

    frm.MdiParent = oForm
    frm.Show()
  End Sub

  Private Sub cmdKopirajSabl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKopirajSabl.Click
    Dim SifSabl As String = MoiKomintenti.Sifra_Kup_Sablon.Trim

    ' A template code that converts to zero or less shows a message and stops.
    If ObjVoInt(SifSabl) <= 0 Then
      Msg.Kazi("nema-nisto-za-rabota")
      Exit Sub
    End If
  End Sub

  Private Sub txtTekReg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTekReg.Validated
    Try
      Dim sTenRegion As String = txtTekReg.Text.Trim

      ' The region is padded to two characters: empty gives "00", "7" gives "07", and longer
      ' values such as "123" pass unchanged.
      If sTenRegion = "" Then
        sTenRegion = "00"
      ElseIf sTenRegion.Length = 1 Then
        sTenRegion = "0" & sTenRegion
      End If

      txtSifra.TekSysParam = sTenRegion
    Catch ex As Exception
    End Try
  End Sub

End Class
