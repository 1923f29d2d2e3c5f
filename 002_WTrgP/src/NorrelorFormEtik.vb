' Generates serial-coded records for the articles of one stock document and saves them with
' matching stock-item rows. The constructor keeps the document's keys, builds an editable grid and
' fills it from a stored procedure. The delete buttons remove the records for the whole document
' or for one article, then reload the grid. Confirming, by button or F8, runs a fixed chain: grid
' rows become missing counts per set member, those counts become serial records that continue from
' each article's highest stored code, and those records become stock rows numbered after the
' document's last row. Both arrays are written in one transaction on the shared connection cn.
' After the form closes, the caller reads which way it was left and the article lists gathered
' during confirmation.
Imports System.Data.SqlClient
Public Class NorrelorFormEtik

    Const SirinaForma As Integer = 1050
    Const VisinaForma As Integer = 610

    ''' <summary>
    ''' Numeric format string applied to every quantity shown in the grid rows and set on the
    ''' quantity editors.
    ''' </summary>
    Dim bKolicFormat As String
    Dim bBrEtikFormat As String
    ''' <summary>
    ''' Source of the grid column headers; the window and button captions come from resTek instead.
    ''' </summary>
    Dim resMat As ResN = ResNasi.ResMatDaj

    Private bGridAktiven As Boolean = True
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Private bImaRezultat As Boolean = False
    Dim bZnak As Integer = -1
    Dim bZnakDok As Integer = 1
    Private bStavrMojList As NasLstEd
    Private bPotvrdenDali As Boolean = False
    Private bIzlezDali As Boolean = False
    Private bSifOe As String
    Private bSifDok As String
    Private bBrojDok As String
    Private bDokrId As Integer
    Private bVlIzl As String
    Private bMaxRbr As Integer = 0
    ''' <summary>
    ''' Comma-separated article codes of rows with the print flag, rebuilt on each confirmation and
    ''' exposed through ListArt.
    ''' </summary>
    Private bListArt As String
    ''' <summary>
    ''' Article codes of flagged rows whose article has RokKontrDali "B"; such rows get no serial
    ''' records, only this entry. Nothing until the first confirmation fills it.
    ''' </summary>
    Private bacBarKodSamo() As String = Nothing

    ''' <summary>
    ''' Keeps the keys used by every query and save, then builds the grid before loading it, because
    ''' CistoPrevzemi draws into the lstStavki that OtvoriLista creates.
    ''' </summary>
    Sub New(ByVal wSifoe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal wDokrID As Integer, ByVal wVlIzl As String)
        MyBase.New()
        InitializeComponent()
        bSifOe = wSifoe
        bSifDok = wSifDok
        bBrojDok = wBrojDok
        bDokrId = wDokrID
        bVlIzl = wVlIzl
        ' KeyPreview lets Preview_KeyUp see F8 and Escape even while a grid editor has focus.
        Me.KeyPreview = True
        Me.Text = resTek.GetStrRob("form-etik")

        OtvoriLista(pnlStavki)
        CistoPrevzemi()
    End Sub
    ''' <summary>
    ''' Creates the item grid with eight columns, each bound to its own editor text box. It puts the
    ''' grid and editors into the given panel and places the four action buttons in a row below.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim iDebelo As Integer = 12
        Dim myFont As New Font(TekProm.fontTek, iDebelo)
        Dim myFontTxt As New Font(TekProm.fontTek, iDebelo)
        Dim myFontNum As New Font(TekProm.fontTekNum, iDebelo)
        txtSifArt.Font = myFontNum
        txtImeArt.Font = myFontTxt
        txtStavr.Font = myFontNum
        txtMagStavr1.Font = myFontNum
        txtMagStavr2.Font = myFontNum
        txtMagStavr3.Font = myFontNum
        txtBrEtik.Font = myFontNum
        txtPecEtik.Font = myFontTxt

        ' When article names are kept in Latin script, the name column uses the numeric font
        ' instead of the text font.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, 1040, 290, Nothing, True, myFont, myFontTxt)
        Dim wList As NasLstEd = lstStavki

        With wList
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, 70, True)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 300, True)
            .DodajKolona("vostavr", resMat.GetStrRob("mt-vostavr"), txtStavr, 80, True)
            .DodajKolona("vomagstavr1", resMat.GetStrRob("mt-vomagstavr") & " 1", txtMagStavr1, 100, True)
            .DodajKolona("vomagstavr2", resMat.GetStrRob("mt-vomagstavr") & " 2", txtMagStavr2, 100, True)
            .DodajKolona("vomagstavr3", resMat.GetStrRob("mt-vomagstavr") & " 3", txtMagStavr3, 100, True)
            .DodajKolona("bretik", resMat.GetStrRob("mt-br-uredi-vo-artikl"), txtBrEtik, 140, False)
            ' Only the print column gets an exit handler; it uppercases the entry before the "D"
            ' test made during confirmation.
            .DodajKolona("pecetik", resMat.GetStrRob("mt-pecati"), txtPecEtik, 100, False, AddressOf txtPecEtik_Izlez)

            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()

        End With
        wList = Nothing

        Me.Controls.Add(VoPanel)
        VoPanel.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtStavr, txtMagStavr1, txtMagStavr2, txtMagStavr3, txtBrEtik, txtPecEtik})
        ' The panel sits 20 pixels below the top edge and is exactly SirinaForma wide.
        VoPanel.Location = New System.Drawing.Point(0, 20)
        VoPanel.Size = New System.Drawing.Size(SirinaForma, 375)

        With btnPotvrdi
            .Location = New System.Drawing.Point(20, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-form-etik") & "  (F8)"
            .TabStop = True
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(btnPotvrdi)

        With btnBrisiEtik
            .Location = New System.Drawing.Point(170, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-brisi-etik")
            .TabStop = True
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(btnBrisiEtik)

        With btnBrisiRed
            .Location = New System.Drawing.Point(320, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-brisi-red-etik")
            .TabStop = True
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(btnBrisiRed)

        With btnOdiNazad
            .Location = New System.Drawing.Point(470, 320)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-kraj")
            .TabStop = True
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        VoPanel.Controls.Add(btnOdiNazad)

    End Sub
    Private Sub PostaviNumParam()
        Dim wFormat As New NumTextBox
        txtStavr.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtMagStavr1.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtMagStavr2.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtMagStavr3.PostaviFormat(0, 3, 9999999, bKolicFormat)
        txtBrEtik.PostaviFormat(0, 0, 999, bBrEtikFormat)

    End Sub

    Public ReadOnly Property ImaRezultat() As Boolean
        Get
            ImaRezultat = bImaRezultat
        End Get
    End Property

    Private Sub btnPotvrdi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPotvrdi.Click
        CistoPotvrdi()
    End Sub

    Private Sub btnBrisiEtik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrisiEtik.Click
        CistoBrisi()

    End Sub 'btnBrisiEtik_Click

    Private Sub btnBrisiRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrisiRed.Click
        CistoBrisiRed()

    End Sub 'btnBrisiRed_Click

    Private Sub btnOdiNazad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOdiNazad.Click
        CistoNazad()
    End Sub 'btnOdiNazad_Click
    ''' <summary>
    ''' Records an explicit exit so the caller can tell it apart from a confirmation, then closes
    ''' the form.
    ''' </summary>
    Private Sub CistoNazad()
        bIzlezDali = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Deletes the stored records of the current row's article after a question whose default
    ''' answer is No. A row without an article code deletes nothing, but the grid is reloaded in
    ''' every case.
    ''' </summary>
    Private Sub CistoBrisiRed()
        Dim wSifArt As String

        wSifArt = lstStavki.Pole("sifart")
        If wSifArt <> "" Then
            If Msg.Norrelor("dali-brisi-etik", DaNe.Ne, True) Then
                CistoBrisiArt(wSifArt)
            End If
        End If
        CistoPrevzemi()
    End Sub
    Private Sub CistoPotvrdi()
        Dim acLotSer() As BazaLotSer.LotSerStavki
        Dim acStavki() As BazaMagStavr.MagStavrStav
        Dim acZaPecat() As ZaPecatenje

        ' Rebuilds bListArt and bacBarKodSamo from the grid and yields one entry per article that
        ' still lacks records.
        ZemiOdGridVoZaPecatenje(acZaPecat, bacBarKodSamo)
        ' A False from either call (serial overflow or a failed lookup) leaves the form open with
        ' nothing saved.
        If Not FormirajLotSer(acZaPecat, acLotSer) Then Return
        If Not PopolniMagStavrStavki(acLotSer, acStavki) Then Return


        ' Lot-tracking setting of the organisational unit; if the unit cannot be loaded, an empty
        ' string is passed on.
        Dim wBaza As New BazaOrgEd
        Dim wGreski As Greski
        Dim wLotoviEvid As String = ""
        If wBaza.Podigni(bSifOe, PodigniOpcii.Postoecki, wGreski) Then
            wLotoviEvid = wBaza.LotoviEvid
        End If

        Dim komanda As New System.Data.SqlClient.SqlCommand
        komanda.Connection = cn
        Dim TransStarted As Boolean = False
        Dim uspesno As Boolean = True
        Dim wGreska As Greski

        ' The document type is read before the transaction, which no command of its lookup joins.
        Dim wTipDok As New BazaTipDok
        Dim wPlusMinus As Integer = 1
        ' A "+" document type saves with sign 1 and any other value with -1; a failed lookup keeps
        ' 1.
        If wTipDok.Podigni(bSifDok, PodigniOpcii.Postoecki, wGreska) Then
            If wTipDok.Plus_Minus = "+" Then
                wPlusMinus = 1
            Else
                wPlusMinus = -1
            End If
        End If

        Dim trans As System.Data.SqlClient.SqlTransaction
        ' Serial records are written first, then the stock rows. The commit happens only when both
        ' calls report success, and any exception rolls back a transaction that has started.
        Try
            trans = cn.BeginTransaction()
            TransStarted = True
            komanda.Transaction = trans
            uspesno = BazaLotSer.ZacuvajStavki(komanda, acLotSer)

            If uspesno Then
                uspesno = BazaMagStavr.UnvZacuvajMagStavr(komanda, bDokrId, bSifOe, bVlIzl, acStavki, wLotoviEvid, wPlusMinus)
            End If

            If uspesno Then
                trans.Commit()
                Msg.Kazi("etik-uspesno-form")
            Else
                trans.Rollback()
            End If

            TransStarted = False
        Catch ex As Exception
            If TransStarted Then
                trans.Rollback()
                TransStarted = False
            End If
            uspesno = False
        End Try

        ' The form is marked confirmed and closed whether the save committed or rolled back; only
        ' the two early returns keep it open.
        bPotvrdenDali = True
        Me.Close()

    End Sub
    ''' <summary>
    ''' After confirmation, removes every serial record and stock row tied to bDokrId in one
    ''' transaction, then reloads the grid from the database.
    ''' </summary>
    Private Sub CistoBrisi()
        If Not Msg.Norrelor("dali-brisi-etik", DaNe.Ne, True) Then Return

        Dim komanda As New System.Data.SqlClient.SqlCommand
        komanda.Connection = cn
        Dim TransStarted As Boolean = False
        Dim uspesno As Boolean = True

        Dim trans As System.Data.SqlClient.SqlTransaction
        Try
            trans = cn.BeginTransaction()
            TransStarted = True
            komanda.Transaction = trans
            ' Serial records are removed before the stock rows, the same order in which
            ' confirmation writes them.
            uspesno = BazaLotSer.BrisiLotSer_PoDokrId(komanda, bDokrId)

            If uspesno Then
                uspesno = BazaMagStavr.UnvBrisiMagStavr(komanda, bDokrId)
            End If
            If uspesno Then
                trans.Commit()
                Msg.Kazi("uspesno-bris")
            Else
                trans.Rollback()
            End If

            TransStarted = False
        Catch ex As Exception
            If TransStarted Then
                trans.Rollback()
                TransStarted = False
            End If
            uspesno = False
        End Try

        CistoPrevzemi()

    End Sub

    ''' <summary>
    ''' Uses the same transaction pattern as CistoBrisi, limited to one article of the document. The
    ''' grid is reloaded afterwards so it reflects what remains stored.
    ''' </summary>
    Private Sub CistoBrisiArt(ByVal wSifArt As String)
        Dim komanda As New System.Data.SqlClient.SqlCommand
        komanda.Connection = cn
        Dim TransStarted As Boolean = False
        Dim uspesno As Boolean = True

        Dim trans As System.Data.SqlClient.SqlTransaction
        Try
            trans = cn.BeginTransaction()
            TransStarted = True
            komanda.Transaction = trans
            uspesno = BazaLotSer.BrisiLotSer_PoDokrId_Art(komanda, bDokrId, wSifArt)

            If uspesno Then
                uspesno = BazaMagStavr.UnvBrisiMagStavr_Art(komanda, bDokrId, wSifArt)
            End If
            If uspesno Then
                trans.Commit()
                Msg.Kazi("uspesno-bris")
            Else
                trans.Rollback()
            End If

            TransStarted = False
        Catch ex As Exception
            If TransStarted Then
                trans.Rollback()
                TransStarted = False
            End If
            uspesno = False
        End Try

        CistoPrevzemi()

    End Sub

    ''' <summary>
    ''' F8 confirms and Escape exits from anywhere on the form. An exception here, such as reading
    ''' the type when no control is active, is shown in a message box rather than passed on.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim PreskokovoPolinja As Boolean = False
        Dim wTipNaKontrola As String
        Try
            wTipNaKontrola = Me.ActiveControl.GetType.Name
            If wTipNaKontrola = "TextBox" OrElse _
            wTipNaKontrola = "NumTextBox" OrElse _
            wTipNaKontrola = "TugaSifra" OrElse _
            wTipNaKontrola = "StrTextBox" OrElse _
            wTipNaKontrola = "Kluc" OrElse _
            wTipNaKontrola = "OpstTextBox" OrElse _
            wTipNaKontrola = "DatumTextBox" OrElse _
            wTipNaKontrola = "BarTextBox" Then PreskokovoPolinja = True

            If e.KeyCode = Keys.F8 Then
                e.Handled = True
                CistoPotvrdi()
            ElseIf e.KeyCode = Keys.Escape Then
                e.Handled = True
                CistoNazad()
            End If


        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Turns each serial record into one stock row of quantity 1 and one package, carrying the
    ''' article, the serial code and the form's direction code. Row numbers continue after the
    ''' document's current maximum: with a maximum of 7 and three serial records, the rows get 8, 9
    ''' and 10. Returns False only when that maximum cannot be read.
    ''' </summary>
    Private Function PopolniMagStavrStavki(ByVal acLotSer() As BazaLotSer.LotSerStavki, ByRef acStavki() As BazaMagStavr.MagStavrStav) As Boolean
        ' Nothing in gives Nothing out with success.
        If acLotSer Is Nothing Then
            acStavki = Nothing
            Return True
        End If

        Dim iMaxRbrMojot As Integer


        If Not BazaMagStavr.DajMaxRbrMagStavr(bSifOe, bSifDok, bBrojDok, iMaxRbrMojot) Then Return False

        Dim iMax As Integer = acLotSer.Length
        ReDim acStavki(iMax - 1)

        Dim bOK As Boolean = True
        Dim i As Integer
        Dim id As Integer

        For i = 0 To iMax - 1
            id = i
            acStavki(id).STRbr = iMaxRbrMojot + i + 1
            acStavki(id).Sifra_Art = acLotSer(i).Sifra_Art
            acStavki(id).LotBr = ""
            acStavki(id).SpecOzn = acLotSer(i).SpecOzn
            acStavki(id).Kolic = 1
            acStavki(id).Paketi = 1
            acStavki(id).STVlIzl = bVlIzl
        Next

        Return bOK
    End Function

    ''' <summary>
    ''' Work item for one article: Kolku1 to Kolku3 say how many new serials each member of a set of
    ''' KolkuVoSet pieces still needs.
    ''' </summary>
    Structure ZaPecatenje
        Dim Sifra_Art As String
        Dim Kolku1 As Integer
        Dim Kolku2 As Integer
        Dim Kolku3 As Integer
        Dim KolkuVoSet As Integer
    End Structure

    ''' <summary>
    ''' Walks grid rows 1 to BrojNaRedici and loads each row's article. It collects work items for
    ''' articles whose stored quantities fall short of the document quantity, and fills the two
    ''' article lists as a side effect. Always returns True.
    ''' </summary>
    Private Function ZemiOdGridVoZaPecatenje(ByRef acZaPec() As ZaPecatenje, ByRef acBarKod() As String) As Boolean
        Dim i As Integer
        Dim bOK As Boolean = True
        Dim wSifArt As String
        Dim j As Integer = 0
        Dim wKolku1 As Integer
        Dim wDodaj1 As Integer
        Dim wDodaj2 As Integer
        Dim wDodaj3 As Integer
        Dim wKolkuVoSet As Integer
        Dim iDoide As Integer = -1

        ' Starts the bar-code-only list as an empty array, which is what the caller gets when no
        ' row qualifies.
        ReDim Preserve acBarKod(iDoide)

        bListArt = ""


        ' Sized for every row qualifying, then trimmed to the j+1 entries actually filled; with
        ' none filled it becomes an empty array, not Nothing.
        ReDim acZaPec(lstStavki.BrojNaRedici)
        j = -1
        For i = 1 To lstStavki.BrojNaRedici

            wSifArt = lstStavki.Pole("sifart", i).Trim

            Dim wArt As New BazaArtikl
            Dim wGreska As Greski
            ' Rows whose article cannot be loaded are skipped. Articles with RokKontrDali "B"
            ' never get serial records, and their codes go to acBarKod only when the print column
            ' holds "D".
            If wArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreska) Then
                If wArt.RokKontrDali = "B" Then
                    If lstStavki.Pole("pecetik", i) = "D" Then
                        iDoide += 1
                        ReDim Preserve acBarKod(iDoide)
                        acBarKod(iDoide) = wSifArt
                    End If

                    wSifArt = ""
                End If
            Else
                wSifArt = ""
            End If
            If wSifArt <> "" Then
                ' The print flag only decides listing in bListArt; whether serials are generated
                ' depends solely on the missing counts below.
                If lstStavki.Pole("pecetik", i) = "D" Then
                    If bListArt <> "" Then bListArt = bListArt & ","
                    bListArt = bListArt & wSifArt
                End If

                ' Quantities are rounded to whole pieces. The set size comes from the bretik
                ' column and is clamped to the range 1 to 3.
                wKolku1 = Konv.ObjVoInt(Math.Round(Konv.TxtVoDec(lstStavki.Pole("vostavr", i)), 0))
                wKolkuVoSet = Konv.ObjVoInt(Math.Round(Konv.TxtVoDec(lstStavki.Pole("bretik", i)), 0))
                If wKolkuVoSet < 1 Then
                    wKolkuVoSet = 1
                ElseIf wKolkuVoSet > 3 Then
                    wKolkuVoSet = 3
                End If

                ' Each member's missing count is the document quantity minus what is already
                ' stored for that member, floored at 0. Example: quantity 10, with 4 and 10 stored
                ' for the members of a two-piece set, gives 6 and 0, so the row is kept with
                ' Kolku1 = 6.
                wDodaj1 = wKolku1 - Konv.ObjVoInt(Math.Round(Konv.TxtVoDec(lstStavki.Pole("vomagstavr1", i)), 0))
                If wKolkuVoSet > 1 Then
                    wDodaj2 = wKolku1 - Konv.ObjVoInt(Math.Round(Konv.TxtVoDec(lstStavki.Pole("vomagstavr2", i)), 0))
                End If
                If wKolkuVoSet > 1 Then
                    wDodaj3 = wKolku1 - Konv.ObjVoInt(Math.Round(Konv.TxtVoDec(lstStavki.Pole("vomagstavr3", i)), 0))
                End If
                If wDodaj1 < 0 Then wDodaj1 = 0
                If wDodaj2 < 0 Then wDodaj2 = 0
                If wDodaj3 < 0 Then wDodaj3 = 0

                If wDodaj1 > 0 OrElse wDodaj2 > 0 OrElse wDodaj3 > 0 Then

                    j += 1
                    With acZaPec(j)
                        .Sifra_Art = wSifArt
                        .Kolku1 = wDodaj1
                        .Kolku2 = wDodaj2
                        .Kolku3 = wDodaj3
                        .KolkuVoSet = wKolkuVoSet
                    End With

                End If

            End If
        Next i

        ReDim Preserve acZaPec(j)
        Return bOK
    End Function


    ''' <summary>
    ''' Reloads the grid from SP_Pregl_Dok_Stavr_MagStavr for the document's unit, type and number,
    ''' one row per result record, and ends with an empty row. On an error, the reader is closed if
    ''' it was opened, the message is shown, and the rows read so far stay in the grid.
    ''' </summary>
    Private Sub CistoPrevzemi()
        Dim wSqlCmd As New SqlCommand
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        Dim objInstance As SqlDataReader
        Try

            With wSqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Pregl_Dok_Stavr_MagStavr"
                .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", bBrojDok))

                objInstance = wSqlCmd.ExecuteReader(CommandBehavior.Default)
                With objInstance
                    Dim acRedica() As String
                    Dim strImeArt As String
                    Dim strSifArt As String
                    Dim iSodrziEd As Integer
                    Dim indSodrziEd As Integer
                    Dim decKolicStavr As Decimal
                    Dim decKolicMS1 As Decimal
                    Dim decKolicMS2 As Decimal
                    Dim decKolicMS3 As Decimal
                    While .Read()
                        strSifArt = Konv.ObjVoStr(.Item("Sifra_Art"))
                        strImeArt = Konv.ObjVoStr(.Item("ImeArt"))

                        decKolicStavr = Konv.ObjVoDec(.Item("KolicStavr"))
                        decKolicMS1 = Konv.ObjVoDec(.Item("KolicMS1"))
                        decKolicMS2 = Konv.ObjVoDec(.Item("KolicMS2"))
                        decKolicMS3 = Konv.ObjVoDec(.Item("KolicMS3"))
                        iSodrziEd = Konv.ObjVoInt(.Item("SodrziEd"))

                        ' Set size shown: a nonzero third stored quantity means 3, else a nonzero
                        ' second means 2, else the article's SodrziEd if positive, else 1.
                        ' Example: MS3 0 and MS2 5 give 2.
                        If decKolicMS3 <> 0 Then
                            indSodrziEd = 3
                        ElseIf decKolicMS2 <> 0 Then
                            indSodrziEd = 2
                        ElseIf iSodrziEd > 0 Then
                            indSodrziEd = iSodrziEd
                        Else
                            indSodrziEd = 1
                        End If
                        ' The print column starts empty, so every reloaded row stays unmarked
                        ' until the user types D.
                        acRedica = New String() {strSifArt, strImeArt, decKolicStavr.ToString(bKolicFormat), _
                        decKolicMS1.ToString(bKolicFormat), decKolicMS2.ToString(bKolicFormat), decKolicMS3.ToString(bKolicFormat), _
                        indSodrziEd.ToString, _
                        ""}

                        lstStavki.DodajRedica(acRedica)
                    End While
                End With
                objInstance.Close()
            End With
        Catch Exc As Exception
            Try
                objInstance.Close()
            Catch ExcZatvori As Exception
            End Try
            MsgBox(Exc.Message)
        End Try

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.Pocni()

    End Sub

    ''' <summary>
    ''' True once confirmation reached its save step, even if the transaction rolled back.
    ''' </summary>
    Public ReadOnly Property PotvrdenDali() As Boolean
        Get
            PotvrdenDali = bPotvrdenDali

        End Get
    End Property
    ''' <summary>
    ''' True only when the form was left through the exit button or Escape.
    ''' </summary>
    Public ReadOnly Property IzlezDali() As Boolean
        Get
            IzlezDali = bIzlezDali

        End Get
    End Property
    ''' <summary>
    ''' Builds the serial records for all work items. It asks the database once per article for the
    ''' highest stored serial code and threads that code through each set member, so numbering
    ''' continues across members. It stops at the first failure and returns False; the array is
    ''' trimmed to the records actually made.
    ''' </summary>
    Private Function FormirajLotSer(ByVal acZaPec() As ZaPecatenje, ByRef acLotSer() As BazaLotSer.LotSerStavki) As Boolean
        If acZaPec Is Nothing Then
            acLotSer = Nothing
            Return True
        End If


        Dim bOK As Boolean = True
        Dim iSlotsDosega As Integer = -1

        Dim wMaxSerBrDosega As String
        Dim i As Integer
        ' Highest usable index of acLotSer; Formiraj_1_LotSer grows it by 1000 whenever a new
        ' record would pass it.
        Dim iHunt As Integer = 1000

        ReDim acLotSer(iHunt)
        Dim ivouce As Integer

        ivouce = acZaPec.Length

        Dim p As Integer

        For i = 0 To ivouce - 1
            p = i
            If Not BazaLotSer.DajMaxSpecOzn(acZaPec(p).Sifra_Art, wMaxSerBrDosega) Then bOK = False
            If bOK Then bOK = Formiraj_1_LotSer(acZaPec(p).Sifra_Art, acZaPec(p).Kolku1, acLotSer, iSlotsDosega, iHunt, 1, acZaPec(p).KolkuVoSet, wMaxSerBrDosega)
            ' Members 2 and 3 are generated only when the set is that large, so Kolku2 and Kolku3
            ' of a one-piece set are never used.
            If bOK AndAlso acZaPec(p).KolkuVoSet > 1 Then bOK = Formiraj_1_LotSer(acZaPec(p).Sifra_Art, acZaPec(p).Kolku2, acLotSer, iSlotsDosega, iHunt, 2, acZaPec(p).KolkuVoSet, wMaxSerBrDosega)
            If bOK AndAlso acZaPec(p).KolkuVoSet > 2 Then bOK = Formiraj_1_LotSer(acZaPec(p).Sifra_Art, acZaPec(p).Kolku3, acLotSer, iSlotsDosega, iHunt, 3, acZaPec(p).KolkuVoSet, wMaxSerBrDosega)
            If Not bOK Then
                Exit For
            End If
        Next

        ReDim Preserve acLotSer(iSlotsDosega)

        Return bOK
    End Function

    ''' <summary>
    ''' Appends wKolkuTreba serial records for one set member, numbered consecutively after the
    ''' numeric part of wMaxSerBrDosega, and leaves the last code there for the next call. wDosega,
    ''' the last used slot, and wMaxTek, the capacity, are shared with the caller.
    ''' </summary>
    Private Function Formiraj_1_LotSer(ByVal wSifArt As String, ByVal wKolkuTreba As Integer, ByRef acLotSer() As BazaLotSer.LotSerStavki, ByRef wDosega As Integer, ByRef wMaxTek As Integer, ByVal wKojVoSet As Integer, ByVal wMaxVoSet As Integer, ByRef wMaxSerBrDosega As String) As Boolean

        Dim wCistSerBrDosega As Integer
        Dim wCistSerBr As Integer
        Dim j As Integer

        ' The numeric part is read only from a 20-character code, as the eight characters from
        ' index 10. A code built by FormSerBr has that shape when the article code has six
        ' characters. Any other code leaves the base at 0, so numbering starts at 1.
        If wMaxSerBrDosega <> "" AndAlso wMaxSerBrDosega.Length = 20 Then
            wCistSerBrDosega = Konv.TxtVoInt(wMaxSerBrDosega.Substring(10, 8))

        End If


        ' Example: base 41 and wKolkuTreba 3 give serials 42, 43 and 44. A serial above 99999999
        ' aborts with a message and returns False, and records already appended stay in the array.
        For j = 1 To wKolkuTreba
            wCistSerBr = wCistSerBrDosega + j
            If wCistSerBr > 99999999 Then
                MsgBox("Nadminat max.ser.broj za artikl " & wSifArt)
                Return False
            End If
            wDosega += 1

            ' Capacity grows in steps of 1000 while keeping existing entries.
            If wDosega > wMaxTek Then
                wMaxTek += 1000
                ReDim Preserve acLotSer(wMaxTek)
            End If

            With acLotSer(wDosega)
                .Sifra_Art = wSifArt
                .RbrVoSet = wKojVoSet
                .KolkuVoSet = wMaxVoSet
                .SpecOzn = FormSerBr(wSifArt, wKojVoSet, wMaxVoSet, wCistSerBr)
                wMaxSerBrDosega = .SpecOzn
            End With

        Next

        Return True
    End Function
    ''' <summary>
    ''' Builds the code from a fixed four-character prefix, the article code, the serial zero-padded
    ''' to eight digits, then the set size and the member number. Example: article 123456, serial
    ''' 42, set of 2, member 1 gives the prefix followed by 123456, 00000042, 2 and 1.
    ''' </summary>
    Private Function FormSerBr(ByVal wSifArt As String, ByVal wKojVoSet As Integer, ByVal wMaxVoSet As Integer, ByVal wCistSerBr As Integer) As String
        Return "2020" & wSifArt & wCistSerBr.ToString.PadLeft(8, "0"c) & wMaxVoSet.ToString & wKojVoSet.ToString
    End Function
    ''' <summary>
    ''' Meaningful after confirmation; empty when no qualifying row had the print flag.
    ''' </summary>
    Public ReadOnly Property ListArt() As String
        Get
            Return bListArt
        End Get
    End Property

    ''' <summary>
    ''' Uppercases the print entry when the cell is left, so a lowercase d counts as D.
    ''' </summary>
    Private Function txtPecEtik_Izlez() As Boolean
        txtPecEtik.Text = txtPecEtik.Text.ToUpper
        Return True
    End Function

    ''' <summary>
    ''' Returns the same array as bacBarKodSamo: Nothing before any confirmation, possibly empty
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property StavkiBarKodSamo() As String()
        Get
            Return bacBarKodSamo
        End Get
    End Property

End Class
