''' <summary>
''' Edits one production-process record held in a BazaProizProces object, with only a key box and a
''' name box on a small form. Values reach the screen through MojProizProces_DodeliOdObj, which runs
''' on the object's event and after OdPocetok resets it. The name goes back to the object when its
''' box raises Validated, and no DrugoProveriAkc override is given, so the base check applies.
''' </summary>
Public Class MaskProizProces : Inherits MaskOpst

  Private WithEvents MojProizProces As BazaProizProces

  Public Sub New(ByVal LokObj As BazaProizProces, ByVal AktMoznost As String)
    MyBase.New(LokObj, AktMoznost)
    InitializeComponent()
    MojProizProces = LokObj
    ' Replaces the designer's key box after InitializeComponent with a Kluc, which is tied to this
    ' record and the navigation buttons.
    txtSifra_PProces = _
    New Kluc("ProizProces", 6, MojProizProces, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
  End Sub
  Protected Overrides Sub NacrtajEkran()
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)

    SetirajParamForma(TekProm.TipoviMaski.Mala)

    NovGroup(grboxOsn)
    DodPole("Sifra", 6, lblSifra_PProces, txtSifra_PProces)
    DodPole("Ime", 32, lblIme_PProces, txtIme_PProces)
    NadoluTek(1)
    ZavrsiGroup(624)
  End Sub
  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = txtSifra_PProces
    grboxOsn.Top += 20
  End Sub
  Protected Overrides Sub OdPocetok()
    MojProizProces.Odnovo()
    ' Direct call so the boxes show the object's state right after Odnovo.
    MojProizProces_DodeliOdObj()
    If txtSifra_PProces.Visible And txtSifra_PProces.Enabled Then _
    Me.ActiveControl = txtSifra_PProces
  End Sub
  Private Sub MojProizProces_DodeliOdObj() Handles MojProizProces.DodeliOdObj
    With MojProizProces
      Me.txtSifra_PProces.Text = .Sifra_PProces
      Me.txtIme_PProces.Text = .Ime_PProces
    End With
  End Sub
  Protected Overrides Function TocnaVisina() As Integer
    Return 450
  End Function
  Protected Overrides Sub CistPregled()
    IzvMatic.PreglProizProces("G")
  End Sub
  Private Sub txtIme_PProces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme_PProces.Validated
    MojProizProces.Ime_PProces = txtIme_PProces.Text
  End Sub
End Class
