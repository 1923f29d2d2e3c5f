' Shows a pick list over one code table, named by the first constructor argument, and lets the
' user accept a row, search by name, print the list or jump to the table's entry screen. Each
' constructor stores the table name and criterion and lays out the fixed controls in NacrtajEkran.
' PopolniOdTabela then reads the table's setup from SITE1SIF and SITE11SI, builds the column list
' and the SQL text, and calls PopolniSoPodatoci, or PopolniOdDobienCmd for a command the caller
' supplies, to fill the grid. The parallel arrays sPolinja, sImeNsl and iDolz hold each column's
' field, header and width, and the selection and key handlers read them again later. After the
' form closes, the caller reads the picked code and name through Sifra, Ime and Odbrano, or the
' screen opened with F3 through NarednaForma.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Data
Partial Public Class frmMatic

    ''' <summary>
    ''' Grid origin inside the form. XOffDesnoPoGrid is the extra right margin added when the form
    ''' width is fitted to the columns at the end of PopolniOdTabela.
    ''' </summary>
    Dim XOffPocetokGrid As Integer = 10
    Dim YOffPocetokGrid As Integer = 10
    Dim XOffDesnoPoGrid As Integer = 40
    ''' <summary>
    ''' NacrtajEkran recomputes VisinaGrid as PocVisinaGrid plus PlusVisina. PocVisinaGrid is the
    ''' base height, and VisinaGrid is the height used for the grid and for placing the controls
    ''' below it.
    ''' </summary>
    Dim VisinaGrid As Integer = 350
    Dim PocVisinaGrid As Integer = 350
    Dim PlusVisina As Integer
    ''' <summary>
    ''' Shared by every instance. NajdiLocation and ForsirajMinLocation each advance it once per
    ''' call and wrap it from KonfMaxSledniFormi back to 1, so it counts forms laid out in sequence:
    ''' 1, 2, ..., 10, 1.
    ''' </summary>
    Shared KojPoRed As Integer = 0
    Shared KonfPocX As Integer = 200
    Shared KonfPocY As Integer = 70
    Shared KonfOffSlednaFormaX As Integer = 40
    Shared KonfOffSlednaFormaY As Integer = 40
    Shared KonfOffSlednaFormaXMin As Integer = 5
    Shared KonfOffSlednaFormaYMin As Integer = 5
    ''' <summary>
    ''' Vertical offsets in ForsirajMinLocation repeat every KonfMaxSledniFormiNadolu forms because
    ''' the slot index is taken modulo this value.
    ''' </summary>
    Shared KonfMaxSledniFormiNadolu As Integer = 5
    Shared KonfMaxSledniFormi As Integer = 10
    Dim GreskaProv As New ErrorProvider
    Dim WithEvents lsvMatic As NasLstEd
    ''' <summary>
    ''' One editor per grid column. Only index 0 exists until PopolniOdTabela knows the column
    ''' count; that editor gets focus once the list is shown.
    ''' </summary>
    Dim txtOpst(0) As OpstTextBox
    Dim WithEvents prKartKom As NorrelorKomintKart
    Dim WithEvents cmdOdiVoVert As New System.Windows.Forms.Button
    Dim WithEvents cmdPecati As New System.Windows.Forms.Button
    ''' <summary>
    ''' sKojSifr is the uppercased table name used in every comparison. sKojSifrOrig keeps the
    ''' caller's casing for Sifrovnici.UnicodePrebarDali.
    ''' </summary>
    Dim sKojSifr As String = ""
    Dim sKojSifrOrig As String = ""
    ''' <summary>
    ''' sKrit is usually a condition fragment placed right after a column name, such as " LIKE
    ''' 'A%'". A few tables in PopolniSoPodatoci instead compare a key to it with '='. When sSifIme
    ''' is "S", searches use the code column; any other value uses the name column.
    ''' </summary>
    Dim sKrit As String = ""
    Dim sSifIme As String = ""
    ''' <summary>
    ''' Parallel arrays indexed by grid column: field expression, width in characters and header
    ''' text. sVred is refilled for every data row before it is added to the grid.
    ''' </summary>
    Dim sPolinja() As String
    Dim iDolz() As Integer
    Dim sImeNsl() As String
    Dim sVred() As String
    ''' <summary>
    ''' Results of the accepted row, exposed through Odbrano, Sifra and Ime after the form closes.
    ''' They stay empty strings if the form closes without a row being accepted.
    ''' </summary>
    Dim sOdbrano As String = ""
    Dim bSifra As String = ""
    Dim bIme As String = ""
    ''' <summary>
    ''' Menu code passed to MeniAktSite.MeniAkt by F3 or the jump button. It comes from
    ''' SITE1SIF.KOD, or is built as "a-" plus the lowercased table name, e.g. "a-komint".
    ''' </summary>
    Dim KodZaAzur As String
    ''' <summary>
    ''' Row cap inserted into the generic SELECT TOP that is used when SITE1SIF gives no query text.
    ''' </summary>
    Dim iKolkuVrati As Integer = 1000
    Dim bNarednaForma As Form
    ''' <summary>
    ''' Set when the filter dialog is left with Escape; the five-argument constructor then skips
    ''' building the screen.
    ''' </summary>
    Dim DaliESC As Boolean = False
    Dim lblPrebar As New System.Windows.Forms.Label
    Dim lblPomosPrebar As New System.Windows.Forms.Label
    Dim WithEvents txtPrebar As New OpstTextBox
    ''' <summary>
    ''' sOpen starts as the SITE1SIF.sOpen code and is then replaced by the real SELECT text.
    ''' sOpenSite1 keeps the original code so PopolniSoPodatoci can pick the tail that matches it.
    ''' </summary>
    Dim sOpen As String = ""
    Dim sPrefix As String
    Dim sImeIme As String
    Dim sImeSif As String
    Dim sOpenSite1 As String
    ''' <summary>
    ''' Command from the third constructor. PopolniOdDobienCmd reads its result by column position,
    ''' so it must return the columns in the same order as the headers.
    ''' </summary>
    Dim DobienCmd As SqlClient.SqlCommand
    ''' <summary>
    ''' Font chosen for the data cells. It is reused by the print preview and by the search box when
    ''' that box gets focus.
    ''' </summary>
    Dim MojPPViewFont As System.Drawing.Font
    ''' <summary>
    ''' Extra filter from the caller or the filter dialog. Depending on the table it becomes an
    ''' equality on SIfra_Kup, P.Sifra_Gr, K.Sifra_Podg, Sifra_Reg or Sirina, or is split into two
    ''' one-character conditions for PATNICI; "ZB" also limits KATART rows to KategArt '1'.
    ''' </summary>
    Dim bSifKupKartFilt As String = ""

    ''' <summary>
    ''' Turns wOpcParam into an extra filter on sKrit when the table and the matching TekParam
    ''' switch agree. Only the first matching branch runs: KATART with both DM5 and TekGrPgrSys set
    ''' takes the DM5 branch and gets no subgroup condition.
    ''' </summary>
    Public Sub New(ByVal KojSifrarnik As String, ByVal Kriterium As String, ByVal PoSifraIme As String, ByVal wOpcParam As String, ByVal wSpecFiltPrasaj As Boolean)
        MyBase.New()

        sKojSifrOrig = KojSifrarnik
        sKojSifr = UCase(KojSifrarnik)
        sKrit = Kriterium
        sSifIme = PoSifraIme

        InitializeComponent()

        ' For KARTKOR, wSpecFiltPrasaj lets the user change the filter in a modal dialog first;
        ' Escape there sets DaliESC.
        If sKojSifr = "KARTKOR" AndAlso TekParam.NorrelorKomintZaKart = "D" Then
            bSifKupKartFilt = wOpcParam
            If wSpecFiltPrasaj = True Then
                PrikaziNorrelorKomint(sKrit)
            End If
            DodajVoUslString()
        ElseIf sKojSifr = "PATNICI" AndAlso (TekParam.DM5 = "D" OrElse TekParam.UpMalArt = True) Then
            bSifKupKartFilt = ObjVoStr(wOpcParam)
            NapraviUslStringPat(sKrit)
        ElseIf sKojSifr = "KATART" AndAlso TekParam.DM5 = "D" Then
            ' Only stores the filter. For KATART it is used later by the "ZB" checks in
            ' PopolniSoPodatoci.
            bSifKupKartFilt = ObjVoStr(wOpcParam)
        ElseIf sKojSifr = "PODGRUPI" AndAlso TekParam.TekGrSys = "D" Then
            bSifKupKartFilt = ObjVoStr(wOpcParam)
            DodajVoUslStringGr()
        ElseIf sKojSifr = "KOMINT" AndAlso TekParam.TekRegSys = "D" Then
            bSifKupKartFilt = ObjVoStr(wOpcParam)
            DodajVoUslStringReg()
        ElseIf sKojSifr = "KATART" AndAlso TekParam.TekGrPgrSys = "D" Then
            bSifKupKartFilt = ObjVoStr(wOpcParam)
            DodajVoUslStringPGr()
        ElseIf sKojSifr = "DRUGO2" AndAlso TekParam.AvtoDelPL = True Then
            bSifKupKartFilt = ObjVoStr(wOpcParam)
            DodajVoUslStringBrend()
        End If

        ' After Escape in the filter dialog, the buttons, the grid and the query are all skipped.
        If DaliESC = False Then
            NacrtajEkran()
            PopolniOdTabela("N")
        End If

    End Sub
    ''' <summary>
    ''' Plain constructor with no extra filter. The list comes from the table's own query, with
    ''' Kriterium applied to the code or name column that PoSifraIme chooses.
    ''' </summary>
    Public Sub New(ByVal KojSifrarnik As String, ByVal Kriterium As String, ByVal PoSifraIme As String)
        MyBase.New()

        sKojSifrOrig = KojSifrarnik
        sKojSifr = UCase(KojSifrarnik)
        sKrit = Kriterium
        sSifIme = PoSifraIme

        InitializeComponent()

        NacrtajEkran()
        PopolniOdTabela("N")

    End Sub
    ''' <summary>
    ''' Constructor for a command the caller has already built. Headers still come from the table
    ''' setup, but rows come from GotovCmd, and name search is the default.
    ''' </summary>
    Public Sub New(ByVal KojSifrarnik As String, ByVal GotovCmd As SqlClient.SqlCommand)
        MyBase.New()

        sKojSifrOrig = KojSifrarnik
        sKojSifr = UCase(KojSifrarnik)
        sKrit = ""
        sSifIme = "I"
        DobienCmd = GotovCmd

        InitializeComponent()

        NacrtajEkran()

        ' "D" selects the fixed KATART column set where it applies and the command-driven fill.
        PopolniOdTabela("D")

    End Sub
    ''' <summary>
    ''' Lays out the jump button, the print button, the search label and the search box under the
    ''' grid. The grid itself is created later in PopolniOdTabela, so only its height is fixed here.
    ''' </summary>
    Private Sub NacrtajEkran()

        ' Lets the form see F3, F6, Escape, F4 and keypad plus before the focused control. The
        ' KeyUp and KeyDown handlers rely on this.
        Me.KeyPreview = True

        NajdiLocation()

        ' These tables get a taller grid. KATART, for example, gives 350 + 200 = 550 pixels, a
        ' form height of 650, and controls below at y = 570.
        If sKojSifr = "KATART" OrElse sKojSifr = "KOMINT" OrElse sKojSifr = "KARTKOR" OrElse sKojSifr = "KATSERKLAS" Then
            PlusVisina = 200
        Else
            PlusVisina = 0
        End If
        VisinaGrid = PocVisinaGrid + PlusVisina

        Dim fontcmd As New Font(TekProm.fontTekNum, 10)

        Me.Size = New System.Drawing.Size(450, VisinaGrid + 100)
        ' Provisional caption; it is replaced by SITE1SIF.CIME when the setup row is found.
        Me.Text = resTek.GetStrRob(sKojSifr)

        GreskaProv.ContainerControl = Me

        With cmdOdiVoVert
            .Location = New System.Drawing.Point(100, VisinaGrid + YOffPocetokGrid + 10)
            .Size = New System.Drawing.Size(132, 48)
            .Text = resTek.GetStrRob("vovert")
            .Font = fontcmd
        End With
        With lblPrebar
            .Location = New System.Drawing.Point(246, VisinaGrid + YOffPocetokGrid + 14)
            .AutoSize = True
            .Font = fontcmd
            .Text = resTek.GetStrRob("m-poime")
        End With
        With lblPomosPrebar
            .Location = New System.Drawing.Point(246, VisinaGrid + YOffPocetokGrid + 34)
            .AutoSize = True
            .Font = fontcmd
            .Text = "(F6)"
        End With
        With txtPrebar
            .Location = New System.Drawing.Point(360, VisinaGrid + YOffPocetokGrid + 17)
            .Size = New System.Drawing.Size(100, 72)
            .Text = ""
            .Font = New Font(TekProm.fontTek, 11)
        End With
        With cmdPecati
            ' Sits left of the jump button, lined up with the search box, with a tinted background
            ' so it stands out.
            .Location = New System.Drawing.Point(cmdOdiVoVert.Left - 95, txtPrebar.Top - 7)
            .Size = New System.Drawing.Size(90, 48)
            .Text = resTek.GetString("p-pecati")
            .Font = fontcmd
            .Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
            .BackColor = Color.FromArgb(&HF7, &HD6, &HD6)
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {cmdOdiVoVert, lblPrebar, lblPomosPrebar, txtPrebar, cmdPecati})
        cmdOdiVoVert.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom

        ' Only the jump button is disabled for REKAPITULAR and SYS* tables; the F3 path in
        ' Preview_KeyUp is separate.
        If UCase(sKojSifr) = "REKAPITULAR" Or UCase(sKojSifr).StartsWith("SYS") Then
            cmdOdiVoVert.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Shows the filter dialog modally, seeded with the current filter, and keeps whatever code it
    ''' returns, trimmed.
    ''' </summary>
    Private Sub PrikaziNorrelorKomint(ByRef sKrit As String)

        prKartKom = New NorrelorKomintKart("", bSifKupKartFilt)
        prKartKom.ShowDialog()

        bSifKupKartFilt = prKartKom.SifraKupKart.Trim

    End Sub
    ''' <summary>
    ''' Builds the grid and its columns, then fills it. SoReader "D" means rows come from DobienCmd;
    ''' any other value runs the table's own query with sKrit. Any exception is shown in a message
    ''' box, and the form stays with whatever was built so far.
    ''' </summary>
    Private Sub PopolniOdTabela(ByVal SoReader As String)
        Dim Rdr As SqlClient.SqlDataReader
        Dim Postoi As Boolean
        Dim pred As Integer
        Dim Kraj1 As Integer
        Dim Kraj2 As Integer
        Dim Kraj3 As Integer
        Dim i, j As Integer
        Dim FontBukvi As Font
        Dim MojFont As Font
        Dim cmd As SqlClient.SqlCommand
        Dim Search As Integer
        Dim StrImeEden As String = Zemi.JazikEkr
        Dim staza As String
        Dim stazanopref As String

        MojFont = New Font(TekProm.fontTek, 11)
        FontBukvi = New Font(TekProm.fontTek, 11)

        ' Picks the cell font from the table and the parameters; tables not listed keep the
        ' default face at size 11.
        If sKojSifr = "KATART" Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
                FontBukvi = New Font(TekProm.fontTekLatYU, 10)
            ElseIf TekParam.P_KirLatImeArt = "L" OrElse (TekParam.ProdAvto = "D" AndAlso TekParam.PrefixForsSer <> "") Then
                FontBukvi = New Font(TekProm.fontTekNum, 10)
            End If
        ElseIf sKojSifr = "PODGRUPI" OrElse sKojSifr = "GRUPI" Then
            If TekParam.P_KirLatGrupi = "L" OrElse TekParam.DM5 = "D" Then
                FontBukvi = New Font(TekProm.fontTekNum, 10)
            End If
        ElseIf sKojSifr = "EDMERILIST" Then
            FontBukvi = New Font(TekProm.fontTekNum, 10)
        ElseIf sKojSifr = "KOMINT" Then
            If TekParam.P_KirLatImeKup = "L" Then
                FontBukvi = New Font(TekProm.fontTekNum, 10)
            End If
        ElseIf sKojSifr = "DRGPODEL" OrElse sKojSifr = "DRGPODEL1" Then
            FontBukvi = New Font(TekProm.fontTekNum, 11)
        ElseIf sKojSifr = "KATSERKLAS" Then
            FontBukvi = New Font(TekProm.fontTekNum, 10)
        ElseIf sKojSifr = "DIVIZII" Then
            Dim zpom As String
            zpom = TekParam.ZemiStr("Div_Prik_GrDiv")
            If zpom = "D" Then
                FontBukvi = New Font(TekProm.fontTekNum, 10)
            End If
        ElseIf Sifrovnici.UnicodePrebarDali(sKojSifrOrig) Then
            FontBukvi = New Font(TekProm.fontTekNum, 10)
        ElseIf sKojSifr = "KLIENTI" Then
            FontBukvi = New Font(TekProm.fontTekNum, 10)
        End If

        ' Saved before the DEKLART override below, so printing and the search box do not use that
        ' override.
        MojPPViewFont = FontBukvi

        Postoi = False
        cmd = New SqlClient.SqlCommand
        txtOpst(0) = New OpstTextBox
        If UCase(sKojSifr) = "DEKLART" Then
            FontBukvi = New Font(TekProm.fontTekLat, 11)
        End If
        ' The grid starts 400 pixels wide; the form is widened to fit the columns at the end of
        ' this method.
        lsvMatic = New NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid + 0, 400, VisinaGrid, Nothing, False, MojFont, FontBukvi)
        lsvMatic.TabIndex = 0
        With lsvMatic
            .GridLines = True
        End With

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                ' One setup row per table: query code, column prefix, name and code column names,
                ' caption and menu code. If no row matches, these stay at their defaults and the
                ' generic SELECT below is used.
                .CommandText = "SELECT * FROM SITE1SIF WHERE KIME = '" & UCase(sKojSifr) & "'"
                Rdr = .ExecuteReader
                If Rdr.Read Then
                    sOpen = ObjVoStr(Rdr("sOpen")).Trim
                    sPrefix = ObjVoStr(Rdr("prefix")).Trim
                    sImeIme = ObjVoStr(Rdr("CIIME"))
                    sImeSif = ObjVoStr(Rdr("KIIME"))
                    Me.Text = ObjVoStr(Rdr("CIME"))
                    KodZaAzur = ObjVoStr(Rdr("KOD")).Trim
                End If
                ' Closed before the next ExecuteReader because a connection allows only one open
                ' reader unless multiple active result sets are enabled.
                Rdr.Close()
                If sImeSif Is Nothing Then sImeSif = ""
                ' Keeps only the first code column: the text before the first comma, or the first
                ' 20 characters if there is no comma or the comma comes first. For example,
                ' "Sifra_Art,Drugo" gives "Sifra_Art".
                Search = sImeSif.IndexOf(",")
                If Search <= 0 Then
                    Search = Math.Min(20, sImeSif.Length)
                End If
                sImeSif = sImeSif.Substring(0, Search)
                sOpenSite1 = sOpen

                If KodZaAzur = "" Then
                    KodZaAzur = "a-" & LCase(sKojSifr)
                End If

                ' Room for 31 columns; the arrays are trimmed to the real count once j is known.
                ReDim sPolinja(30)
                ReDim iDolz(30)
                ReDim sImeNsl(30)
                ' KATART can get a hard-coded query chosen by parameters and by the sOpen code.
                ' Each select list must stay matched with the GROUP BY built for the same case in
                ' PopolniSoPodatoci, because SQL Server rejects non-aggregated columns that are
                ' missing from GROUP BY.
                If UCase(sKojSifr) = "KATART" Then
                    If TekParam.SifAvtoDel = "D" Then
                        '--- OVA MORA DA E PRVA IF KLAUZULA OBAVEZNO
                        If TekParam.OEMDali = True Then
                            sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra___________, K.IMEART AS Ime_na_artikal______________________, P.Ime_Podg Podgrupa___, SUM(Z.VLEZ-Z.IZLEZ) AS Zal_, K.DogCena AS Cena, B.Ime_2 AS Brend_, A.Nom AS Vozilo___________________ " & _
                            "FROM KatArt K LEFT OUTER JOIN Podgrupi P ON K.Sifra_Podg = P.Sifra_Podg LEFT OUTER JOIN AbarKod A ON K.Sifra_Art = A.Sifra_Art LEFT OUTER JOIN Drugo2 B ON A.Drugo2 = B.Sifra_2 LEFT OUTER JOIN Lanvenex Z ON K.Sifra_Art = Z.Sifra_Art AND Z.Sifra_OE = 1"
                        Else
                            sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra____, K.IMEART AS Ime_na_artikal___, P.Ime_Podg Podgrupa________, SUM(Z.VLEZ-Z.IZLEZ) AS Zal_, K.DogCena AS Cena, B.Ime_2 AS Brend_, A.Nom AS Vozilo___________________ " & _
                            "FROM KatArt K LEFT OUTER JOIN Podgrupi P ON K.Sifra_Podg = P.Sifra_Podg LEFT OUTER JOIN AbarKod A ON K.Sifra_Art = A.Sifra_Art LEFT OUTER JOIN Drugo2 B ON A.Drugo2 = B.Sifra_2 LEFT OUTER JOIN Lanvenex Z ON K.Sifra_Art = Z.Sifra_Art AND Z.Sifra_OE = 1"
                        End If
                        '--- OVA MORA DA E PRVA IF KLAUZULA OBAVEZNO
                    ElseIf TekParam.ProdAvto = "D" AndAlso TekParam.PrefixForsSer <> "" Then
                        ' A DOM code takes stock and price from Sifra_OE 1. Other codes take stock
                        ' from Sifra_OE 9 and show both catalogue prices.
                        If sOpen.StartsWith("DOM") Then
                            sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra_____, P.Ime_5 AS Model_____, K.IMEART AS Ime_na_artikal_________, K.EDMERA AS Ed, sum(S.Vlez-S.Izlez) AS Sost___, S.CENA AS Cena_____, V.BrSasija AS Identif_br_sasija " &
                            "FROM KATART K INNER JOIN TARIFI T ON K.SIFRA_TAR = T.SIFRA_TAR LEFT OUTER JOIN VOZILA V ON K.SIFRA_ART = V.SIFRA_ART LEFT OUTER JOIN Drugo5 P ON P.Sifra_5 = K.Drugo5 LEFT OUTER JOIN Lanvenex S on S.Sifra_Art = K.Sifra_Art and S.Sifra_Oe = 1 "
                        Else
                            sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra_____, P.Ime_5 AS Model_____, K.IMEART AS Ime_na_artikal_________, K.EDMERA AS Ed, sum(S.Vlez-S.Izlez) AS Sost9, K.DOGCENA AS Gol_cena, K.MALCENA AS Mal_cena, V.BrSasija AS Identif_br_sasija " &
                           "FROM KATART K INNER JOIN TARIFI T ON K.SIFRA_TAR = T.SIFRA_TAR LEFT OUTER JOIN VOZILA V ON K.SIFRA_ART = V.SIFRA_ART LEFT OUTER JOIN Drugo5 P ON P.Sifra_5 = K.Drugo5 LEFT OUTER JOIN Lanvenex S on S.Sifra_Art = K.Sifra_Art and S.Sifra_Oe = 9 "
                        End If
                    ElseIf sOpen.Trim = "ANI" Then
                        sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra, K.IMEART AS Ime_na_artikal_________, K.EDMERA AS EdM, T.PROCOSN AS DDV_, SUM(Z.VLEZ-Z.IZLEZ) AS Zaliha, K.NABAVNA AS Nab_cena, K.DOGCENA AS Gol_cena, K.MALCENA AS Mal_cena  " & _
                        "FROM KatArt K INNER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar LEFT OUTER JOIN Lanvenex Z ON K.Sifra_Art = Z.Sifra_Art AND Z.Sifra_OE IN (100, 102, 301) "
                    ElseIf sOpen.Trim = "" Then
                        sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra, K.IMEART AS Ime_na_artikal_________, K.EDMERA AS EdM, T.PROCOSN AS DDV_, SUM(Z.VLEZ-Z.IZLEZ) AS Zaliha, K.NABAVNA AS Nab_cena, K.DOGCENA AS Gol_cena, C.CENA AS Mal_cena  " & _
                        "FROM KatArt K INNER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar LEFT OUTER JOIN CenGrOrg C ON C.Sifra_Art=K.Sifra_Art AND Sif_GrOrg='VELES' LEFT OUTER JOIN Lanvenex Z ON K.Sifra_Art = Z.Sifra_Art AND Z.Sifra_OE IN (100, 102, 301) "
                    ElseIf sOpen.Trim.StartsWith("CALNOREL") Then
                        sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra, K.IMEART AS Ime_na_artikal____________, K.EDMERA AS EdM, T.PROCOSN AS DDV_, SUM(Z.VLEZ-Z.IZLEZ) AS Zaliha, K.DOGCENA AS ZA_VEDNAS, K.MALCENA AS ODLO@ENO, K.GOTCENA AS CENA3____"
                        If sOpenSite1 = "PKBZN" Then
                            sOpen &= ", K.NABAVNA AS Nabavna_"
                        End If
                        sOpen &= " FROM KatArt K INNER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar " & _
                        "LEFT OUTER JOIN Lanvenex Z ON K.Sifra_Art = Z.Sifra_Art AND Z.Sifra_OE IN (2,3,6,5,31,16) "
                    ElseIf sOpen.Trim.StartsWith("VIN") Then
                        ' Text after "VIN" becomes the Sifra_OE list, so "VIN2,3" gives IN (2,3);
                        ' a bare "VIN" uses 100.
                        staza = "100"
                        If sOpen.Trim.Length > 3 Then
                            staza = sOpen.Substring(3, sOpen.Trim.Length - 3)
                        End If
                        sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra, K.IMEART AS Ime_na_artikal___________________, K.EDMERA AS EdM, T.PROCOSN AS DDV_, SUM(Z.VLEZ-Z.IZLEZ) AS Zaliha, K.DOGCENA AS Golem_C_, K.MALCENA AS ODLO@ENO, K.GOTCENA AS Prodavnici, K.NABAVNA AS Nabavna_ " & _
                        "FROM KatArt K INNER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar " & _
                        "LEFT OUTER JOIN Lanvenex Z ON K.Sifra_Art = Z.Sifra_Art AND Z.Sifra_OE IN (" & staza & ") "
                    ElseIf sOpen.Trim.StartsWith("ZAL") OrElse sOpen.Trim.StartsWith("Z2C") OrElse sOpen.Trim.StartsWith("Z3C") _
                        OrElse sOpen.Trim.StartsWith("ZAD") OrElse sOpen.Trim.StartsWith("ZAZ") OrElse sOpen.Trim.StartsWith("ZNP") _
                        OrElse sOpen.Trim.StartsWith("Z7C") Then
                        ' Same suffix rule as VIN, but DefOrg overrides it when OrgNezavis is "D".
                        ' An empty list leaves the Lanvenex join unrestricted, so stock is summed
                        ' over every Sifra_OE.
                        stazanopref = ""
                        If sOpen.Trim.Length > 3 Then
                            stazanopref = sOpen.Substring(3, sOpen.Trim.Length - 3)
                        End If
                        If TekParam.OrgNezavis = "D" AndAlso TekParam.DefOrg <> "" Then
                            stazanopref = TekParam.DefOrg
                        End If
                        ' Alternate aliases are used when the screen language is "AL"; only the
                        ' header text changes, and the selected fields stay the same.
                        If StrImeEden = "AL" Then
                            sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Shifra____, K.IMEART AS Emri_________________, "
                        Else
                            sOpen = "SELECT TOP 1000 K.SIFRA_ART AS Sifra____, K.IMEART AS Ime_na_artikal__________, "
                        End If
                        ' Z3C and Z7C add the supplier name, which needs the Komint join that is
                        ' appended after the FROM below.
                        If sOpenSite1.Trim.StartsWith("Z3C") OrElse sOpenSite1.Trim.StartsWith("Z7C") Then
                            sOpen &= "Dob.IMEKUP AS Dobavuv__, "
                        End If
                        If StrImeEden = "AL" Then
                            sOpen &= "K.EDMERA AS Nj_M, T.PROCOSN AS TVSH, SUM(Z.VLEZ-Z.IZLEZ) AS Stoqet"
                        Else
                            sOpen &= "K.EDMERA AS EdM, T.PROCOSN AS DDV_, SUM(Z.VLEZ-Z.IZLEZ) AS Zaliha"
                        End If
                        If sOpenSite1.Trim.StartsWith("Z2C") Then
                            sOpen &= ", K.DOGCENA AS Gol_cena, K.MALCENA AS Mal_cena, K.IMAKOMERC AS Pakuv "
                        ElseIf sOpenSite1.Trim.StartsWith("Z3C") Then
                            sOpen &= ", K.DOGCENA AS CenaTT, K.MALCENA AS Magacini, K.GotCena AS Komerc, K.IMAKOMERC AS Pakuv "
                        ElseIf sOpenSite1.Trim.StartsWith("Z7C") Then
                            sOpen &= ", K.DOGCENA AS Gol_cena, K.MALCENA AS Mal_cena, K.GotCena AS Got_cena, K.IMAKOMERC AS Pakuv "
                        ElseIf sOpenSite1.Trim.StartsWith("ZAD") Then
                            sOpen &= ", Z.CENA AS CenaKat, K.IMAKOMERC AS Pakuv, K.Nom AS BarKod____________ "
                        ElseIf sOpenSite1.Trim.StartsWith("ZNP") Then 'ZConeP
                            sOpen &= ", Z.CENA AS Prod_Cena, K.NABAVNA AS Nabavna, K.Nom AS BarKod____________ "
                        ElseIf sOpenSite1.Trim.StartsWith("ZAZ") Then 'ZACena
                            If StrImeEden = "AL" Then
                                sOpen &= ", Z.CENA AS Cmimi_shitjes "
                            Else
                                sOpen &= ", Z.CENA AS Prod_Cena "
                            End If
                        End If
                        sOpen &= " FROM KatArt K INNER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar " & _
                        "LEFT OUTER JOIN Lanvenex Z ON K.Sifra_Art = Z.Sifra_Art "
                        If stazanopref <> "" Then
                            sOpen &= "AND Z.Sifra_OE IN (" & stazanopref & ") "
                        End If
                        If sOpenSite1.Trim.StartsWith("Z3C") OrElse sOpenSite1.Trim.StartsWith("Z7C") Then
                            sOpen &= " Left Outer Join Komint Dob On Dob.Sifra_Kup=K.Kto "
                        End If
                    End If
                End If
                ' j ends each branch below as the index of the last column defined; it stays -1 if
                ' nothing is defined.
                j = -1

                ' Fixed columns are used only for a caller-supplied KATART command when
                ' Tip_DozvOrgArt is empty. Here sPolinja holds plain field names for that command
                ' rather than expressions parsed from sOpen.
                If UCase(sKojSifr) = "KATART" AndAlso SoReader = "D" AndAlso TekParam.Tip_DozvOrgArt.Trim = "" Then
                    If TekParam.ProdAvto = "D" Then
                        If TekParam.AutoAuto = True Then
                            If Zemi.JazikEkr = "AL" Then
                                sImeNsl(0) = "Shifra"
                            Else
                                sImeNsl(0) = "[ifra"
                            End If
                            sPolinja(0) = "Sifra_Art"
                            iDolz(0) = 13
                            If Zemi.JazikEkr = "AL" Then
                                sImeNsl(1) = "Emri"
                            Else
                                sImeNsl(1) = "Ime"
                            End If
                            sPolinja(1) = "ImeArt"
                            iDolz(1) = 25
                            If Zemi.JazikEkr = "AL" Then
                                sImeNsl(2) = "Targa"
                            Else
                                sImeNsl(2) = "Registracija"
                            End If
                            sPolinja(2) = "Registracija"
                            iDolz(2) = 12

                            If Zemi.JazikEkr = "AL" Then
                                sImeNsl(3) = "Nr.i karoserise"
                            Else
                                sImeNsl(3) = "Broj na {asija"
                            End If
                            sPolinja(3) = "BrSasija"
                            iDolz(3) = 17

                            If Zemi.JazikEkr = "AL" Then
                                sImeNsl(4) = "Nr.motorit"
                            Else
                                sImeNsl(4) = "Broj na motor"
                            End If
                            sPolinja(4) = "BrMotor"
                            iDolz(4) = 17

                            j = 4
                        Else
                            sPolinja(0) = "Sifra_Art"
                            sImeNsl(0) = "[ifra"
                            iDolz(0) = 10

                            sPolinja(1) = "ImeArt"
                            sImeNsl(1) = "Ime"
                            iDolz(1) = 30

                            sPolinja(2) = "EdMera"
                            sImeNsl(2) = "Ed.mera"
                            iDolz(2) = 8
                            sPolinja(3) = "BrSasija"
                            sImeNsl(3) = "Broj na [asija"
                            iDolz(3) = 25

                            sPolinja(4) = "BrMotor"
                            sImeNsl(4) = "Broj na motor"
                            iDolz(4) = 25

                            j = 4

                        End If
                    Else

                        ' Without ProdAvto, the caller's command must return these seven columns
                        ' in this order, because rows are read by position.
                        sPolinja(0) = "Sifra_Art"
                        sImeNsl(0) = "[ifra"
                        iDolz(0) = 10

                        sPolinja(1) = "ImeArt"
                        sImeNsl(1) = "Ime"
                        iDolz(1) = 30

                        sPolinja(2) = "Podgrupa"
                        sImeNsl(2) = "Podgrupa"
                        iDolz(2) = 15

                        sPolinja(3) = "Zaliha"
                        sImeNsl(3) = "Zaliha"
                        iDolz(3) = 8

                        sPolinja(4) = "DogCena"
                        sImeNsl(4) = TekParam.CenaNaslov1
                        iDolz(4) = 8

                        sPolinja(5) = "Brend"
                        sImeNsl(5) = "Brend"
                        iDolz(5) = 15

                        sPolinja(6) = "Nom"
                        sImeNsl(6) = "Barkod"
                        iDolz(6) = 12

                        j = 6
                    End If
                Else
                    ' With no query code, all columns of the table are selected. Headers, field
                    ' names and widths come from SITE11SI in REDICA order.
                    If Trim(sOpen) = "" Then
                        sOpen = "SELECT TOP " & iKolkuVrati & " * FROM " & sKojSifr

                        .CommandText = "SELECT * FROM SITE11SI WHERE KPIME = '" & UCase(sKojSifr) & "' ORDER BY REDICA"
                        Rdr = .ExecuteReader
                        Do While Rdr.Read
                            j += 1
                            sPolinja(j) = Convert.ToString(Rdr("KIME"))
                            sImeNsl(j) = Convert.ToString(Rdr("CIME"))
                            iDolz(j) = Convert.ToInt32(Rdr("vkdolz"))
                        Loop
                        Rdr.Close()
                    Else
                        ' Parses the select list of sOpen into columns. pred starts at the space
                        ' before the first column: 7 after "SELECT", or 16 after "SELECT TOP 1000"
                        ' for the tables whose query text has that prefix.
                        pred = 7
                        If UCase(sKojSifr) = "KATART" OrElse UCase(sKojSifr) = "KARTKOR" OrElse _
                        UCase(sKojSifr) = "DNEVNIK" Then
                            pred = 16
                        End If
                        ' Each pass works on the text from pred onward. For " K.SIFRA_ART AS
                        ' Sifra, ...", Search is the comma at 22 and Kraj1 and Kraj3 are the space
                        ' at 13. That gives the field "K.SIFRA_ART", the header " Sifra" and width
                        ' 6, and pred then moves just past the comma.
                        Do While pred < Len(sOpen)
                            Search = InStr(Mid(sOpen, pred), ",")
                            Kraj2 = InStr(Mid(sOpen, pred), " FROM")
                            ' The last column is the one followed by " FROM" before any comma;
                            ' Postoi ends the loop once it is stored. A "$$$" in the query text is
                            ' not seen as a separator here.
                            If Search <= 0 Or Kraj2 < Search Then
                                Search = InStr(Mid(sOpen, pred), " FROM")
                                Postoi = True
                            End If
                            Kraj1 = InStr(2, Mid(sOpen, pred), " ")
                            Kraj3 = InStr(3, Mid(sOpen, pred), " ")
                            If Kraj3 > Search Then
                                Kraj3 = Search
                            End If
                            j += 1

                            sImeNsl(j) = Replace(Mid(Mid(sOpen, pred), Kraj1, Search - Kraj1), "AS ", "")
                            sPolinja(j) = Mid(Mid(sOpen, pred), 2, Kraj3 - 2)
                            ' The width is the alias length plus the leading space, so trailing
                            ' underscores in an alias widen its column: "Ime_na_artikal_________"
                            ' gives 24.
                            iDolz(j) = Len(sImeNsl(j))
                            pred = pred + Search
                            If Postoi Then
                                Exit Do
                            End If

                        Loop

                    End If

                End If

                ' The arrays shrink to the j+1 columns found. txtOpst keeps its first editor and
                ' gets new ones for indexes 1 to j.
                ReDim Preserve sPolinja(j)
                ReDim Preserve iDolz(j)
                ReDim Preserve sImeNsl(j)
                ReDim Preserve txtOpst(j)
                For i = 1 To j
                    txtOpst(i) = New OpstTextBox
                Next


                lsvMatic.PocniCrtanje()

                ' Cleans up each header: trims it, rewrites the "Sifra" and "SIFRA" spellings,
                ' shows DDV_ as "ddv%", applies the custom KATART price titles, and finally turns
                ' underscores into spaces.
                For j = 0 To UBound(sImeNsl)

                    sImeNsl(j) = Trim(sImeNsl(j))
                    If InStr(UCase(sImeNsl(j)), "SIFRA") > 0 Then
                        sImeNsl(j) = Replace(sImeNsl(j), "Sifra", "[ifra")
                        sImeNsl(j) = Replace(sImeNsl(j), "SIFRA", "[IFRA")
                    ElseIf sImeNsl(j) = "DDV_" Then
                        sImeNsl(j) = "ddv%"
                    End If

                    If UCase(sKojSifr) = "KATART" Then
                        If sImeNsl(j) = "Gol_cena" AndAlso TekParam.CenaNaslov1 <> "" Then
                            sImeNsl(j) = TekParam.CenaNaslov1
                        End If
                        If sImeNsl(j) = "Mal_cena" AndAlso TekParam.CenaNaslov2 <> "" Then
                            sImeNsl(j) = TekParam.CenaNaslov2
                        End If
                        If sImeNsl(j) = "Got_cena" AndAlso TekParam.CenaNaslov3 <> "" Then
                            sImeNsl(j) = TekParam.CenaNaslov3
                        End If
                        ' The purchase price column gets zero width when PrikNabCena is "N"; the
                        ' field stays in the query.
                        If UCase(sPolinja(j)) = "K.NABAVNA" AndAlso PrikNabCena = "N" Then
                            iDolz(j) = 0
                        End If
                    End If
                    sImeNsl(j) = Replace(sImeNsl(j), "_", " ")
                    lsvMatic.DodajKolonaSirChar(sPolinja(j), sImeNsl(j), txtOpst(j), iDolz(j), False, Nothing)
                Next
                ' Accepting a row reads columns 0 and 1, so a list with fewer than two columns is
                ' rejected; the catch below shows the message.
                If lsvMatic.BrojNaKoloni < 2 Then
                    Throw New Exception("Tabelata nema niedna kolona")
                End If
                If SoReader = "D" Then
                    PopolniOdDobienCmd()
                Else
                    PopolniSoPodatoci(sKrit)
                End If
                Me.Controls.Add(lsvMatic)
                For i = 0 To UBound(txtOpst)
                    Me.Controls.Add(txtOpst(i))
                Next

                lsvMatic.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom

                ' The form width follows the columns: 620 pixels of columns give 620 + 10 + 40 =
                ' 670, and anything under 500 is raised to 500.
                j = lsvMatic.SirinaPoKoloni + XOffPocetokGrid + XOffDesnoPoGrid
                If j < 500 Then j = 500
                Me.Width = j

                Me.ActiveControl = txtOpst(0)

            End With
        Catch ex As Exception
            ' Any failure in setup or the query lands here. The reader is closed so the shared
            ' connection can open another one.
            MessageBox.Show(ex.GetBaseException().ToString + " " + ex.Message)
            If Rdr IsNot Nothing AndAlso Not Rdr.IsClosed Then
                Rdr.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' KARTKOR filter: adds an SIfra_Kup equality to sKrit, with quotes doubled. An empty sKrit
    ''' first becomes " LIKE '%'" so the text still follows a column name; filter 12 gives " LIKE
    ''' '%' and SIfra_Kup = '12'".
    ''' </summary>
    Private Sub DodajVoUslString()

        If bSifKupKartFilt <> "" Then
            If sKrit = "" Then
                sKrit = " LIKE '%'"
            End If
            sKrit = sKrit & " and SIfra_Kup = '" & Replace(bSifKupKartFilt, "'", "''") & "'"
        End If
    End Sub
    ''' <summary>
    ''' Same as DodajVoUslString but for P.Sifra_Gr. A code search (sSifIme "S") also drops the
    ''' caller's criterion, leaving only the group filter.
    ''' </summary>
    Private Sub DodajVoUslStringGr()

        If bSifKupKartFilt <> "" Then
            If sSifIme = "S" OrElse sKrit = "" Then
                sKrit = " LIKE '%'"
            End If
            sKrit = sKrit & " and P.Sifra_Gr = '" & Replace(bSifKupKartFilt, "'", "''") & "'"
        End If
    End Sub
    ''' <summary>
    ''' Subgroup variant: a K.Sifra_Podg equality, with the same reset rule as DodajVoUslStringGr.
    ''' </summary>
    Private Sub DodajVoUslStringPGr()
        If bSifKupKartFilt <> "" Then
            If sSifIme = "S" OrElse sKrit = "" Then
                sKrit = " LIKE '%'"
            End If
            sKrit = sKrit & " and K.Sifra_Podg = '" & Replace(bSifKupKartFilt, "'", "''") & "'"
        End If
    End Sub
    ''' <summary>
    ''' Region variant: a Sifra_Reg equality, with the same reset rule as DodajVoUslStringGr.
    ''' </summary>
    Private Sub DodajVoUslStringReg()

        If bSifKupKartFilt <> "" Then
            If sSifIme = "S" OrElse sKrit = "" Then
                sKrit = " LIKE '%'"
            End If
            sKrit = sKrit & " and Sifra_Reg = '" & Replace(bSifKupKartFilt, "'", "''") & "'"
        End If
    End Sub

    ''' <summary>
    ''' Replaces the criterion entirely. The first character of the filter must match Dali_Man and
    ''' the second kade_rab, so "AB" gives " LIKE '%' and Dali_Man = 'A' and kade_rab = 'B'". A
    ''' filter shorter than two characters leaves sKrit as passed.
    ''' </summary>
    Private Sub NapraviUslStringPat(ByRef sKrit As String)

        If bSifKupKartFilt <> "" AndAlso bSifKupKartFilt.Length >= 2 Then
            sKrit = " LIKE '%'"
            sKrit = sKrit & " and Dali_Man = '" & Replace(bSifKupKartFilt.Substring(0, 1), "'", "''") & "'"
            sKrit = sKrit & " and kade_rab = '" & Replace(bSifKupKartFilt.Substring(1, 1), "'", "''") & "'"
        End If

    End Sub
    ''' <summary>
    ''' Brand variant: an equality on Sirina, with the same reset rule as DodajVoUslStringGr.
    ''' </summary>
    Private Sub DodajVoUslStringBrend()

        If bSifKupKartFilt <> "" Then
            If sSifIme = "S" OrElse sKrit = "" Then
                sKrit = " LIKE '%'"
            End If
            sKrit = sKrit & " and Sirina = '" & Replace(bSifKupKartFilt, "'", "''") & "'"
        End If
    End Sub

    ''' <summary>
    ''' Runs sOpen plus a WHERE, GROUP BY and ORDER BY tail chosen by table and sOpenSite1, then
    ''' adds each row to the grid. Uslov is a fragment placed directly after a column name. When it
    ''' is empty, or the table is SYS*, only an unfiltered tail is added.
    ''' </summary>
    Private Sub PopolniSoPodatoci(ByVal Uslov As String)

        Dim pomocna As String
        Dim cmd As New SqlClient.SqlCommand
        Dim j As Integer
        Dim rdr As SqlClient.SqlDataReader
        Dim sOstatok As String = ""

        ' With DM5 on, a code search ignores the criterion for every table except KATART and a
        ' filtered PATNICI list, so the whole list is loaded.
        If sSifIme = "S" AndAlso TekParam.DM5 = "D" AndAlso sKojSifr.ToUpper <> "KATART" AndAlso (sKojSifr.ToUpper <> "PATNICI" OrElse ObjVoStr(bSifKupKartFilt).Trim = "") Then
            Uslov = ""
        End If

        With cmd
            If Uslov <> "" AndAlso Not UCase(sKojSifr).StartsWith("SYS") Then

                ' Escapes "[" for LIKE, where it would start a character set. A leading "*" typed
                ' by the user becomes the SQL wildcard.
                Uslov = Replace(Uslov, "[", "[[]")
                Uslov = Replace(Uslov, "LIKE '*", "LIKE '%")
                Uslov = Replace(Uslov, "LIKE N'*", "LIKE N'%")
                If UCase(sKojSifr) = "KATART" Then
                    If TekParam.SifAvtoDel = "D" Then

                        ' With AutoPrebar, a pattern starting with "/" searches the name column
                        ' with a leading wildcard, so "/abc" becomes LIKE '%abc%'. Any other
                        ' pattern searches the code column. Both cases are ordered by name.
                        If TekParam.AutoPrebar = "D" Then
                            If Uslov.IndexOf("LIKE '/") >= 0 OrElse Uslov.IndexOf("LIKE N'/") >= 0 Then
                                Uslov = Replace(Uslov, "LIKE '/", "LIKE '%")
                                Uslov = Replace(Uslov, "LIKE N'/", "LIKE N'%")
                                sOstatok = " WHERE " & sPrefix & sImeIme & Uslov & " GROUP BY K.SIFRA_ART, K.IMEART, P.Ime_Podg, K.DogCena, B.Ime_2, A.Nom ORDER BY " & sImeIme
                            Else
                                sOstatok = " WHERE " & sPrefix & sImeSif & Uslov & " GROUP BY K.SIFRA_ART, K.IMEART, P.Ime_Podg, K.DogCena, B.Ime_2, A.Nom ORDER BY " & sImeIme
                            End If
                        Else
                            If TekParam.OEMDali = True Then
                                sOstatok = " WHERE " & sImeIme & Uslov & " GROUP BY K.SIFRA_ART, K.IMEART, P.Ime_Podg, K.DogCena, B.Ime_2, A.Nom ORDER BY " & sImeIme
                            Else
                                sOstatok = " WHERE " & sImeIme & Uslov & " GROUP BY K.SIFRA_ART, K.IMEART, P.Ime_Podg, K.DogCena, B.Ime_2, A.Nom ORDER BY " & sImeIme
                            End If
                        End If

                    ElseIf TekParam.ProdAvto = "D" AndAlso TekParam.PrefixForsSer <> "" Then
                        If sOpenSite1.StartsWith("DOM") Then
                            If sSifIme = "S" Then
                                sOstatok = " WHERE K." & sImeSif & Uslov
                            Else
                                sOstatok = " WHERE " & sImeIme & Uslov
                            End If
                            sOstatok &= " GROUP BY K.SIFRA_ART, P.Ime_5, K.IMEART, K.EdMera, K.DogCena, K.MalCena, V.BrSasija, V.BrMotor, S.Cena  ORDER BY " & sImeIme
                        Else
                            sOstatok = " WHERE " & sImeIme & Uslov & " GROUP BY K.SIFRA_ART, P.Ime_5, K.IMEART, K.EdMera, K.DogCena, K.MalCena, V.BrSasija, V.BrMotor ORDER BY " & sImeIme
                        End If
                    ElseIf sOpenSite1 = "" And sOpen <> "" Then
                        ' These query codes sort by stock, largest first, rather than by name.
                        sOstatok = " WHERE " & sImeIme & Uslov & " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.Nabavna , K.DogCena, C.Cena ORDER BY Zaliha Desc"
                    ElseIf sOpenSite1.StartsWith("ANI") And sOpen <> "" Then
                        sOstatok = " WHERE " & sImeIme & Uslov & " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.Nabavna , K.DogCena, K.MalCena ORDER BY Zaliha Desc"
                    ElseIf sOpenSite1.StartsWith("CALNOREL") And sOpen <> "" Then
                        sOstatok = " WHERE " & sImeIme & Uslov & " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.DogCena, K.MalCena, K.GotCena"
                        If sOpenSite1 = "PKBZN" Then
                            sOstatok &= ", K.Nabavna ORDER BY Zaliha Desc"
                        ElseIf sOpenSite1 = "PKBZ" Then
                            sOstatok &= " ORDER BY Zaliha Desc"
                        Else
                            sOstatok &= " ORDER BY " & sImeIme & " Asc, Zaliha Desc"
                        End If
                    ElseIf sOpenSite1.StartsWith("VIN") And sOpen <> "" Then
                        sOstatok = " WHERE " & sImeIme & Uslov & " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.DogCena, K.MalCena, K.GotCena, K.Nabavna ORDER BY Zaliha Desc"
                    ElseIf sOpenSite1.StartsWith("ZAL") OrElse sOpenSite1.Trim.StartsWith("Z2C") OrElse sOpenSite1.Trim.StartsWith("Z3C") _
                       OrElse sOpenSite1.Trim.StartsWith("ZAD") OrElse sOpenSite1.Trim.StartsWith("ZAZ") OrElse sOpenSite1.Trim.StartsWith("ZNP") _
                        OrElse sOpenSite1.Trim.StartsWith("Z7C") Then
                        ' For Z-family codes, a code search filters on the code column with the K.
                        ' prefix, and a name search filters on the name column. The grouped
                        ' columns grow by the same suffix rules as the select in PopolniOdTabela.
                        If sSifIme = "S" Then
                            sOstatok = " WHERE K." & sImeSif & Uslov
                        Else
                            sOstatok = " WHERE " & sImeIme & Uslov
                        End If
                        sOstatok &= " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn "
                        If sOpenSite1.Trim.StartsWith("Z2C") Then
                            sOstatok &= ", K.DogCena, K.MalCena, K.ImaKomerc "
                        ElseIf sOpenSite1.Trim.StartsWith("Z3C") OrElse sOpenSite1.Trim.StartsWith("Z7C") Then
                            sOstatok &= ", K.DogCena, K.MalCena, K.GotCena, K.ImaKomerc, Dob.IMEKUP "
                        ElseIf sOpenSite1.Trim.StartsWith("ZAD") Then
                            sOstatok &= ", Z.Cena, K.ImaKomerc, K.Nom "
                        ElseIf sOpenSite1.Trim.StartsWith("ZNP") Then
                            sOstatok &= ", Z.Cena, K.Nabavna, K.Nom "
                        ElseIf sOpenSite1.Trim.StartsWith("ZAZ") Then
                            sOstatok &= ", Z.Cena "
                        End If
                        If sSifIme = "S" Then
                            sOstatok &= " ORDER BY K.Sifra_Art Asc"
                        Else
                            sOstatok &= " ORDER BY " & sImeIme & " Asc"
                        End If

                    ElseIf ObjVoStr(bSifKupKartFilt) = "ZB" Then
                        If sSifIme = "S" Then
                            sOstatok = " WHERE KategArt = '1' and " & sPrefix & sImeSif & Uslov & " ORDER BY " & sPrefix & sImeSif
                        Else
                            sOstatok = " WHERE KategArt = '1' and " & sPrefix & sImeIme & Uslov & " ORDER BY " & sPrefix & sImeIme
                        End If
                    Else
                        If sSifIme = "S" Then
                            sOstatok = " WHERE " & sPrefix & sImeSif & Uslov & " ORDER BY " & sPrefix & sImeSif
                        Else
                            sOstatok = " WHERE " & sPrefix & sImeIme & Uslov & " ORDER BY " & sPrefix & sImeIme
                        End If
                    End If
                ElseIf UCase(sKojSifr) = "KOBJEKTI" Then
                    sOstatok = " WHERE Sifra_Kup = " & sKrit
                ElseIf UCase(sKojSifr) = "DEKLART" Then
                    sOstatok = " WHERE Sifra_Art = " & sKrit
                ElseIf UCase(sKojSifr) = "DEKLARTKUPUVACI" Then
                    ' sKrit of the form "art*=kup" is split in two, so "123*=45" filters
                    ' D.Sifra_Art = 123 and DK.Sifra_Kup = 45. Without "*=" after the first
                    ' character, only the article is used.
                    Dim wPoz As Integer = sKrit.IndexOf("*=")
                    Dim wArt As String = sKrit
                    Dim wKrit As String = ""
                    If wPoz > 0 Then
                        wArt = sKrit.Substring(0, wPoz)
                        wKrit = sKrit.Substring(wPoz + 2)
                    End If
                    sOstatok = " WHERE D.Sifra_Art = " & wArt
                    If wKrit.Trim <> "" Then
                        sOstatok = sOstatok & " AND DK.Sifra_Kup = " & wKrit
                    End If
                ElseIf UCase(sKojSifr) = "WHMLOKACIJA" OrElse UCase(sKojSifr) = "WHMSEKCIJA" Then
                    sOstatok = " WHERE Sifra_Oe = " & sKrit
                ElseIf UCase(sKojSifr) = "KATPAKUV" Then
                    sOstatok = " WHERE Sifra_Art = " & sKrit
                ElseIf UCase(sKojSifr) = "TIPAKTIV" Then
                    sOstatok = " WHERE Tip_Akt = " & sKrit
                ElseIf UCase(sKojSifr) = "KLIENTI" Then
                    ' A name search on KLIENTI also matches the PREZIMEKLIENT column with the same
                    ' pattern.
                    If sSifIme = "S" Then
                        sOstatok = " WHERE " & sPrefix & sImeSif & Uslov & " ORDER BY " & sPrefix & sImeSif
                    Else
                        sOstatok = " WHERE " & sPrefix & sImeIme & Uslov & " OR PREZIMEKLIENT " & Uslov & " ORDER BY " & sPrefix & sImeIme
                    End If
                ElseIf UCase(sKojSifr) = "PODOPERAC" Then
                    sOstatok = " WHERE Sif_Oper = " & sKrit
                ElseIf UCase(sKojSifr) = "SOSTAVKONTR" Then
                    sOstatok = " WHERE Sifra_Art = " & sKrit
                ElseIf sSifIme = "S" Then
                    ' Default case: filter and sort on the prefixed code or name column. Prefix
                    ' "K.", name "ImeArt" and Uslov " LIKE N'ab%'" give " WHERE K.ImeArt LIKE
                    ' N'ab%' ORDER BY K.ImeArt".
                    sOstatok = " WHERE " & sPrefix & sImeSif & Uslov & " ORDER BY " & sPrefix & sImeSif
                Else
                    sOstatok = " WHERE " & sPrefix & sImeIme & Uslov & " ORDER BY " & sPrefix & sImeIme
                End If
            Else
                ' Unfiltered load: only KATART adds a tail, because its selects aggregate stock
                ' and need GROUP BY; other tables run sOpen as it is.
                If UCase(sKojSifr) = "KATART" Then
                    If ObjVoStr(bSifKupKartFilt) = "ZB" Then
                        sOstatok = " WHERE KategArt = '1' ORDER BY ImeARt "
                    ElseIf TekParam.SifAvtoDel = "D" Then
                        If TekParam.OEMDali = True Then
                            sOstatok = " GROUP BY K.SIFRA_ART, K.IMEART, P.Ime_Podg, K.DogCena, B.Ime_2, A.Nom ORDER BY " & sImeIme
                        Else
                            sOstatok = " GROUP BY K.SIFRA_ART, K.IMEART, P.Ime_Podg, K.DogCena, B.Ime_2, A.Nom ORDER BY " & sImeIme
                        End If
                    ElseIf TekParam.ProdAvto = "D" AndAlso TekParam.PrefixForsSer <> "" Then
                        If sOpen.StartsWith("DOM") Then
                            sOstatok = " GROUP BY K.SIFRA_ART, P.Ime_5, K.IMEART, K.EdMera, K.DogCena, K.MalCena, V.BrSasija, S.Cena  ORDER BY " & sImeIme
                        Else
                            sOstatok = " GROUP BY K.SIFRA_ART, P.Ime_5, K.IMEART, K.EdMera, K.DogCena, K.MalCena, V.BrSasija ORDER BY " & sImeIme
                        End If
                    ElseIf sOpenSite1 = "" And sOpen <> "" Then
                        sOstatok = " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.Nabavna , K.DogCena, C.Cena, K.DaliSurov ORDER BY Zaliha Desc"
                    ElseIf sOpenSite1.StartsWith("CALNOREL") And sOpen <> "" Then
                        sOstatok = " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.DogCena, K.MalCena, K.GotCena"
                        If sOpenSite1 = "PKBZN" Then
                            sOstatok &= ", K.Nabavna ORDER BY Zaliha Desc"
                        ElseIf sOpenSite1 = "PKBZ" Then
                            sOstatok &= " ORDER BY Zaliha Desc"
                        Else
                            sOstatok &= " ORDER BY " & sImeIme & " Asc, Zaliha Desc"
                        End If
                    ElseIf sOpenSite1.StartsWith("VIN") And sOpen <> "" Then
                        sOstatok = " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.DogCena, K.MalCena, K.GotCena, K.Nabavna ORDER BY Zaliha Desc"
                    ElseIf sOpenSite1.StartsWith("ZAL") OrElse sOpenSite1.Trim.StartsWith("Z2C") OrElse sOpenSite1.Trim.StartsWith("Z3C") _
                        OrElse sOpenSite1.StartsWith("ZAD") OrElse sOpenSite1.StartsWith("ZAZ") OrElse sOpenSite1.StartsWith("ZNP") _
                         OrElse sOpenSite1.StartsWith("Z7C") Then
                        sOstatok = " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn "
                        If sOpenSite1.Trim.StartsWith("Z2C") Then
                            sOstatok &= ", K.DOGCENA, K.MALCENA, K.IMAKOMERC "
                        ElseIf sOpenSite1.Trim.StartsWith("Z3C") Then
                            sOstatok &= ", K.DOGCENA, K.MALCENA, K.Gotcena, K.IMAKOMERC, Dob.ImeKup "
                        ElseIf sOpenSite1.Trim.StartsWith("Z7C") Then
                            sOstatok &= ", K.DOGCENA, K.MALCENA, K.Gotcena, K.IMAKOMERC, Dob.ImeKup "
                        ElseIf sOpenSite1.Trim.StartsWith("ZAD") Then
                            sOstatok &= ", Z.Cena, K.IMAKOMERC, K.Nom "
                        ElseIf sOpenSite1.Trim.StartsWith("ZNP") Then
                            sOstatok &= ", Z.Cena, K.Nabavna, K.Nom "
                        ElseIf sOpenSite1.Trim.StartsWith("ZAZ") Then
                            sOstatok &= ", Z.Cena "
                        End If
                        sOstatok &= " ORDER BY " & sImeIme
                    ElseIf sPrefix <> "" Then
                        sOstatok = " GROUP BY K.Sifra_Art, K.ImeArt, K.EdMera, T.ProcOsn, K.DogCena, K.MalCena, K.Nabavna, K.DaliSurov "
                    End If


                End If
            End If

            .Connection = cn
            .CommandType = CommandType.Text

            ' "$$$" in the stored query text becomes a comma only here, after the column split in
            ' PopolniOdTabela has already run.
            pomocna = (sOpen & sOstatok).Replace("$$$", ",")
            .CommandText = pomocna
            rdr = .ExecuteReader
            Dim NetoKgrPost As Integer = -1
            Dim i As Integer

            ' Finds the first column whose header starts with "NETO KGR" (underscores are already
            ' spaces); its values are shown with two decimals.
            For i = 0 To UBound(sImeNsl)
                If sImeNsl(i).ToUpper.StartsWith("NETO KGR") Then
                    NetoKgrPost = i
                    Exit For
                End If
            Next

            ' Columns are read by position, so the query must return at least as many columns as
            ' there are headers, in the same order.
            Do While rdr.Read

                ReDim sVred(UBound(sImeNsl))
                For j = 0 To UBound(sImeNsl)
                    sVred(j) = Convert.ToString(rdr(j)).Trim
                    ' Drops the midnight time part from date values. In the NETO KGR column,
                    ' "12.5" is shown as "12.50".
                    If sVred(j).EndsWith("00:00:00") Then
                        sVred(j) = Replace(sVred(j), "00:00:00", "")
                    ElseIf j = NetoKgrPost Then
                        sVred(j) = ObjVoDec(sVred(j)).ToString("0.00")
                    End If
                Next
                lsvMatic.DodajRedica(sVred)
            Loop
            rdr.Close()
            ' Pairs with the PocniCrtanje call made before the rows were added.
            lsvMatic.ZavrsiCrtanje()
            lsvMatic.Pocni()

        End With
    End Sub
    ''' <summary>
    ''' Fills the grid from the caller's command instead of building a query; no search tail and no
    ''' NETO KGR formatting are applied.
    ''' </summary>
    Private Sub PopolniOdDobienCmd()

        Dim rdr As SqlClient.SqlDataReader
        Dim j As Integer

        rdr = DobienCmd.ExecuteReader

        With rdr
            Do While .Read

                ReDim sVred(UBound(sImeNsl))
                For j = 0 To UBound(sImeNsl)
                    sVred(j) = ObjVoStr(rdr(j)).Trim
                    If sVred(j).EndsWith("00:00:00") Then
                        sVred(j) = Replace(sVred(j), "00:00:00", "")
                    End If
                Next
                lsvMatic.DodajRedica(sVred)
            Loop
            rdr.Close()
            lsvMatic.ZavrsiCrtanje()
            lsvMatic.Pocni()
        End With
    End Sub


    ''' <summary>
    ''' When focus leaves the search box, builds a name-prefix LIKE with quotes doubled and reloads
    ''' the grid; ab'c gives " LIKE N'ab''c%'". The N prefix is dropped only for tables that
    ''' UnicodePrebarDali rejects when OstaviCistoLatinF12 is "D".
    ''' </summary>
    Private Sub txtPrebar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrebar.Validated
        Dim strPrebar As String

        If Sifrovnici.UnicodePrebarDali(sKojSifrOrig) = True Then
            strPrebar = " LIKE N'" & Replace(txtPrebar.Text, "'", "''") & "%'"
        Else
            If TekParam.OstaviCistoLatinF12 = "D" Then
                strPrebar = " LIKE '" & Replace(txtPrebar.Text, "'", "''") & "%'"
            Else
                strPrebar = " LIKE N'" & Replace(txtPrebar.Text, "'", "''") & "%'"
            End If
        End If

        lsvMatic.PocniCrtanje()
        lsvMatic.BrisiLista()
        ' Forces a name search, so the typed text is matched on the name column and the DM5 reset
        ' in PopolniSoPodatoci does not apply.
        sSifIme = "I"

        PopolniSoPodatoci(strPrebar)
        Me.ActiveControl = txtOpst(0)

    End Sub

    ''' <summary>
    ''' When a row is accepted, takes the code and name from columns 0 and 1, or from 1 and 2 for
    ''' KARTKOR with KorSoOE "D". It joins them into Odbrano as "code name", then closes the form so
    ''' the caller can read them.
    ''' </summary>
    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno

        If UCase(sKojSifr) = "KARTKOR" Then
            Dim strBar As String
            strBar = TekParam.ZemiStr("KorSoOE")
            If strBar = "D" Then
                sOdbrano = Convert.ToString(lsvMatic.Pole(sPolinja(1))).Trim & " " & Convert.ToString(lsvMatic.Pole(sPolinja(2)))
                bSifra = Convert.ToString(lsvMatic.Pole(sPolinja(1))).Trim
                bIme = Convert.ToString(lsvMatic.Pole(sPolinja(2)))

            Else
                sOdbrano = Convert.ToString(lsvMatic.Pole(sPolinja(0))).Trim & " " & Convert.ToString(lsvMatic.Pole(sPolinja(1)))
                bSifra = Convert.ToString(lsvMatic.Pole(sPolinja(0))).Trim
                bIme = Convert.ToString(lsvMatic.Pole(sPolinja(1)))
            End If
        Else
            sOdbrano = Convert.ToString(lsvMatic.Pole(sPolinja(0))).Trim & " " & Convert.ToString(lsvMatic.Pole(sPolinja(1)))
            bSifra = Convert.ToString(lsvMatic.Pole(sPolinja(0))).Trim
            bIme = Convert.ToString(lsvMatic.Pole(sPolinja(1)))

        End If


        Me.Close()

    End Sub
    Private Sub frmMatic_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
    End Sub
    ''' <summary>
    ''' The accepted code and name joined by a space; the code is trimmed and the name is not.
    ''' </summary>
    Public ReadOnly Property Odbrano() As String
        Get
            Return sOdbrano
        End Get
    End Property


    Public ReadOnly Property Sifra() As String
        Get
            Return bSifra
        End Get
    End Property


    Public ReadOnly Property Ime() As String
        Get
            Return bIme
        End Get
    End Property
    ''' <summary>
    ''' Nothing unless PovikajMask ran; then it holds the form returned by MeniAktSite.MeniAkt.
    ''' </summary>
    Public ReadOnly Property NarednaForma() As Form
        Get
            Return bNarednaForma
        End Get
    End Property
    Private Sub cmdOdiVoVert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdiVoVert.Click
        PovikajMask()
    End Sub
    ''' <summary>
    ''' F3 opens the entry screen, Escape closes the list, and F6 switches focus between the search
    ''' box and the grid cell.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        If e.KeyCode = Keys.F3 Then
            PovikajMask()
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        ElseIf e.KeyCode = Keys.F6 Then
            If Me.ActiveControl Is txtPrebar Then
                lsvMatic.VratiSeVoKelija()
            Else
                txtPrebar.Focus()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Gets the entry form for KodZaAzur, keeps it for NarednaForma, and closes this list.
    ''' </summary>
    Private Sub PovikajMask()

        bNarednaForma = MeniAktSite.MeniAkt(KodZaAzur)

        Me.Close()
    End Sub

    Private Sub cmdPecati_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPecati.Click

        CistoPecati()

    End Sub
    ''' <summary>
    ''' Print preview of the grid, shown only when page setup returns True. It uses the cell font, a
    ''' bold title from the form caption, and a header made of ImePret, AdresaPret and MestoPret
    ''' joined with commas.
    ''' </summary>
    Private Sub CistoPecati()

        Dim t As Boolean = True
        Dim k As Boolean
        Dim pom As New ListViewPrint(lsvMatic)

        pom.GridFont = MojPPViewFont
        pom.TitleFont = New Drawing.Font(TekProm.fontTek, 10, FontStyle.Bold)
        pom.NslKoloniFont = lsvMatic.Font
        k = pom.PageSetUp
        If k = t Then
            pom.ImePret = TekParam.ImePret.Trim & ", " & TekParam.AdresaPret.Trim & ", " & TekParam.MestoPret
            pom.ReportTitle = Me.Text
            pom.PrintPreview()
        End If
    End Sub
    ''' <summary>
    ''' Advances the shared counter, wrapping after KonfMaxSledniFormi, and places the form at the
    ''' top-left corner with manual positioning.
    ''' </summary>
    Private Sub NajdiLocation()

        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If

        Dim locX As Integer = (KojPoRed - 1) * KonfOffSlednaFormaX
        Dim locY As Integer = (((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY)

        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(0, 0)

    End Sub
    ''' <summary>
    ''' Cascades forms with the small steps. Slot 7 gives x = 200 + 6*5 = 230 and y = 70 + (6 mod
    ''' 5)*5 = 75, and the vertical offsets repeat every five forms.
    ''' </summary>
    Private Sub ForsirajMinLocation()

        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If

        Dim locX As Integer = (KojPoRed - 1) * KonfOffSlednaFormaXMin
        Dim locY As Integer = (((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaYMin)

        Me.Location = New Point(KonfPocX + locX, KonfPocY + locY)

    End Sub

    ''' <summary>
    ''' Enter in the search box is sent as Tab, so focus moves on and the Validated handler runs the
    ''' search.
    ''' </summary>
    Private Sub txtPrebar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrebar.KeyPress
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(Microsoft.VisualBasic.ChrW(Keys.Tab))
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Runs on the form's KeyDown, which sees keys first because KeyPreview is on. Keypad plus
    ''' opens the article card for KATART, and F4 opens the scan-list analysis.
    ''' </summary>
    Private Sub lsvMatic_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Add AndAlso sKojSifr = "KATART" Then
            KarticaNaArtikal()
            e.Handled = True
        ElseIf e.KeyCode = Keys.F4 Then
            AnalScanListi()
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Opens the card for the code in column 0 of the current row, for DefOrg or for "1" when
    ''' DefOrg is empty. Nothing happens if that code is not numeric. Mask "G" is used when EkranDef
    ''' is "D" or the default card screen is "E"; otherwise "E" is used.
    ''' </summary>
    Private Sub KarticaNaArtikal()

        Dim pSifOE As String = TekParam.DefOrg
        Dim pSifArt As String = lsvMatic.Pole(sPolinja(0))
        Dim PD As String = Zemi.PocDatKartEkr
        Dim KartMask As String = "E"
        If TekParam.EkranDef = "D" OrElse Zemi.DefKartEkrMaska = "E" Then
            KartMask = "G"
        End If
        If pSifOE = "" Then
            pSifOE = "1"
        End If

        If IsNumeric(pSifOE) = True Then
            IzvMater.KarticaArt(KartMask, pSifOE, pSifArt, "", PD, "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Da)
        End If

    End Sub

    ''' <summary>
    ''' Reads unit, article, position and date from columns 0 to 3, so lists with fewer than four
    ''' columns are skipped.
    ''' </summary>
    Private Sub AnalScanListi()

        If sPolinja Is Nothing OrElse UBound(sPolinja) < 3 Then Exit Sub

        Dim pSifArt As String = lsvMatic.Pole(sPolinja(1))
        Dim pSifOE As String = lsvMatic.Pole(sPolinja(0))
        Dim RdyDat As String = lsvMatic.Pole(sPolinja(3))
        Dim pPos As String = lsvMatic.Pole(sPolinja(2))
        Dim PD As String

        ' The end date is the row date plus one day. The analysis runs only when the article code
        ' is numeric.
        If IsDate(RdyDat) Then
            PD = DateAdd(DateInterval.Day, 1, ObjVoDate(RdyDat)).ToString
        End If

        If IsNumeric(pSifArt) = True Then
            IzvWHM.AnalSkanLista("E", pSifArt, RdyDat, PD, pPos, RdyDat, pSifOE, pSifOE)
        End If

    End Sub

    ''' <summary>
    ''' Switches the box to the cell font and selects its text, so typing replaces the previous
    ''' search.
    ''' </summary>
    Private Sub txtPrebar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrebar.Enter
        txtPrebar.Font = MojPPViewFont
        txtPrebar.SelectAll()
    End Sub

    ''' <summary>
    ''' Escape in the filter dialog closes it and tells the constructor to skip building the list.
    ''' </summary>
    Private Sub prKartKom_pressESC() Handles prKartKom.pressESC
        prKartKom.Close()
        DaliESC = True
    End Sub
    ''' <summary>
    ''' The filter in force after construction, including any change made in the filter dialog.
    ''' </summary>
    Public ReadOnly Property SifKupKartFilt() As String
        Get
            Return bSifKupKartFilt
        End Get
    End Property
End Class
