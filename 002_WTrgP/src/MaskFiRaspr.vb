' Edits a BazaFiRaspr record, which holds a key code and a list of division rows, each with a
' percentage. NacrtajEkran builds the key field, a running-total label and a three-column grid.
' OdPocetok resets the object, and the DodeliOdObj handler then copies its key and items into the
' grid. Before storing, DrugoProveriAkc runs ProveriStavki, which rejects duplicate divisions and
' any total other than 100 and then writes the filled rows back into MojaFiRaspr.Stavki. The key
' is written back separately when its box is validated. bGridAktiven follows whether focus is in
' the grid editors, and that decides whether preview navigation is allowed.
Partial Public Class MaskFiRaspr

    ''' <summary>
    ''' True while focus is in one of the grid editors (txtSifDiv, txtProc) and false in txtSifRsp
    ''' or txtOdiNaRed; MozePreviewNavig returns its negation.
    ''' </summary>
    Private bGridAktiven As Boolean = False


    ''' <summary>
    ''' The edited object: the screen reads Sif_FiRsp and Stavki from it, assigns both back, and
    ''' refills itself whenever it raises DodeliOdObj.
    ''' </summary>
    Private WithEvents MojaFiRaspr As BazaFiRaspr
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblSifRsp As New System.Windows.Forms.Label
    Private WithEvents txtSifRsp As New NumTextBox("0+")
    Private lblImeDiv As New OpstTextBox
    Private WithEvents txtSifDiv As New TugaSifra("Divizii", 4, lblImeDiv, GreskaProv)
    Private WithEvents txtProc As New NumTextBox(HorizontalAlignment.Right, "0+")

    ''' <summary>
    ''' Working copy of the items; it is filled from MojaFiRaspr on load and rebuilt from the grid
    ''' rows on save.
    ''' </summary>
    Private Stavki() As StavkiCeni
    Private WithEvents lstFiRsp As NasLstEd
    Private sPoraka As String = ""

    ''' <summary>
    ''' Shows the sum of the percentages; it is updated on load and on every row change.
    ''' </summary>
    Private lblZbir As New Label
    Private lblOdiNaRed As New Label
    ''' <summary>
    ''' Jump box: a row number typed here moves the grid cursor to that row when the box is
    ''' validated.
    ''' </summary>
    Private WithEvents txtOdiNaRed As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+")


    Public Sub New(ByVal LokObj As BazaFiRaspr, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()
        MojaFiRaspr = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim sngVelGolFont10 As Integer = 12
        Dim FontTxt10N As New Font(TekProm.fontTek, sngVelGolFont10)
        Dim FontTxt10Num, fontTxtGrid10 As Font
        FontTxt10Num = New Font(TekProm.fontTekNum, sngVelGolFont10)
        fontTxtGrid10 = New Font(TekProm.fontTekNum, sngVelGolFont10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-CenGrOrg", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPole("m-klucrasp", 4, lblSifRsp, txtSifRsp)
        ' The total label is placed on the key field's line, 350 pixels past its right edge.
        DodLabelaDesno(1, 100, lblZbir, "", 100)
        lblZbir.Top = txtSifRsp.Top
        lblZbir.Left = txtSifRsp.Left + txtSifRsp.Width + 350
        lblZbir.TextAlign = ContentAlignment.MiddleRight
        ZavrsiGroup(624)


        txtSifDiv.Font = FontTxt10Num
        lblImeDiv.Font = FontTxt10N
        txtProc.Font = FontTxt10Num
        NovBezGroup()
        ' Grid columns, in order: division code (edited in txtSifDiv), its name (shown in
        ' lblImeDiv) and percentage (edited in txtProc).
        lstFiRsp = New NasLstEd("cengr", 30, 75, 615 - 5, 350, Nothing, True, fontTxtGrid10, FontTxt10N)
        With lstFiRsp
            .PocniCrtanje()
            .SpecFontKoloni = True
            .MozeBrisenjeRed = True

            .DodajKolona("div", resTek.GetStrRob("p-divizija"), txtSifDiv, 90, _
            False, AddressOf txtSifDiv_Izlez)
            .DodajKolona("imediv", resTek.GetStrRob("Ime"), lblImeDiv, 330, True, Nothing)
            .DodajKolona("proc", resTek.GetStrRob("p-proc"), txtProc, 130, _
            False, AddressOf txtProc_Izlez)
            ' Starts the grid with one empty row so input can begin at once.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' After each row change, OdiVoNovRed recomputes the total label.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Focus handlers are attached before Pocni starts the grid.
            DodajHandleri()
            .Pocni()
        End With
        Controls.AddRange(New Control() {lstFiRsp, txtSifDiv, lblImeDiv, txtProc})

        ZavrsiNovBezGroup()

        txtSifRsp.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifRsp.Enter, AddressOf Pole_Enter
        AddHandler txtOdiNaRed.Enter, AddressOf Pole_Enter
        AddHandler txtSifDiv.Enter, AddressOf Pole_Enter1
        AddHandler txtProc.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True

    End Sub
    ''' <summary>
    ''' The OdRed argument is not used, and the callback always returns True. Every row's percentage
    ''' is summed, including rows with no division. For example, rows 10/60, 20/40 and an empty
    ''' division with 5 show 105, while ProveriStavki counts only 100.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim intRed As Integer
        Dim decZb As Decimal = 0

        For intRed = 1 To lstFiRsp.BrojNaRedici
            decZb = decZb + Konv.TxtVoDec(lstFiRsp.Pole("proc", intRed))
        Next

        lblZbir.Text = decZb.ToString
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifRsp
        ' Widens the form by 90 beyond the size set when it was built.
        Me.Width = Me.Width + 90
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Odnovo resets the object first, so the screen shows its freshly reset state.
        MojaFiRaspr.Odnovo()
        MojaFiRaspr_DodeliOdObj()

        If txtSifRsp.Visible And txtSifRsp.Enabled Then Me.ActiveControl = txtSifRsp
    End Sub


    Private Sub MojaFiRaspr_DodeliOdObj() Handles MojaFiRaspr.DodeliOdObj
        Dim intStav, intUbound As Integer
        Dim sVred() As String
        Dim decZbir As Decimal = 0

        txtSifRsp.Text = MojaFiRaspr.Sif_FiRsp
        ' Stays -1 when the object has no items, so the fill loop below is skipped and only the
        ' empty row is added.
        intUbound = -1
        With MojaFiRaspr
            If .Stavki Is Nothing Then
                Stavki = Nothing
            Else
                intUbound = UBound(.Stavki)
                ReDim Stavki(intUbound)
                Array.Copy(.Stavki, Stavki, intUbound + 1)
            End If
        End With

        lstFiRsp.PocniCrtanje()
        lstFiRsp.BrisiLista()
        For intStav = 0 To intUbound
            ReDim sVred(2)
            sVred(0) = Stavki(intStav).Sifra
            sVred(1) = Stavki(intStav).Ime
            sVred(2) = Convert.ToString(Stavki(intStav).Proc_Marza)

            decZbir = decZbir + Stavki(intStav).Proc_Marza
            lstFiRsp.DodajRedica(sVred)
        Next
        ' A trailing empty row is always appended for new input.
        lstFiRsp.DodajRedica()
        lstFiRsp.ZavrsiCrtanjeBezFokus()
        lstFiRsp.PocniBezFokus()
        lblZbir.Text = decZbir.ToString

        ' The cursor moves after the last filled row instead of to the first grid cell.
        OdiNaPrvaPraznaStavka()
    End Sub


    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bOK As Boolean = ProveriStavki()

        DrugoProveriAkc = bOK
    End Function

    ' podgotvuvanje za proverka stavki pred snimanje
    Private Function ProveriStavki() As Boolean
        Dim intPod, intPom2, intPred, intUbound As Integer
        Dim decZbr As Decimal = 0
        Dim strPom As String

        GreskaProv.SetError(lstFiRsp, "")
        oForm.staPrv.Panels.Item(0).Text = ""

        intUbound = lstFiRsp.BrojNaRedici
        For intPod = 1 To intUbound
            strPom = lstFiRsp.Pole("div", intPod).Trim
            If strPom <> "" Then decZbr = decZbr + Konv.TxtVoDec(lstFiRsp.Pole("proc", intPod))

            If strPom <> "" Then
                ' Each filled row is compared only with the rows after it, so every pair is
                ' checked once. The first duplicate stops validation before the total check.
                For intPom2 = intPod + 1 To intUbound
                    If lstFiRsp.Pole("div", intPom2).Trim = strPom Then
                        Msg.Por("ima2istist")
                        Return False
                    End If
                Next
            End If
        Next

        ' The total counts the percentage of every row whose division is filled, the rows that are
        ' stored, so it must come to exactly 100 before anything is stored.
        If decZbr <> 100 Then
            Msg.Por("zbirproc")
            Return False
        End If


        ' Sized for every grid row plus one. Filled rows are packed from index 0, skipping empty
        ' ones: with rows 10/60, empty, 20/40 the result is Stavki(0)=10/60 and Stavki(1)=20/40.
        ' Because the total had to be 100, at least one row is filled, so intPred is at least 0 at
        ' the trim. Only the code and percentage are set, not Ime.
        ReDim Stavki(intUbound)

        If intUbound > 0 Then
            intPred = -1

            For intPod = 0 To intUbound - 1
                If lstFiRsp.Pole("div", intPod + 1).Trim <> "" Then
                    intPred = intPred + 1
                    Stavki(intPred).Sifra = lstFiRsp.Pole("div", intPod + 1).Trim
                    Stavki(intPred).Proc_Marza = Konv.TxtVoDec(lstFiRsp.Pole("proc", intPod + 1))
                End If
            Next

            ReDim Preserve Stavki(intPred)
            MojaFiRaspr.Stavki = Stavki
        End If

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is blocked while a grid editor has focus.
        Return Not bGridAktiven
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Dim sStavki(0) As String

        ' The left menu holds the single entry "a-fitab".
        sStavki(0) = "a-fitab"

        Return sStavki
    End Function

    Private Sub txtSifRsp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifRsp.Validated
        ' The key reaches the object only through this handler, when the key box is validated.
        MojaFiRaspr.Sif_FiRsp = txtSifRsp.Text
    End Sub

    ''' <summary>
    ''' Exit callback for the division column; it accepts every value.
    ''' </summary>
    Private Function txtSifDiv_Izlez() As Boolean
        Return True

    End Function

    ''' <summary>
    ''' Finds the last row whose division is filled and moves to the division cell of the row after
    ''' it. If that row is the grid's last row, a row is added first. With rows 1 and 2 filled out
    ''' of 3, the cursor goes to row 3; with all 3 filled, row 4 is added and focused. If no row is
    ''' filled, nothing moves.
    ''' </summary>
    Private Sub OdiNaPrvaPraznaStavka()
        Dim intStavka, intPrazna As Integer

        intPrazna = -1
        For intStavka = 1 To lstFiRsp.BrojNaRedici
            If Not lstFiRsp.Pole("div", intStavka).Trim = "" Then intPrazna = intStavka
        Next
        If intPrazna > 0 Then
            If intPrazna = lstFiRsp.BrojNaRedici Then lstFiRsp.DodajRedica()
            lstFiRsp.OdiNaRedicaKolona(intPrazna + 1, "div")
        End If

    End Sub

    Private Sub txtOdiNaRed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdiNaRed.Validated
        ' Text that does not give a number in range, including zero, leaves the cursor where it
        ' is.
        Dim intPom As Integer = Konv.TxtVoInt(txtOdiNaRed.Text)

        ' Any row from the first to the last can be chosen here. The box is cleared
        ' afterwards so the next jump starts empty.
        If intPom > 0 AndAlso intPom <= lstFiRsp.BrojNaRedici Then
            lstFiRsp.OdiNaRedicaKolona(intPom, "div")
        End If
        txtOdiNaRed.Text = ""
        ' Focus returns to the division editor whatever row was entered.
        Me.ActiveControl = txtSifDiv
    End Sub

    ''' <summary>
    ''' Exit callback for the percentage column; it accepts every value. The total is checked only
    ''' when saving.
    ''' </summary>
    Private Function txtProc_Izlez() As Boolean
        Return True

    End Function

End Class
