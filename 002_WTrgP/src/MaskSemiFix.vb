' Edits one BazaSemiFix record on screen: a header box bound to ProizSema and a grid of item rows
' (article code, name, unit price, PoVodeckiArtikl) bound to StavkiSema. When the record raises
' DodeliOdObj, the header box and the grid are rebuilt from it. Header edits go back through the
' box's Validated handler. Grid edits go back only when the base form calls DrugoProveriAkc, which
' checks every row and then replaces StavkiSema. A focus flag set by the Enter handlers records
' whether the user is inside the grid's editors, and it turns off preview navigation.
Imports System.Data.SqlClient
Public Class MaskSemiFix
    Inherits WTrgP.MaskOpst

#Region "Deklaracii"
  ''' <summary>
  ''' True while one of the grid's column editor boxes has focus, and False once the header box is
  ''' entered. MozePreviewNavig reads it.
  ''' </summary>
  Dim bGridAktiven As Boolean = False

  Dim GreskaProv As New ErrorProvider
  Private lblProizSema As New Label
  WithEvents txtProizSema As New WTrgP.OpstTextBox

  Dim grboxOsn As New GroupBox
  Dim txtImeSur As New OpstTextBox
  Private WithEvents txtSifSur As New TugaSifra("KatArt", 6, txtImeSur, Nothing)
  Dim txtCena As New NumTextBox
  Dim txtVodeckiArtikl As New StrTextBox(1, "DN", False, Nothing)

  Dim sPoraka As String = ""

  ''' <summary>
  ''' Read once, when the form is built. Any value other than "N" makes ProveriStavki require that
  ''' every article it can load is a service (SMatUsl = "U").
  ''' </summary>
  Dim ProizvFixTrosUsl As String = TekParam.ZemiStr("ProizvFixTrosUsl")

  Private WithEvents MojSemaFix As BazaSemiFix
  Private WithEvents lstSostav As NasLstEd
#End Region

#Region "Osnovni"
  Public Sub New(ByVal LokObj As BazaSemiFix, ByVal AktMoznost As String)
    MyBase.New(LokObj, False, AktMoznost)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    MojSemaFix = LokObj
  End Sub
#End Region

#Region "Iscrtuvanje na ekran"
  Protected Overrides Sub NacrtajEkran()
    Dim i As Integer = 12
    Dim F1, F2 As Font
    F1 = New System.Drawing.Font(TekProm.fontTekNum, i)
    F2 = New System.Drawing.Font(TekProm.fontTek, i)

    GreskaProv.ContainerControl = Me

    OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 820)
    SetirajParamForma(TekProm.TipoviMaski.Gusta)
    NovGroup(grboxOsn)
    DodPole("sema", 6, lblProizSema, txtProizSema)
    ZavrsiGroup(624)


    NovBezGroup()


    lstSostav = New NasLstEd("sostav", 30, 120, 580, 370, Nothing, True, F1, F2)
    With lstSostav
      .PocniCrtanje()
      .DodajKolona("sifart", resTek.GetStrRob("p-art"), txtSifSur, 80, False, Nothing)
      .DodajKolona("imesur", resTek.GetStrRob("Ime"), txtImeSur, 280, True, Nothing)
      .DodajKolona("cena", resTek.GetStrRob("cena-po-ed"), txtCena, 120, False, Nothing)
      .DodajKolona("nosecki", resTek.GetStrRob("po-nosecki"), txtVodeckiArtikl, 120, False, Nothing)
      .DodajRedica()
      .ZavrsiCrtanje()

      .PostaviCallBackRutini(AddressOf OdiVoNovRed)
      DodajHandleri()
      .MozeBrisenjeRed = True
      .Pocni()
    End With

    Controls.AddRange(New System.Windows.Forms.Control() {lstSostav, txtSifSur, txtImeSur, txtCena, txtVodeckiArtikl})
    txtProizSema.DelOdKluc = True '- dodadeno 25.03.2003

  End Sub

  Private Sub DodajHandleri()
    AddHandler txtProizSema.Enter, AddressOf Pole_Enter
    AddHandler txtSifSur.Enter, AddressOf Pole_Enter1
    AddHandler txtCena.Enter, AddressOf Pole_Enter1
    AddHandler txtVodeckiArtikl.Enter, AddressOf Pole_Enter1
  End Sub

  Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
    bGridAktiven = False
  End Sub

  Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
    bGridAktiven = True
  End Sub

  ''' <summary>
  ''' The grid calls this back when the cursor moves to another row. It always has the record run
  ''' ForsCepnat and always returns True.
  ''' </summary>
  Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
    MojSemaFix.ForsCepnat()
    Return True
  End Function

  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = txtProizSema
  End Sub

  ''' <summary>
  ''' Clears the record, then calls the DodeliOdObj handler directly so the screen shows the emptied
  ''' record.
  ''' </summary>
  Protected Overrides Sub OdPocetok()
    MojSemaFix.Odnovo()
    MojSemaFix_DodeliOdObj("")
    If txtProizSema.Visible And txtProizSema.Enabled Then Me.ActiveControl = txtProizSema
  End Sub
#End Region


