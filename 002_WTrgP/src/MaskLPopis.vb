' A form for entering the item lines of one numbered list, bound to a BazaLPopis object that it
' receives in the constructor and keeps in MojLPopis. The header fields (unit, date, list number)
' are written into that object when they validate. The unit also decides whether the rok and kontr
' grid columns can be edited and whether the take-over button is shown. The grid lstLPopis is
' filled from the object's StavkiLPopis through the DodeliOdObj event, or from an existing
' document through stored procedures. ProveriStavki copies the grid back into StavkiLPopis when
' the base class checks the action. Package count and quantity are kept in step through the
' article's Imakomerc factor.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Public Class MaskLPopis
    ''' <summary>
    ''' Every header value and the item array pass through this object; declaring it WithEvents lets
    ''' its DodeliOdObj event redraw the grid.
    ''' </summary>
    Private WithEvents MojLPopis As BazaLPopis
    ''' <summary>
    ''' True after focus enters a grid cell editor and false after it enters a header field;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    Private lblSifOE, lblImeOE, lblDatum, lblBrLPop As New Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private WithEvents txtDatum As New DatumTextBox
    Private WithEvents txtBrLPopis As New NumTextBox(True)
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtKolicina As New NumTextBox
    Private txtTekCena As New NumTextBox
    Private txtEdMera As New OpstTextBox
    Private WithEvents txtKontrSer As New OpstTextBox
    Private WithEvents txtRok As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtRokKontrDali As New OpstTextBox

    Private grboxOsn As New GroupBox

    ''' <summary>
    ''' Working copy of the item lines: copied from MojLPopis when the grid is drawn, and rebuilt
    ''' from the grid rows in ProveriStavki.
    ''' </summary>
    Private Stavki() As LPopis
    Private sPoraka As String = ""
    ''' <summary>
    ''' Refreshed from MojLPopis after the unit or date validates; a value below 1 blocks typing a
    ''' list number and disables the article and quantity editors.
    ''' </summary>
    Private IDPopis As Integer
    Private lblPopis As New Label
    Private txtIDPopis As New TugaSifra("POPIS", 6, lblPopis, Nothing)
    Private WithEvents cmdPrevzMagDok As New Button

    ''' <summary>
    ''' Per-unit flag read from MojLPopis; "D" opens the rok and kontr columns and makes
    ''' ProveriStavki build a control serial for each row.
    ''' </summary>
    Private RokKontrOE As String
    ''' <summary>
    ''' bCenaFormat is the format string for price and package cells; strLotoviIma holds the unit's
    ''' LotoviEvid value, which decides whether the take-over button is shown and can be used.
    ''' </summary>
    Private bCenaFormat, strLotoviIma As String
    Private resMat As ResN = ResNasi.ResMatDaj
    Private lblImeBoja, lblImeVel As New OpstTextBox
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)

    Private WithEvents lstLPopis As NasLstEd

    ''' <summary>
    ''' Grid row to jump to when the quantity editor is entered; 0 means no jump, and each move to a
    ''' new row resets it to 0.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    Private WithEvents txtPakuv As New NumTextBox("+0")
    ''' <summary>
    ''' Read once when the form is built; "D" gives the pakuv column a width of 58 and enables the
    ''' quantity-to-package calculation in txtKol_Izlez.
    ''' </summary>
    Public PakuvMaska As String = TekParam.ZemiStr("pakuv_maska")
    Private wSirPakuv As Integer
    Private wSkokajGo As Boolean

    Dim OvdeGreska As Greski

    ''' <summary>
    ''' Factor of the last article looked up, shared by the drawing loop and both exit handlers; the
    ''' exit handlers overwrite it only when the article loads.
    ''' </summary>
    Private bTekFaktor As Decimal = 0

    Public Sub New(ByVal LokObj As BazaLPopis, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        ' Assigning the WithEvents field attaches the handler declared with Handles
        ' MojLPopis.DodeliOdObj.
        MojLPopis = LokObj
    End Sub

    ''' <summary>
    ''' Builds the header group and then the grid. The order of the DodajKolona calls fixes the cell
    ''' positions 0 to 12 that the row arrays in MojLPopis_DodeliOdObj and NapolniArtikliOdDokrID
    ''' fill: art, imeart, edm, tekcena, pakuv, kol, rok, kontr, kontrdali, boja, imeboja, vel,
    ''' imevel.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontN As New Font(TekProm.fontTekNum, 10)
        Dim fontTxt As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '
        'Osn podatoci
        '
        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleDesnoTxt(1, 3, lblSifOE, txtIDPopis)

        DodPole("m-datpopis", 8, lblDatum, txtDatum)
        DodPole("m-brpopl", 5, lblBrLPop, txtBrLPopis)
        ZavrsiGroup(624)
        '
        'Stavki
        '
        NovBezGroup()
        ' The grid is 120 wider when DaliPelveLin is "D", because only then do the colour and size
        ' columns get a width.
        If TekParam.DaliPelveLin = "D" Then
            lstLPopis = New NasLstEd("lpop", 12, 120, 820, 370, Nothing, True, fontN, fontTxt)
        Else
            lstLPopis = New NasLstEd("lpop", 12, 120, 700, 370, Nothing, True, fontN, fontTxt)
        End If

        With lstLPopis
            .PocniCrtanje()
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArt, 70, False, AddressOf txtSifraArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 280, True, Nothing)
            .DodajKolona("edm", resTek.GetStrRob("edm"), txtEdMera, 40, True, Nothing)
            .DodajKolona("tekcena", resTek.GetStrRob("tekcena"), txtTekCena, 80, True, Nothing)

            ' Without the package mask the column gets width 1 and is skipped, so it stays in the
            ' cell order but is not shown.
            If PakuvMaska = "D" Then wSirPakuv = 58 : wSkokajGo = False Else wSirPakuv = 1 : wSkokajGo = True

            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), txtPakuv, wSirPakuv, wSkokajGo, AddressOf txtPakuv_Izlez)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 80, False, AddressOf txtKol_Izlez)
            ' For the four RokKontr values handled here: "" hides both columns, "R" shows only
            ' rok, "K" shows only kontr, and "2" shows both. A hidden column gets width 0 and is
            ' skipped.
            If TekParam.RokKontr = "" Then
                .DodajKolona("rok", "", txtRok, 0, True, Nothing)
                .DodajKolona("kontr", "", txtKontrSer, 0, True, Nothing)
            ElseIf TekParam.RokKontr = "R" Then
                .DodajKolona("rok", resTek.GetStrRob("m-rok"), txtRok, 100, False, Nothing)
                .DodajKolona("kontr", "", txtKontrSer, 0, True, Nothing)
            ElseIf TekParam.RokKontr = "K" Then
                .DodajKolona("rok", "", txtRok, 0, True, Nothing)
                .DodajKolona("kontr", resTek.GetStrRob("kontr-broj"), txtKontrSer, 90, False, Nothing)
            ElseIf TekParam.RokKontr = "2" Then
                .DodajKolona("rok", resTek.GetStrRob("m-rok"), txtRok, 100, False, Nothing)
                .DodajKolona("kontr", resTek.GetStrRob("kontr-broj"), txtKontrSer, 90, False, Nothing)
            End If
            ' Hidden column that holds the flag returned by NajdiCeniITar; ProveriStavki passes it
            ' to NapraviKontrSer.
            .DodajKolona("kontrdali", "", txtRokKontrDali, 0, True, Nothing)
            Dim DaliPelveLinPrv As Boolean = False
            If TekParam.DaliPelveLin = "D" Then DaliPelveLinPrv = True
            ' Colour and size get widths only when DaliPelveLin is "D"; otherwise they are
            ' zero-width and skipped. Konv.ObjVoInt converts the Object that IIf returns.
            .DodajKolona("boja", resMat.GetStrRob("boja"), txtSifBoja, Konv.ObjVoInt(IIf(DaliPelveLinPrv, 55, 0)), Not DaliPelveLinPrv, Nothing)
            .DodajKolona("imeboja", resMat.GetStrRob("m-ime"), lblImeBoja, Konv.ObjVoInt(IIf(DaliPelveLinPrv, 75, 0)), True, Nothing)

            .DodajKolona("vel", resMat.GetStrRob("m-velicina"), txtSifVel, Konv.ObjVoInt(IIf(DaliPelveLinPrv, 55, 0)), Not DaliPelveLinPrv, Nothing)
            .DodajKolona("imevel", resMat.GetStrRob("m-ime"), lblImeVel, Konv.ObjVoInt(IIf(DaliPelveLinPrv, 55, 0)), True, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is called by the grid when it moves to another row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' The focus handlers are attached before Pocni starts the grid.
            Call DodajHandleri()
            .Pocni()
        End With
        ' The cell editors are added to the form's controls so the grid can place them over its
        ' cells; the date box inside txtRok is added as well.
        Controls.AddRange(New System.Windows.Forms.Control() { _
            lstLPopis, txtSifArt, txtImeArt, txtEdMera _
             , txtTekCena, txtPakuv, txtKolicina, _
            txtRok, txtRok.DatumBox, txtKontrSer, txtRokKontrDali, _
             txtSifBoja, lblImeBoja, txtSifVel, lblImeVel})
        txtSifOE.DelOdKluc = True
        txtDatum.DelOdKluc = True
        txtBrLPopis.DelOdKluc = True
        ' The take-over button lives in the header group; DrugoLoad sets its size, position and
        ' text.
        grboxOsn.Controls.Add(cmdPrevzMagDok)
        txtSifBoja.Font = fontTxt : lblImeBoja.Font = fontN
        txtSifVel.Font = fontTxt : lblImeVel.Font = New Font(TekProm.fontTekNum, 8)
    End Sub

    ''' <summary>
    ''' Header fields are routed to Pole_Enter and grid editors to Pole_Enter1, which keeps
    ''' bGridAktiven in step with where focus last went.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter

        AddHandler txtDatum.Enter, AddressOf Pole_Enter
        AddHandler txtBrLPopis.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler txtTekCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtKontrSer.Enter, AddressOf Pole_Enter1
        AddHandler txtRok.Enter, AddressOf Pole_Enter1

        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtSifVel.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Calls ForsCepnat on the bound object each time the grid changes row, and always returns
    ''' True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojLPopis.ForsCepnat()
        Return True
    End Function

    ''' <summary>
    ''' Prefills the unit and date from the header returned by NajdiPoslPopis. It also sets two
    ''' decimals and an upper bound of 100000000 on the package and price editors.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim ZaglPopisLok As ZaglPopis
        ZaglPopisLok = BazaPopis.NajdiPoslPopis(cn)
        txtSifOE.Text = CStr(ZaglPopisLok.Sifra_OE)
        txtDatum.Value = ZaglPopisLok.Datum
        txtPakuv.PostaviFormat(2, 2, 100000000, bCenaFormat)

        txtIDPopis.TabStop = False
        ' The list ID field is moved 300 to the right and the form widened by 220 to make room for
        ' it.
        txtIDPopis.Left += 300
        ActiveControl = txtSifOE
        Width += 220

        txtTekCena.PostaviFormat(2, 2, 100000000, bCenaFormat)

        With cmdPrevzMagDok
            .Width = 120 : .Height = 40
            ' Anchored 5 pixels inside the bottom-right corner of the header group; for example, a
            ' group 624 wide gives a Left of 624 - 120 - 5 = 499.
            .Location = New Point(grboxOsn.Width - .Width - 5, grboxOsn.Height - .Height - 5)
            .Text = resTek.GetStrRob("m-prevzmagdok")
            .Visible = False
        End With
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the bound object, then calls the DodeliOdObj handler directly so the grid is
        ' redrawn from the reset item array.
        MojLPopis.Odnovo()
        MojLPopis_DodeliOdObj("")

        If txtSifOE.Visible And txtSifOE.Enabled Then ActiveControl = txtSifOE
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from MojLPopis.StavkiLPopis: one row per item, then one empty row for new
    ''' entry. Drawing ends without taking focus.
    ''' </summary>
    Private Sub MojLPopis_DodeliOdObj(ByVal ImeKom As String) Handles MojLPopis.DodeliOdObj
        Dim BrS, i As Integer
        Dim KontrSerVal As String
        Dim BazaA As New BazaArtikl
        txtBrLPopis.Text = Konv.IntVoStr(MojLPopis.BrojLista)
        Dim DatKonstr As Date
        Dim wKolMal As Decimal
        With MojLPopis
            ' With an empty item array UBound gives -1, so Stavki becomes empty, Array.Copy copies
            ' 0 elements, the loop is skipped and only the blank row is added.
            BrS = UBound(.StavkiLPopis)
            ReDim Stavki(BrS)
            IDPopis = .IDPopis
            Array.Copy(.StavkiLPopis, Stavki, BrS + 1)
        End With

        With lstLPopis
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To BrS
                ' Splits the stored serial into a date for the rok cell and a value for the kontr
                ' cell.
                BazaDokr.DajKontrSer(Stavki(i).KontrSer, DatKonstr, KontrSerVal)
                If BazaA.Podigni(Stavki(i).Sifra_Art, PodigniOpcii.Postoecki, OvdeGreska) Then
                    bTekFaktor = Konv.ObjVoDec(BazaA.Imakomerc)
                Else
                    bTekFaktor = 0
                End If
                ' The package cell is quantity divided by the factor; for example, 24 with a
                ' factor of 6 gives 4. If the article does not load or the factor is 0, the cell
                ' gets 0.
                If bTekFaktor > 0 Then
                    wKolMal = Konv.ObjVoDec(Stavki(i).Kolicina) / bTekFaktor
                Else
                    wKolMal = 0
                End If
                Dim row() As String
                ' Thirteen cells, indexed to match the column order set in NacrtajEkran.
                ReDim row(12)
                row(0) = Stavki(i).Sifra_Art
                row(1) = Stavki(i).ImeArt
                row(2) = Stavki(i).EdMera
                row(3) = Stavki(i).Cena.ToString(bCenaFormat)
                row(4) = wKolMal.ToString(bCenaFormat)
                row(5) = CStr(Stavki(i).Kolicina)
                row(6) = DatKonstr.Date.ToString
                row(7) = KontrSerVal
                row(8) = Stavki(i).RokKontrDali
                row(9) = Stavki(i).Sifra_Boja
                row(10) = Stavki(i).ImeBoja
                row(11) = Stavki(i).Sifra_Velic
                row(12) = Stavki(i).ImeVel

                .DodajRedica(row)
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Has no effect when the RokKontr parameter is empty. Otherwise the unit flag opens both
    ''' columns at their NacrtajEkran widths (100 and 90), or makes them read-only at width 0.
    ''' </summary>
    Private Sub SrediRokKontr()
        If TekParam.RokKontr = "" Then Exit Sub

        If RokKontrOE = "D" Then
            lstLPopis.PoleSetReadOnly("rok", False)
            lstLPopis.PoleSetReadOnly("kontr", False)
            lstLPopis.PoleSetSirina("rok", 100)
            lstLPopis.PoleSetSirina("kontr", 90)
        Else
            lstLPopis.PoleSetReadOnly("rok", True)
            lstLPopis.PoleSetReadOnly("kontr", True)
            lstLPopis.PoleSetSirina("rok", 0)
            lstLPopis.PoleSetSirina("kontr", 0)
        End If
    End Sub

    ''' <summary>
    ''' The result of ProveriStavki decides the check; False is returned only for a row that has a
    ''' quantity but no article.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bPovekeDupli As Boolean
        bPovekeDupli = ProveriStavki()
        Return bPovekeDupli
    End Function

    ''' <summary>
    ''' Works in two passes. The first rejects any row that has a quantity but no article. The
    ''' second copies the rows that have an article into Stavki and then into
    ''' MojLPopis.StavkiLPopis.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iBrs, i, BrStv As Integer
        Dim wArt, wKontrSer As String
        Dim wKolic As Decimal

        iBrs = lstLPopis.BrojNaRedici
        '
        'dali celosno ja ima popolneto linijata
        '
        GreskaProv.SetError(lstLPopis, "")
        ' Clears the previous error from the provider and the status panel before the check runs.
        oForm.staPrv.Panels(0).Text = ""
        ' The missing-article check runs only when the grid has at least one row. Grid rows are
        ' numbered from 1.
        If iBrs > 0 Then
            For i = 1 To iBrs
                wArt = lstLPopis.Pole("art", i).Trim

                wKolic = Konv.TxtVoDec(lstLPopis.Pole("kol", i))

                ' For example, row 3 with an empty article and a quantity of 5 puts "3: " plus the
                ' article label plus " ?!" on the grid and the status bar, and stops. A row that
                ' has neither value passes and is dropped in the second pass.
                If wArt = "" And wKolic <> 0 Then
                    ActiveControl = lstLPopis
                    sPoraka = CStr(i) & ": " & resTek.GetStrRob("p-art") & " ?!"
                    GreskaProv.SetError(lstLPopis, sPoraka)
                    oForm.staPrv.Panels(0).Text = sPoraka
                    Return False
                End If
            Next i
        End If

        ' StavkiLPopis is assigned only when the grid has rows; with none, the object keeps its
        ' previous array.
        ReDim Stavki(-1)

        If iBrs > 0 Then
            ' Reserves iBrs + 1 slots while BrStv counts the ones filled. The ReDim Preserve at
            ' the end trims the array, so 4 rows of which 3 have an article give Stavki(0 To 2),
            ' and no rows with an article give an empty array.
            ReDim Stavki(iBrs)
            BrStv = -1
            For i = 0 To iBrs - 1
                ' Grid rows are addressed from 1, hence i + 1.
                If lstLPopis.Pole("art", i + 1).Trim <> "" Then
                    wKontrSer = ""
                    ' A control serial is built only when the unit uses expiry or control numbers.
                    ' In that case an empty rok cell gives DefDatum, as on load.
                    If RokKontrOE = "D" Then _
                        BazaDokr.NapraviKontrSer(wKontrSer, Konv.TxtVoDate(lstLPopis.Pole("rok", i + 1)), lstLPopis.Pole("kontr", i + 1).Trim, lstLPopis.Pole("kontrdali", i + 1))

                    BrStv += 1
                    ' Only the article, quantity, serial, and colour and size codes and names are
                    ' copied back; price, name and unit are display-only here.
                    Stavki(BrStv).Sifra_Art = lstLPopis.Pole("art", i + 1).Trim
                    Stavki(BrStv).Kolicina = Konv.TxtVoDec(lstLPopis.Pole("kol", i + 1))
                    Stavki(BrStv).KontrSer = wKontrSer
                    Stavki(BrStv).Sifra_Boja = lstLPopis.Pole("boja", i + 1)
                    Stavki(BrStv).ImeBoja = lstLPopis.Pole("imeboja", i + 1)
                    Stavki(BrStv).Sifra_Velic = lstLPopis.Pole("vel", i + 1)
                    Stavki(BrStv).ImeVel = lstLPopis.Pole("imevel", i + 1)
                End If
            Next
            ReDim Preserve Stavki(BrStv)
            MojLPopis.StavkiLPopis = Stavki
        End If
        Return True
    End Function

    ''' <summary>
    ''' Navigation and preview buttons are turned off for this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is allowed only while focus was last in a header field.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False Else Return True
    End Function


    ''' <summary>
    ''' The unit is written first, because IDPopis and RokKontrOE are then read back from the object
    ''' and depend on it.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifOE.Validated
        MojLPopis.Sifra_OE = txtSifOE.Text
        IDPopis = MojLPopis.IDPopis
        RokKontrOE = MojLPopis.RokKontrOE
        Call SrediRokKontr()
        Dim BazaOe As New BazaOrgEd
        Dim GreskaOE As Greski = Nothing
        If BazaOe.Podigni(txtSifOE.Text, PodigniOpcii.Postoecki, GreskaOE) Then
            strLotoviIma = BazaOe.LotoviEvid
            ' AndAlso binds tighter than OrElse, so the last part is WHMNov10 together with a
            ' LotoviEvid that is not "X". If the unit cannot be loaded, the button stays hidden.
            If strLotoviIma = "S" OrElse strLotoviIma = "D" OrElse TekParam.Whm = "D" _
                OrElse TekParam.WHMNov10 AndAlso strLotoviIma.Trim <> "X" Then
                cmdPrevzMagDok.Visible = True : cmdPrevzMagDok.TabStop = False
            Else
                cmdPrevzMagDok.Visible = False
            End If
        Else
            cmdPrevzMagDok.Visible = False
        End If
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatum.Validated
        MojLPopis.Datum = txtDatum.Value
        ' A changed date can change the ID, so it is read back from the object.
        IDPopis = MojLPopis.IDPopis
    End Sub

    Private Sub txtBrLPopis_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrLPopis.Validated
        Call txtBrLPopis_CistoValidated()
    End Sub

    ''' <summary>
    ''' Writes the number to the object. The article and quantity editors are enabled only when both
    ''' the ID and the number are at least 1.
    ''' </summary>
    Private Sub txtBrLPopis_CistoValidated()
        Dim momLBr As Integer

        momLBr = Konv.TxtVoInt(txtBrLPopis.Text)
        MojLPopis.BrojLista = momLBr

        If IDPopis < 1 Or Konv.TxtVoInt(txtBrLPopis.Text.Trim) < 1 Then
            txtSifArt.Enabled = False
            txtKolicina.Enabled = False
        Else
            txtSifArt.Enabled = True
            txtKolicina.Enabled = True
        End If
        ' For a new object, a number strictly between 1000 and 10000, such as 1500, is refused:
        ' the field is cleared, the object's number is set to 0 and the action is cancelled. Both
        ' 1000 and 10000 are accepted.
        If MojLPopis.SostObj = SostDataObj.DefiniranNov AndAlso momLBr > 1000 AndAlso momLBr < 10000 Then
            Msg.Por("DozvBrPopL")
            txtBrLPopis.Text = ""
            MojLPopis.BrojLista = 0

            Ponisti_Akc(True)
        End If
    End Sub

    ''' <summary>
    ''' Swallows every key while there is no ID, or while ZatvPopis is "D", and shows the matching
    ''' message in both the error provider and the status bar.
    ''' </summary>
    Private Sub txtBrLPopis_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBrLPopis.KeyPress
        oForm.staPrv.Panels(0).Text = ""
        If IDPopis < 1 Then
            e.Handled = True
            sPoraka = resTek.GetStrRob("nemapopis")
            GreskaProv.SetError(txtBrLPopis, sPoraka)
            oForm.staPrv.Panels(0).Text = sPoraka

        ElseIf MojLPopis.ZatvPopis = "D" Then
            e.Handled = True
            sPoraka = resTek.GetStrRob("zatvpopis")
            GreskaProv.SetError(txtBrLPopis, sPoraka)
            oForm.staPrv.Panels(0).Text = sPoraka

        End If
    End Sub

    Private Sub txtBrLPopis_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrLPopis.Enter
        GreskaProv.SetError(txtBrLPopis, "")
        ' An empty field gets the next number that SledenBroj returns for the current ID.
        If txtBrLPopis.Text.Trim = "" Then
            txtBrLPopis.Text = Konv.IntVoStr(BazaLPopis.SledenBroj(MojLPopis.IDPopis, cn, False))
        End If
    End Sub

    ''' <summary>
    ''' Refuses with a message when the list number or unit converts to 0. Otherwise it passes "P",
    ''' the unit, the date text and the list number to IzvPopis.Art.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        If Konv.TxtVoInt(txtBrLPopis.Text.Trim) = 0 Then
            MessageBox.Show(resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("m-brpopl"))
            Exit Sub
        ElseIf Konv.TxtVoInt(txtSifOE.Text.Trim) = 0 Then
            MessageBox.Show(resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("p-OE"))
            Exit Sub
        End If
        IzvPopis.Art("P", txtSifOE.Text.Trim, CStr(txtDatum.Value), txtBrLPopis.Text.Trim, DaNe.Da, "", "", DaNe.Ne)
    End Sub

    ''' <summary>
    ''' Eighteen menu keys; the empty entries sit between groups of keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim TmpPom(17) As String
        TmpPom(0) = "a-popis"
        TmpPom(1) = ""
        TmpPom(2) = "a-lpopis"
        TmpPom(3) = "a-rpopis"
        TmpPom(4) = "a-zpopis"
        TmpPom(5) = "a-opopis"
        TmpPom(6) = ""
        TmpPom(7) = "a-kusok_visok_popis"
        TmpPom(8) = "a-zaliha_popis"
        TmpPom(9) = ""
        TmpPom(10) = "a-od-scanpal"
        TmpPom(11) = "a-art_popis"
        TmpPom(12) = "a-art_vo_popis"
        TmpPom(13) = "a-lista_popis"
        TmpPom(14) = ""
        TmpPom(15) = "a-sostart"
        TmpPom(16) = "a-tekzal"
        TmpPom(17) = "a-kartart"

        Return TmpPom
    End Function

    ''' <summary>
    ''' Runs when the article cell is left. It fills price, unit and flag if the article changed,
    ''' copies colour and size from the code editor, and warns when the same article is on another
    ''' row. It always returns True, so a duplicate does not stop the user leaving the cell.
    ''' </summary>
    Private Function txtSifraArt_Izlez() As Boolean
        PrikTekCena(txtSifArt.ImaPromena, False)

        Call DajBojaGol_Od_BarKod()

        Dim RedicaDupla As Integer
        ' The current row is passed so that the article's own row is not counted as a duplicate.
        If ProvIstiArt(txtSifArt.Text.Trim, lstLPopis.TekovnaRedica, RedicaDupla) Then
            If Msg.Kazi("art-poveke-stv", "." & txtSifArt.Text & " Linija " & RedicaDupla.ToString) Then

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills only empty colour and size cells, and only in DaliPelveLin mode, from the values held
    ''' by the article code editor.
    ''' </summary>
    Private Sub DajBojaGol_Od_BarKod()
        If TekParam.DaliPelveLin = "D" Then
            If txtSifBoja.Text = "" AndAlso txtSifArt.Sifra_Boja <> "" Then txtSifBoja.Text = txtSifArt.Sifra_Boja
            If txtSifVel.Text = "" AndAlso txtSifArt.Sifra_Gol <> "" Then txtSifVel.Text = txtSifArt.Sifra_Gol
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as on exit, raised by the article editor's ImamPrivrVrednost event.
    ''' </summary>
    Private Sub txtSifraArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        PrikTekCena(txtSifArt.ImaPromena, True)
        Call DajBojaGol_Od_BarKod()
    End Sub

    Private Sub PrikTekCena(ByVal ImaPromena As Boolean, ByVal OdUpDn As Boolean)
        Dim TmpCena As Decimal

        ' The lookup runs only when the shown price is 0 or the article changed, so an existing
        ' price stays for an unchanged article. If NajdiCeniITar fails, no cell is touched.
        If Konv.TxtVoDec(txtTekCena.Text) = 0 Or ImaPromena Then
            Dim TPom, RokKontrCena As String
            TPom = ""
            RokKontrCena = ""
            Dim strDomVal As String = "", decDomVal As Decimal = 0, strInoVal As String = ""
            If UnvMater.NajdiCeniITar(txtSifOE.Text, txtSifArt.Text, TmpCena, strDomVal, decDomVal, strInoVal, TPom, "D", RokKontrCena) Then
                txtTekCena.Text = TmpCena.ToString(bCenaFormat)
                ' Each value is written both to its editor and to the current grid cell through
                ' Stavi.
                lstLPopis.Stavi("tekcena", txtTekCena.Text)
                txtEdMera.Text = TPom
                lstLPopis.Stavi("edm", txtEdMera.Text)
                txtRokKontrDali.Text = RokKontrCena
                lstLPopis.Stavi("kontrdali", txtRokKontrDali.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves at once when WHMNov10 is on and LotoviEvid is "X", or when LotoviEvid is neither "S"
    ''' nor "D" and WHMNov10 is off. Otherwise it asks for unit, document type and number; all three
    ''' must convert to positive integers before the document ID is looked up.
    ''' </summary>
    Private Sub cmdPrevzMagDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzMagDok.Click
        If TekParam.WHMNov10 = True AndAlso strLotoviIma = "X" Then Exit Sub
        If strLotoviIma <> "S" AndAlso strLotoviIma <> "D" AndAlso TekParam.WHMNov10 = False Then
            Exit Sub
        End If
        Dim BrojDok, TipDokStr, SifraOE As String
        If Not Izbor.Opcii("prevz-dok", "OrgEd", SifraOE, "OrgEd", 3, "tipdok", TipDokStr, "TipDok", 3, "prevz-dok-broj", BrojDok, 8) Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If
        If Konv.TxtVoInt(BrojDok) <= 0 OrElse Konv.TxtVoInt(SifraOE) <= 0 OrElse Konv.TxtVoInt(TipDokStr) <= 0 Then
            MsgBox("Neispraven broj na dokument")
            Exit Sub
        End If
        Dim DokrId As String = DajDokrID(SifraOE, TipDokStr, BrojDok)
        If DokrId = "" Then
            Msg.Kazi("ne-e-pronajden-dok")
            Exit Sub
        End If
        ' A successful fill replaces every row in the grid.
        If Not NapolniArtikliOdDokrID(DokrId) Then
            Msg.Kazi("neuspeh-prevz")
        End If
        ActiveControl = lstLPopis
    End Sub

    ''' <summary>
    ''' Runs the stored procedure for the document ID (the PelveLin variant when DaliPelveLin is
    ''' "D"). It clears the grid and adds one row per record: article in cell 0, quantity in cell 5,
    ''' and colour and size in cells 9 and 11 only in PelveLin mode. The other cells are left empty.
    ''' The rows reach MojLPopis only through ProveriStavki.
    ''' </summary>
    Private Function NapolniArtikliOdDokrID(ByVal DokrID As String) As Boolean
        Dim Rezultat As Boolean
        Dim bNovSP As String
        Dim CmdTmp As New SqlCommand
        Dim DrTmp As SqlDataReader = Nothing
        Dim row() As String

        Dim StavTmp() As Stavr
        Dim bBrojRedici As Integer = -1
        Dim bSifArt As String
        Dim bImeArt As String = ""
        Dim bEdMera As String = ""
        Dim wCenaOsn As String = ""
        Dim bDatum As String = ""
        Dim bKontrSerF As String = ""
        Dim bKontrDali As String = ""
        Dim bSifraBoja As String = ""
        Dim bSifraVel As String = ""
        Dim bKol As Decimal

        bNovSP = "sp_DajZbStavOdMagStavr"
        If TekParam.DaliPelveLin = "D" Then
            bNovSP = "sp_DajZbStavOdMagStavrPelveLin"
        End If

        ReDim StavTmp(50)
        Try
            With CmdTmp
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = bNovSP
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", DokrID))
                DrTmp = .ExecuteReader
            End With

            With lstLPopis
                .PocniCrtanje()
                .BrisiLista()
                While DrTmp.Read
                    ' A NULL Kolic or Sifra_Art makes CDec or CStr throw, which ends in the Catch
                    ' branch with the rows read so far.
                    bKol = CDec(DrTmp("Kolic"))
                    bSifArt = CStr(DrTmp("Sifra_Art"))
                    If TekParam.DaliPelveLin = "D" Then
                        bSifraBoja = CStr(DrTmp("Sifra_Boja"))
                        bSifraVel = CStr(DrTmp("Sifra_Velic"))
                    End If
                    ReDim row(12)
                    row(0) = bSifArt
                    row(1) = bImeArt
                    row(2) = bEdMera
                    row(3) = wCenaOsn
                    row(4) = ""
                    row(5) = bKol.ToString
                    row(6) = bDatum
                    row(7) = bKontrSerF
                    row(8) = bKontrDali
                    row(9) = bSifraBoja
                    row(10) = ""
                    row(11) = bSifraVel
                    row(12) = ""
                    .DodajRedica(row)
                End While
                DrTmp.Close()

                ' A trailing empty row is added for new entry, as in the DodeliOdObj handler.
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
            End With

            Rezultat = True
        Catch Ex As Exception
            ' Once the reader is open the grid has been cleared, so it is closed off with one
            ' empty row and drawn again.
            If DrTmp IsNot Nothing Then
                If Not DrTmp.IsClosed Then DrTmp.Close()
                lstLPopis.DodajRedica()
                lstLPopis.ZavrsiCrtanjeBezFokus()
                lstLPopis.PocniBezFokus()
            End If
            MsgBox("MaskLPopis.NapolniArtikliOdDokrID(DokrID=" & DokrID & ")" & vbCrLf & Ex.Message)
            Return False
        End Try
        Return Rezultat
    End Function

    ''' <summary>
    ''' Converts the three text values to integer parameters and returns the first column of the
    ''' first row as text. It returns an empty string when there is no row, and also after showing a
    ''' message on an exception; the caller treats that as not found.
    ''' </summary>
    Private Function DajDokrID(ByVal SifraOe As String, ByVal SifraDok As String, ByVal BrojDok As String) As String
        Dim Rezultat As String = ""
        Dim cmdDokrTmp As New SqlCommand
        Dim DrDokr As SqlDataReader

        Try
            With cmdDokrTmp
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajDokrID"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(SifraOe)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrojDok)))
                DrDokr = .ExecuteReader
                If DrDokr.Read Then
                    Rezultat = Konv.ObjVoStr(DrDokr(0))
                End If
                DrDokr.Close()
            End With
        Catch Ex As Exception
            MsgBox("MaskLPopis.DajDokrId(SifraOe=" & SifraOe & ", SifraDok=" & SifraDok & ", BrojDok=" & BrojDok & ")" & vbCrLf & Ex.Message)
        End Try
        Return Rezultat
    End Function

    Private Sub lstLPopis_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstLPopis.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub

    Private Sub txtKolicina_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtKolicina.Enter
        VidiOdisNaLin()
    End Sub

    ''' <summary>
    ''' Moves to the quantity column of the stored row once, then clears the target so the jump does
    ''' not repeat.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstLPopis.OdiNaRedicaKolona(bImaDaOdisNaLin, "kol")
            bImaDaOdisNaLin = 0
        End If
    End Sub

    ''' <summary>
    ''' Compares the trimmed article cell of each row with wSifArt and reports the first match on
    ''' another row through KadeDupla. A blank code never counts as a duplicate.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim wTmpArt As String
        Dim i As Integer

        If wSifArt = "" Then Return False

        With lstLPopis
            For i = 1 To .BrojNaRedici
                wTmpArt = .Pole("art", i).Trim
                If wTmpArt = wSifArt Then
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Package to quantity: quantity = package × factor, so 3 packages with a factor of 12 give 36.
    ''' When a quantity is already entered, a fractional package or product clears the package and
    ''' keeps the quantity; for example, 2.5 with quantity 24 is cleared. With quantity 0, the same
    ''' 2.5 gives 30.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        If txtSifArt.Text.Trim = "" Then Return True

        Dim bA As New BazaArtikl
        Dim wPak, wKolic, wKolComp As Decimal

        If bA.Podigni(txtSifArt.Text, PodigniOpcii.Postoecki, OvdeGreska) Then
            bTekFaktor = bA.Imakomerc
        End If
        ' With no usable factor the cell is left as typed.
        If bTekFaktor <= 0 Then Return True
        wPak = Konv.TxtVoDec(txtPakuv.Text)
        wKolic = Konv.ObjVoDec(txtKolicina.Text)
        If wPak > 0 Then
            wKolComp = wPak * bTekFaktor
            If wKolic <> 0 Then
                If Decimal.Truncate(wPak) <> wPak OrElse Decimal.Truncate(wKolComp) <> wKolComp Then
                    txtPakuv.Text = ""
                    Return True
                End If
            End If
            txtKolicina.Text = wKolComp.ToString
        End If
        Return True
    End Function

    ''' <summary>
    ''' Quantity to package, only under the package mask: package = quantity ÷ factor, so 30 with a
    ''' factor of 12 gives 2.5, formatted with bCenaFormat. A quantity of 0 leaves the package cell
    ''' unchanged.
    ''' </summary>
    Private Function txtKol_Izlez() As Boolean
        If txtSifArt.Text.Trim = "" Then Return True
        If PakuvMaska <> "D" Then Return True

        Dim bA As New BazaArtikl
        Dim wKolic, wPak As Decimal

        If bA.Podigni(txtSifArt.Text, PodigniOpcii.Postoecki, OvdeGreska) Then
            bTekFaktor = bA.Imakomerc
        End If
        If bTekFaktor <= 0 Then Return True
        wKolic = Konv.TxtVoDec(txtKolicina.Text)
        If wKolic <> 0 Then
            wPak = wKolic / bTekFaktor
            txtPakuv.Text = wPak.ToString(bCenaFormat)
        End If
        Return True
    End Function
End Class
