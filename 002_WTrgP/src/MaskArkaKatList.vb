' Edits a keyed list of article rows held by a BazaArkaKatList object. The object raises
' DodeliOdObj to have its key and StavkiCen array copied into the grid, followed by a blank row
' for new entries. On acceptance, ProveriStavki rejects repeated article codes and copies the
' non-blank rows back into StavkiCen. When an article cell is left, a repeat elsewhere can be
' reported; if the user agrees, focus later jumps to that row's param2 cell once param1 is
' entered.
Imports SelvavikLib.Konvert
Imports SelvavikLib.Msg
Imports SelvavikLib.KnigEvid

Public Class MaskArkaKatList

    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' True while an editor inside the grid has focus and False while the key field has it;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Row number to jump to when param1 next gets focus, with 0 meaning no jump is pending.
    ''' txtArt_Izlez sets it, and VidiOdisNaLin and every move to a new row clear it.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0

    Private GreskaProv As New ErrorProvider

    Private grboxOsn As New GroupBox
    Private lblKluc_Sodrz As New Label
    Private WithEvents txtKluc_Sodrz As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Editor for the art column; it is given txtImeArt, which is the editor of the name column.
    ''' </summary>
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtdParam1 As New NumTextBox
    Private WithEvents txtdParam2 As New NumTextBox
    Private WithEvents txtdParam3 As New NumTextBox
    Private WithEvents txtdParam4 As New NumTextBox
    Private WithEvents txtMarkiraj As New OpstTextBox
    Dim sPoraka As String = ""

    ''' <summary>
    ''' Declared WithEvents so that its DodeliOdObj event reloads the screen.
    ''' </summary>
    Private WithEvents MojArkaKatList As BazaArkaKatList
    Private bBesePocDat, bBeseKrDat As Date

    Public Sub New(ByVal LokObj As BazaArkaKatList, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()

        MojArkaKatList = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fntStavki, fntStavkiText As Font
        fntStavki = New Font(TekProm.fontTekNum, 10)
        fntStavkiText = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 850)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("Grupa", 10, lblKluc_Sodrz, txtKluc_Sodrz)
        ZavrsiGroup(624)

        NovBezGroup()
        ' The column keys given below are the names that Pole and OdiNaRedicaKolona look up later,
        ' so a renamed key must be renamed in those calls too.
        lstStavki = New NasLstEd("sostav", 10, 120, 740, 370, Nothing, True, fntStavki, fntStavkiText)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .DodajKolona("art", resTek.GetStrRob("p-art"), _
                txtArt, 60, False, AddressOf txtArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), _
                txtImeArt, 140, True, Nothing)
            .DodajKolona("param1", resTek.GetStrRob("m-param1"), _
                txtdParam1, 100, False, Nothing)
            .DodajKolona("param2", resTek.GetStrRob("m-param2"), _
                txtdParam2, 100, False, Nothing)

            .DodajKolona("param3", resTek.GetStrRob("m-param3"), _
                        txtdParam3, 100, False, Nothing)
            .DodajKolona("param4", resTek.GetStrRob("m-param4"), _
                        txtdParam4, 100, False, Nothing)

            .DodajKolona("markiraj", resTek.GetStrRob("m-markiraj"), _
                       txtMarkiraj, 60, False, Nothing)

            ' Starts the grid with one empty row to type into.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' The focus handlers are attached before Pocni, so bGridAktiven is tracked from the
            ' first focus change.
            DodajHandleri()
            .Pocni()
        End With

        ' The column editors go into the form's own Controls as well as into the grid.
        Me.Controls.AddRange(New Control() {lstStavki, txtArt, txtImeArt, _
                txtdParam1, txtdParam2, txtdParam3, txtdParam4, txtMarkiraj})

        txtKluc_Sodrz.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtKluc_Sodrz.Enter, AddressOf Pole_Enter
        AddHandler txtArt.Enter, AddressOf Pole_Enter1
        AddHandler txtdParam2.Enter, AddressOf Pole_Enter1
        AddHandler txtdParam1.Enter, AddressOf Pole_Enter1
        AddHandler txtdParam3.Enter, AddressOf Pole_Enter1
        AddHandler txtdParam4.Enter, AddressOf Pole_Enter1
        AddHandler txtMarkiraj.Enter, AddressOf Pole_Enter1
    End Sub


    Private Function ProvPocDat() As Boolean


    End Function

    Private Function ProvkrDat() As Boolean


    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Row-change callback registered with the grid: it calls ForsCepnat on the data object and
    ''' always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojArkaKatList.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKluc_Sodrz
    End Sub

    ''' <summary>
    ''' Resets the data object, redraws from it, and puts focus on the key field only if that field
    ''' can take it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojArkaKatList.Odnovo()
        MojArkaKatList_DodeliOdObj()
        If txtKluc_Sodrz.Visible And txtKluc_Sodrz.Enabled Then
            Me.ActiveControl = txtKluc_Sodrz
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the data object inside a PocniCrtanje/ZavrsiCrtanjeBezFokus pair, so
    ''' no row takes focus. A Nothing StavkiCen gives just the blank row.
    ''' </summary>
    Private Sub MojArkaKatList_DodeliOdObj() Handles MojArkaKatList.DodeliOdObj
        Dim i As Integer
        Dim aStavki() As String

        txtKluc_Sodrz.Text = MojArkaKatList.Kluc_Sodrz

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        If Not MojArkaKatList.StavkiCen Is Nothing Then
            For i = 0 To UBound(MojArkaKatList.StavkiCen)
                ' param1 and param2 are converted from numbers; param3, param4 and Markiraj are
                ' passed as they are, matching how ProveriStavki reads them back as strings.
                aStavki = New String() {MojArkaKatList.StavkiCen(i).SifArt, _
                                    MojArkaKatList.StavkiCen(i).ImeArt, _
                                    Convert.ToString(MojArkaKatList.StavkiCen(i).dParam1), _
                                    Convert.ToString(MojArkaKatList.StavkiCen(i).dParam2), _
                                    MojArkaKatList.StavkiCen(i).dParam3, _
                                    MojArkaKatList.StavkiCen(i).dParam4, _
                                    MojArkaKatList.StavkiCen(i).Markiraj}
                lstStavki.DodajRedica(aStavki)
            Next
        End If


        ' A trailing empty row is always added for a new entry.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()

    End Function

    ''' <summary>
    ''' Acceptance check. It returns False at the first repeated article code. Otherwise it returns
    ''' True after packing the rows into StavkiCen.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim brojStavki As Integer = lstStavki.BrojNaRedici
        Dim i, U, j, k, J3 As Integer
        Dim sTrgETizvAr As String
        Dim sIspr As String

        Dim nas As BazaArkaKatList.StCenovnik
        Dim SveSt() As BazaArkaKatList.StCenovnik
        Dim kolic, Cena1, Cena2, Cena3, Cena4, Cena5, Cena6 As Decimal
        Dim dTezXPak, iBroj As Decimal
        Dim SeTarira As String

        kolic = Decimal.Zero
        GreskaProv.SetError(lstStavki, "")

        oForm.staPrv.Panels(0).Text = ""
        ' prv proveruvam dali ima dupli 
        ' ART dupli se, drugite ponavuvanja ne se

        For i = 1 To brojStavki
            sTrgETizvAr = lstStavki.Pole("art", i).ToString.Trim

            ' Rows are numbered from 1, and each non-blank code is compared only with later rows.
            ' For codes A, B, A, row 1 matches row 3 and the message names A.
            If Not sTrgETizvAr = "" Then
                For J3 = i + 1 To brojStavki
                    If sTrgETizvAr = lstStavki.Pole("art", J3).ToString.Trim Then
                        MsgBox("Ima dva isti artikli " & sTrgETizvAr)
                        Return False
                    End If
                Next
            End If
        Next

        ReDim SveSt(-1)
        If brojStavki > 0 Then
            ' Sized for the worst case, then trimmed. For 3 rows with row 2 blank, SveSt(3) has
            ' four slots, U ends at 1, and ReDim Preserve leaves two entries. If every row is
            ' blank, U stays -1 and the result is an empty array.
            ReDim SveSt(brojStavki)
            U = -1
            For j = 0 To brojStavki - 1
                If Not lstStavki.Pole("art", j + 1).Trim = "" Then
                    U += 1
                    k = U
                    SveSt(k).SifArt = lstStavki.Pole("art", j + 1).Trim
                    SveSt(k).ImeArt = lstStavki.Pole("imeart", j + 1).Trim
                    SveSt(k).dParam1 = TxtVoDec(lstStavki.Pole("param1", j + 1))
                    SveSt(k).dParam2 = TxtVoDec(lstStavki.Pole("param2", j + 1))
                    SveSt(k).dParam3 = ObjVoStr(lstStavki.Pole("param3", j + 1)).Trim
                    SveSt(k).dParam4 = ObjVoStr(lstStavki.Pole("param4", j + 1)).Trim
                    SveSt(k).Markiraj = ObjVoStr(lstStavki.Pole("markiraj", j + 1)).Trim
                End If
            Next
            ReDim Preserve SveSt(U)
            ' With zero grid rows this block is skipped, so StavkiCen keeps its previous value.
            MojArkaKatList.StavkiCen = SveSt
        End If


        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function


    ''' <summary>
    ''' Preview navigation is refused while focus is in the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies the trimmed key into the data object each time the field validates.
    ''' </summary>
    Private Sub txtKluc_Sodrz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKluc_Sodrz.Validated
        MojArkaKatList.Kluc_Sodrz = txtKluc_Sodrz.Text.Trim()
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {""}
    End Function

    ''' <summary>
    ''' Moving to another row drops any pending jump.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub

    ''' <summary>
    ''' Runs when the article cell is left. If another row holds the same code, the user is asked
    ''' whether to go to that line, and a yes stores the line for VidiOdisNaLin. It returns True
    ''' whatever the answer.
    ''' </summary>
    Private Function txtArt_Izlez() As Boolean
        Dim KadeDupla As Integer
        If ProvIstiArt(txtArt.Text.Trim(), _
                    lstStavki.TekovnaRedica, KadeDupla) Then
            If Norrelor("art-poveke-stv", txtArt.Text & ": Linija " & KadeDupla.ToString(), DaNe.Ne, True, _
                        "odi-na-stavkata", "") Then

                bImaDaOdisNaLin = KadeDupla
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True with KadeDupla set to the first other row whose stored art value equals
    ''' wSifArt. An empty code never counts as a repeat.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, _
                    ByVal NaKojaRedica As Integer, _
                    ByRef KadeDupla As Integer) As Boolean
        Dim J As Integer
        Dim tarticl As String

        If wSifArt = "" Then
            Return False
        End If
        With lstStavki
            For J = 1 To .BrojNaRedici
                tarticl = .Pole("art", J)
                If tarticl = wSifArt Then
                    If Not J = NaKojaRedica Then
                        KadeDupla = J
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Consumes the pending jump once: it moves to the stored row's param2 column and resets the
    ''' row to 0.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "param2")
            bImaDaOdisNaLin = 0
        End If
    End Sub

    ''' <summary>
    ''' Entering param1 is when a jump chosen in txtArt_Izlez takes effect.
    ''' </summary>
    Private Sub txtdParam1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdParam1.Enter
        VidiOdisNaLin()
    End Sub

End Class
