Public Class PodgWhmSekcii
  Private GreskaProv As New System.Windows.Forms.ErrorProvider
  Private sKojIzv As String = ""

  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost)
    '
    ' Required for Windows Form Designer support
    '
    InitializeComponent()
  End Sub
  Protected Overloads Overrides Sub NacrtajEkran()
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-whmsekcii", 550, TekProm.fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Sredna)
    NovContainer(pnlLev)
    NovBezGroup()
    NadoluTekMe(0.1) 'malku ponagore od vo sredina
    DodPoleOpisMe("p-OE", 5, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
    ' sKojIzv is read while the screen is built, so KojIzv must be set before that, or the section
    ' field is never added.
    If sKojIzv = "LOKACII" Then
      DodPoleMe("m-sekcid", 12, lblSolsalixID, txtSolsalixID)
    End If

    ZavrsiNovBezGroup()
  End Sub 'NacrtajEkran
  Protected Overloads Overrides Sub DrugoLoad()
    SamoEkran_i_Def()
    Me.ActiveControl = txtOrgEd

  End Sub
  Protected Overloads Overrides Sub NaknPoPotv()
    Me.ActiveControl = txtOrgEd
  End Sub
  Protected Overloads Overrides Function TocnaVisina() As Integer
    Return 400
  End Function
  'Vo ovaa funkcija mora da se kodira sekoj izve?taj koj se povikuva od ovaa klasa
  'i soodvetniot slu?aj ?to treba da se napravi
  Protected Overloads Overrides Sub IzvrsiPrikaz()
    ' Any value other than "LOKACII", including the empty default, lists sections.
    If sKojIzv = "LOKACII" Then
      ' txtSolsalixID exists on screen only in this mode, the same test as when the screen was built.
      IzvWHM.LokaciiVoMagacin(KadeIzv, txtOrgEd.Text, Konv.ObjVoStr(txtSolsalixID.Text))
    Else
      IzvWHM.SekciiVoMagacin(KadeIzv, txtOrgEd.Text)

    End If


  End Sub 'IzvrsiPrikaz
  ''' <summary>
  ''' Setting this after the screen is drawn changes the report run but not the fields shown.
  ''' </summary>
  Public Property KojIzv() As String
    Get
      Return sKojIzv

    End Get
    Set(ByVal Value As String)
      sKojIzv = Value
    End Set
  End Property

End Class
