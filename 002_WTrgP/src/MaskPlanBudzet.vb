' Edits a one-year budget plan as a grid with one row per code and twelve monthly amount columns,
' backed by a BazaPlanBudzet object whose PlanStav array holds one entry per code and month.
' NacrtajEkran lays out the year field, then builds the grid and its DataTable. DodeliMatStavki
' turns PlanStav into grid rows when the object raises DodeliOdObj, and ProveriStavki turns the
' rows back into PlanStav when DrugoProveriAkc is called. Both directions keep each code's twelve
' entries together and ordered by month. bKojSifr, fixed by the constructor, selects the lookup
' table, the grid name and the report variant.
Imports System.Data.SqlClient


Partial Public Class MaskPlanBudzet

#Region "Deklaracii"

    Private lblGodina As New Label

    Private WithEvents txtGodina As New NumTextBox(4)
    Public WithEvents MojPlanBudg As BazaPlanBudzet
    Private WithEvents pnlIzv As NasEditGrid

    Private Const SirinaForma = 1060
    Private Const VisinaForma = 580

    Private resMat As ResN = ResNasi.ResMatDaj

    ''' <summary>
    ''' True while the grid holds focus and false once the year box is entered; MozePreviewNavig
    ''' reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox

    ''' <summary>
    ''' Backing table of the grid, built in OtvoriLista with Sifra, Ime and Plan1 to Plan12.
    ''' DodeliMatStavki fills it and ProveriStavki reads it.
    ''' </summary>
    Private TekTabela As DataTable
#End Region

    Public Sub New(ByVal LokObj As BazaPlanBudzet, ByVal AktMoznost As String, ByVal KojSifr As String)
        MyBase.New(LokObj, False, AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        MojPlanBudg = LokObj
        bKojSifr = KojSifr
        ' The code type is also handed to the data object, so both sides work with the same kind
        ' of code.
        MojPlanBudg.KojSifr = KojSifr

        ' Add any initialization after the InitializeComponent() call
    End Sub


    Protected Overrides Sub NacrtajEkran()
        Dim TT As New System.Windows.Forms.ToolTip()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPole("m-godina", 4, lblGodina, txtGodina)

        ZavrsiGroup(600)

        txtGodina.DelOdKluc = True

        OtvoriLista()
    End Sub

    ''' <summary>
    ''' Per form: set by the constructor, so it holds the code type of this form.
    ''' </summary>
    Private bKojSifr As String

    ''' <summary>
    ''' Builds the grid named after the code type, for example "Az_PlanBudzet" followed by "ANAL".
    ''' It then defines the columns and registers IzlezOdPole and SprovediFunk as the grid's
    ''' cell-exit and key callbacks.
    ''' </summary>
    Private Sub OtvoriLista()
        Dim MGP As String = "Az_PlanBudzet" & bKojSifr

        pnlIzv = New NasEditGrid(Me, Me, MGP)
        pnlIzv.Location = New System.Drawing.Point(0, 81)
        pnlIzv.Size = New System.Drawing.Size(1040, 375)
        Me.Controls.Add(pnlIzv)

        ' Called only after pnlIzv exists, because one of the handlers attaches to the grid's
        ' Enter event.
        DodajHandleri()

        Dim TekDataSet As New DataSet


        Dim TekKolona As DataColumn


        ' The DataTable takes the grid name. The month columns are Decimal and named Plan1 to
        ' Plan12, and the code relies on these names in DodeliMatStavki, SumaRed, SprovediFunk and
        ' ProveriStavki.
        TekTabela = New DataTable(MGP)
        TekKolona = New DataColumn("Sifra", GetType(String))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Ime", GetType(String))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan1", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan2", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan3", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan4", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan5", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan6", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan7", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan8", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan9", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan10", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan11", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekKolona = New DataColumn("Plan12", GetType(Decimal))
        TekTabela.Columns.Add(TekKolona)

        TekDataSet.Tables.Add(TekTabela)

        Try
            pnlIzv.PostTekRep(TekDataSet, AddressOf IzlezOdPole, AddressOf SprovediFunk)
            pnlIzv.Startuvaj()

            If bKojSifr = "DIV" Then
                pnlIzv.PostaviFontKolona("Ime", TekProm.fontTekNum)
            End If

            pnlIzv.Show()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler pnlIzv.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function


    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Turns off this navigation while the focus is inside the grid.
        If bGridAktiven Then Return False Else Return True
    End Function


    Protected Overrides Sub DrugoLoad()
        ForsirajNajlevo()
        Me.ActiveControl = txtGodina

    End Sub

    ''' <summary>
    ''' Resets the data object and then calls the DodeliOdObj handler directly, so the year box and
    ''' grid show the reset state.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPlanBudg.Odnovo()
        MojPlanBudg_DodeliOdObj()
        If txtGodina.Visible And txtGodina.Enabled Then
            Me.ActiveControl = txtGodina
        End If
    End Sub


    Private Sub MojPlanBudg_DodeliOdObj() Handles MojPlanBudg.DodeliOdObj
        With MojPlanBudg
            ' A year of zero is shown as an empty box rather than "0".
            If .Godina = 0 Then
                txtGodina.Text = ""
            Else
                txtGodina.Text = .Godina.ToString
            End If
        End With

        DodeliMatStavki()

    End Sub

    ''' <summary>
    ''' Rebuilds grid rows from the flat PlanStav array. It starts a new row each time StSifra
    ''' differs from the previous entry. Entries for one code must therefore be consecutive; the
    ''' same code appearing again later produces a second row.
    ''' </summary>
    Private Sub DodeliMatStavki()
        ' With no array the method returns before the grid is cleared, so the existing rows stay.
        If MojPlanBudg.PlanStav Is Nothing Then Exit Sub

        Dim MaksInd As Integer = UBound(MojPlanBudg.PlanStav)
        Dim i As Integer

        pnlIzv.Izbrisi()

        Dim TekRed As DataRow

        Dim bSif As String = ""
        Dim bSifraTek As String
        Dim bKolTek As String
        Dim bTekInd As Integer = -1

        Try
            For i = 0 To MaksInd
                With MojPlanBudg.PlanStav(i)
                    bSifraTek = .StSifra

                    If bSifraTek <> bSif Then
                        bSif = bSifraTek
                        bTekInd += 1
                        pnlIzv.PostaviNestabilno(bTekInd)
                        TekRed = TekTabela.NewRow
                        TekTabela.Rows.Add(TekRed)
                        TekRed("Sifra") = .StSifra
                        TekRed("Ime") = .StIme

                    End If

                    ' StMesec picks the column. For example, month 3 writes StIznos into Plan3. A
                    ' month outside 1 to 12 names no column and raises an exception, which the
                    ' Catch shows in a message box.
                    bKolTek = "Plan" & (.StMesec).ToString
                    TekRed(bKolTek) = .StIznos
                End With
            Next

            ' When PlanStav produced no rows, DodajPrazenRed is called so the grid still has a
            ' row.
            If TekTabela.Rows.Count < 1 Then
                pnlIzv.DodajPrazenRed()
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Runs when the user leaves a grid cell, and acts only on the Sifra column with non-blank
    ''' text. It resolves the typed text through a stored procedure and replaces both Sifra and Ime
    ''' with the result.
    ''' </summary>
    Private Sub IzlezOdPole(ByVal DataRedica As DataRow, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
        Dim VremSif As String

        If ImePole.ToLower.StartsWith("sifra") Then
            VremSif = Konv.ObjVoStr(DataRedica("sifra")).Trim
            If VremSif <> "" Then

                If bKojSifr <> "" Then
                    Dim NastProcitajSled As Boolean = True

                    If VremSif <> "" Then

                        Dim chTabela As String = "Divizii"
                        ' The lookup table depends on the code type: "ANAL" uses Anal, "GRANAL"
                        ' uses GrAnalPlan, and any other type uses Divizii.
                        If bKojSifr = "ANAL" Then chTabela = "Anal" Else If bKojSifr = "GRANAL" Then chTabela = "GrAnalPlan"

                        Dim cmd As New SqlCommand

                        Dim cmdText As String = "sp_lkpSleden_" & chTabela
                        Dim nazPar As String = "@Sifra"
                        Dim nacinSled As String = "TOCEN"
                        Dim BaraSleden As Boolean = False
                        ' AndAlso binds tighter than OrElse, so a name search is chosen in two
                        ' cases. The first is a non-GRANAL type whose text does not start with a
                        ' digit; "abc" under ANAL calls sp_lkpSleden_Ime_Anal. The second is
                        ' GRANAL text starting with "*". GRANAL text "abc" still goes to the code
                        ' lookup sp_lkpSleden_GrAnalPlan.
                        If Not Char.IsDigit(VremSif.Chars(0)) AndAlso bKojSifr <> "GRANAL" OrElse (VremSif.Length >= 1 AndAlso VremSif.Substring(0, 1) = "*" AndAlso bKojSifr = "GRANAL") Then
                            cmdText = "sp_lkpSleden_Ime_" & chTabela
                            nazPar = "@Ime"
                            nacinSled = "SledenEdnakov"
                            BaraSleden = True
                        End If

                        With cmd
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = cmdText

                            .Connection = cn
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter(nazPar, VremSif))
                            .Parameters.Add(New SqlParameter("@Tabela", chTabela))
                            .Parameters.Add(New SqlParameter("@Nacin", nacinSled))
                            If BaraSleden Then
                                ' A name search also sends the form's caption as @OpcPrethSifra,
                                ' while a code search sends @AlfaMoze "N" instead.
                                .Parameters.Add(New SqlParameter("@OpcPrethSifra", Me.Text))

                            Else
                                .Parameters.Add(New SqlParameter("@AlfaMoze", "N"))
                            End If

                            .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, 20))
                            .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                            .Parameters("@SlednaSifra").Value = ""

                            .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.NChar, 70))
                            .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                            .Parameters("@SlednoIme").Value = ""

                            .Parameters.Add(New SqlParameter("@SlednoIme2", SqlDbType.NChar, 70))
                            .Parameters("@SlednoIme2").Direction = ParameterDirection.Output
                            .Parameters("@SlednoIme2").Value = ""

                            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                            ' The procedure's return value is read as an error code, where zero
                            ' means a match was found.
                            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                            .ExecuteNonQuery()

                            If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                                ' The Char and NChar outputs are fixed-width and padded, so they
                                ' are trimmed before being written to the row.
                                DataRedica("sifra") = Convert.ToString(.Parameters("@SlednaSifra").Value).Trim
                                DataRedica("Ime") = Convert.ToString(.Parameters("@SlednoIme").Value).Trim
                            Else
                                ' On a nonzero return, both code and name are cleared, so an
                                ' unresolved entry does not stay in the row.
                                DataRedica("sifra") = ""
                                DataRedica("Ime") = ""
                            End If
                        End With
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the twelve month columns, converting each cell through Konv.ObjVoDec.
    ''' </summary>
    Private Function SumaRed(ByVal EveRedica As DataRow) As Decimal
        With EveRedica
            SumaRed = Konv.ObjVoDec(.Item("plan1")) + Konv.ObjVoDec(.Item("plan2")) + Konv.ObjVoDec(.Item("plan3")) + Konv.ObjVoDec(.Item("plan4")) + _
                      Konv.ObjVoDec(.Item("plan5")) + Konv.ObjVoDec(.Item("plan6")) + Konv.ObjVoDec(.Item("plan7")) + Konv.ObjVoDec(.Item("plan8")) + _
                      Konv.ObjVoDec(.Item("plan9")) + Konv.ObjVoDec(.Item("plan10")) + Konv.ObjVoDec(.Item("plan11")) + Konv.ObjVoDec(.Item("plan12"))
        End With

    End Function

    ''' <summary>
    ''' Grid key callback. F7 refreshes the grid. F5 pressed in any Plan column copies that cell's
    ''' value into all twelve months of the row. For example, 100 typed in Plan4 fills Plan1 to
    ''' Plan12 with 100.
    ''' </summary>
    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys, ByVal EveVrednost As String, ByVal EveRedica As System.Data.DataRow)
        If MojKey = Keys.F7 Then
            CistoRefresh()

        ElseIf MojKey = Keys.F5 AndAlso ImeNaPoleto.ToLower.StartsWith("plan") Then

            Dim VremeDec As Decimal = Konv.TxtVoDec(EveVrednost)

            With EveRedica
                .Item("plan1") = VremeDec
                .Item("plan2") = VremeDec
                .Item("plan3") = VremeDec
                .Item("plan4") = VremeDec
                .Item("plan5") = VremeDec
                .Item("plan6") = VremeDec
                .Item("plan7") = VremeDec
                .Item("plan8") = VremeDec
                .Item("plan9") = VremeDec
                .Item("plan10") = VremeDec
                .Item("plan11") = VremeDec
                .Item("plan12") = VremeDec
            End With

        End If
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        DrugoProveriAkc = ProveriStavki()
    End Function


    ''' <summary>
    ''' Validates the grid and writes it back as PlanStav. Any duplicate code makes it return False,
    ''' and PlanStav keeps its previous value. Codes are compared after trimming, so "A" and "A "
    ''' count as the same.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim MaksInd As Integer = TekTabela.Rows.Count - 1
        Dim i, j As Integer
        Dim Stavki As BazaPlanBudzet.PlanStavkBudg()

        Dim TekRedica As DataRow
        Dim KolonaPlan As String
        Dim TekBroj As Integer
        Dim TekIznos As Decimal

        Dim TekStIndeks As Integer = -1

        Dim BrojRBR As Integer = 0
        Dim TekSifra As String
        Dim RedicaVnimatelno As DataRow


        'za prvo proveruvanje
        For i = 0 To MaksInd
            TekRedica = TekTabela.Rows(i)
            TekSifra = TekRedica("Sifra").ToString.Trim
            If TekSifra <> "" Then
                For j = i + 1 To MaksInd
                    TekRedica = TekTabela.Rows(j)
                    If TekSifra <> "" AndAlso TekSifra = TekRedica("Sifra").ToString.Trim Then
                        MsgBox("Ima dve isti sifri " & TekSifra)
                        Return False
                    End If
                Next
            End If
        Next

        ' Starts from an empty array, so a grid with no codes gives PlanStav an empty array rather
        ' than Nothing.
        ReDim Stavki(-1)

        'Ova e za tabelata za edndaska
        For i = 0 To MaksInd
            TekRedica = TekTabela.Rows(i)
            TekSifra = TekRedica("Sifra").ToString.Trim


            ' Rows with a blank code are skipped, and StRbr counts only the kept rows. For
            ' example, rows A, blank, B give A number 1 and B number 2, and 24 entries in all.
            If TekSifra <> "" Then
                BrojRBR += 1

                RedicaVnimatelno = TekRedica

                ' Writes the entries month by month for each code, the same consecutive order that
                ' DodeliMatStavki expects when reading them back.
                For TekBroj = 1 To 12
                    KolonaPlan = "Plan" & TekBroj.ToString
                    TekIznos = Konv.ObjVoDec(TekRedica(KolonaPlan))

                    TekStIndeks += 1
                    ReDim Preserve Stavki(TekStIndeks)
                    Stavki(TekStIndeks).StRbr = BrojRBR
                    Stavki(TekStIndeks).StSifra = TekSifra
                    Stavki(TekStIndeks).StMesec = TekBroj
                    Stavki(TekStIndeks).StIznos = TekIznos
                Next

            End If

        Next

        MojPlanBudg.PlanStav = Stavki

        Return True
    End Function

    ''' <summary>
    ''' Accepts a year from five years before the current year to ten years after it. For current
    ''' year Y, an entry of Y−6 or Y+11 beeps and is replaced by Y. The box is rewritten in
    ''' normalized form before the year is stored.
    ''' </summary>
    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim GodVrem As Integer = Konv.TxtVoInt(txtGodina.Text)
        Dim TekGod As Integer = Date.Today.Year

        If GodVrem < TekGod - 5 OrElse GodVrem > TekGod + 10 Then
            Beep()
            GodVrem = TekGod
        End If
        txtGodina.Text = GodVrem.ToString
        MojPlanBudg.Godina = Konv.TxtVoInt(txtGodina.Text)

    End Sub

    Protected Overrides Sub CistPregled()
        ' Prints the plan for the stored year with mode "G", passing the code type as well.
        IzvPlan.PreglPlanBudzet("G", MojPlanBudg.Godina, bKojSifr)

    End Sub

    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()

    End Sub

End Class
