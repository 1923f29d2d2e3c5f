' Edits one plan record: a header of plan code, year and month, and a grid of item rows, each with
' a code looked up through txtSifra_Pat, a read-only name, two integer counts and a decimal
' amount. When the bound BazaPlanPat raises DodeliOdObj, the header boxes and the grid are filled
' from it. The Validated handlers write the header fields back to the object as they are edited.
' On save, DrugoProveriAkc checks the year and month, then ProveriStavki rebuilds the item array
' from the grid. The Enter handlers set bGridAktiven, which MozePreviewNavig reads.
Partial Public Class MaskPlanPat
    Inherits MaskOpst

    ''' <summary>
    ''' True while focus is in one of the grid's cell editors and false in a header field;
    ''' MozePreviewNavig reads it to block preview navigation during grid editing.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Private grboxOsn As New GroupBox
    Private GreskaProv As New ErrorProvider

    Private lblSifra_Plan As New Label
    Private WithEvents txtSifra_Plan As New NumTextBox(4)

    Private lblGodina As New Label
    Private WithEvents txtGodina As New NumTextBox(4)

    Private lblMesec As New Label
    Private WithEvents txtMesec As New NumTextBox(2)

    Private lblImePat As New OpstTextBox
    ''' <summary>
    ''' The lookup box receives lblImePat and GreskaProv, and that same label also serves as the
    ''' editor control of the grid's name column.
    ''' </summary>
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 6, lblImePat, GreskaProv)

    Private WithEvents txtUspesniPoseti As New NumTextBox(HorizontalAlignment.Center, "0+")
    Private WithEvents txtProdMesta As New NumTextBox(HorizontalAlignment.Center, "0+")
    Private WithEvents txtProdazba As New NumTextBox(HorizontalAlignment.Center, "0+")
    Private WithEvents lstPlanPat As NasLstEd

    Private WithEvents MojPlanPat As BazaPlanPat
    ''' <summary>
    ''' Working copy of the item rows: copied from the object when the form is filled, rebuilt from
    ''' the grid when the form is saved.
    ''' </summary>
    Dim Stavki() As BazaPlanPat.PlanPat
    Dim sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaPlanPat, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        ' Until this assignment, the WithEvents field is Nothing, so the DodeliOdObj handler is
        ' not yet attached.
        MojPlanPat = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim iIznes As Integer = 10
        Dim podredNum As New Font(TekProm.fontTek, iIznes)
        Dim NumFont As New Font(TekProm.fontTekNum, iIznes)
        Dim pr_podredNum As New Font(TekProm.fontTekNum, iIznes)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-SifPlan", 5, lblSifra_Plan, txtSifra_Plan)
        DodPole("m-godina", 4, lblGodina, txtGodina)
        DodPole("p-mesec", 2, lblMesec, txtMesec)
        ZavrsiGroup(624)

        txtSifra_Pat.Font = NumFont
        lblImePat.Font = podredNum
        txtUspesniPoseti.Font = NumFont
        txtProdMesta.Font = NumFont
        txtProdazba.Font = NumFont

        ' When P_KirLatImeArt is "L", the name column switches to the numeric font at the same
        ' size.
        If P_KirLatImeArt = "L" Then
            lblImePat.Font = New Font(TekProm.fontTekNum, lblImePat.Font.Size)
        End If

        NovBezGroup()
        lstPlanPat = New NasLstEd("planpat", 30, 120, 610, 350, Nothing, True, pr_podredNum, podredNum) 'glavnata lista
        With lstPlanPat
            .PocniCrtanje()
            .SpecFontKoloni = True
            .MozeBrisenjeRed = True
            ' The code column runs txtSifPat_Izlez when its cell is left, which rejects a code
            ' already used on another row.
            .DodajKolona("sifpat", resTek.GetStrRob("m-patnik"), txtSifra_Pat, 70, False, AddressOf txtSifPat_Izlez)
            .DodajKolona("imepat", resTek.GetStrRob("Ime"), lblImePat, 250, True, Nothing)
            .DodajKolona("usppos", resTek.GetStrRob("m-usppos"), txtUspesniPoseti, 100, False, Nothing)
            .DodajKolona("prodmest", resTek.GetStrRob("m-prodmest"), txtProdMesta, 100, False, Nothing)
            .DodajKolona("prodazba", resTek.GetStrRob("p-prodazba"), txtProdazba, 100, False, Nothing)
            ' With no arguments, DodajRedica appends one empty row for new entry.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' The Enter handlers are attached while the grid is still being set up, before Pocni
            ' starts it.
            DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {Me.lstPlanPat, Me.txtSifra_Pat, Me.lblImePat, Me.txtUspesniPoseti, Me.txtProdMesta, Me.txtProdazba})

        ZavrsiNovBezGroup()

        txtSifra_Plan.DelOdKluc = True
        txtGodina.DelOdKluc = True
        txtMesec.DelOdKluc = True

    End Sub


    Private Sub DodajHandleri()
        AddHandler txtSifra_Plan.Enter, AddressOf Pole_Enter
        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler txtMesec.Enter, AddressOf Pole_Enter

        AddHandler txtSifra_Pat.Enter, AddressOf Pole_Enter1
        AddHandler txtUspesniPoseti.Enter, AddressOf Pole_Enter1
        AddHandler txtProdMesta.Enter, AddressOf Pole_Enter1
        AddHandler txtProdazba.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Plan
        Me.Width = Me.Width + 90
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Odnovo resets the object, and the form is then refilled directly rather than waiting for
        ' the event.
        MojPlanPat.Odnovo()
        MojPlanPat_DodeliOdObj()
        If txtSifra_Plan.Visible And txtSifra_Plan.Enabled Then
            Me.ActiveControl = txtSifra_Plan
        End If
    End Sub

    ''' <summary>
    ''' For a null item array, ind stays -1, the loop is skipped and only the blank entry row is
    ''' shown. For three items, UBound gives 2, Stavki becomes indexes 0..2 and the grid shows three
    ''' filled rows plus one empty row.
    ''' </summary>
    Private Sub MojPlanPat_DodeliOdObj() Handles MojPlanPat.DodeliOdObj
        Dim iBr As Integer, vData() As String

        txtSifra_Plan.Text = MojPlanPat.Sifra_Plan
        txtGodina.Text = MojPlanPat.Godina.ToString
        txtMesec.Text = MojPlanPat.Mesec.ToString

        Dim ind As Integer = -1
        With MojPlanPat
            If IsNothing(.StavkiPlan) Then
                Stavki = Nothing
            Else
                ind = UBound(.StavkiPlan)
                ReDim Stavki(ind)
                Array.Copy(.StavkiPlan, Stavki, ind + 1)
            End If
        End With

        lstPlanPat.PocniCrtanje()
        lstPlanPat.BrisiLista()
        For iBr = 0 To ind
            ' Five slots, filled in the same order as the five columns declared with DodajKolona.
            ReDim vData(4)
            vData(0) = Convert.ToString(Stavki(iBr).Sifra_Pat)
            vData(1) = Stavki(iBr).ImePat
            vData(2) = Convert.ToString(Stavki(iBr).UspesniPoseti)
            vData(3) = Convert.ToString(Stavki(iBr).ProdMesta)
            vData(4) = Convert.ToString(Stavki(iBr).Prodazba)
            lstPlanPat.DodajRedica(vData)
        Next
        ' Keeps an empty last row so that a new item can be typed in.
        lstPlanPat.DodajRedica()
        lstPlanPat.ZavrsiCrtanjeBezFokus()
        lstPlanPat.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bVoRedVlez As Boolean
        Dim iGodina As Integer = TxtVoInt(txtGodina.Text)
        ' A year that is not positive or is past next year stops the save and returns focus to the
        ' year.
        If iGodina <= 0 OrElse iGodina > Date.Today.Year + 1 Then
            MessageBox.Show("Proveri ja godinata")
            txtGodina.Focus()
            Return False
        End If

        ' The month must be 1..12, so 0 is rejected here even though txtMesec_Validated lets 0
        ' through.
        Dim iMesec As Integer = TxtVoInt(txtMesec.Text)
        If iMesec <= 0 OrElse iMesec > 12 Then
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus()
            Return False
        End If

        bVoRedVlez = ProveriStavki()
        Return bVoRedVlez
    End Function

    ''' <summary>
    ''' Grid rows are 1-based, while Stavki is 0-based and compacted, and rows with a blank code are
    ''' skipped. For example, with four rows where row 2 is blank, rows 1, 3 and 4 become items
    ''' 0..2, and the array is trimmed to UBound 2. The function always returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iBrRedici As Integer, iBr As Integer, iStavka As Integer
        iBrRedici = lstPlanPat.BrojNaRedici
        GreskaProv.SetError(lstPlanPat, "")
        oForm.staPrv.Panels(0).Text = ""

        ' Sized one larger than the row count before compaction, so every row fits whatever the
        ' number of blanks.
        ReDim Stavki(iBrRedici)

        ' With no grid rows, StavkiPlan on the object is left unchanged.
        If iBrRedici > 0 Then
            iStavka = -1
            For iBr = 0 To iBrRedici - 1
                If lstPlanPat.Pole("sifpat", iBr + 1).Trim <> "" Then
                    iStavka += 1
                    Stavki(iStavka).Sifra_Pat = TxtVoInt(lstPlanPat.Pole("sifpat", iBr + 1))
                    Stavki(iStavka).UspesniPoseti = TxtVoInt(lstPlanPat.Pole("usppos", iBr + 1))
                    Stavki(iStavka).ProdMesta = TxtVoInt(lstPlanPat.Pole("prodmest", iBr + 1))
                    ' The amount is parsed as a decimal, while the other three fields are parsed
                    ' as integers.
                    Stavki(iStavka).Prodazba = TxtVoDec(lstPlanPat.Pole("prodazba", iBr + 1))
                End If
            Next

            ' If every row is blank, iStavka stays -1 and Stavki becomes an empty array, which is
            ' then assigned to the object.
            ReDim Preserve Stavki(iStavka)
            MojPlanPat.StavkiPlan = Stavki
        End If

        Return True
    End Function


    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Preview navigation is allowed only while focus is outside the grid's cell editors.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns a single empty entry as the left-menu definition.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sVrati() As String
        ReDim sVrati(0)
        sVrati(0) = ""
        Return sVrati
    End Function

    Private Sub txtSifra_Plan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Plan.Validated
        MojPlanPat.Sifra_Plan = txtSifra_Plan.Text
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim iGodina As Integer = TxtVoInt(txtGodina.Text)
        ' A year of 0 passes this check, although DrugoProveriAkc later rejects it. On an
        ' out-of-range year, the object keeps its previous year.
        If iGodina < 0 OrElse iGodina > Date.Today.Year + 1 Then
            MessageBox.Show("Proveri ja godinata")
            txtGodina.Focus()
            Return
        End If
        MojPlanPat.Godina = ObjVoInt(txtGodina.Text)
    End Sub

    Private Sub txtMesec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesec.Validated
        Dim iMesec As Integer = TxtVoInt(txtMesec.Text)
        If iMesec < 0 OrElse iMesec > 12 Then
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus()
            Return
        End If
        ' Reached only when the month is within 0..12; otherwise the object keeps its previous
        ' month.
        MojPlanPat.Mesec = ObjVoInt(txtMesec.Text)
    End Sub

    ''' <summary>
    ''' A blank code passes because ProvIstiArt returns False for an empty string. The reported line
    ''' number is the 1-based row of the first duplicate found.
    ''' </summary>
    Private Function txtSifPat_Izlez() As Boolean
        Dim sSifPat As String = txtSifra_Pat.Text.Trim
        Dim iDup As Integer
        If ProvIstiArt(sSifPat, lstPlanPat.TekovnaRedica, iDup) Then
            MsgBox("Patnikot go ima na poveke stavki: " & sSifPat & ": Linija " & iDup.ToString, MsgBoxStyle.OkOnly)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Compares each row's raw, untrimmed cell text with the trimmed input and skips the row being
    ''' edited. KadeDupla receives the first matching row and is left unchanged when there is no
    ''' match.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifPat As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        If wSifPat = "" Then Return False

        With lstPlanPat
            For i As Integer = 1 To lstPlanPat.BrojNaRedici
                Dim sSifInv As String = .Pole("sifpat", i)
                If sSifInv = wSifPat AndAlso i <> NaKojaRedica Then
                    KadeDupla = i
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Finds the last row with a non-blank code and moves to the code column of the row after it.
    ''' For example, with three rows and codes in rows 1 and 2, it moves to row 3; with codes in all
    ''' three, it appends row 4 and moves there. If no row has a code, it does nothing.
    ''' </summary>
    Private Sub OdiNaPrvaPraznaStavka()
        Dim iRedici As Integer = lstPlanPat.BrojNaRedici
        Dim iPrvaPrazna As Integer = -1
        For i As Integer = 1 To iRedici
            If lstPlanPat.Pole("sifpat", i).Trim <> "" Then
                iPrvaPrazna = i
            End If
        Next

        If iPrvaPrazna > 0 Then
            If iPrvaPrazna = lstPlanPat.BrojNaRedici Then
                lstPlanPat.DodajRedica()
            End If
            lstPlanPat.OdiNaRedicaKolona(iPrvaPrazna + 1, "sifpat")
        End If
    End Sub
End Class
