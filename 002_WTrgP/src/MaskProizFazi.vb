''' <summary>
''' Edits one production-phase record held in a BazaProizFazi object, with a key box, a name box
''' and, when TekParam.Zemjod is not "D", eight option boxes with description labels. Data reaches
''' the screen through MojProizFazi_DodeliOdObj, which runs when the object raises DodeliOdObj and
''' after OdPocetok resets it. Data returns to the object one field at a time, as each text box
''' raises Validated. When Zemjod is "D", the option rows are left off the layout, and
''' DrugoProveriAkc writes fixed values into the object instead.
''' </summary>
Public Class MaskProizFazi : Inherits MaskOpst

  ''' <summary>
  ''' WithEvents lets the object's DodeliOdObj event reach the handler below. It holds the same
  ''' object that was passed to the base constructor.
  ''' </summary>
  Private WithEvents MojProizFazi As BazaProizFazi

  Public Sub New(ByVal LokObj As BazaProizFazi, ByVal AktMoznost As String)
    MyBase.New(LokObj, AktMoznost)
    InitializeComponent()
    MojProizFazi = LokObj
    ' Assigned after InitializeComponent, so the designer's txtSifra_PFaza is replaced by a Kluc.
    ' The Kluc gets key width 6, this record and the four navigation buttons.
    txtSifra_PFaza = _
    New Kluc("ProizFazi", 6, MojProizFazi, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
  End Sub
  Protected Overrides Sub NacrtajEkran()
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)

    SetirajParamForma(TekProm.TipoviMaski.Gusta)

    NovGroup(grboxOsn)
    DodPole("Sifra", 6, lblSifra_PFaza, txtSifra_PFaza)
    DodPole("Ime", 32, lblIme_PFaza, txtIme_PFaza)
    ' For Zemjod "D" only the key and name rows are laid out, and DrugoProveriAkc supplies the
    ' eight option values.
    If Not TekParam.Zemjod = "D" Then
      DodPoleOpis("p-vid-faza", 5, lblVlIzlEv, txtVlIzlEv, lblVlIzlEvOpis, 10)
      DodPoleOpis("m-oe", 2, lblDaliSifOE, txtDaliSifOE, lblDaliSifOEOpis, 10)
      DodPoleOpis("m-skrart", 2, lblDaliSifraArt, txtDaliSifraArt, lblDaliSifraArtOpis, 10)
      DodPoleOpis("p-kolicina", 2, lblDaliKolic, txtDaliKolic, lblDaliKolicOpis, 10)
      DodPoleOpis("p-altkolic", 2, lblDaliAltKolic, txtDaliAltKolic, lblDaliAltKolicOpis, 10)
      DodPoleOpis("m-cena", 2, lblDaliCena, txtDaliCena, lblDaliCenaOpis, 10)
      DodPoleOpis("p-lot", 2, lblDaliLotBr, txtDaliLotBr, lblDaliLotBrOpis, 10)
      DodPoleOpis("p-vodec", 2, lblDaliVodecki, txtDaliVodecki, lblDaliVodeckiOpis, 10)
    End If
    NadoluTek(1)

    ZavrsiGroup(624)
  End Sub
  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = txtSifra_PFaza
    grboxOsn.Top += 20

    Dim Pot As String
    Dim PotOtv As String
    ' The seven yes/no description labels share one resource string, and the evidence label gets
    ' its own.
    PotOtv = resTek.GetStrRob("m-mcopisaktiven")
    Pot = resTek.GetStrRob("vlez-izlez-evident")

    lblVlIzlEvOpis.Text = Pot
    lblDaliSifOEOpis.Text = PotOtv
    lblDaliSifraArtOpis.Text = PotOtv
    lblDaliKolicOpis.Text = PotOtv
    lblDaliAltKolicOpis.Text = PotOtv
    lblDaliCenaOpis.Text = PotOtv
    lblDaliLotBrOpis.Text = PotOtv
    lblDaliVodeckiOpis.Text = PotOtv


  End Sub
  Protected Overrides Sub OdPocetok()
    MojProizFazi.Odnovo()
    ' Calls the handler directly, so the boxes show the object's state after Odnovo whether or not
    ' Odnovo raises DodeliOdObj.
    MojProizFazi_DodeliOdObj()
    ' Focus moves to the key box only when it is both visible and enabled.
    If txtSifra_PFaza.Visible And txtSifra_PFaza.Enabled Then _
    Me.ActiveControl = txtSifra_PFaza
  End Sub
  Private Sub MojProizFazi_DodeliOdObj() Handles MojProizFazi.DodeliOdObj
    With MojProizFazi
      Me.txtSifra_PFaza.Text = .Sifra_PFaza
      Me.txtIme_PFaza.Text = .Ime_PFaza
      ' The option boxes are filled whatever Zemjod is, even when they were not laid out.
      Me.txtVlIzlEv.Text = .VlIzlEv
      Me.txtDaliSifOE.Text = .DaliSifOE
      ' The box is named DaliSifraArt, but the property it shows is DaliSifArt.
      Me.txtDaliSifraArt.Text = .DaliSifArt
      Me.txtDaliKolic.Text = .DaliKolic
      Me.txtDaliAltKolic.Text = .DaliAltKolic
      Me.txtDaliCena.Text = .DaliCena
      Me.txtDaliLotBr.Text = .DaliLotBr
      Me.txtDaliVodecki.Text = .DaliVodecki
    End With
  End Sub
  Protected Overrides Function TocnaVisina() As Integer
    Return 450
  End Function
  Protected Overrides Sub CistPregled()
    IzvMatic.PreglProizFazi("G")
  End Sub
  Protected Overrides Function DrugoProveriAkc() As Boolean
    If TekParam.Zemjod = "D" Then
      ' For Zemjod "D" these constants overwrite whatever the option boxes held. VlIzlEv becomes
      ' "E", DaliSifOE becomes "D" and the other six become "N". The function always returns True,
      ' so this check never stops the action.
      MojProizFazi.VlIzlEv = "E"
      MojProizFazi.DaliSifOE = "D"
      MojProizFazi.DaliSifArt = "N"
      MojProizFazi.DaliKolic = "N"
      MojProizFazi.DaliAltKolic = "N"
      MojProizFazi.DaliCena = "N"
      MojProizFazi.DaliLotBr = "N"
      MojProizFazi.DaliVodecki = "N"
    End If
    Return True
  End Function
  Private Sub txtIme_PFaza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme_PFaza.Validated
    ' Each Validated handler copies one box back into the record. Sifra_PFaza has no such handler
    ' in this class.
    MojProizFazi.Ime_PFaza = txtIme_PFaza.Text
  End Sub
  Private Sub txtVlIzlEv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVlIzlEv.Validated
    MojProizFazi.VlIzlEv = txtVlIzlEv.Text
  End Sub
  Private Sub txtDaliSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliSifOE.Validated
    MojProizFazi.DaliSifOE = txtDaliSifOE.Text
  End Sub
  Private Sub txtDaliSifraArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliSifraArt.Validated
    MojProizFazi.DaliSifArt = txtDaliSifraArt.Text
  End Sub
  Private Sub txtDaliKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliKolic.Validated
    MojProizFazi.DaliKolic = txtDaliKolic.Text
  End Sub
  Private Sub txtDaliAltKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliAltKolic.Validated
    MojProizFazi.DaliAltKolic = txtDaliAltKolic.Text
  End Sub
  Private Sub txtDaliCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliCena.Validated
    MojProizFazi.DaliCena = txtDaliCena.Text
  End Sub
  Private Sub txtDaliLotBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliLotBr.Validated
    MojProizFazi.DaliLotBr = txtDaliLotBr.Text
  End Sub
  Private Sub txtDaliVodecki_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliVodecki.Validated
    MojProizFazi.DaliVodecki = txtDaliVodecki.Text
  End Sub
End Class
