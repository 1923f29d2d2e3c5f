' Edits one price-list type record held in a BazaTipPerCenovnik object. When the object raises
' DodeliOdObj, its fields are copied into the text boxes, and each box writes its value back to
' the object on Validated. A grid of OrgEd rows is filled from one of three places: the object's
' StavkiOrEd array, the sp_PodigniOrgEd stored procedure (button), or the members of the group
' entered in txtSifGrOrg. ProveriStavki copies the non-blank grid rows back into StavkiOrEd when
' the base form checks the record. GrOrgVisible shows the group-code field and locks the grid
' together, depending on the price type and a parameter.
Imports System.Data.SqlClient

Partial Public Class MaskTipPerCenovnik

    ''' <summary>
    ''' True while focus is in the grid's code editor (set by Pole_Enter1) and false once any header
    ''' field gets focus (Pole_Enter). MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblPrior As New System.Windows.Forms.Label
    Private WithEvents txtPrioritet As New NumTextBox
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private sPoraka As String = ""
    Private sGrOrgEd() As String
    Private WithEvents lstGrOrgEd As New OpstChkListBox
    Private txtImeOrgEd As New OpstTextBox
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, txtImeOrgEd, Nothing)
    Private lblTipCen As New System.Windows.Forms.Label
    Private lblOpis As New System.Windows.Forms.Label
    Private lblOpisDanCena As New System.Windows.Forms.Label
    Private lblDaNe As New System.Windows.Forms.Label
    Private WithEvents txtTipCen As New StrTextBox(1, "12", False, GreskaProv)
    Private lblDanCena As New System.Windows.Forms.Label
    Private lblZaokr As New System.Windows.Forms.Label
    Private lblOpisZaokr As New System.Windows.Forms.Label
    Private WithEvents txtDanCena As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtZaokr As New StrTextBox(1, "M012345 ", False, GreskaProv)
    Private lblSifGrOrg As New System.Windows.Forms.Label
    Private lblImeGrOrg As New System.Windows.Forms.Label
    Private WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing)
    ''' <summary>
    ''' Held as a string despite its prefix. Only the value "D" lets price type "2" show the
    ''' group-code field.
    ''' </summary>
    Private bVnesiCenNaDatVoCenGrOrg As String = TekParam.ZemiStr("VnesiCenNaDatVoCenGrOrg")
    Private WithEvents cmdPredlozi As New System.Windows.Forms.Button
    Private lblPredlozi As New System.Windows.Forms.Label

    Private WithEvents MojTipPerCenovnik As BazaTipPerCenovnik
    Private WithEvents lstStavki As NasLstEd
    Private WithEvents txtSifra As Kluc

    Public Sub New(ByVal LokObj As BazaTipPerCenovnik, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        '
        MojTipPerCenovnik = LokObj
        ' Created here instead of as a field initializer because it needs the LokObj argument and
        ' the navigation buttons passed to it.
        txtSifra = New Kluc("TipPerCenovnik", 4, MojTipPerCenovnik, False, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub


    Protected Overrides Sub NacrtajEkran()
        Dim fontTekNum8 As New Font(TekProm.fontTekNum, 10)
        Dim fontTekst As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-tippercen", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-tippercen", 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("m-prioritet", 2, lblPrior, txtPrioritet)
        ' With DaliDanCenaCenPoOe = "D", the price-with-tax and rounding fields are also laid out,
        ' and DrugoLoad widens the form to 750 to fit them. txtDanCena and txtZaokr are still
        ' filled and validated when they are not drawn.
        If TekParam.ZemiStr("DaliDanCenaCenPoOe") = "D" Then
            DodPoleDesnoOpis("m-sifcen", 2, lblTipCen, txtTipCen, lblOpis, 10)
            DodPole("p-cena_so_danok", 2, lblDanCena, txtDanCena, lblDaNe, "m-dod-dane")
            DodPoleDesno("m-zaokrZC", 2, lblZaokr, txtZaokr, lblOpisZaokr, "m-opis-zaokrZC")
        Else
            DodPoleOpis("m-sifcen", 2, lblTipCen, txtTipCen, lblOpis, 10)
        End If
        DodPoleOpis("p-gr_orged", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 20)
        DodPoleDesno("prazen", 10, lblPredlozi, cmdPredlozi)
        cmdPredlozi.Text = "Site OE(F4)"
        cmdPredlozi.Left += 10
        cmdPredlozi.TabStop = False
        ZavrsiGroup(720)
        NovBezGroup()
        ' The code column uses txtOrgEd as its editor, and txtImeOrgEd, which is handed to that
        ' TugaSifra, is the editor of the name column.
        lstStavki = New NasLstEd("lorged", 15, 160, 380, 300, Nothing, True, fontTekNum8, fontTekst)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("orged", resTek.GetStrRob("m-oe"), txtOrgEd, 60, False, Nothing)
            .DodajKolona("imeorg", resTek.GetStrRob("Ime"), txtImeOrgEd, 270, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' The row-change callback is OdiVoNovRed, which always returns True, so moving to
            ' another row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Focus handlers are attached only here, after txtOrgEd has been registered as the
            ' grid's column editor.
            Call DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtOrgEd, txtImeOrgEd})
    End Sub
    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtPrioritet.Enter, AddressOf Pole_Enter
        AddHandler txtTipCen.Enter, AddressOf Pole_Enter
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtDanCena.Enter, AddressOf Pole_Enter
        AddHandler txtZaokr.Enter, AddressOf Pole_Enter
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        OdiVoNovRed = True

    End Function


    ''' <summary>
    ''' The group field starts hidden. DodeliOdObj and txtTipCen_Validated show it again when the
    ''' loaded or typed type qualifies.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        If TekParam.ZemiStr("DaliDanCenaCenPoOe") = "D" Then
            Me.Width = 750
        End If
        lblOpis.Text = resTek.GetStrRob("m-opiscen")
        GrOrgVisible(False)
    End Sub
    ''' <summary>
    ''' Showing the group field makes the grid read-only, and hiding it makes the grid editable,
    ''' because in group mode the rows come from the group (see txtSifGrOrg_Validated).
    ''' </summary>
    Private Sub GrOrgVisible(ByVal DaliVisible As Boolean)
        lblSifGrOrg.Visible = DaliVisible
        txtSifGrOrg.Visible = DaliVisible
        lblImeGrOrg.Visible = DaliVisible
        lstStavki.EditabilenGrid = Not DaliVisible
    End Sub

    Protected Overrides Sub OdPocetok()
        ' The handler is called directly after the reset so the controls reflect the reset object.
        MojTipPerCenovnik.Odnovo()
        MojTipPerCenovnik_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid with one row per StavkiOrEd element, plus a trailing empty row for new
    ''' input. If the array is Nothing, only the empty row is drawn.
    ''' </summary>
    Private Sub MojTipPerCenovnik_DodeliOdObj() Handles MojTipPerCenovnik.DodeliOdObj
        With MojTipPerCenovnik
            txtIme.Text = .ImeTipC
            txtPrioritet.Text = .Prioritet
            txtTipCen.Text = .TipCen
            txtSifGrOrg.Text = .Sif_GrOrg
            txtDanCena.Text = .DanCeni
            txtZaokr.Text = .Zaokr_ZC
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()
            If Not .StavkiOrEd Is Nothing Then
                Dim pomm As Integer
                ' UBound is inclusive, so an array of three elements gives rows 0 to 2.
                For pomm = 0 To UBound(.StavkiOrEd)
                    Dim po() As String = _
                      {.StavkiOrEd(pomm).Sifra_OE, .StavkiOrEd(pomm).ImeOrgEd}
                    lstStavki.DodajRedica(po)
                Next
            End If
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
            ' Uses txtTipCen.Text, which was just set from the object, so visibility follows the
            ' loaded type.
            GrOrgVisible(txtTipCen.Text = "2" AndAlso bVnesiCenNaDatVoCenGrOrg = "D")
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojTipPerCenovnik.ImeTipC = txtIme.Text
    End Sub

    ''' <summary>
    ''' ProveriStavki always returns True, so this hook never blocks acceptance. It only syncs the
    ''' grid into the object.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        DrugoProveriAkc = ProveriStavki()
    End Function

    Private Function ProveriStavki() As Boolean
        Dim pomi As Integer
        ' Grid rows are read with 1-based indexes (pomi + 1).
        Dim BrojRedovi As Integer = lstStavki.BrojNaRedici
        Dim nn As Integer
        Dim Razlika As Decimal = 0
        ' Clears any earlier error marker on the grid and the status bar text.
        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""
        ' Starts as an empty array. If the grid reports no rows, StavkiOrEd is not reassigned and
        ' keeps its previous value.
        Dim sOrgEd(-1) As BazaTipPerCenovnik.StOrgEd
        If BrojRedovi > 0 Then
            ' Gives BrojRedovi + 1 slots, which is enough even if every row is kept. The extra
            ' slots are trimmed below.
            ReDim sOrgEd(BrojRedovi)
            nn = -1
            For pomi = 0 To BrojRedovi - 1
                ' Rows with a blank code, such as the trailing empty row, are skipped, and nn
                ' counts the kept ones. Example: codes "A", "", "B" give sOrgEd(0) = "A" and
                ' sOrgEd(1) = "B", with nn = 1.
                If lstStavki.Pole("orged", pomi + 1).Trim <> "" Then
                    nn += 1
                    Dim n As Integer = nn
                    sOrgEd(n).Sifra_OE = lstStavki.Pole("orged", pomi + 1).Trim
                    sOrgEd(n).ImeOrgEd = lstStavki.Pole("imeorg", pomi + 1).Trim
                End If
            Next
            ' Trims the array to nn + 1 elements. If every row was blank, nn is -1 and the result
            ' is an empty array.
            ReDim Preserve sOrgEd(nn)
            MojTipPerCenovnik.StavkiOrEd = sOrgEd
        End If
        Return True
    End Function

    ''' <summary>
    ''' Navigation preview is refused while focus is in the grid's code editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() _
          {"a-pregorged", "a-orged"}
    End Function

    Private Sub txtPrioritet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrioritet.Validated
        MojTipPerCenovnik.Prioritet = txtPrioritet.Text
    End Sub

    Private Sub txtDanCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanCena.Validated
        MojTipPerCenovnik.DanCeni = txtDanCena.Text
    End Sub

    Private Sub txtZaokr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZaokr.Validated
        MojTipPerCenovnik.Zaokr_ZC = txtZaokr.Text

    End Sub

    ''' <summary>
    ''' Type "2" with the parameter set to "D" reveals the group field and moves focus there. Any
    ''' other value hides it and makes the grid editable again. A group code already typed is kept
    ''' in the field and the object.
    ''' </summary>
    Private Sub txtTipCen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipCen.Validated
        MojTipPerCenovnik.TipCen = txtTipCen.Text
        If txtTipCen.Text = "2" AndAlso bVnesiCenNaDatVoCenGrOrg = "D" Then
            GrOrgVisible(True)
            Me.ActiveControl = txtSifGrOrg
        Else
            GrOrgVisible(False)
        End If
    End Sub

    Private Sub cmdPredlozi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredlozi.Click
        Predlozi()
    End Sub
    ''' <summary>
    ''' Replaces the grid with every row returned by sp_PodigniOrgEd (columns Sifra_Oe and ImeOrg),
    ''' run without parameters on the connection cn, and then adds a trailing empty row.
    ''' </summary>
    Private Sub Predlozi()
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim cmdIzvestaj As New SqlCommand
        Try
            With cmdIzvestaj
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniOrgEd"
                .Parameters.Clear()
                dr = .ExecuteReader
            End With
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()
            With dr
                While .Read()
                    lstStavki.DodajRedica(New String() {.Item("Sifra_Oe").ToString, .Item("ImeOrg").ToString})
                End While
                .Close()
            End With
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
        Catch ex As Exception
            ' dr is still Nothing if ExecuteReader itself failed. Otherwise the reader is closed,
            ' since an open reader keeps the connection busy for other commands.
            If Not dr Is Nothing Then
                dr.Close()
            End If
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' A non-empty code that loads an existing group replaces the grid with the group's codes. If
    ''' the group's Edinstvena is not "D", a message is shown and Exit Sub skips the last line, so
    ''' the object keeps its previous group code.
    ''' </summary>
    Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOrg.Validated
        Dim Greska As Greski
        If txtSifGrOrg.Text <> "" Then
            Dim MojaGrOrg As New BazaGrOrg
            Dim MojaOrgEd As New BazaOrgEd
            Dim pom As Integer
            If MojaGrOrg.Podigni(txtSifGrOrg.Text, PodigniOpcii.Postoecki, Greska) Then
                If MojaGrOrg.Edinstvena <> "D" Then
                    Msg.Por("GrOrgZaedCeni")
                    Exit Sub
                End If
                lstStavki.PocniCrtanje()
                lstStavki.BrisiLista()
                For pom = 0 To UBound(MojaGrOrg.OrgEdinici)
                    Dim pomIme As String = ""
                    ' Each member's name is looked up separately. If the lookup fails, the row
                    ' gets an empty name but is still added.
                    If MojaOrgEd.Podigni(MojaGrOrg.OrgEdinici(pom), PodigniOpcii.Postoecki, Greska) Then
                        pomIme = MojaOrgEd.ImeOE
                    End If
                    Dim po() As String = _
                      {MojaGrOrg.OrgEdinici(pom), pomIme}
                    lstStavki.DodajRedica(po)
                Next
                lstStavki.DodajRedica()
                lstStavki.ZavrsiCrtanjeBezFokus()
                lstStavki.PocniBezFokus()
            End If
        End If
        ' Also reached for an empty code or an unknown group. In those cases the grid is left as
        ' it was, but the text is still stored.
        MojTipPerCenovnik.Sif_GrOrg = txtSifGrOrg.Text
    End Sub

End Class
