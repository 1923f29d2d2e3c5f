' Edits one formula definition held in a BazaFormulaDef object and lets the user check it. Object
' values reach the text boxes through the DodeliOdObj handler, and each box writes its text back
' to the object when it is validated. The check button tests the formula text as it now stands on
' screen, then looks up every variable name in the formula. Saving runs the same name lookup,
' which can warn but never blocks the save.
Imports WTrgP.BazaFormulaDef
Imports WTrgP.TekProm

Public Class MaskFormulaDef

    Private WithEvents MojFormulaDef As BazaFormulaDef

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaFormulaDef, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojFormulaDef = LokObj
        ' The key box is built here, after the object is stored, so it is tied to the same object
        ' and to the four navigation buttons.
        txtSifra = New Kluc("FormulaDef", 20, MojFormulaDef, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 410, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Sredna)

        '''''''''''''''''''''''''''''''''''''''''
        'Vo osnovniot tab - tab 0
        NovGroup(grboxOsn)

        DodPole("m-sifform", 15, lblSifra, txtSifra)
        DodPole("m-imeform", 37, lblIme, txtIme)
        DodPole("m-zaok", 2, lblDaliZaok, txtDaliZaok, lblopis, "m-dn")
        DodPoleDesno("m-decimali", 5, lblBrDecimali, txtBrDecimali)

        ' The formula field gets the same width as the name field here; DrugoLoad makes it taller
        ' later.
        DodPole("m-form", 37, lblFormula1, txtFormula1)

        grboxOsn.Controls.Add(cmdProveri)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra

        ' These sizes are set after the layout from NacrtajEkran and replace the heights it chose.
        grboxOsn.Height = 300
        txtFormula1.Height = 150
        txtFormula1.TabStop = True
        txtFormula1.Font = New Font(TekProm.fontTekNum, txtFormula1.Font.Size)
        txtSifra.Font = txtFormula1.Font

        With cmdProveri
            .BackColor = Color.FromKnownColor(KnownColor.Control)
            .Width = 150
            .Text = resTek.GetStrRob("proveri")
            ' The formula box is 150 high, so a 160 offset leaves a gap of 10 between the box and
            ' the button.
            .Top = txtFormula1.Top + 160
            ' The shift adds to the button's current Left, so the position depends on where the
            ' layout left it.
            .Left = cmdProveri.Left + 300
            .TabStop = True
        End With
    End Sub

    Protected Overrides Sub OdPocetok()
        ' The object is reset first, and the copy step that follows shows the reset values on
        ' screen.
        MojFormulaDef.Odnovo()
        MojFormulaDef_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    ''' <summary>
    ''' Also runs on the object's own DodeliOdObj event. The key box is not written here; it is
    ''' filled through Kluc.
    ''' </summary>
    Private Sub MojFormulaDef_DodeliOdObj() Handles MojFormulaDef.DodeliOdObj
        With MojFormulaDef
            txtIme.Text = .Ime_Formula
            txtFormula1.Text = .Formula1
            txtDaliZaok.Text = .DaliZaok
            txtBrDecimali.Text = .BrDecimali.ToString
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojFormulaDef.Ime_Formula = txtIme.Text
    End Sub

    Private Sub txtFormula1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFormula1.Validated
        MojFormulaDef.Formula1 = txtFormula1.Text
    End Sub

    Private Sub txtDaliZaok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliZaok.Validated
        MojFormulaDef.DaliZaok = txtDaliZaok.Text
    End Sub

    Private Sub txtBrDecimali_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDecimali.Validated
        MojFormulaDef.BrDecimali = Konv.ObjVoInt(txtBrDecimali.Text)
    End Sub

    Private Sub cmdProveri_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdProveri.Click
        ' Uses the current text boxes rather than the stored object, so unvalidated edits are
        ' tested too. The element check on the next line reads the object's Formula1 instead.
        FormulaPresm.TestFormula(Me.txtFormula1.Text, Me.txtDaliZaok.Text, Konv.TxtVoInt(Me.txtBrDecimali.Text), True)
        ProverkaElementi(MojFormulaDef.Formula1)
    End Sub

    Protected Overrides Sub CistPregled()
        IzvEdnost.PregFormulaDef("G")
    End Sub

    ''' <summary>
    ''' Shows one message for each element name that BazaKarakt does not know. Duplicate names each
    ''' get their own message. The result is True on every path.
    ''' </summary>
    Public Shared Function ProverkaElementi(ByVal wFormula As String) As Boolean
        Dim wElem() As WTrgP.FormulaPresm.ElementFormula
        FormulaPresm.Init_Formula(wFormula, wElem)
        ' If parsing yields no element array, nothing is checked and no message appears.
        If Not wElem Is Nothing Then
            Dim wMax As Integer = wElem.Length
            Dim j As Integer
            For j = 0 To wMax - 1
                Dim ns As String = wElem(j).ImeVar
                If Not BazaKarakt.ProveriDaliPostoiKarakt(ns) Then
                    MsgBox("Nepoznat element <" & ns & "> vo formulata")
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Unknown elements only raise warnings; returning True lets the action go on.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        ProverkaElementi(MojFormulaDef.Formula1)
        Return True
    End Function

End Class
