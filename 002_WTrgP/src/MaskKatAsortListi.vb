' Edits a numbered catalog assortment list held by a BazaKatAsortListi object, shown as a grid
' whose rows pair a first code and name with a second code and name plus an ordinal. OdPocetok
' resets the object and fills the grid through MojKatListi_DodeliOdObj, which also runs whenever
' the object raises DodeliOdObj. On acceptance, DrugoProveriAkc rejects repeated code pairs and
' writes the rows that have a first code back to KatArtLista. The KatAsortPoSto parameter, read
' when the form is created, decides which lookups feed the two code columns. Row insertion and
' block moves change only the grid, and the moves renumber the ordinal column afterwards.
Partial Public Class MaskKatAsortListi
    Inherits WTrgP.MaskOpst

#Region "Deklaracii"

    Private WithEvents MojKatListi As BazaKatAsortListi
    ''' <summary>
    ''' Set while a grid editor (first code, second code or ordinal) has focus and cleared when the
    ''' list number field gets focus; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Mode string for the list: its first character picks the source of the first code column and
    ''' its second character picks the second, so the code reads at least two characters.
    ''' </summary>
    Private bKatAsortPoSto As String = TekParam.ZemiStr("KatAsortPoSto")
    Private GreskaProv As New ErrorProvider
    Private lblBrojLista As New Label
    Private WithEvents txtBrojLista As New NumTextBox("0+")
    Private grboxOsn As New GroupBox
    Private txtIme1 As New OpstTextBox
    Private txtIme2 As New OpstTextBox
    Private txtRbr As New NumTextBox("+")
    Private WithEvents cmdVmetniRed As New Button
    Private WithEvents cmdPremesti As New Button
    Private lblBrojOd As New Label
    Private lblBrojDo As New Label
    Private lblNaBroj As New Label
    Private WithEvents txtBrojOd As New NumTextBox
    Private WithEvents txtBrojDo As New NumTextBox
    Private WithEvents txtNaBroj As New NumTextBox
    Private WithEvents txtSifra1 As TugaSifra
    Private WithEvents txtSifra2 As TugaSifra
    Private WithEvents lstKatListi As NasLstEd

    ''' <summary>
    ''' Working copy of the list rows, filled from the object on load and rebuilt from the grid on
    ''' validation before being handed back as KatArtLista.
    ''' </summary>
    Private Stavki() As BazaKatAsortListi.KatAsortLst


#End Region


    Public Sub New(ByVal LokObj As BazaKatAsortListi, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojKatListi = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Const FontSize As Integer = 10
        Dim numFont As New System.Drawing.Font(TekProm.fontTekNum, FontSize)
        Dim txtFont As New System.Drawing.Font(TekProm.fontTek, FontSize)
        Dim Str1 As String
        Dim Str2 As String

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("m-asortiman", 570, TekProm.fontTekNum, 9, 790)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-brlista", 6, lblBrojLista, txtBrojLista)
        DodPoleDesnoBezLbl(8, cmdVmetniRed, lblBrojLista, 30)
        cmdVmetniRed.Text = resTek.GetStrRob("cmd-vmetni-red")

        DodButton("m-premesti", 10, cmdPremesti)

        DodPole("m-odrbr", 4, lblBrojOd, txtBrojOd)
        DodPoleDesno("do", 4, lblBrojDo, txtBrojDo)
        DodPoleDesno("m-narbr", 4, lblNaBroj, txtNaBroj)
        ZavrsiGroup(624)
        NovBezGroup()
        ' Each branch below tests the first mode character: it creates the lookup editor for
        ' column sif1 and picks that column's header text.
        If bKatAsortPoSto.Substring(0, 1) = "D" Then
            txtSifra1 = New TugaSifra("Komint", 6, txtIme1, GreskaProv)
            Str1 = resTek.GetStrRob("m-dobavuvac")
        End If

        If bKatAsortPoSto.Substring(0, 1) = "G" Then
            txtSifra1 = New TugaSifra("Grupi", 3, txtIme1, GreskaProv)
            Str1 = resTek.GetStrRob("meni-gr")
        End If

        If bKatAsortPoSto.Substring(0, 1) = "2" Then
            txtSifra1 = New TugaSifra("Drugo2", 4, txtIme1, GreskaProv)
            ' The header comes from the alternative mask name with the "#nekod#" marker removed,
            ' and falls back to the resource text when the lookup returns the key unchanged.
            Str1 = Replace(AltIm.NajdiOpcImeMaska("p-pod_art2"), "#nekod#", "", 1, , CompareMethod.Binary)
            If Str1 = "p-pod_art2" Then Str1 = resTek.GetStrRob("p-pod_art2")
        End If

        If bKatAsortPoSto.Substring(0, 1) = "4" Then
            txtSifra1 = New TugaSifra("Drugo4", 4, txtIme1, GreskaProv)
            Str1 = Replace(AltIm.NajdiOpcImeMaska("p-pod_art4"), "#nekod#", "", 1, , CompareMethod.Binary)
            If Str1 = "p-pod_art4" Then Str1 = resTek.GetStrRob("p-pod_art4")
        End If

        If bKatAsortPoSto.Substring(0, 1) = "H" Then
            txtSifra1 = New TugaSifra("KatHier", 20, txtIme1, GreskaProv)
            Str1 = resTek.GetStrRob("m-SifKatHier")
        End If

        If bKatAsortPoSto.Substring(0, 1) = "B" Then
            txtSifra1 = New TugaSifra("DrgPodel", 4, txtIme1, GreskaProv)
            Str1 = resTek.GetStrRob("brend")
        End If

        ' The second mode character "P" ties the second code to subgroups with a header; any other
        ' character uses the article catalog with an empty header.
        If bKatAsortPoSto.Substring(1, 1) = "P" Then
            txtSifra2 = New TugaSifra("Podgrupi", 6, txtIme2, GreskaProv)
            Str2 = resTek.GetStrRob("Podgrupa")
        Else
            txtSifra2 = New TugaSifra("KatArt", 6, txtIme2, GreskaProv)
            Str2 = ""
        End If

        lstKatListi = New NasLstEd("KatListi", 25, 120, 530, 370, Nothing, True, numFont, txtFont)
        With lstKatListi
            .PocniCrtanje()
            .DodajKolona("sif1", Str1, txtSifra1, 80, False, Nothing)
            .DodajKolona("ime1", resTek.GetStrRob("Ime"), txtIme1, 200, True, Nothing)
            ' With "A" as the second mode character, both second-code columns are added with zero
            ' width, so they exist in the grid but are not shown.
            If bKatAsortPoSto.Substring(1, 1) = "A" Then
                .DodajKolona("sif2", Str2, txtSifra2, 0, True, Nothing)
                .DodajKolona("ime2", resTek.GetStrRob("Ime"), txtIme2, 0, True, Nothing)
            Else
                .DodajKolona("sif2", Str2, txtSifra2, 80, False, Nothing)
                .DodajKolona("ime2", resTek.GetStrRob("Ime"), txtIme2, 200, True, Nothing)
            End If
            .DodajKolona("rbr", resTek.GetStrRob("m-rbr"), txtRbr, 90, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs on each move to a new row and stamps that row's ordinal.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With
        Controls.AddRange(New Control() {lstKatListi, txtSifra1, txtIme1, txtSifra2, txtIme2, txtRbr})
        txtBrojLista.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtBrojLista.Enter, AddressOf Pole_Enter
        AddHandler txtSifra1.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra2.Enter, AddressOf Pole_Enter1
        AddHandler txtRbr.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Fills the "rbr" cell with the current row number and returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojKatListi.ForsCepnat()
        lstKatListi.Stavi("rbr", lstKatListi.TekovnaRedica.ToString)
        Return True
    End Function


    Protected Overrides Sub DrugoLoad()
        'prv control na mask prv dobiva fokus
        Me.ActiveControl = txtBrojLista
        ' These controls are left out of the tab order, so tabbing moves between the list number
        ' and the grid without passing through the insert and move controls.
        cmdVmetniRed.TabStop = False
        cmdPremesti.TabStop = False
        txtBrojOd.TabStop = False
        txtBrojDo.TabStop = False
        txtNaBroj.TabStop = False

        lblBrojOd.Width -= 90
        txtBrojOd.Left -= 80
        lblBrojDo.Left -= 190
        lblBrojDo.Width -= 90
        txtBrojDo.Left -= 260
        lblNaBroj.Left -= 5
        lblNaBroj.Width -= 60
        txtNaBroj.Left -= 60

        ' Places the move button on the same line as the target row field, 15 pixels to its right.
        cmdPremesti.Top = txtNaBroj.Top
        cmdPremesti.Left = txtNaBroj.Left + txtNaBroj.Width + 15
    End Sub

    Protected Overrides Sub OdPocetok()
        MojKatListi.Odnovo()
        ' Reset comes first, then the mode is restored on the object before the grid is loaded
        ' from it.
        MojKatListi.KatAsortPoSto = bKatAsortPoSto
        MojKatListi_DodeliOdObj()
        If txtBrojLista.Visible And txtBrojLista.Enabled Then
            Me.ActiveControl = txtBrojLista
        End If
    End Sub

    Private Sub MojKatListi_DodeliOdObj() Handles MojKatListi.DodeliOdObj
        Dim i As Integer
        txtBrojLista.Text = MojKatListi.Broj_ALista.ToString
        With MojKatListi
            ' Stavki gets exactly as many elements as KatArtLista; an array with upper bound -1
            ' gives an empty Stavki and copies nothing.
            ReDim Stavki(UBound(.KatArtLista))
            Array.Copy(.KatArtLista, Stavki, UBound(.KatArtLista) + 1)
        End With

        With lstKatListi
            .PocniCrtanje()
            .BrisiLista()

            ' One grid row per element in object order, then a blank row at the end for new
            ' entries.
            For i = 0 To UBound(Stavki)
                Dim Stav() As String = _
                 {Stavki(i).Sifra1, _
                  Stavki(i).Ime1, _
                  Stavki(i).Sifra2, _
                  Stavki(i).Ime2, _
                  Stavki(i).Reden_Broj.ToString}
                .DodajRedica(Stav)
            Next

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Stat As Boolean
        Stat = ProveriStavki()
        Return Stat
    End Function

    Private Function ProveriStavki() As Boolean
        Dim lRedCount As Integer = lstKatListi.BrojNaRedici
        Dim i As Integer
        Dim orbr As Integer
        Dim j As Integer
        Dim ckat1 As String
        Dim ckat2 As String

        ' Clears any earlier error mark and status text, so a passing check leaves no message
        ' behind.
        GreskaProv.SetError(lstKatListi, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Stavki(-1)
        If lRedCount > 0 Then
            ' Sized for the worst case in which every row has a first code; trimmed after the copy
            ' loop.
            ReDim Stavki(lRedCount)
            'ima stavki, proveri gi

            For i = 1 To lRedCount
                ' Each pair of rows is compared once (j > i). Rows with an empty first code are
                ' never reported, and the trimmed second codes must also match. For example, rows
                ' 2 and 5 both holding "A"/"X" stop validation and focus the first code editor.
                For j = i + 1 To lRedCount
                    ckat1 = lstKatListi.Pole("sif1", i).Trim
                    ckat2 = lstKatListi.Pole("sif2", i).Trim
                    If ckat1 <> "" AndAlso ckat1 = lstKatListi.Pole("sif1", j).Trim AndAlso _
                    ckat2 = lstKatListi.Pole("sif2", j).Trim Then
                        Msg.Por("IstiRedovi", "br. " & i.ToString & " " & j.ToString)
                        Me.ActiveControl = txtSifra1
                        Return False
                    End If
                Next

            Next

            orbr = -1
            ' Only rows with a non-blank first code are kept, and Reden_Broj is the grid row
            ' number, not the position in Stavki. For example, rows 1 "A", 2 blank and 3 "B" give
            ' Stavki(0) with 1 and Stavki(1) with 3.
            For i = 1 To lRedCount
                If lstKatListi.Pole("sif1", i).Trim <> "" Then
                    orbr += 1
                    With Stavki(orbr)
                        .Sifra1 = lstKatListi.Pole("sif1", i).Trim
                        .Sifra2 = lstKatListi.Pole("sif2", i).Trim
                        .Reden_Broj = i
                    End With
                End If
            Next
            ' If no row had a first code, orbr stays -1 and Stavki becomes an empty array.
            ReDim Preserve Stavki(orbr)
        End If

        ' Names are not copied into Stavki; only codes and ordinals go back to the object.
        MojKatListi.KatArtLista = Stavki
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid editor has focus.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub txtBrojLista_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrojLista.Validated
        ' Pushes the mode and the typed list number into the object as soon as the number field is
        ' left.
        MojKatListi.KatAsortPoSto = bKatAsortPoSto
        MojKatListi.Broj_ALista = Konv.TxtVoInt(txtBrojLista.Text)
    End Sub

    Protected Overrides Sub PecatiTekObjekt()
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-katart", "a-pregart", "a-podgr", "a-pregpgr", "a-orged"}
    End Function

    Private Sub cmdVmetniRed_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdVmetniRed.Click
        ' Inserts a blank row at the current row and returns focus to the first code editor for
        ' filling it.
        lstKatListi.InsertRedica(lstKatListi.TekovnaRedica)
        lstKatListi.OsveziOdLista()
        Me.ActiveControl = txtSifra1
    End Sub

    Private Sub cmdPremesti_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPremesti.Click
        Dim i As Integer
        ' Reads the source block start, block end and target row; an empty end means a one-row
        ' block.
        Dim BrodP As Integer = Konv.TxtVoInt(txtBrojOd.Text)
        Dim BrdoP As Integer = Konv.TxtVoInt(txtBrojDo.Text)
        Dim BrdoN As Integer = Konv.TxtVoInt(txtNaBroj.Text)
        Dim IzbStav As Integer
        Dim redIzm As Integer
        Dim redDi As Integer

        If BrodP <= 0 Then
            Msg.Por("VnRbrOd")
            Exit Sub
        End If

        If BrdoP = 0 Then BrdoP = BrodP
        If BrdoP < BrodP Then
            Msg.Por("BrDoPomal")
            Exit Sub
        End If
        ' A target row inside the moved block, or an empty or zero target, leaves the grid as it is.
        If BrdoN <= 0 OrElse (BrdoN >= BrodP AndAlso BrdoN <= BrdoP) Then Exit Sub

        IzbStav = BrdoP - BrodP
        ' Holds the codes and names of the block, IzbStav + 1 rows; ordinals are not saved because
        ' PodrediRbrLst rewrites them all.
        Dim ArrCuv(IzbStav) As BazaKatAsortListi.KatAsortLst
        For i = 0 To IzbStav
            ArrCuv(i).Sifra1 = lstKatListi.Pole("sif1", i + BrodP)
            ArrCuv(i).Ime1 = lstKatListi.Pole("ime1", i + BrodP)
            ArrCuv(i).Sifra2 = lstKatListi.Pole("sif2", i + BrodP)
            ArrCuv(i).Ime2 = lstKatListi.Pole("ime2", i + BrodP)
        Next
        ' The copies are inserted from the target row downward, so the block keeps its order.
        For i = 0 To IzbStav
            lstKatListi.InsertRedica(i + BrdoN)
            lstKatListi.Stavi("sif1", i + BrdoN, ArrCuv(i).Sifra1)
            lstKatListi.Stavi("ime1", i + BrdoN, ArrCuv(i).Ime1)
            lstKatListi.Stavi("sif2", i + BrdoN, ArrCuv(i).Sifra2)
            lstKatListi.Stavi("ime2", i + BrdoN, ArrCuv(i).Ime2)
        Next
        lstKatListi.OsveziOdLista()
        ' When the target is above the block, the inserts push the originals down by the block
        ' size; otherwise they stay in place. For example, moving rows 5 to 6 up to row 2 gives
        ' redDi 6 and redIzm 7, one less than rows 7 and 8; moving rows 2 to 3 down to row 8 gives
        ' 1 and 2.
        If BrodP > BrdoN Then
            redDi = BrodP + (BrdoP - BrodP)
            redIzm = BrdoP + (BrdoP - BrodP)
        Else
            redDi = BrodP - 1
            redIzm = BrdoP - 1
        End If
        lstKatListi.BrisiRedici(redDi, redIzm)

        PodrediRbrLst()
        Me.ActiveControl = txtSifra1

    End Sub

    ''' <summary>
    ''' Renumbers the ordinal column 1, 2, 3 and so on in grid order, so ordinals follow the rows
    ''' after a move.
    ''' </summary>
    Private Sub PodrediRbrLst()
        Dim i As Integer
        For i = 1 To lstKatListi.BrojNaRedici
            lstKatListi.Stavi("rbr", i, i.ToString)
        Next
    End Sub

End Class
