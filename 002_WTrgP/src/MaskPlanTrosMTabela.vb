' Edits one BazaPlanTrosMTabela object through header fields (year, rbr, org unit, vid, nav) and
' an editable grid of lines, each holding a cost-location code and name, a division code and name,
' kapac, prinos and a note. When the object raises DodeliOdObj, its Stavki fill the grid; when the
' base form checks the entry, ProveriStavki rejects duplicate rows and writes the filled rows back
' into Stavki. A second, read-only grid is refilled from the stored procedure
' sp_DajTrosokMestoPrethGod for the chosen year and a cost-location code whenever the row, the
' code or the loaded object changes. The proposal button fills the first grid from
' sp_DajTrosokMestoZaOrgEd. Two focus flags record which area has focus, so preview navigation can
' be turned off while a grid editor is active.
Imports WTrgP.TekProm
Imports WTrgP.modPrv
Imports WTrgP.BazaPlanTrosMTabela
Imports System.Data.SqlClient
Imports WTrgP.TugaGrid

Partial Public Class MaskPlanTrosMTabela
    Inherits MaskOpst

    ''' <summary>
    ''' WithEvents is needed so that MojPlanTrosM_DodeliOdObj can handle the object's DodeliOdObj
    ''' event; it is the same object that was passed to the base constructor.
    ''' </summary>
    Private WithEvents MojPlanTrosM As BazaPlanTrosMTabela

    ''' <summary>
    ''' True while an editor of the first grid has focus; bGridAktiven2 does the same for the second
    ''' grid's note editor. Both are read by MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktiven2 As Boolean = False
    Private GreskaProv As New ErrorProvider

    Private StavkiPlan() As StaPlanTrosM

    Public Sub New(ByVal LokObj As BazaPlanTrosMTabela, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MojPlanTrosM = LokObj
    End Sub

    ''' <summary>
    ''' Builds the header groups and both grids, and registers the row-change callback and the
    ''' per-column exit checks. The shared editor text boxes are added to Controls after each grid
    ''' is built.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontGolem As New Font("Tahoma", 10)
        Dim fontMal As New Font("Tahoma", 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-OE", 580, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Osnovni podatoci
        NovGroup(grboxOsnoven)
        DodPole("m-godina", 6, lblGodina, txtGodina)
        DodPole("rbr-zetva", 4, lblRbr, txtRbr)

        ZavrsiGroup(350)

        'Vtori grb
        NovGroup(grboxVtor)

        DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 15)

        DodPoleDesnoOpis("nav", 2, lblNavodnuvanje, txtNavodnuvanje, lblNavOpis, 5)
        lblNavOpis.Text = "1,2,3"

        DodPoleOpis("m-vid", 2, lblVid, txtVid, lblVidOpis, 5)
        lblVidOpis.Text = "1-11"
        DodPoleDesnoBezLbl(10, btnPredl, lblPredl, 10)

        ' Vid and nav cannot be edited from the start; nothing in this form enables them again.
        txtNavodnuvanje.Enabled = False
        txtVid.Enabled = False
        ZavrsiGroup(570)

        'Smestuvanje na loci/potlocja
        grboxVtor.Left = grboxOsnoven.Left + grboxOsnoven.Width + 10
        grboxVtor.Top = grboxOsnoven.Top


        ' The first grid is placed just under the header group, so its Top depends on the group
        ' heights fixed by ZavrsiGroup above.
        lstStavki = New NasLstEd("", 10, grboxOsnoven.Top + grboxOsnoven.Height + 5, 950, 350, Nothing, True, fontGolem, fontMal)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki

            .PocniCrtanje()
            ' Leaving the code column reloads the second grid for the code that was typed.
            .DodajKolona("siftrosm", resTek.GetStrRob("m-sif_tros_mest"), txtSifra_TrosM, 70, , AddressOf txtSifra_TrosM_Izlez)
            .DodajKolona("imetrosm", resTek.GetStrRob("m-imetrosm"), txtImeSifra_TrosM, 150, True, Nothing)
            .DodajKolona("sifdiv", resTek.GetStrRob("m-sif_nos_tros"), txtSifra_Div, 70, , Nothing)
            .DodajKolona("imediv", Replace(AltIm.NajdiOpcImeMaska("p-divizija"), "#nekod#", ""), txtImeSifra_Div, 150, True, Nothing)
            ' Leaving the kapac column runs the capacity check across every row that shares the
            ' same cost-location code.
            .DodajKolona("kapac", resTek.GetStrRob("kolic-kapac"), txtKapacitet, 100, , AddressOf ProvNadminatKapac)
            .DodajKolona("prinos", resTek.GetStrRob("kolic-prinos"), txtPrinos, 100, , Nothing)
            .DodajKolona("zabel", resTek.GetStrRob("p-zabel"), txtZabeleska, 200, , Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()

            ' OdiVoNovRed is called whenever the current row changes, so the second grid follows
            ' the row the user is on.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            Me.DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifra_TrosM, _
        txtImeSifra_TrosM, txtSifra_Div, txtImeSifra_Div, txtKapacitet, txtPrinos, txtZabeleska})

        ''Vtorata lista
        lstStavki2 = New NasLstEd("", 10, lstStavki.Top + lstStavki.Height + 10, 960, 100, Nothing, True, fontGolem, fontMal)
        lstStavki2.MozeBrisenjeRed = True

        ' The second grid has an extra rbrzetva column, and DrugoLoad later makes it non-editable.
        ' Only its note editor is tracked by the focus flags.
        With lstStavki2

            .PocniCrtanje()
            .DodajKolona("siftrosm", resTek.GetStrRob("m-sif_tros_mest"), txtSifra_TrosM2, 70, True, Nothing)
            .DodajKolona("imetrosm", resTek.GetStrRob("m-imetrosm"), txtImeSifra_TrosM2, 150, True, Nothing)
            .DodajKolona("sifdiv", resTek.GetStrRob("m-sif_nos_tros"), txtSifra_Div2, 70, True, Nothing)
            .DodajKolona("imediv", Replace(AltIm.NajdiOpcImeMaska("p-divizija"), "#nekod#", ""), txtImeSifra_Div2, 150, True, Nothing)
            .DodajKolona("rbrzetva", resTek.GetStrRob("rbr-zetva"), txtRbrZetva, 80, True, Nothing)
            .DodajKolona("kapac", resTek.GetStrRob("kolic-kapac"), txtKapacitet2, 100, True, Nothing)
            .DodajKolona("prinos", resTek.GetStrRob("kolic-prinos"), txtPrinos2, 100, True, Nothing)
            .DodajKolona("zabel", resTek.GetStrRob("p-zabel"), txtZabeleska2, 150, , Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            Me.DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki2, txtSifra_TrosM2, _
        txtImeSifra_TrosM2, txtSifra_Div2, txtImeSifra_Div2, txtRbrZetva, txtKapacitet2, txtPrinos2, txtZabeleska2})

        txtGodina.DelOdKluc = True
        txtRbr.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' Header fields clear both focus flags, first-grid editors set only bGridAktiven, and the
    ''' second grid's note editor sets only bGridAktiven2. Together this keeps at most one flag
    ''' True.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler txtRbr.Enter, AddressOf Pole_Enter

        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtVid.Enter, AddressOf Pole_Enter
        AddHandler txtNavodnuvanje.Enter, AddressOf Pole_Enter


        AddHandler txtSifra_TrosM.Enter, AddressOf Pole_Enter1
        AddHandler txtImeSifra_TrosM.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Div.Enter, AddressOf Pole_Enter1
        AddHandler txtImeSifra_Div.Enter, AddressOf Pole_Enter1
        AddHandler txtKapacitet.Enter, AddressOf Pole_Enter1
        AddHandler txtPrinos.Enter, AddressOf Pole_Enter1
        AddHandler txtZabeleska.Enter, AddressOf Pole_Enter1

        AddHandler txtZabeleska2.Enter, AddressOf Pole_Enter2
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False

    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = True
    End Sub


    ''' <summary>
    ''' Row-change callback. It always returns True, so changing the row never blocks; its side
    ''' effect is refilling the second grid.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        PrevzemiZaTrosokMesto(txtGodina.Value.Year.ToString, txtSifra_TrosM.Text)
        Return True
    End Function

    Private Function txtSifra_TrosM_Izlez() As Boolean
        PrevzemiZaTrosokMesto(txtGodina.Value.Year.ToString, txtSifra_TrosM.Text)
        Return True
    End Function

    ''' <summary>
    ''' Totals kapac over all rows that have the current row's code and compares the total with the
    ''' capacity loaded from BazaTrosokMesto. If Podigni fails, KapTrosM stays 0, so any positive
    ''' total shows the message. For example, a stored capacity of 100 with row totals of 120 gives
    ''' False.
    ''' </summary>
    Private Function ProvNadminatKapac() As Boolean

        Dim n As Integer = lstStavki.TekovnaRedica
        Dim SifTrosM As String = lstStavki.Pole("siftrosm", n)
        Dim BazaTM As New BazaTrosokMesto
        Dim KapTrosM As Decimal

        Dim KolicKapacTM As Decimal = PresmVkKolicZaTrosM(SifTrosM)


        If (BazaTM.Podigni(SifTrosM)) Then
            KapTrosM = BazaTM.Kapacitet
        End If

        If KolicKapacTM > KapTrosM Then
            Msg.Por("nadm-kapac")
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The sum starts from the live editor text for the current row, because the grid cell may not
    ''' hold the edited value yet. It then adds every other row with the same non-blank code. For
    ''' example, rows 1 and 3 with code X at 40 and 30, while row 2 is edited to 50, give 120.
    ''' </summary>
    Private Function PresmVkKolicZaTrosM(ByVal SifTrosM As String) As Decimal

        Dim n As Integer = lstStavki.BrojNaRedici
        Dim i As Integer
        Dim KolicZaTrosM As Decimal = Konv.ObjVoDec(txtKapacitet.Text)

        ' Grid rows are 1-based, so index i maps to row i + 1. The current row is skipped to avoid
        ' counting it twice.
        For i = 0 To (n - 1)
            If (lstStavki.Pole("siftrosm", i + 1).Trim <> "" AndAlso _
                 lstStavki.Pole("siftrosm", i + 1) = SifTrosM AndAlso lstStavki.TekovnaRedica <> (i + 1)) Then
                KolicZaTrosM += Konv.ObjVoDec(lstStavki.Pole("kapac", i + 1))
            End If
        Next

        Return KolicZaTrosM
    End Function

    Private Function txtSifra_TrosM_Vlez() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' The year picker shows only a year, via the custom "yyyy" format and up/down arrows, and
    ''' defaults to next year. Only Value.Year is ever read from it.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGodina
        Me.Width = 1100

        txtGodina.Format = DateTimePickerFormat.Custom
        txtGodina.CustomFormat = "yyyy"
        txtGodina.ShowUpDown = True
        txtGodina.Value = Today.AddYears(1)
        btnPredl.Left = lblNavodnuvanje.Left
        btnPredl.Text = resTek.GetStrRob("cmd-predlozi")

        'Vtorata lista
        lstStavki2.EditabilenGrid = False
        lstStavki2.BackColor = Color.BlanchedAlmond
    End Sub

    ''' <summary>
    ''' Resets the object, reloads the grids through MojPlanTrosM_DodeliOdObj, and then clears the
    ''' header fields. The year is set again after the reload, so the second grid is filled using
    ''' the previous year value.
    ''' </summary>
    Protected Overloads Overrides Sub OdPocetok()

        MojPlanTrosM.Odnovo()
        MojPlanTrosM_DodeliOdObj()
        If txtGodina.Visible And txtGodina.Enabled Then Me.ActiveControl = txtGodina
        txtGodina.Value = Today.AddYears(1)
        txtOrgEd.Text = ""
        txtVid.Text = ""
        txtNavodnuvanje.Text = ""

    End Sub

    ''' <summary>
    ''' Fills the first grid from MojPlanTrosM.Stavki and then fills the second grid for the first
    ''' item's code. If there are no items, TrosM stays "" and DajTrosokMestoPrethGod returns False,
    ''' so the second grid ends up with only its blank row.
    ''' </summary>
    Private Sub MojPlanTrosM_DodeliOdObj() Handles MojPlanTrosM.DodeliOdObj
        Dim i As Integer, n As Integer
        Dim Red() As String
        Dim TrosM As String = ""

        txtRbr.Text = MojPlanTrosM.RbrZetva

        ' The org unit is enabled only for an object with no rbr, and txtOrgEd_Validated locks it
        ' again once it has a value.
        If txtRbr.Text = "" Then
            txtOrgEd.Enabled = True
        End If

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        If MojPlanTrosM.Stavki IsNot Nothing Then

            ' UBound gives the last index, so n is the item count minus one.
            n = UBound(MojPlanTrosM.Stavki)       'kolku ima stavki (redici)
            For i = 0 To n

                With MojPlanTrosM.Stavki(i)
                    If i = 0 Then
                        TrosM = .Sifra_TrosM
                    End If

                    Red = New String() {.Sifra_TrosM, .ImeTrosM, .Sifra_Div, .ImeDiv.Trim, _
                        Konv.ObjVoStr(.KolicKapac), _
                        Konv.ObjVoStr(.KolicPrinos), _
                        .Zabeleska}
                    lstStavki.DodajRedica(Red)

                End With
            Next

        End If

        ' A trailing blank row is always added so that a new line can be typed. ProveriStavki
        ' skips it because its code is empty.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

        PrevzemiZaTrosokMesto(txtGodina.Value.Year.ToString, TrosM)
    End Sub

    ''' <summary>
    ''' Runs the grid check; only when the check passes is the org unit unlocked for the next entry.
    ''' </summary>
    Protected Overloads Overrides Function DrugoProveriAkc() As Boolean
        Dim b As Boolean = ProveriStavki()
        If b Then
            txtOrgEd.Enabled = True
        End If
        Return b
    End Function

    ''' <summary>
    ''' First rejects the entry if two rows have the same non-blank code and division pair, naming
    ''' the later row. For example, rows 2 and 5 with equal pairs show 5. It then copies each row
    ''' that has both a code and a division into a compact array and stores that array in
    ''' MojPlanTrosM.Stavki.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer, n As Integer, k As Integer, m As Integer, j As Integer
        Dim StavkiPlan() As StaPlanTrosM
        Dim KolzaPrikaz As Decimal = 0
        Dim Sif_Div As String
        Dim SifraTm As String

        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        n = lstStavki.BrojNaRedici

        ' Each row is compared only with the rows after it, so every pair is checked once.
        For i = 1 To n
            SifraTm = lstStavki.Pole("siftrosm", i).ToString.Trim
            Sif_Div = lstStavki.Pole("sifdiv", i).ToString.Trim
            If SifraTm <> "" AndAlso Sif_Div <> "" Then
                For j = i + 1 To n
                    If SifraTm = lstStavki.Pole("siftrosm", j).ToString.Trim AndAlso Sif_Div = lstStavki.Pole("sifdiv", j).ToString.Trim Then
                        MsgBox("Ima dva isti reda " & j.ToString)
                        Return False
                    End If
                Next
            End If

        Next

        ' With no grid rows at all, Stavki is left unchanged, because the assignment below only
        ' runs when n > 0.
        ReDim StavkiPlan(-1)
        If n > 0 Then

            ' Sized for n + 1 entries as an upper bound; m counts the rows actually kept.
            ReDim StavkiPlan(n)

            m = -1
            For i = 0 To (n - 1)
                If (lstStavki.Pole("siftrosm", i + 1).Trim <> "" AndAlso _
                     lstStavki.Pole("sifdiv", i + 1).Trim <> "") Then
                    m += 1
                    k = m

                    StavkiPlan(k).Sifra_TrosM = lstStavki.Pole("siftrosm", i + 1).Trim
                    StavkiPlan(k).ImeTrosM = lstStavki.Pole("imetrosm", i + 1).Trim
                    StavkiPlan(k).Sifra_Div = lstStavki.Pole("sifdiv", i + 1).Trim
                    StavkiPlan(k).ImeDiv = lstStavki.Pole("imediv", i + 1).Trim
                    StavkiPlan(k).KolicKapac = Konv.TxtVoDec(lstStavki.Pole("kapac", i + 1))
                    StavkiPlan(k).KolicPrinos = Konv.TxtVoDec(lstStavki.Pole("prinos", i + 1))
                    StavkiPlan(k).Zabeleska = lstStavki.Pole("zabel", i + 1).Trim

                End If

            Next i

            ' Trims the array to the m + 1 kept rows. If no row had both codes, m is -1 and this
            ' gives an empty array.
            ReDim Preserve StavkiPlan(m)
            MojPlanTrosM.Stavki = StavkiPlan
        End If

        Return True
    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        PrevzemiZaTrosokMesto(txtGodina.Value.Year.ToString, txtSifra_TrosM.Text)
    End Sub


    ''' <summary>
    ''' Proposals are loaded only while the object is a new, not-yet-saved one, so existing plan
    ''' lines are not replaced.
    ''' </summary>
    Private Sub btnPredl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPredl.Click
        If MojPlanTrosM.SostObj = SostDataObj.DefiniranNov Then
            PrevzemiZaTrosokMestoOdOrgEd(txtOrgEd.Text.Trim, txtVid.Text.Trim, txtNavodnuvanje.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Clears the second grid and refills it from DajTrosokMestoPrethGod, always ending with a
    ''' blank row. When the query returns False or no rows, only the blank row remains. If an
    ''' exception is thrown, it is caught and the result stays False.
    ''' </summary>
    Private Function PrevzemiZaTrosokMesto(ByVal Godina As String, ByVal Sifra_TrosM As String) As Boolean

        Dim i As Integer, n As Integer
        Dim cmdTM As New SqlCommand
        Dim Red() As String
        Dim StavkiTM() As StaPlanTrosM
        Dim bRez As Boolean


        Try

            lstStavki2.PocniCrtanje()
            lstStavki2.BrisiLista()

            ' StavkiTM is an empty array after a False return, so UBound is only reached on
            ' success.
            If DajTrosokMestoPrethGod(StavkiTM, Godina, Sifra_TrosM) Then

                n = UBound(StavkiTM)       'kolku ima stavki (redici)
                For i = 0 To n

                    With StavkiTM(i)

                        Red = New String() {.Sifra_TrosM, .ImeTrosM, .Sifra_Div, .ImeDiv, _
                            Konv.ObjVoStr(.RbrZetva), _
                            Konv.ObjVoStr(.KolicKapac), _
                            Konv.ObjVoStr(.KolicPrinos), _
                            .Zabeleska}
                        lstStavki2.DodajRedica(Red)
                    End With
                Next

            End If

            lstStavki2.DodajRedica()
            lstStavki2.ZavrsiCrtanjeBezFokus()
            lstStavki2.PocniBezFokus()

            bRez = True

        Catch ex As Exception

        End Try

        Return bRez
    End Function

    ''' <summary>
    ''' Runs sp_DajTrosokMestoPrethGod with the year and the code, and grows Stavki by one element
    ''' per row read. It returns False without querying when either argument is empty. On an
    ''' exception it shows the message, closes the reader if it is open, and returns False with
    ''' whatever rows were already read.
    ''' </summary>
    Private Function DajTrosokMestoPrethGod(ByRef Stavki() As StaPlanTrosM, ByVal Godina As String, ByVal Sifra_TrosM As String) As Boolean
        Dim MySqlKomanda As New SqlCommand
        Dim MySqlReader As SqlDataReader
        Dim i As Integer
        Dim bRez As Boolean

        i = -1
        ' Resetting Stavki to an empty array means callers never see rows left from an earlier
        ' call, even on the early return.
        ReDim Stavki(-1)

        If Godina = "" OrElse Sifra_TrosM = "" Then
            Return False
        End If

        Try

            With MySqlKomanda

                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajTrosokMestoPrethGod"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Godina", Godina))
                .Parameters.Add(New SqlParameter("@Sifra_TrosM", Sifra_TrosM))

            End With
            MySqlReader = MySqlKomanda.ExecuteReader()

            While MySqlReader.Read()

                i += 1
                ReDim Preserve Stavki(i)

                With Stavki(i)
                    .Sifra_TrosM = Konv.ObjVoStr(MySqlReader("Sifra_TrosM"))
                    .ImeTrosM = Konv.ObjVoStr(MySqlReader("ImeTrosM"))
                    .Sifra_Div = Konv.ObjVoStr(MySqlReader("Sifra_Div"))
                    .ImeDiv = Konv.ObjVoStr(MySqlReader("ImeDiv"))
                    .KolicKapac = Konv.ObjVoDec(MySqlReader("KolicKapac"))

                    .KolicPrinos = Konv.ObjVoDec(MySqlReader("KolicPrinos"))
                    .Zabeleska = Konv.ObjVoStr(MySqlReader("Zabeleska"))
                    .RbrZetva = Konv.ObjVoInt(MySqlReader("RbrZetva"))

                End With
            End While

            MySqlReader.Close()

            bRez = True

        Catch ex As Exception
            MsgBox(ex.ToString)
            If MySqlReader IsNot Nothing AndAlso MySqlReader.IsClosed = False Then MySqlReader.Close()
        End Try

        Return bRez
    End Function

    ''' <summary>
    ''' Runs only if at least one of the three filters is non-empty. On a successful query, the
    ''' first grid is replaced by one row per returned cost location, with only the code and name
    ''' filled and every other column blank, plus the trailing blank row. A query that returns no
    ''' rows leaves just the blank row.
    ''' </summary>
    Private Function PrevzemiZaTrosokMestoOdOrgEd(ByVal Sifra_Oe As String, ByVal Vid As String, ByVal Navodnuvanje As String) As Boolean
        Dim i As Integer
        Dim cmdTM As New SqlCommand
        Dim Red() As String
        Dim StavkiTM() As StaPlanTrosM
        Dim bRez As Boolean


        Try
            If Sifra_Oe <> "" OrElse Vid <> "" OrElse Navodnuvanje <> "" Then

                If DajPlanTrosokMestoOdOrgEd(StavkiTM, Sifra_Oe, Vid, Navodnuvanje) Then

                    lstStavki.PocniCrtanje()
                    lstStavki.BrisiLista()


                    Dim n As Integer = UBound(StavkiTM)       'kolku ima stavki (redici)
                    For i = 0 To n

                        With StavkiTM(i)
                            Red = New String() {.Sifra_TrosM, .ImeTrosM, "", "", "", "", "", ""}
                            lstStavki.DodajRedica(Red)
                        End With
                    Next
                    lstStavki.DodajRedica()
                    lstStavki.ZavrsiCrtanjeBezFokus()
                    lstStavki.PocniBezFokus()
                End If
            End If

            bRez = True

        Catch ex As Exception

        End Try

        Return bRez
    End Function

    ''' <summary>
    ''' Empty vid and nav are sent as DBNull, while the org unit code is always passed as given.
    ''' Only Sifra_TrosM and ImeTrosM are read from each result row, and error handling matches
    ''' DajTrosokMestoPrethGod.
    ''' </summary>
    Private Function DajPlanTrosokMestoOdOrgEd(ByRef Stavki() As StaPlanTrosM, ByVal Sifra_Oe As String, ByVal Vid As String, ByVal Navodnuvanje As String) As Boolean
        Dim MySqlKomanda As New SqlCommand
        Dim MySqlReader As SqlDataReader
        Dim i As Integer
        Dim bRez As Boolean

        i = -1
        ReDim Stavki(-1)


        Try

            With MySqlKomanda

                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajTrosokMestoZaOrgEd"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", Sifra_Oe))
                .Parameters.Add(New SqlParameter("@Vid", IIf(Vid = "", DBNull.Value, Vid)))
                .Parameters.Add(New SqlParameter("@Navodnuvanje", IIf(Navodnuvanje = "", DBNull.Value, Navodnuvanje)))

            End With
            MySqlReader = MySqlKomanda.ExecuteReader()

            While MySqlReader.Read()

                i += 1
                ReDim Preserve Stavki(i)

                With Stavki(i)
                    .Sifra_TrosM = Konv.ObjVoStr(MySqlReader("Sifra_TrosM"))
                    .ImeTrosM = Konv.ObjVoStr(MySqlReader("ImeTrosM"))
                End With
            End While

            MySqlReader.Close()

            bRez = True

        Catch ex As Exception
            MsgBox(ex.ToString)
            If MySqlReader IsNot Nothing AndAlso MySqlReader.IsClosed = False Then MySqlReader.Close()
        End Try

        Return bRez
    End Function

    Protected Overloads Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overloads Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Preview navigation is refused while either grid's editor has focus, based on the flags set
    ''' by the Enter handlers.
    ''' </summary>
    Protected Overloads Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven OrElse bGridAktiven2 Then
            Return False
        Else
            Return True
        End If

    End Function

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Only the year part of the picker is written to the object, as a string.
    ''' </summary>
    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        MojPlanTrosM.Godina = txtGodina.Value.Year.ToString
    End Sub

    Private Sub txtRbr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbr.Validated
        MojPlanTrosM.RbrZetva = txtRbr.Text.Trim
    End Sub

    ''' <summary>
    ''' Once a non-empty org unit is validated, the field locks; DrugoProveriAkc or a reload with an
    ''' empty rbr unlocks it again.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        MojPlanTrosM.Sifra_Oe = txtOrgEd.Text
        If txtOrgEd.Text <> "" Then
            txtOrgEd.Enabled = False
        End If

    End Sub

End Class
