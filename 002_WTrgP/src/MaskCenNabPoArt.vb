' A Windows form for editing per-article cost prices (raw materials, energy, depreciation, wages,
' other) for one year, month and subgroup, held in a BazaCenNabPoArt object. Year, month and
' subgroup boxes write into that object as they validate. The object's state then decides whether
' a stored record is loaded through Podigni or the subgroup's articles are listed blank from the
' database. The grid can also be filled from another month through a dialog. On acceptance the
' grid rows are read back into Stavki and handed to the object, after the year, month and
' duplicate-code checks.
Imports System.Data.SqlClient
Imports WTrgP.BazaCenNabPoArt
Public Class MaskCenNabPoArt
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Declared WithEvents so that MojCenNabPoArt_DodeliOdObj runs whenever the object raises
    ''' DodeliOdObj; the hookup exists only once the constructor assigns it.
    ''' </summary>
    Private WithEvents MojCenNabPoArt As BazaCenNabPoArt
    ''' <summary>
    ''' True while one of the grid's cell editors last received focus, False after a header field
    ''' did; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Working copy of the price rows, filled from the object in MojCenNabPoArt_DodeliOdObj and
    ''' rebuilt from the grid in ProveriStavki.
    ''' </summary>
    Private Stavki() As StaCeni

    '####################################################################################################
    '  -----------     J   A   S   E   N        D   E   L        N   A        P   R   O   G   R   A   M   A ------------------
    '####################################################################################################
    Public Sub New(ByVal LokObj As BazaCenNabPoArt, ByVal AktMoznost As String)
        ' The base constructor runs before the designer controls exist, and the WithEvents field
        ' is set last, so no DodeliOdObj handling happens during construction.
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

        MojCenNabPoArt = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontLista As New Font(TekProm.fontTekNum, 10), fontLista2 As Font = New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)
        DodPole("m-godina", 4, lblGodina, txtGodina)
        DodPole("p-mesec", 2, lblMesec, txtMesec)
        NadoluTek(0.2)
        DodPoleOpis("meni-podgr", 5, lblSifra_Podg, txtSifra_Podg, lblImePodg, 30)
        DodPole("", 15, lblPom, btnPrevzemi)
        btnPrevzemi.TabStop = False
        NadoluTek(0.01)
        ZavrsiGroup(624)
        ' The grid is placed 10 pixels below the header group box, so it must be created after
        ' ZavrsiGroup has fixed that box's size.
        lstCeniPoArt = New NasLstEd("CeniPoArt", 15, Me.grboxOsn.Top + Me.grboxOsn.Height + 10, 980, 300, Nothing, True, fontLista, fontLista2)

        With lstCeniPoArt
            .PocniCrtanje()
            ' Only the code column gets an exit callback, which rejects a code already used on
            ' another row; the name column is passed True while all price columns are passed
            ' False.
            .DodajKolona("sifra", resTek.GetStrRob("m-sifart"), txtSifra_Art, 80, False, AddressOf txtSifra_Art_Izlez)
            .DodajKolona("ime", resTek.GetStrRob("m-imeart"), txtImeArt, 250, True, Nothing)
            .DodajKolona("surovini", resTek.GetStrRob("m-cena_surovini"), txtCena_Surovini, 120, False, Nothing)
            .DodajKolona("energ", resTek.GetStrRob("m-cena_energ"), txtCena_Energ, 120, False, Nothing)
            .DodajKolona("amort", resTek.GetStrRob("m-cena_amort"), txtCena_Amort, 120, False, Nothing)
            .DodajKolona("plata", resTek.GetStrRob("m-cena_plata"), txtCena_Plata, 120, False, Nothing)
            .DodajKolona("drugo", resTek.GetStrRob("m-cena_druga"), txtCena_Dr, 120, False, Nothing)
            ' Adds the single empty row used for typing new entries.
            .DodajRedica()
            .ZavrsiCrtanje()

            ' The new-row callback always returns True, so moving to a new row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With


        ' The cell editors are added to the form's controls after the grid so they live on the
        ' form beside it.
        Controls.AddRange(New System.Windows.Forms.Control() {Me.lstCeniPoArt, Me.txtSifra_Art, Me.txtImeArt, Me.txtCena_Surovini, Me.txtCena_Energ, Me.txtCena_Amort, Me.txtCena_Plata, Me.txtCena_Dr})

        txtGodina.DelOdKluc = True
        txtMesec.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Runs when leaving the code cell and always returns True, so the cell can be left; a
    ''' duplicate code clears both the code and the name on the current row.
    ''' </summary>
    Private Function txtSifra_Art_Izlez() As Boolean
        Dim KadeDupla As Integer
        Dim Sifri As String = txtSifra_Art.Text.Trim

        ' KadeDupla receives the 1-based grid row that already holds the code, and that number is
        ' shown in the message.
        If ProvIstiArt(Sifri, lstCeniPoArt.TekovnaRedica, KadeDupla) Then
            Msg.Kazi("podatok-poveke-stv", ".Linija " & KadeDupla.ToString)
            txtSifra_Art.Text = "" : txtImeArt.Text = ""
        End If
        Return True
    End Function


    '    ' dodavanje na handleri

    Private Sub DodajHandleri()


        ' Header fields clear bGridAktiven, while the grid editors below set it, so the flag
        ' follows whichever area last had focus.
        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler txtMesec.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Podg.Enter, AddressOf Pole_Enter
        ' teknisko za da go zacuva onoj sto treba
        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtCena_Surovini.Enter, AddressOf Pole_Enter1
        AddHandler txtCena_Energ.Enter, AddressOf Pole_Enter1
        AddHandler txtCena_Amort.Enter, AddressOf Pole_Enter1
        AddHandler txtCena_Plata.Enter, AddressOf Pole_Enter1
        AddHandler txtCena_Dr.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Returns False whenever a grid editor last had focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The copy-from-another-month button starts disabled; the year and month validation handlers
    ''' enable it only for a new record.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.Width = 1000
        Me.ActiveControl = txtGodina
        btnPrevzemi.Text = resTek.GetStrRob("m-prevz_drug_mesec")
        btnPrevzemi.Enabled = False
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' The subgroup is cleared on the object before Odnovo, then the screen is redrawn from the
    ''' object.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojCenNabPoArt.Sifra_Podg = ""
        MojCenNabPoArt.Odnovo()
        MojCenNabPoArt_DodeliOdObj()
        If txtGodina.Visible And txtGodina.Enabled Then ActiveControl = txtGodina

        btnPrevzemi.Enabled = False
        ' These boxes are cleared after MojCenNabPoArt_DodeliOdObj, so the month it wrote from the
        ' object does not stay on screen.
        txtSifra_Podg.Text = "" : lblImePodg.Text = "" : txtMesec.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the object's StavkiCeni into Stavki and rebuilds the grid with one row per item plus
    ''' a trailing empty row. When StavkiCeni is Nothing, GolemaD stays -1, the loop runs zero times
    ''' and only the empty row appears.
    ''' </summary>
    Private Sub MojCenNabPoArt_DodeliOdObj() Handles MojCenNabPoArt.DodeliOdObj
        Dim I As Integer
        Dim GolemaD As Integer = -1
        With MojCenNabPoArt
            txtGodina.Text = .Godina.ToString
            txtMesec.Text = .Mesec.ToString

            If .StavkiCeni Is Nothing Then
                Stavki = Nothing
            Else
                ' UBound gives the last index, so with 3 items GolemaD is 2 and Array.Copy copies
                ' GolemaD + 1 = 3 elements.
                GolemaD = UBound(.StavkiCeni)
                ReDim Stavki(GolemaD)
                Array.Copy(.StavkiCeni, Stavki, GolemaD + 1)
            End If
        End With

        With lstCeniPoArt
            .PocniCrtanje()
            .BrisiLista()
            For I = 0 To GolemaD
                Dim Resultat() As String
                ReDim Resultat(6)
                Dim J As Integer = I
                Resultat(0) = Stavki(J).Sifra_Art
                Resultat(1) = Stavki(J).ImeArt
                Resultat(2) = Konv.ObjVoStr(Stavki(J).Cena_Surovini)
                Resultat(3) = Konv.ObjVoStr(Stavki(J).Cena_Energ)
                Resultat(4) = Konv.ObjVoStr(Stavki(J).Cena_Amort)
                Resultat(5) = Konv.ObjVoStr(Stavki(J).Cena_Plata)
                Resultat(6) = Konv.ObjVoStr(Stavki(J).Cena_Dr)
                .DodajRedica(Resultat)
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' The year must be positive and the month 1 to 12 here, stricter than the Validated handler,
    ''' which lets month 0 through. Stavki is rebuilt before duplicate codes are checked.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Ima As Boolean
        Dim WGod As Integer = Konv.TxtVoInt(txtGodina.Text)
        If WGod <= 0 Then
            MessageBox.Show("Proveri ja godinata")
            txtGodina.Focus() : Return False
        End If
        Dim WMes As Integer = Konv.TxtVoInt(txtMesec.Text)
        If WMes <= 0 OrElse WMes > 12 Then
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus() : Return False
        End If

        Ima = ProveriStavki()
        If Ima Then Ima = ProveriIstiSifri()
        Return Ima
    End Function


    ''' <summary>
    ''' Reads every grid row into Stavki, stamping each with the header year and month, and hands
    ''' the array to the object; always returns True. With zero rows Stavki stays empty and
    ''' StavkiCeni is not assigned.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrStavki As Integer = lstCeniPoArt.BrojNaRedici
        Dim PopolnetiStavki As Integer = -1
        Dim GodStavka As Integer
        GreskaProv.SetError(Me.lstCeniPoArt, "")
        oForm.staPrv.Panels.Item(0).Text = ""

        ReDim Stavki(-1)
        If BrStavki > 0 Then
            ' Grid rows are 1-based, hence GodStavka + 1. For 3 rows the array gets slots 0 to 3,
            ' the loop fills 0 to 2, and the Preserve below trims it to those 3.
            ReDim Stavki(BrStavki)
            For GodStavka = 0 To BrStavki - 1 ' ova se broevite na redovi
                PopolnetiStavki = PopolnetiStavki + 1
                Stavki(PopolnetiStavki).Godina = Konv.ObjVoInt(txtGodina.Text)
                Stavki(PopolnetiStavki).Mesec = Konv.ObjVoInt(txtMesec.Text)
                Stavki(PopolnetiStavki).Sifra_Art = Konv.ObjVoStr(lstCeniPoArt.Pole("sifra", GodStavka + 1).Trim)
                Stavki(PopolnetiStavki).ImeArt = Konv.ObjVoStr(lstCeniPoArt.Pole("ime", GodStavka + 1).Trim)
                Stavki(PopolnetiStavki).Cena_Surovini = Konv.ObjVoDec(lstCeniPoArt.Pole("surovini", GodStavka + 1).Trim)
                Stavki(PopolnetiStavki).Cena_Energ = Konv.ObjVoDec(lstCeniPoArt.Pole("energ", GodStavka + 1).Trim)
                Stavki(PopolnetiStavki).Cena_Amort = Konv.ObjVoDec(lstCeniPoArt.Pole("amort", GodStavka + 1).Trim)
                Stavki(PopolnetiStavki).Cena_Plata = Konv.ObjVoDec(lstCeniPoArt.Pole("plata", GodStavka + 1).Trim)
                Stavki(PopolnetiStavki).Cena_Dr = Konv.ObjVoDec(lstCeniPoArt.Pole("drugo", GodStavka + 1).Trim)
            Next
            ReDim Preserve Stavki(PopolnetiStavki)
            MojCenNabPoArt.StavkiCeni = Stavki
        End If
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Sub CistPregled()
    End Sub
    ''' <summary>
    ''' A positive year must lie within one year of the current year: if the current year is Y, only
    ''' Y-1, Y or Y+1 pass. Zero or negative values skip this check and are still written to the
    ''' object.
    ''' </summary>
    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim wGod As Integer = Konv.TxtVoInt(txtGodina.Text)

        If wGod > 0 AndAlso (wGod < (Date.Today.Year - 1) OrElse wGod > (Date.Today.Year + 1)) Then
            MessageBox.Show("Proveri ja godinata")
            txtGodina.Focus() : Exit Sub
        End If
        MojCenNabPoArt.Godina = Konv.ObjVoInt(txtGodina.Text)
        ' Copying from another month is offered only while the object is a new record, and is
        ' turned off once it is defined from the database.
        If MojCenNabPoArt.SostObj = SostDataObj.DefiniranNov Then
            btnPrevzemi.Enabled = True
        ElseIf MojCenNabPoArt.SostObj = SostDataObj.DefiniranOdBaza Then
            btnPrevzemi.Enabled = False
        End If

    End Sub

    Private Sub txtMesec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesec.Validated
        Dim wMes As Integer = Konv.TxtVoInt(txtMesec.Text)

        ' Accepts 0 to 12; any other value shows a message, returns focus and leaves the object's
        ' month unchanged.
        If wMes >= 0 AndAlso wMes <= 12 Then
        Else
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus() : Exit Sub
        End If
        MojCenNabPoArt.Mesec = Konv.ObjVoInt(txtMesec.Text)

        If MojCenNabPoArt.SostObj = SostDataObj.DefiniranNov Then
            btnPrevzemi.Enabled = True
        ElseIf MojCenNabPoArt.SostObj = SostDataObj.DefiniranOdBaza Then
            btnPrevzemi.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The trimmed subgroup is stored first, because the branches below act on the object's current
    ''' state.
    ''' </summary>
    Private Sub txtSifra_Podg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Podg.Validated

        MojCenNabPoArt.Sifra_Podg = txtSifra_Podg.Text.Trim
        Dim wGreski As Greski

        If MojCenNabPoArt.SostObj = SostDataObj.DefiniranOdBaza Then
            Dim Prazna As Boolean = (txtSifra_Podg.Text.Trim = "")
            If Not Prazna Then
                ' For a record defined from the database, a non-empty subgroup reloads the stored
                ' rows and redraws the grid; an empty one leaves the grid as it is.
                MojCenNabPoArt.Podigni(True, PodigniOpcii.Postoecki, wGreski)
                MojCenNabPoArt_DodeliOdObj()
            End If
        ElseIf MojCenNabPoArt.SostObj = SostDataObj.DefiniranNov Then
            ' For a new record the grid is filled with the subgroup's articles and blank prices
            ' instead.
            PrikaziArtikli()
        End If
    End Sub
    ''' <summary>
    ''' Runs sp_NajdiArtOdPodg on the shared connection cn and lists each returned article with
    ''' empty price cells, then adds the entry row. Any exception closes an open reader and shows
    ''' the exception text, leaving the grid however far it got.
    ''' </summary>
    Private Sub PrikaziArtikli()
        Dim sdrCeni As SqlClient.SqlDataReader = Nothing
        Dim knkandid As SqlClient.SqlCommand = New SqlClient.SqlCommand

        Try
            With knkandid
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiArtOdPodg"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", txtSifra_Podg.Text.Trim))
                sdrCeni = .ExecuteReader
            End With

            'dodeli gi vo LIsta

            With lstCeniPoArt
                .PocniCrtanje()
                .BrisiLista()

                ' Each row gets a fresh 7-element array matching the seven grid columns in order.
                While sdrCeni.Read = True
                    Dim rezultat(6) As String
                    With sdrCeni
                        rezultat(0) = Konv.ObjVoStr(.Item("Sifra_Art"))
                        rezultat(1) = Konv.ObjVoStr(.Item("ImeArt"))
                        rezultat(2) = "" : rezultat(3) = ""
                        rezultat(4) = "" : rezultat(5) = ""
                        rezultat(6) = ""
                        lstCeniPoArt.DodajRedica(rezultat)
                    End With
                End While
                sdrCeni.Close() : sdrCeni = Nothing
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
            End With
        Catch exc As Exception
            If sdrCeni IsNot Nothing Then sdrCeni.Close()
            MsgBox(exc.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' If the dialog was confirmed, its year, month and subgroup choose the period to copy from,
    ''' and focus moves to the code cell. The dialog is disposed whether or not it was confirmed.
    ''' </summary>
    Private Sub btnPrevzemi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevzemi.Click
        Dim RacniciFormcka As NorrelorGodMes = New NorrelorGodMes("a-qwe")
        RacniciFormcka.ShowDialog()
        If RacniciFormcka.Izbra Then
            Dim WGod As Integer = Konv.ObjVoInt(RacniciFormcka.txtGodina.Text.Trim)
            Dim WMes As Integer = Konv.ObjVoInt(RacniciFormcka.txtMesec.Text.Trim)
            Dim wPodg As String = RacniciFormcka.txtSifra_Podg.Text.Trim
            NapolniOdDrugMesec(WGod, WMes, wPodg)
            txtSifra_Art.Focus()
        End If
        RacniciFormcka.Dispose()
    End Sub
    ''' <summary>
    ''' Replaces the grid with the prices stored for the chosen period through
    ''' sp_PodigniCenNabPoArt. The rows reach Stavki and the object only when ProveriStavki reads
    ''' the grid on acceptance.
    ''' </summary>
    Private Sub NapolniOdDrugMesec(ByVal wGodina As Integer, ByVal wMesec As Integer, ByVal wPodg As String)
        Dim sdrCeni As SqlClient.SqlDataReader = Nothing
        Dim knkandid As SqlClient.SqlCommand = New SqlClient.SqlCommand

        Try
            With knkandid
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniCenNabPoArt"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Godina", wGodina))
                .Parameters.Add(New SqlClient.SqlParameter("@Mesec", wMesec))
                ' An empty subgroup is sent as DBNull rather than an empty string.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(wPodg = "", DBNull.Value, wPodg)))
                sdrCeni = .ExecuteReader
            End With

            'dodeli gi vo LIsta

            With lstCeniPoArt
                .PocniCrtanje()
                .BrisiLista()

                While sdrCeni.Read = True
                    Dim rezultat(6) As String
                    With sdrCeni
                        rezultat(0) = Konv.ObjVoStr(.Item("Sifra_Art"))
                        rezultat(1) = Konv.ObjVoStr(.Item("ImeArt"))
                        rezultat(2) = Konv.ObjVoStr(.Item("Cena_Surovini"))
                        rezultat(3) = Konv.ObjVoStr(.Item("Cena_Energ"))
                        rezultat(4) = Konv.ObjVoStr(.Item("Cena_Amort"))
                        rezultat(5) = Konv.ObjVoStr(.Item("Cena_Plata"))
                        rezultat(6) = Konv.ObjVoStr(.Item("Cena_Dr"))
                        lstCeniPoArt.DodajRedica(rezultat)
                    End With
                End While
                sdrCeni.Close() : sdrCeni = Nothing
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
            End With
        Catch exc As Exception
            If sdrCeni IsNot Nothing Then sdrCeni.Close()
            MsgBox(exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the three resource keys for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim StavkiMeni(2) As String
        StavkiMeni(0) = "a-preggr"
        StavkiMeni(1) = "a-podgr"
        StavkiMeni(2) = "a-pregpgr"
        Return StavkiMeni
    End Function

    ' ********* NE SME DA AJDE NA ZACUVUVANJE ODNOSNO NE SME DA IMA
    ' ********* DVE ISTI ARTIKLI

    Private Function ProveriIstiSifri() As Boolean

        ' Compares each non-empty code with every later row's code. With codes A, B, A, the pair I
        ' = 0 and J = 2 matches, a message names A, and False stops the save.
        Dim GolSt As Integer = lstCeniPoArt.Items.Count - 1
        Dim I, J As Integer
        Dim Sifri1 As String

        For I = 0 To GolSt
            Sifri1 = lstCeniPoArt.Pole("sifra", I + 1).ToString.Trim
            If Sifri1 <> "" Then
                For J = I + 1 To GolSt
                    If Sifri1 <> "" AndAlso Sifri1 = lstCeniPoArt.Pole("sifra", J + 1).ToString.Trim Then
                        MsgBox("Ima dve isti [ifri " & Sifri1)
                        Return False
                    End If
                Next
            End If
        Next

        Return True
    End Function
    ' ***** VO LISTA proveruva dali postoi dve ista raboten tekst
    ' ***** i ja vraka redicata na koja e duplo napolneto ...
    Private Function ProvIstiArt(ByVal wSifra As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        ' Scans grid rows 1 to BrojNaRedici for the first row other than NaKojaRedica holding the
        ' same code. An empty code never counts as a duplicate.
        Dim I As Integer
        If wSifra = "" Then Return False

        Dim WSif As String
        With lstCeniPoArt
            For I = 1 To .BrojNaRedici
                WSif = .Pole("sifra", I)
                If WSif = wSifra Then
                    If I <> NaKojaRedica Then KadeDupla = I : Return True
                End If
            Next
        End With
        Return False
    End Function

End Class