#Region "Pole Handlers"

  ''' <summary>
  ''' UBound is -1 for an empty StavkiSema, so no rows are added then. Each item becomes a
  ''' four-string row in column order, and one blank row is appended last for entering a new item.
  ''' The BezFokus calls finish drawing without moving focus into the grid.
  ''' </summary>
  Private Sub MojSemaFix_DodeliOdObj(ByVal ImeArt As String) Handles MojSemaFix.DodeliOdObj
    With MojSemaFix
      txtProizSema.Text = .ProizSema

      Dim IBaraj, iind As Integer
      IBaraj = UBound(.StavkiSema)

      lstSostav.PocniCrtanje()
      lstSostav.BrisiLista()
      For iind = 0 To IBaraj
        Dim s(3) As String
        s(0) = .StavkiSema(iind).Sifra_art
        s(1) = .StavkiSema(iind).ImeArt
        s(2) = .StavkiSema(iind).Cena
        s(3) = .StavkiSema(iind).PoVodeckiArtikl
        lstSostav.DodajRedica(s)
      Next

    End With
    lstSostav.DodajRedica()
    lstSostav.ZavrsiCrtanjeBezFokus()
    lstSostav.PocniBezFokus()
  End Sub

#End Region

#Region " Promeneto zatoa sto odtamu se vrakjae stavka vo Semi_Fiks_sostavnica"
  ''' <summary>
  ''' The base form's acceptance check is just the grid validation. Its result also decides whether
  ''' StavkiSema is replaced.
  ''' </summary>
  Protected Overrides Function DrugoProveriAkc() As Boolean
    Dim B As Boolean
    B = ProveriStavki()
    Return B
  End Function
#End Region

#Region "Provera i zapisuvanje"
    ' Isto kako za PrijemRobaPr (Semi_Fiks_sostavnica)
    Private Function ProveriStavki() As Boolean
        Dim brNaRedici As Integer
        brNaRedici = lstSostav.BrojNaRedici
        GreskaProv.SetError(lstSostav, "")
        oForm.staPrv.Panels(0).Text = ""

        Dim Sema() As WTrgP.BazaSemiFix.SemiFix
        Dim SSif As String
        Dim vCena As Decimal
        Dim iind As Integer

        If brNaRedici > 0 Then
            For iind = 1 To brNaRedici
                SSif = lstSostav.Pole("sifart", iind).Trim
                vCena = Konv.TxtVoDec(lstSostav.Pole("cena", iind))

                ' A price without an article code is rejected, while a row with neither passes and
                ' is dropped later. Example: row 3 with an empty code and price 5 stops with "3:
                ' ... ?!" on the grid and in the status bar, and focus goes to the grid.
                If SSif = "" And vCena <> 0 Then
                    Me.ActiveControl = lstSostav
                    sPoraka = iind & ": " & resTek.GetStrRob("m-sifart") & " ?!"
                    GreskaProv.SetError(lstSostav, sPoraka)
                    oForm.staPrv.Panels(0).Text = sPoraka
                    Return False
                End If

                If vCena < 0 Then
                    Me.ActiveControl = lstSostav
                    sPoraka = iind & ": " & resTek.GetStrRob("m-cena") & " ?!"
                    GreskaProv.SetError(lstSostav, sPoraka)
                    oForm.staPrv.Panels(0).Text = sPoraka
                    Return False
                End If

                ' da proveri dali artiklot bi trebalo da bide usluga - propraven
                If ProizvFixTrosUsl <> "N" Then
                    Dim ArtPom As New BazaArtikl
                    Dim msg As Greski
                    Dim ret As Boolean
                    ret = ArtPom.Podigni(SSif, PodigniOpcii.Postoecki, msg)
                    If ret Then
                        If ArtPom.SMatUsl <> "U" Then
                            MsgBox("Artiklot " & SSif & " ne e usluzen")
                            Return False
                        End If
                    End If
                End If
            Next iind
        End If


        Dim i As Integer
        ReDim Sema(-1)

        ' With no rows, the record gets an empty item array rather than Nothing.
        If brNaRedici <= 0 Then
            MojSemaFix.StavkiSema = Sema
            Return True
        End If

        ' The array is sized for the worst case, one slot more than the rows, and then trimmed.
        ' ind counts only rows that have a code, so ReDim Preserve Sema(ind) keeps exactly those.
        ' Example: 4 rows with the third code blank give ind = 2 and three items; if no row has a
        ' code, ind stays -1 and the array is empty.
        ReDim Sema(brNaRedici)
        Dim ind As Integer = -1
        For i = 1 To brNaRedici
            If lstSostav.Pole("sifart", i).Trim <> "" Then
                ind += 1
                With Sema(ind)
                    .Sifra_art = lstSostav.Pole("sifart", i).Trim
                    .Cena = Konv.TxtVoDec(lstSostav.Pole("cena", i))
                    .PoVodeckiArtikl = lstSostav.Pole("nosecki", i).Trim
                End With
            End If
        Next
        ReDim Preserve Sema(ind)
        ' Items are assigned only after every row has passed, so a failed check leaves StavkiSema
        ' unchanged.
        MojSemaFix.StavkiSema = Sema

        Return True
    End Function
#End Region

  Protected Overrides Function MozeKopceNavig() As Boolean
    Return False
  End Function

  ' dokolku e pismen preview da go zabrani vistrel vo Naba od Tabela
  Protected Overrides Function MozePreviewNavig() As Boolean
    If bGridAktiven Then Return False Else Return True
  End Function

  ''' <summary>
  ''' Header edits reach the record as soon as the box validates, unlike grid edits, which wait for
  ''' ProveriStavki.
  ''' </summary>
  Private Sub txtProizSema_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProizSema.Validated
    MojSemaFix.ProizSema = txtProizSema.Text
  End Sub

#Region " Izvestai "
  Protected Overrides Sub PecatiTekObjekt()
  End Sub
#End Region

  Protected Overrides Function DefMeniLevo() As String()
    Dim Mko() As String = {"a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", "a-pec_rabnal", _
            "a-sostav", "a-pr_sostav", "a-semi_fix"}
    Return Mko
  End Function


End Class
