' Edits characteristic values for one article, pattern (dezen) and control token. Loading fills
' the grid from the stored procedure sp_Karakteristiki_Artikli with default values. It then
' overlays values from the remembered array passed to the constructor, matching on article,
' KontrSer, token and characteristic code. The matching entries are also kept and exposed through
' VlezniKarakterist. Confirming turns each grid row that has a characteristic code into an entry
' of StavkiKarakter, sets bIzbra and closes the form. The Iznos column callback recalculates the
' "redovi" row from the height whenever the short mark is "visina".
Imports System.Drawing.Printing
Imports Crystaldecisions.shared
Imports Crystaldecisions.CrystalReports.Engine


Partial Public Class NorrelorKarakterist
    Inherits NorrelorOpst

    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' This is set to True when txtIznos gets focus. While it is True, MozePreviewNavig returns
    ''' False.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bIznosFormat As String

    Private txtImeKarakterist As New OpstTextBox
    Private txtSkrOzn As New OpstTextBox
    Private txtSifKarakt As New OpstTextBox
    Private lblSifArt As New Label
    Private lbltxtImeArt As New Label
    Private WithEvents txtIznos As New NumTextBox
    Dim bSelektiranaSifra As String = ""
    ''' <summary>
    ''' This is the result array, rebuilt from the grid by IzvrsiPrikaz on every confirmation.
    ''' </summary>
    Public StavkiKarakter() As BazaZapPrerab.sStaRabNKarakt

    Private bKoiArt As String
    ''' <summary>
    ''' bacZapamParam holds every remembered entry from the caller. bacVlezniParam holds only the
    ''' entries that match this article, pattern and token.
    ''' </summary>
    Private bacZapamParam() As BazaZapPrerab.sStaRabNKarakt
    Private bacVlezniParam() As BazaZapPrerab.sStaRabNKarakt

    Private bImeArt As String
    Private bDezen As String
    Private bTokenKontr As String

    Public Sub New(ByVal AktMoznost As String, ByVal KoiArt As String, ByVal wImeArt As String, ByVal wDezen As String, ByVal acZapamParam() As BazaZapPrerab.sStaRabNKarakt, ByVal wTokenKontr As String)

        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The article code is trimmed, but the pattern and token are kept as passed.
        ' Popolni_1_Param compares trimmed record fields against these stored values.
        bKoiArt = KoiArt.Trim
        bImeArt = wImeArt.Trim
        bDezen = wDezen
        bTokenKontr = wTokenKontr
        bacZapamParam = acZapamParam

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Function ImeIzvestaj() As String

        Return ""

    End Function

    Protected Overrides Sub NacrtajEkran()
        Const KomprimirajSpono As Integer = 10

        Dim fontKartag As Font = New Font(TekProm.fontTek, KomprimirajSpono)
        Dim BaznoF As Font = New Font(TekProm.fontTek, KomprimirajSpono)
        Dim NumBaznoF As Font = New Font(TekProm.fontTekNum, KomprimirajSpono)

        OpstiPodatociForma("", 350, TekProm.fontTekNum, 9, 1000)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.Text = ""

        NovContainer(pnlLev)
        NovBezGroup()

        DodPoleMe("p-got_proizv", 30, lblSifArt, lbltxtImeArt)
        lblSifArt.AutoSize = True : lbltxtImeArt.AutoSize = True
        lbltxtImeArt.Left -= 60
        ' For example, article "A1" with pattern "05" and name "X" shows "A1 (dezen 05): X".
        lbltxtImeArt.Text = bKoiArt & " (dezen " & bDezen & "): " & bImeArt
        lbltxtImeArt.BackColor = Color.LightGreen

        txtSifKarakt.Font = NumBaznoF
        txtImeKarakterist.Font = BaznoF
        txtIznos.Font = NumBaznoF
        txtSkrOzn.Font = NumBaznoF

        Me.lstStavki = New NasLstEd("qwe", 5, 25, 650, 200, Nothing, True, NumBaznoF, NumBaznoF)
        With Me.lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("SifKarakt", resTek.GetString("p-karakt"), txtSifKarakt, 70, True)
            .DodajKolona("Ime", resTek.GetString("Ime"), txtImeKarakterist, 90, True)
            .DodajKolona("SkrOzn", resTek.GetString("m-skroznaka"), txtSkrOzn, 90, True)
            ' Iznos is the only column given a callback, txtIznos_Izlez.
            .DodajKolona("Iznos", resTek.GetString("vr-param"), txtIznos, 90, False, AddressOf txtIznos_Izlez)

            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            Me.DodajHandleriGlavni()
            .Pocni()
        End With

        Controls.AddRange(New Control() {Me.lstStavki, txtSifKarakt, txtImeKarakterist, txtSkrOzn, txtIznos})
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

        Me.ActiveControl = txtIznos

    End Sub


    Private Sub DodajHandleriGlavni()
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven = False

    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven = True

    End Sub

    ''' <summary>
    ''' Returns False while focus is in txtIznos, and True otherwise.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica

    End Sub

    ''' <summary>
    ''' Callback that always allows moving to another row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True

    End Function

    Protected Overrides Sub DrugoLoad()

        Dim fontKartag As Font = New Font(TekProm.fontTek, 10)
        Dim NumBaznoF As Font = New Font(TekProm.fontTekNum, 10)

        ' The grid must be filled from the database first, because the remembered values are
        ' placed by searching grid rows for each characteristic code.
        NacrtajDefTabela()

        Me.PopolniSoVlezniPodatoci()

    End Sub

    Private Sub PopolniSoVlezniPodatoci()

        ' With no remembered array, the grid keeps its defaults and bacVlezniParam stays Nothing,
        ' so VlezniKarakterist returns Nothing.
        If bacZapamParam Is Nothing Then Return

        Dim KRedica As Integer
        Dim iMaxRedica As Integer = bacZapamParam.Length
        ' The array is sized for the case where every entry matches, then trimmed afterwards.
        ReDim bacVlezniParam(iMaxRedica - 1)

        Dim wKolkuZapameteni As Integer = 0
        For KRedica = 0 To iMaxRedica - 1
            Popolni_1_Param(bacZapamParam(KRedica), wKolkuZapameteni)
        Next

        lstStavki.OsveziOdLista()

        ' The array is shrunk to the number of matches. For example, 5 entries with 2 matches
        ' leave length 2, and zero matches leave an empty array.
        ReDim Preserve bacVlezniParam(wKolkuZapameteni - 1)

    End Sub

    Private Sub Popolni_1_Param(ByVal wZapamParam As BazaZapPrerab.sStaRabNKarakt, ByRef wKolkuZapameteni As Integer)

        ' An entry is kept only when its article, pattern and token all match. Any other entry is
        ' skipped silently.
        If wZapamParam.Sifra_Art.Trim = bKoiArt Then
            If wZapamParam.KontrSer.Trim <> bDezen Then Return

            If wZapamParam.TokenKontr.Trim <> bTokenKontr Then Return


            ' A matching entry is stored even if its characteristic code has no row in the grid.
            wKolkuZapameteni += 1
            bacVlezniParam(wKolkuZapameteni - 1) = wZapamParam

            'presla e bogatstvoto na karakteristiki, vidi dali ja ima vo lista karakt za prikaz
            Dim KRedica As Integer
            Dim iMaxRedica As Integer = lstStavki.BrojNaRedici
            Dim wSifKar As String = wZapamParam.Sifra_Karakt

            ' Rows are 1-based, and only the first row whose trimmed code equals the entry's code
            ' receives the value. The "0.######" format drops trailing zeros and keeps up to six
            ' decimals, so 12.50 shows as "12.5".
            For KRedica = 1 To iMaxRedica
                If lstStavki.Pole("SifKarakt", KRedica).Trim = wSifKar Then
                    lstStavki.Stavi("Iznos", KRedica, wZapamParam.DVredn.ToString("0.######"))
                    Return
                End If
            Next KRedica

        End If


    End Sub
    Private Sub NacrtajDefTabela()

        Try
            lstStavki.PocniCrtanje()
            ' The grid is cleared before rebuilding so that repeated calls do not duplicate rows.
            lstStavki.BrisiLista()

            Dim CmdIzvestaj As New SqlClient.SqlCommand

            With CmdIzvestaj
                .Connection = cn

                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Karakteristiki_Artikli"

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bKoiArt))

                Dim wSifKarakt As String
                Dim wImeKarakt As String
                Dim wSkrOzn As String
                Dim dDefVrednost As Decimal
                Dim acStavka() As String
                Dim Izvestaj As SqlClient.SqlDataReader = .ExecuteReader

                Try
                    Do While Izvestaj.Read
                        wSifKarakt = ObjVoStr(Izvestaj("Sifra_Karakt"))
                        wImeKarakt = ObjVoStr(Izvestaj("ImeKarakt"))
                        wSkrOzn = ObjVoStr(Izvestaj("SkrOzn"))
                        ' The database default becomes the initial Iznos value until a remembered
                        ' value overwrites it.
                        dDefVrednost = ObjVoDec(Izvestaj("DefVredn"))
                        acStavka = New String() {wSifKarakt, wImeKarakt, wSkrOzn, dDefVrednost.ToString}

                        lstStavki.DodajRedica(acStavka)
                    Loop
                Finally
                    ' The reader is closed even when adding a row throws, so the shared connection
                    ' is not left holding an open reader.
                    Izvestaj.Close()
                End Try
            End With

            lstStavki.DodajRedica()

            lstStavki.ZavrsiCrtanje()

            lstStavki.Pocni()

        Catch ex As Exception
            ' Any failure is only shown as a message, and the grid may stay partly filled.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the procedure yields at least one row for the article; only that first row
    ''' is read. On error it shows the message and returns False.
    ''' </summary>
    Public Shared Function ImaKarakt(ByVal wSifArt As String) As Boolean
        Dim CmdIzvestaj As New SqlClient.SqlCommand
        Dim Izvestaj As SqlClient.SqlDataReader
        Dim bMa As Boolean = False

        Try

            With CmdIzvestaj
                .Connection = cn

                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Karakteristiki_Artikli"

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))


                Izvestaj = .ExecuteReader

                If Izvestaj.Read Then bMa = True

                Izvestaj.Close()
            End With

        Catch ex As Exception
            ' The inner Try covers the case where ExecuteReader failed and Izvestaj is still
            ' Nothing.
            Try : Izvestaj.Close() : Catch : End Try

            MessageBox.Show(ex.Message)
        End Try

        Return bMa

    End Function


    Protected Overrides Function TocnaVisina() As Integer

        Return 400

    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' ReDim to -1 gives an empty array, so with no coded rows the result is empty rather than
        ' Nothing.
        ReDim Me.StavkiKarakter(-1)
        Me.NapolniStavki()
        Me.ProbajPotvrda()

    End Sub
    Private Sub NapolniStavki()
        Dim iBrStavki As Integer = -1
        Dim iRedica As Integer
        Dim wSifKarakt As String

        With lstStavki
            ' Rows with a blank code, such as an empty trailing row, are skipped, and the array
            ' grows by one element for each kept row.
            For iRedica = 1 To lstStavki.BrojNaRedici
                wSifKarakt = .Pole("SifKarakt", iRedica).Trim
                If wSifKarakt <> "" Then
                    iBrStavki += 1
                    ReDim Preserve Me.StavkiKarakter(iBrStavki)
                    Me.StavkiKarakter(iBrStavki).Sifra_Art = bKoiArt
                    Me.StavkiKarakter(iBrStavki).KontrSer = bDezen
                    Me.StavkiKarakter(iBrStavki).TokenKontr = bTokenKontr
                    Me.StavkiKarakter(iBrStavki).Sifra_Karakt = wSifKarakt
                    Me.StavkiKarakter(iBrStavki).SkrOzn = ObjVoStr(.Pole("SkrOzn", iRedica)).Trim
                    ' Iznos text is converted with ObjVoDec, and CVredn is always set blank.
                    Me.StavkiKarakter(iBrStavki).DVredn = ObjVoDec(.Pole("Iznos", iRedica))

                    Me.StavkiKarakter(iBrStavki).CVredn = ""
                End If
            Next
        End With

    End Sub

    Private Sub ProbajPotvrda()

        bIzbra = True

        Me.Close()

    End Sub

    Public ReadOnly Property VlezniKarakterist() As BazaZapPrerab.sStaRabNKarakt()
        Get
            Return bacVlezniParam
        End Get
    End Property


    Private Function txtIznos_Izlez() As Boolean

        ' The comparison is trimmed and case-insensitive. The callback returns True whether or not
        ' a recalculation happened.
        If txtSkrOzn.Text.ToLower.Trim = "visina" Then

            Dim wVisina As Decimal = TxtVoDec(txtIznos.Text)
            PresmRedovi(bKoiArt, bDezen, wVisina)

        End If

        Return True
    End Function

    Private Sub PresmRedovi(ByVal wSifArt As String, ByVal wDezen As String, ByVal wVisina As Decimal)

        Dim KRedica As Integer
        Dim iMaxRedica As Integer
        Dim wBroj As Integer
        With Me.lstStavki
            iMaxRedica = .BrojNaRedici

            For KRedica = 1 To iMaxRedica

                ' Only the first row whose short mark is "redovi" is overwritten, and then the
                ' loop stops.
                If .Pole("SkrOzn", KRedica).Trim.ToLower = "redovi" Then
                    wBroj = CistoPresmRedovi(wSifArt, wDezen, wVisina)

                    .Stavi("Iznos", KRedica, wBroj.ToString)

                    Return

                End If
            Next
        End With

    End Sub
    Private Shared Function CistoPresmRedovi(ByVal wSifArt As String, ByVal wDezen As String, ByVal wVisina As Decimal) As Integer

        Dim wRez As Decimal

        Dim acElementiFormula() As FormulaPresm.ElementFormula

        Dim Formula As String

        'Momentalno ...ima 2 formuli, so tie vrednosti ...ne bi trebalo da ima...
        If wDezen.Substring(0, 1) = "0" Then
            Formula = TekParam.ZemiStr("Selviria_Formula25")
        Else
            Formula = TekParam.ZemiStr("Selviria_Formula16")
        End If

        ReDim acElementiFormula(0)
        With acElementiFormula(0)
            ' The formula receives a single variable, "visina", bound to the entered height.
            .ImeVar = "visina" : .VrVar = wVisina
        End With

        wRez = FormulaPresm.Presmetaj(Formula, "N", 0, False, acElementiFormula)

        ' The formula result is rounded up and then one is added. For example, 7.2 gives 8 + 1 =
        ' 9, and 7.0 gives 7 + 1 = 8.
        Return CInt(Math.Ceiling(CDbl(wRez)) + 1)

    End Function

End Class
