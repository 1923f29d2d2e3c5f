' Validates text box input against a fixed list of allowed codes or a required-value rule, and
' exports the first table of a DataSet to tab-separated text files through shared routines.
' StrTextBox splits its allowed-values string into equal-width codes once, at construction. It
' then normalises and checks the text each time it is validated. The trial-balance export can
' first remap rows to another organisational unit, then runs two grouping passes that insert
' three-digit and one-digit account subtotal rows, and only then writes the file. The general
' StaviVoTxt overloads either query the database into a DataSet or take one directly, and write
' every column, formatting decimals with a separator the caller chooses.
Imports WTrgP
Imports System.Data.SqlClient
Imports System.IO

Namespace Global.WTrgP
    ''' <summary>
    ''' MaxLength equals the code width. When an allowed-values string is given, only those codes
    ''' pass, or their 1-based position for one-character codes; otherwise only emptiness is
    ''' checked.
    ''' </summary>
    Public Class StrTextBox
        Inherits OpstTextBox

        Private iDolz As Integer
        Private sVred As String
        ''' <summary>
        ''' Allowed codes sit at indices 1 upward; index 0 holds an empty string and the matching
        ''' loop never looks at it.
        ''' </summary>
        Private sKoiVred() As String
        Private bMozePrazen As Boolean
        Private tekGreska As ErrorProvider

        ''' <summary>
        ''' The same Dolzina sets MaxLength and the width used to split the allowed list, so each
        ''' allowed code is at most Dolzina characters.
        ''' </summary>
        Public Sub New(ByVal Dolzina As Integer, Optional ByVal Vrednosti As String = "", Optional ByVal MozePrazen As Boolean = False, Optional ByVal errProv As ErrorProvider = Nothing)
            iDolz = Dolzina
            sVred = Vrednosti
            bMozePrazen = MozePrazen
            tekGreska = errProv

            MyBase.MaxLength = iDolz
            Ogranicuvanja(sVred)
        End Sub

        ''' <summary>
        ''' Cuts the string into consecutive pieces of iDolz characters and trims each one; for
        ''' example width 1 and "DN" give "", "D", "N". The parameter hides the field, so calling
        ''' this later changes the list but not the field sVred that JasSumVoRed uses to decide
        ''' whether a list applies.
        ''' </summary>
        Public Sub Ogranicuvanja(ByVal sVred As String)
            If sVred <> "" Then
                ' The upper bound is length divided by width, so when the length is an exact
                ' multiple there is one slot per code plus slot 0.
                ReDim sKoiVred(CInt(sVred.Length / iDolz))
                sKoiVred(0) = ""
                Dim iBr As Integer = 0
                Dim sTmp As String
                For i As Integer = 1 To sVred.Length Step iDolz
                    sTmp = Mid(sVred, i, iDolz)

                    iBr += 1
                    sKoiVred(iBr) = Mid(sVred, i, iDolz).Trim
                Next
            End If
        End Sub

        ''' <summary>
        ''' JasSumVoRed runs before the enabled and read-only test, so trimming, upper-casing and
        ''' code substitution happen on any box. Only cancelling the focus change is limited to
        ''' editable boxes.
        ''' </summary>
        Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            Dim Greska As Boolean
            Greska = Not JasSumVoRed()

            If Not (Not Me.Enabled OrElse Me.ReadOnly) Then
                If Greska Then
                    e.Cancel = True
                End If
            End If
            MyBase.OnValidating(e)
        End Sub

        ''' <summary>
        ''' Offers the same check outside the Validating event, with the same side effects on Text
        ''' and on the error provider.
        ''' </summary>
        Public Overrides Function VoRed() As Boolean
            Return JasSumVoRed()
        End Function

        ''' <summary>
        ''' Returns whether the text is acceptable and rewrites Text on the way. The error message
        ''' is cleared first, so an old message does not stay on a value that now passes.
        ''' </summary>
        Private Function JasSumVoRed() As Boolean
            Me.Text = Me.Text.Trim

            If Not (tekGreska Is Nothing) Then
                tekGreska.SetError(Me, "")
            End If

            ' The text is upper-cased only when a list exists, so allowed codes must be given in
            ' upper case to match.
            If sVred <> "" Then
                Me.Text = Me.Text.ToUpper
                If Me.Text = "" Then
                    ' Empty input is accepted and replaced by the last allowed code, which acts as
                    ' the default.
                    Me.Text = sKoiVred(UBound(sKoiVred))
                    Return True
                End If

                For k As Integer = 1 To UBound(sKoiVred)
                    If Me.Text = sKoiVred(k) Then
                        Return True
                    End If
                Next

                ' For one-character codes a digit picks the code by position: with "DN", typing 2
                ' becomes "N", while 3 is rejected because the list holds only two codes. Only the
                ' digits 1 to 6 are recognised.
                If iDolz = 1 Then
                    If Me.Text = "1" Then
                        If UBound(sKoiVred) >= 1 Then
                            Me.Text = sKoiVred(1)
                            Return True
                        End If
                    ElseIf Me.Text = "2" Then
                        If UBound(sKoiVred) >= 2 Then
                            Me.Text = sKoiVred(2)
                            Return True
                        End If
                    ElseIf Me.Text = "3" Then
                        If UBound(sKoiVred) >= 3 Then
                            Me.Text = sKoiVred(3)
                            Return True
                        End If
                    ElseIf Me.Text = "4" Then
                        If UBound(sKoiVred) >= 4 Then
                            Me.Text = sKoiVred(4)
                            Return True
                        End If
                    ElseIf Me.Text = "5" Then
                        If UBound(sKoiVred) >= 5 Then
                            Me.Text = sKoiVred(5)
                            Return True
                        End If
                    ElseIf Me.Text = "6" Then
                        If UBound(sKoiVred) >= 6 Then
                            Me.Text = sKoiVred(6)
                            Return True
                        End If
                    End If
                End If

                ' Text that is neither an allowed code nor a valid position fails, and no error
                ' message is set.
                Return False
            Else 'ova e za sifri koi ne se proveruvat
                ' Without a list, any text passes unless the box is required and empty; in that
                ' case the message from resource key "mora" is shown.
                If bMozePrazen = False AndAlso Me.Text = "" Then
                    If Not (tekGreska Is Nothing) Then
                        tekGreska.SetError(Me, resTek.GetStrRob("mora"))
                    End If
                    Return False
                End If
            End If
            Return True
        End Function

    End Class

    Public Class SrvTxt

        ''' <summary>
        ''' Default folder path for exported files; it is public and shared, so any caller can
        ''' change it.
        ''' </summary>
        Public Shared DefFolder As String = "c:\izvestai"

        ''' <summary>
        ''' Inserts, at position wIndex, a subtotal row holding the sums gathered for the group just
        ''' finished. The row is tagged in xxxsum12 with IdPodgrupa so later passes and the writer
        ''' recognise it, and its group column holds the group prefix.
        ''' </summary>
        Private Shared Sub DodajSubTotal(ByVal wImeGrupa As String, ByVal wDolz As Integer, _
                        ByVal Tabela As DataTable, ByVal wBeseGrupa As String, _
                        ByVal IdSumi() As String, ByVal TekSumaSub() As Decimal, _
                        ByRef wIndex As Integer, ByRef wKolku As Integer, ByVal DaliPrazenRed As Boolean, _
                        ByVal IdPodgrupa As String)
            Dim NovRed As DataRow = Tabela.NewRow
            NovRed("xxxsum12") = IdPodgrupa
            PrikaziGrupa(wBeseGrupa, wImeGrupa, NovRed)

            Dim UB As Integer
            If IdSumi Is Nothing Then
                UB = -1
            Else
                UB = UBound(IdSumi)
            End If
            ' A sum column that is missing from the table or rejects the value is skipped
            ' silently, so that cell keeps its default.
            For j As Integer = 0 To UB
                Try
                    NovRed(IdSumi(j)) = TekSumaSub(j)
                Catch ex As Exception
                End Try
            Next
            ' After the insert, the caller's index and row count both move up by one. The caller's
            ' current row, pushed down by the insert, is then again at wIndex, and the loop bound
            ' covers the new row.
            Tabela.Rows.InsertAt(NovRed, wIndex)
            Tabela.AcceptChanges()
            wKolku += 1
            wIndex += 1
            If DaliPrazenRed Then
            End If
        End Sub

        Private Shared Sub PrikaziGrupa(ByVal wBeseGrupa As String, ByVal wImeGrupa As String, _
                                    ByVal TekRedica As DataRow)
            TekRedica(wImeGrupa) = wBeseGrupa
        End Sub

        ''' <summary>
        ''' Compares the first wDolz characters of the trimmed group column with the remembered
        ''' prefix. A value shorter than wDolz never matches, so each such row starts a group of its
        ''' own. With wDolz 3, "1201" matches prefix "120".
        ''' </summary>
        Private Shared Function IstaEGrupata(ByVal wBeseGrupa As String, ByVal wImeGrupa As String, _
                                         ByVal wDolz As Integer, ByVal TekRedica As DataRow) As Boolean
            Dim wTekGrupa As String = TekRedica(wImeGrupa).ToString.Trim
            If wTekGrupa.Length < wDolz Then
                Return False
            End If

            If wTekGrupa.Substring(0, wDolz) <> wBeseGrupa Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Stores the new group's prefix, or the whole trimmed value when it is shorter than wDolz.
        ''' </summary>
        Private Shared Sub PamtiNovaGrupa(ByRef wNovaGrupa As String, ByVal wImeGrupa As String, _
                                   ByVal wDolz As Integer, ByVal TekRedica As DataRow)
            Dim wTekGrupa As String = TekRedica(wImeGrupa).ToString.Trim
            If wTekGrupa.Length < wDolz Then
                wNovaGrupa = wTekGrupa
            Else
                wNovaGrupa = wTekGrupa.Substring(0, wDolz)
            End If
        End Sub

        ''' <summary>
        ''' Walks the table in its current row order and inserts a subtotal row whenever the first
        ''' wDolz characters of kto_anal change, so equal prefixes must be adjacent to be totalled
        ''' together. Rows whose xxxsum12 starts with P are neither grouped nor summed, which keeps
        ''' subtotals from an earlier pass out of these totals. Nothing happens when no sum columns
        ''' are given.
        ''' </summary>
        Private Shared Sub GrupBBil(ByVal Tabela As DataTable, ByVal wDolz As Integer, ByVal acIdSumi() As String, ByVal IdPodgrupa As String)
            If acIdSumi Is Nothing Then
                Exit Sub
            End If

            If UBound(acIdSumi) < 0 Then
                Exit Sub
            End If

            Dim sImeGrupa As String = "kto_anal"
            Dim sBeseGrupa As String = ""
            Dim w_i, w_kolku As Integer

            Dim w_ub As Integer
            If acIdSumi Is Nothing Then
                w_ub = -1
            Else
                w_ub = UBound(acIdSumi)
            End If

            Dim acTekSumaSub(w_ub) As Decimal
            IzvPreglOpst.NulSum(acTekSumaSub)
            Dim decTmp As Decimal
            ' The starting empty prefix never matches a real row, so the first counted row always
            ' opens a group. This flag stops a subtotal from being inserted before it.
            Dim bPrvaGrupa As Boolean = True
            w_kolku = Tabela.Rows.Count
            w_i = 0

            While w_i <= w_kolku - 1

                If Not Tabela.Rows(w_i)("xxxsum12").ToString.StartsWith("P") Then
                    If Not IstaEGrupata(sBeseGrupa, sImeGrupa, wDolz, Tabela.Rows(w_i)) Then
                        If Not bPrvaGrupa Then
                            ' The subtotal goes before the row that began the new group.
                            ' DodajSubTotal advances w_i and w_kolku, so the summing below still
                            ' applies to this same row.
                            DodajSubTotal(sImeGrupa, wDolz, Tabela, sBeseGrupa, acIdSumi, acTekSumaSub, w_i, w_kolku, True, IdPodgrupa)
                        End If
                        bPrvaGrupa = False
                        IzvPreglOpst.NulSum(acTekSumaSub)
                        PamtiNovaGrupa(sBeseGrupa, sImeGrupa, wDolz, Tabela.Rows(w_i))
                    End If
                    With Tabela.Rows(w_i)
                        For w_j As Integer = 0 To w_ub
                            Try
                                ' A column that is absent, or whose value fails to convert, is
                                ' skipped for this row and adds nothing.
                                decTmp = Konv.ObjVoDec(.Item(acIdSumi(w_j)))
                                acTekSumaSub(w_j) += decTmp
                            Catch ex As Exception
                            End Try
                        Next
                    End With

                End If

                w_i += 1
            End While
            ' The last group is closed by inserting its subtotal at the current end of the table.
            ' When no row was counted, this still adds one row whose sums were never added to and
            ' whose prefix is empty.
            DodajSubTotal(sImeGrupa, wDolz, Tabela, sBeseGrupa, acIdSumi, acTekSumaSub, w_i, w_kolku, True, IdPodgrupa)
        End Sub

        ''' <summary>
        ''' On each detail row with a non-empty map_org, copies map_org into sifra_oe, so the
        ''' exported org code follows the mapping; subtotal rows are left alone.
        ''' </summary>
        Private Shared Sub MapirajOrgBBil(ByVal Tabela As DataTable)
            Dim w_kolku, w_i As Integer
            w_kolku = Tabela.Rows.Count
            w_i = 0
            While w_i <= w_kolku - 1
                If Not Tabela.Rows(w_i)("xxxsum12").ToString.StartsWith("P") AndAlso Konv.ObjVoStr(Tabela.Rows(w_i)("map_org")) <> "" Then
                    Tabela.Rows(w_i)("sifra_oe") = Tabela.Rows(w_i)("map_org")
                End If
                w_i += 1
            End While
        End Sub

        ''' <summary>
        ''' Writes the shortened trial balance in three steps: optional mapping, then subtotals per
        ''' three-digit and per one-digit account prefix, then one tab-separated line per row. The
        ''' three-digit pass must run first. The one-digit pass then skips the P3 rows, so class
        ''' totals count only detail rows, and each P1 row lands after the P3 row that closes the
        ''' same boundary. The table is changed in place.
        ''' </summary>
        Public Shared Sub BBilSkraten(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal wOpcParam As String, ByVal acIdSumi() As String)
            Dim sw As StreamWriter
            Dim MapOrg As Boolean = False

            If Msg.Norrelor("map-org", DaNe.Da) Then
                MapOrg = True
            End If

            If MapOrg Then
                MapirajOrgBBil(dsTek.Tables(0))
            End If
            GrupBBil(dsTek.Tables(0), 3, acIdSumi, "P3")
            GrupBBil(dsTek.Tables(0), 1, acIdSumi, "P1")

            Dim imaFile As Boolean = False
            Dim Greski As Greski

            Try
                sw = File.CreateText(ImeNaFile)
                imaFile = True

                Dim wKolku, wSirina As Integer
                Dim wGrupa, sImeAnal, wSifOrg As String
                Dim sImeAnal1, sKtoAnal As String
                Dim wPocSaldo, wPolna As Decimal
                Dim dtTek As DataTable = dsTek.Tables(0)

                wKolku = dtTek.Rows.Count
                wSirina = dtTek.Columns.Count


                Dim wTekProm, wPodatok As Decimal
                Dim wPV As String
                wPV = "Konto"
                wPV += vbTab + "Ime"
                wPV += vbTab + "Pocetna sostojba"
                wPV += vbTab + "Tek.promet dolzi"
                wPV += vbTab + "Tek.promet pobaruva"
                wPV += vbTab + "Vk.promet dolzi"
                wPV += vbTab + "Vk.promet pobaruva"
                wPV += vbTab + "Saldo"
                sw.WriteLine(wPV)
                sw.WriteLine()


                Dim wVkProm, wPB As Decimal
                For wRed As Integer = 0 To wKolku - 1
                    ' The opening balance is debit minus credit, and the closing saldo below is
                    ' total debit minus total credit; for example debits 500 and credits 200 give
                    ' 300.
                    wPocSaldo = Konv.ObjVoDec(dtTek.Rows(wRed).Item("Poc_Dolzi")) - _
                                Konv.ObjVoDec(dtTek.Rows(wRed).Item("Poc_Pobaruva"))
                    wTekProm = Konv.ObjVoDec(dtTek.Rows(wRed).Item("Tek_Dolzi"))
                    wPodatok = Konv.ObjVoDec(dtTek.Rows(wRed).Item("Tek_Pobaruva"))

                    wVkProm = Konv.ObjVoDec(dtTek.Rows(wRed).Item("Vk_Dolzi"))
                    wPB = Konv.ObjVoDec(dtTek.Rows(wRed).Item("Vk_Pobaruva"))

                    'zemi go saldoto
                    wPolna = Konv.ObjVoDec(dtTek.Rows(wRed).Item("Vk_Dolzi")) - _
                         Konv.ObjVoDec(dtTek.Rows(wRed).Item("Vk_Pobaruva"))


                    ' The org code is zero-padded to three characters and then dropped for any row
                    ' whose tag starts with P.
                    wSifOrg = Konv.ObjVoStr(dtTek.Rows(wRed).Item("Sifra_Oe")).PadLeft(3, "0"c)
                    wGrupa = dtTek.Rows(wRed).Item("xxxsum12").ToString
                    If wGrupa.StartsWith("P") Then
                        wSifOrg = ""
                    End If

                    sImeAnal1 = Konv.ObjVoStr(dtTek.Rows(wRed).Item("Kto_Anal")).Trim
                    sKtoAnal = sImeAnal1
                    ' The account is right-padded with zeros to the width of its level and
                    ' followed by the org code. Detail account "12" with org "7" becomes
                    ' "120000007", while the P3 subtotal for prefix "120" stays "120".
                    If wGrupa = "P" Then
                        sImeAnal1 = sImeAnal1.PadRight(6, "0"c)
                    ElseIf wGrupa = "P3" Then
                        sImeAnal1 = sImeAnal1.PadRight(3, "0"c)
                    ElseIf wGrupa = "P1" Then
                        sImeAnal1 = sImeAnal1.PadRight(1, "0"c)
                    Else
                        sImeAnal1 = sImeAnal1.PadRight(6, "0"c)
                    End If
                    wPV = sImeAnal1 & wSifOrg

                    sImeAnal = Konv.ObjVoStr(dtTek.Rows(wRed).Item("ImeAnal"))
                    ' The name comes from the analytic, synthetic or class account lookup that
                    ' fits the row's level. P rows use the unpadded account, subtotals the padded
                    ' one, and a failed lookup leaves the name empty. Detail rows show the org
                    ' name only when the org code is a positive number.
                    If wGrupa = "P" Then
                        Dim baAnal As New BazaAnal

                        If baAnal.Podigni(sKtoAnal, PodigniOpcii.Postoecki, Greski) Then
                            sImeAnal = baAnal.ImeAnal
                        Else
                            sImeAnal = ""
                        End If
                    ElseIf wGrupa = "P3" Then
                        Dim baSint As New BazaSint

                        If baSint.Podigni(sImeAnal1, PodigniOpcii.Postoecki, Greski) Then
                            sImeAnal = baSint.ImeSint
                        Else
                            sImeAnal = ""
                        End If
                    ElseIf wGrupa = "P1" Then
                        Dim baKlas As New BazaKlas

                        If baKlas.Podigni(sImeAnal1, PodigniOpcii.Postoecki, Greski) Then
                            sImeAnal = baKlas.ImeKlas
                        Else
                            sImeAnal = ""
                        End If
                    ElseIf Konv.TxtVoInt(wSifOrg) > 0 Then
                        sImeAnal = Konv.ObjVoStr(dtTek.Rows(wRed).Item("ImeOrg"))
                    Else
                        sImeAnal = ""
                    End If
                    wPV += vbTab & sImeAnal

                    wPV += vbTab & wPocSaldo.ToString
                    wPV += vbTab & wTekProm.ToString
                    wPV += vbTab & wPodatok.ToString
                    wPV += vbTab & wVkProm.ToString
                    wPV += vbTab & wPB.ToString
                    wPV += vbTab & wPolna.ToString
                    sw.WriteLine(wPV)
                Next  'wRed = 0 To wKolku - 1

            Catch
                ' Any failure while writing stops the export after this message. Lines already
                ' written stay in the file, which is still closed below.
                MsgBox("Greska pri zapisuvanje vo " + ImeNaFile)
            End Try

            ' Closing is tried only if the file was created, and errors from closing are ignored.
            If imaFile Then
                Try
                    sw.Close()
                Catch
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Fills a DataSet by running the command through a data adapter, which opens and closes a
        ''' closed connection by itself, then writes the first result table.
        ''' </summary>
        Public Shared Function StaviVoTxt(ByVal cmdOvde As SqlCommand, ByVal ImeNaFile As String, ByVal SoNaslovi As DaNe, ByVal DecZnak As String) As Boolean
            Dim da As New SqlDataAdapter(), ds As New DataSet()

            da.SelectCommand = cmdOvde
            da.Fill(ds)

            Return StaviVoTxt(ds, ImeNaFile, SoNaslovi, DecZnak)
        End Function

        ''' <summary>
        ''' Writes the first table as tab-separated lines, optionally preceded by a caption line and
        ''' a blank line; DBNull cells become empty fields. When DecZnak is not empty, Decimal
        ''' values get three decimals in files ending in ZALIHE.txt, or in the KOLIC column of files
        ''' ending in FPRODAJA.txt, and two otherwise, with the point replaced by DecZnak. Under a
        ''' culture using a point, 12.5 with "," gives "12,50". The file name test is
        ''' case-sensitive.
        ''' </summary>
        Public Shared Function StaviVoTxt(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal SoNaslovi As DaNe, ByVal DecZnak As String) As Boolean
            Dim sw As StreamWriter
            Dim imaFile As Boolean = False
            Dim bUspeh As Boolean = True

            Try
                sw = File.CreateText(ImeNaFile)
                imaFile = True

                Dim xx As Integer, xTMP, xRed As String, dtTek As DataTable
                Dim xBr As Integer, wKolku, wSirina As Integer, wPodatok As Object
                dtTek = dsTek.Tables(0)
                wKolku = dtTek.Rows.Count
                wSirina = dtTek.Columns.Count

                If SoNaslovi = DaNe.Da Then
                    For xBr = 0 To wSirina - 1
                        xTMP = dtTek.Columns(xBr).Caption
                        ' The line is written once the last column has been added. A table with no
                        ' columns writes only the blank line after the caption block and nothing
                        ' for its rows.
                        If xBr = 0 Then xRed = xTMP Else xRed = xRed & vbTab & xTMP
                        If xBr = wSirina - 1 Then sw.WriteLine(xRed)
                    Next
                    sw.WriteLine()
                End If

                For xx = 0 To wKolku - 1
                    For xBr = 0 To wSirina - 1
                        wPodatok = dtTek.Rows(xx).Item(xBr)
                        If wPodatok Is System.DBNull.Value Then
                            xTMP = ""
                        Else
                            xTMP = wPodatok.ToString
                            ' The type is tested on each cell's value, and only Decimal values get
                            ' the fixed-decimal formatting.
                            If DecZnak <> "" AndAlso dtTek.Rows(xx).Item(xBr).GetType Is GetType(Decimal) Then
                                If ImeNaFile.EndsWith("ZALIHE.txt") OrElse (ImeNaFile.EndsWith("FPRODAJA.txt") AndAlso dtTek.Columns(xBr).ColumnName.ToUpper = "KOLIC") Then
                                    xTMP = Format(wPodatok, "############0.000")
                                    xTMP = Replace(xTMP, ".", DecZnak)
                                Else
                                    xTMP = Format(wPodatok, "############0.00")
                                    xTMP = Replace(xTMP, ".", DecZnak)
                                End If
                            End If
                        End If

                        If xBr = 0 Then
                            xRed = xTMP
                        Else
                            xRed = xRed & vbTab & xTMP
                        End If
                        If xBr = wSirina - 1 Then
                            sw.WriteLine(xRed)
                        End If
                    Next
                Next
            Catch
                MsgBox("Greska pri zapisuvanje vo " + ImeNaFile)
                bUspeh = False
            End Try

            If imaFile Then
                Try
                    sw.Close()
                Catch
                End Try
            End If

            ' Write errors show the message box and the caller receives False.
            Return bUspeh
        End Function

        ''' <summary>
        ''' Fills a DataSet from the command, then writes it with captions and without replacing the
        ''' decimal separator.
        ''' </summary>
        Public Shared Function StaviVoTxt(ByVal cmdOvde As SqlCommand, ByVal ImeNaFile As String) As Boolean
            Dim da As New SqlDataAdapter(), ds As New DataSet()

            da.SelectCommand = cmdOvde
            da.Fill(ds)

            Return StaviVoTxt(ds, ImeNaFile)
        End Function

        ''' <summary>
        ''' Captions on, and the empty separator turns off the decimal reformatting.
        ''' </summary>
        Public Shared Function StaviVoTxt(ByVal dsTek As DataSet, ByVal ImeNaFile As String) As Boolean
            Return StaviVoTxt(dsTek, ImeNaFile, DaNe.Da, "")
        End Function

        ''' <summary>
        ''' Writes an order list with article code, name and quantity per row, after a header line
        ''' and a blank line. A write error shows a message and keeps the lines written so far.
        ''' </summary>
        Public Shared Sub NarSkraten(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal wOpcParam As String, ByVal acIdSumi() As String)
            Dim sw As StreamWriter
            Dim imaFile As Boolean = False

            Try
                sw = File.CreateText(ImeNaFile)
                imaFile = True

                Dim wKolku As Integer
                Dim wIme As String, wNaracka As Decimal, wSifra As String

                Dim dtTek As DataTable = dsTek.Tables(0)
                wKolku = dtTek.Rows.Count

                Dim wPV As String
                wPV = "Sifra"
                wPV += vbTab + "Ime"
                wPV += vbTab + "Naracka"
                sw.WriteLine(wPV)
                sw.WriteLine()

                For i As Integer = 0 To wKolku - 1
                    wNaracka = Konv.ObjVoDec(dtTek.Rows(i).Item("Kolic"))
                    wSifra = Konv.ObjVoStr(dtTek.Rows(i).Item("Sifra_art"))
                    wIme = Konv.ObjVoStr(dtTek.Rows(i).Item("ImeArt"))
                    wPV = wSifra + vbTab + wIme + vbTab + wNaracka.ToString
                    sw.WriteLine(wPV)
                Next

            Catch
                MsgBox("Greska pri zapisuvanje vo " + ImeNaFile)
            End Try

            If imaFile Then
                Try
                    sw.Close()
                Catch
                End Try
            End If
        End Sub

        ''' <summary>
        ''' BBilSkraten and NarSkraten both match this signature, so either one can be passed where
        ''' a report writer of this shape is expected.
        ''' </summary>
        Public Delegate Sub SpecStaviVoTxt(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal OpcParam As String, ByVal IdSumi() As String)
    End Class
End Namespace
