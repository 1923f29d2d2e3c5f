''' <summary>
''' Edits one article's list of sub-codes. A key field holds the article code, and below it a
''' five-column grid holds barcode, color code and name, and size code and name. Data moves from the
''' BazaKatPodSifra object into the grid when the object raises DodeliOdObj. It moves back into the
''' object's StavkiKatPodSifra array through ProveriStavki during the acceptance check. A scanned
''' barcode goes into the first empty barcode row at or after the current one, and focus events keep
''' bGridAktiven current so preview navigation is blocked while a grid editor has focus.
''' </summary>
Public Class MaskKatPodSifra
    Inherits MaskOpst
    ''' <summary>
    ''' Set True when any grid column editor gains focus and False when the article code field does;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    Dim GreskaProv As New ErrorProvider
    Dim lblSifra_Art As New Windows.Forms.Label, lblImeArt As New Windows.Forms.Label

    ''' <summary>
    ''' Working copy of the rows, filled from the object when loading and from the grid when
    ''' checking.
    ''' </summary>
    Dim Stavki() As BazaKatPodSifra.StaKatPodSifra
    Private WithEvents txtSifra_Art As TugaSifra = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    ''' <summary>
    ''' These text boxes become the in-place editors of the grid columns added in NacrtajEkran, and
    ''' each code field is handed the box that shows its name.
    ''' </summary>
    Private WithEvents txtSifra_PodSif_Art As OpstTextBox = New OpstTextBox

    Private WithEvents txtImeBoja As OpstTextBox = New OpstTextBox
    Private WithEvents txtSifra_Boja As TugaSifra = New TugaSifra("Boja", 4, txtImeBoja, Nothing, True)

    Private WithEvents txtImeVelic As OpstTextBox = New OpstTextBox
    Private WithEvents txtSifra_Velic As TugaSifra = New TugaSifra("Velicina", 4, txtImeVelic, Nothing, True)

    Dim grboxOsn As New Windows.Forms.GroupBox
    Dim grboxKluc As New Windows.Forms.GroupBox
    Private WithEvents MojKatPodSifra As BazaKatPodSifra
    Private WithEvents lstKatPodSifra As NasLstEd
    Private WithEvents ctrlEdit As Control


    Dim BojaGR1 As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 100, 0)
    Dim BojaGR2 As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 100)
    Dim BrGreska1, BrGreska2 As Integer

    Dim sPoraka As String = ""

    ''' <summary>
    ''' The object is also kept in a WithEvents field so that its DodeliOdObj event reaches this
    ''' form.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKatPodSifra, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MojKatPodSifra = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontStavki, fontNasLst As System.Drawing.Font


        fontStavki = New System.Drawing.Font(TekProm.fontTekNum, 10)
        fontNasLst = New System.Drawing.Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-OE", 580, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxKluc)
        DodPoleOpis("p-art", 6, lblSifra_Art, txtSifra_Art, lblImeArt, 30)
        ZavrsiGroup(624)

        ' The grid starts 55 pixels below the article code label and has the same 624 width as the
        ' key group.
        lstKatPodSifra = New NasLstEd("KatPodSifra", 15, lblSifra_Art.Top + 55, 624, 420, Nothing, True, fontStavki, fontNasLst)

        With lstKatPodSifra
            .PocniCrtanje()
            .DodajKolona("barkod", modPrv.resTek.GetStrRob("m-barkod"), txtSifra_PodSif_Art, 200, False, Nothing)
            .DodajKolona("sifraboja", modPrv.resTek.GetStrRob("m-sifboja"), txtSifra_Boja, 90, False, Nothing)
            .DodajKolona("imeboja", modPrv.resTek.GetStrRob("m-imeboja"), txtImeBoja, 110, True, Nothing)
            .DodajKolona("sifravelic", modPrv.resTek.GetStrRob("m-sifravelic"), txtSifra_Velic, 100, False, Nothing)
            .DodajKolona("imevelic", modPrv.resTek.GetStrRob("m-velicina"), txtImeVelic, 100, True, Nothing)
            ' One empty row is added so entry can begin at once.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Focus handlers are attached before Pocni starts the grid.
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With

        ' The column editors have to be on the form so they can be shown inside the grid.
        Controls.AddRange(New System.Windows.Forms.Control() {lstKatPodSifra, txtSifra_PodSif_Art, txtSifra_Boja, txtImeBoja, txtSifra_Velic, txtImeVelic})
        txtSifra_Art.DelOdKluc = True

    End Sub
    Private Sub DodajHandleri()
        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_PodSif_Art.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Boja.Enter, AddressOf Pole_Enter1
        AddHandler txtImeBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Velic.Enter, AddressOf Pole_Enter1
        AddHandler txtImeVelic.Enter, AddressOf Pole_Enter1


    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False

    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Row-change callback; returning True always lets the move to a new row go ahead.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True

    End Function


    Protected Overrides Sub DrugoLoad()
        Me.Width = 800
        ActiveControl = txtSifra_Art
    End Sub
    Protected Overrides Function TocnaVisina() As Integer

        Return 600


    End Function

    ''' <summary>
    ''' Resets the object, then reloads the form from it by a direct call, and refocuses the key
    ''' field only when it can take focus.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojKatPodSifra.Odnovo()
        MojKatPodSifra_DodeliOdObj()
        If txtSifra_Art.Visible = True And txtSifra_Art.Enabled = True Then
            ActiveControl = txtSifra_Art
        End If
    End Sub

    Private Sub MojKatPodSifra_DodeliOdObj() Handles MojKatPodSifra.DodeliOdObj
        Dim i, n As Integer
        With MojKatPodSifra
            txtSifra_Art.Text = Convert.ToString(.Sifra_Art)

            ' With an empty source array UBound is -1, so Stavki becomes empty, nothing is copied
            ' and the loop below adds no data rows.
            n = UBound(.StavkiKatPodSifra, 1)

            ReDim Stavki(n)
            Array.Copy(.StavkiKatPodSifra, Stavki, n + 1)
        End With


        Dim wSta() As String
        ' Drawing is suspended while the grid is cleared and refilled, and one empty row is
        ' appended after the data for new entries.
        lstKatPodSifra.PocniCrtanje()
        lstKatPodSifra.BrisiLista()
        For i = 0 To n
            With Stavki(i)
                ReDim wSta(4)
                wSta(0) = Convert.ToString(.Sifra_PodSif_Art)
                wSta(1) = Convert.ToString(.Sifra_Boja)
                wSta(2) = Convert.ToString(.ImeBoja)
                wSta(3) = Convert.ToString(.Sifra_Velic)
                wSta(4) = Convert.ToString(.ImeVelic)

                lstKatPodSifra.DodajRedica(wSta)
            End With
        Next
        lstKatPodSifra.DodajRedica()
        ' Finishing and restarting happen only while the grid still exists, and neither moves
        ' focus into it.
        If lstKatPodSifra.IsDisposed = False Then
            lstKatPodSifra.ZavrsiCrtanjeBezFokus()
            lstKatPodSifra.PocniBezFokus()
        End If

    End Sub

    ''' <summary>
    ''' ProveriStavki returns True in every path, so acceptance goes ahead once the grid has been
    ''' copied back.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        If ProveriStavki() Then
            Return True
        End If
    End Function
    Private Function ProveriStavki() As Boolean
        Dim i, n As Integer
        Dim s As String
        n = lstKatPodSifra.BrojNaRedici


        ' Clears an earlier error mark and the status bar text before reading the grid.
        GreskaProv.SetError(lstKatPodSifra, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""

        ReDim Stavki(-1)

        If n > 0 Then
            ' Grid rows are 1-based, hence Pole(..., i + 1), and n rows get n + 1 slots. Rows with
            ' an empty barcode and the last slot keep default values, and with no rows at all the
            ' object's array is left unchanged.
            ReDim Stavki(n)
            For i = 0 To n - 1
                s = lstKatPodSifra.Pole("barkod", i + 1).Trim
                If s <> "" Then
                    Stavki(i).Sifra_PodSif_Art = Konv.ObjVoStr(s)
                    Stavki(i).Sifra_Boja = Konv.ObjVoStr(lstKatPodSifra.Pole("sifraboja", i + 1).Trim)
                    Stavki(i).ImeBoja = Konv.ObjVoStr(lstKatPodSifra.Pole("imeboja", i + 1).Trim)
                    Stavki(i).Sifra_Velic = Konv.ObjVoStr(lstKatPodSifra.Pole("sifravelic", i + 1).Trim)
                    Stavki(i).ImeVelic = Konv.ObjVoStr(lstKatPodSifra.Pole("imevelic", i + 1).Trim)

                End If

            Next
            ReDim Preserve Stavki(n)

            MojKatPodSifra.StavkiKatPodSifra = Stavki

        End If

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The typed article code is pushed into the object once the field validates.
    ''' </summary>
    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Art.Validated
        MojKatPodSifra.Sifra_Art = txtSifra_Art.Text

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim a() As String = {"a-pregorg"}

        Return a

    End Function

    Protected Overrides Sub BarKodProcitan(ByVal wBarKod As String)
        Dim LstBrRed As Integer = lstKatPodSifra.BrojNaRedici
        Dim LstTekRed As Integer = lstKatPodSifra.TekovnaRedica
        ' With no current row (below 1), the search starts at row 1.
        If LstTekRed < 1 Then LstTekRed = 1

        ' If the barcode editor already holds text, the search starts at the next row so that text
        ' is not overwritten.
        If txtSifra_PodSif_Art.Text.Trim <> "" Then
            LstTekRed = LstTekRed + 1
        End If

        ' Example: with 3 rows, current row 2 holding a barcode and row 3 filled, the search
        ' starts at 3 and moves to 4. Since 4 is above 3 a row is added, it is empty, and the scan
        ' lands there in the barcode editor.
        Do
            If LstTekRed > LstBrRed Then
                lstKatPodSifra.DodajRedica()
            End If
            If lstKatPodSifra.Pole("barkod", LstTekRed).Trim = "" Then
                lstKatPodSifra.OdiNaRedicaKolona(LstTekRed, "barkod")
                Exit Do
            End If
            LstTekRed = LstTekRed + 1
        Loop
        txtSifra_PodSif_Art.Text = wBarKod

    End Sub


End Class
