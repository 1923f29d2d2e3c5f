''' <summary>
''' Builds and saves BazaFinDok financial documents from the rows of one of four stored procedures,
''' and can then print them. Proverki checks the input and loads or creates the order.
''' VnesiOdobrenija buffers the rows together with a list of customer codes, and ZacuvajFinDok turns
''' them into documents. It does this through InicFinDok, which resets a document and its running
''' totals, and AzFinDokVoBaza, which signs, adjusts and saves it and collects the key of each saved
''' document. With txtGrpDok set to "D" one document is built per customer, otherwise one per row,
''' and parameters read once at construction decide which fields appear, which procedure runs and
''' which percent applies.
''' </summary>
Public Class ObrOdobrenija

    Inherits ObrOpst

    Private bProcOdobr As Decimal = Convert.ToDecimal(TekParam.ZemiDouble("ProcOdob"))
    ''' <summary>
    ''' Empty means DrugoLoad falls back to "311"; the value also picks the BazaTipDok whose
    ''' Sifra_Nal and TipDok set txtSifNal and bZnakDok.
    ''' </summary>
    Private bSifDokOdob As String = TekParam.ZemiStr("SifDokOdob")
    ''' <summary>
    ''' Parsed as a date in DrugoLoad; an empty or unparsable value leaves the DatVre.PrvDatumGod
    ''' date in txtPocDatFak.
    ''' </summary>
    Private bPocDatFak As String = TekParam.ZemiStr("PocDatFakZaOdob")
    Private bSpecFormaPecKoic As String = TekParam.ZemiStr("Spec_Forma_Pec_Koic")
    Private MojDefOe As String = TekParam.ZemiStr("glk_def_oe_anf")
    Private PoUplati As String = TekParam.ZemiStr("Odobr_PoUplati")
    ''' <summary>
    ''' "D" takes precedence over every other flag when the stored procedure is chosen, and it hides
    ''' the percent field.
    ''' </summary>
    Private DaliKomSpecRabat As String = TekParam.ZemiStr("DaliKomSpecRabat")
    Private OeFakZaOdobr As String = TekParam.ZemiStr("OeFakZaOdobr")
    Private KoiDokStornoNeOdobr As String = TekParam.ZemiStr("KoiDokStornoNeOdobr")
    Private SpecFormaPecSpecRabatKomint As String = TekParam.ZemiStr("SpecFormaPecSpecRabatKomint")
    Private CijaFakt As String = TekParam.ZemiStr("CijaFakt").Trim
    Private DenaMaxRabPlakOdOrg As String = TekParam.ZemiStr("DenaMaxRabPlakOdOrg")
    Private DodRabatZaDenaMaxRabPlak As Decimal = TxtVoDec(TekParam.ZemiStr("DodRabatZaDenaMaxRabPlak"))
    Private Odobr2Rabati As String = TekParam.ZemiStr("Odobr2Rabati")
    ''' <summary>
    ''' A value above zero shows the region field, makes the form taller and selects
    ''' sp_GenOdobrenija_Dva_RabatiSP, unless one of the two earlier flags is "D".
    ''' </summary>
    Private OdobrDenaMalRabat As Integer = TekParam.ZemiInt("OdobrDenaMalRabat")
    Private OdobrDenaGolRabat As Integer = TekParam.ZemiInt("OdobrDenaGolemRabat")

    ''' <summary>
    ''' Multiplies every amount and tax saved in AzFinDokVoBaza, so documents are negative unless
    ''' the document type has TipDok "2", in which case DrugoLoad sets this to 1.
    ''' </summary>
    Private bZnakDok As Int32 = -1

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = "ODOBRENIJA"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    ''' <summary>
    ''' Fields go into the group in the order added, so the conditional ones move the fields below
    ''' them; the region field added here goes with the larger height from TocnaVisina.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 750)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroup(grboxOsn)
        DodPole("m-procodbr", 3, lblProcOdobr, txtProcOdobr)
        DodPoleDesno("m-pocdatfak", 8, lblPocDatFak, txtPocDatFak)
        DodPoleOpis("m-tipdokodobr", 3, lblSifDok, txtSifDok, lblImeDok, 20)

        If OeFakZaOdobr <> "" Then
            If PoUplati = "F" Then
                DodPoleDesno("m-oefriodobr", 30, lblOeFakZaOdobr, lbltxtOeZaFakZaOdobr)
            End If
        End If

        If PoUplati <> "N" Then
            DodPoleOpis("m-zemiuplodnal", 3, lblSifNalUpl, txtSifNalUpl, lblImeNalUpl, 20)
            DodPole("p-dat_upl", 8, lblDatOd, txtDatOd)
            DodPoleDesno("m-datdo", 8, lblDatDo, txtDatDo)
        End If

        DodPoleOpis("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 20)

        If OdobrDenaMalRabat > 0 Then
            DodPoleOpis("m-region", 6, lblReg, txtReg, lblImeReg, 30)
        End If

        DodPoleOpis("m-kto", 6, lblKto, txtKto, lblImeKto, 20)

        If PoUplati <> "N" Then
            DodPole("m-tolerrazl", 6, lblRazlPlakOK, txtRazlPlakOK)
            DodPoleDesno("m-tolerdenadocni", 3, lblDozvKasniDena, txtDozvKasniDena)
        End If
        DodPole("m-grpodobkup", 2, lblGrpDok, txtGrpDok)

        DodPoleOpis("m-knizivonal", 3, lblSifNal, txtSifNal, lblImeNal, 1)
        DodPoleDesno("prazen", 6, lblBrNal, txtBrNal)
        DodPole("p-pecati", 2, lblPecOdob, txtPecOdob)
        DodPoleDesno("p-br_kopii", 2, lblBrKopii, txtBrKopii)

        ZavrsiGroup(624)
        NovContainer(pnlDesen)

        DefContainer()


    End Sub

    ''' <summary>
    ''' Fills defaults after the screen is built; txtSifNal must be set from the document type
    ''' before the BrNal query below reads it.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Dim wDat As Date

        If MojDefOe = "" Then
            MojDefOe = "1"
        End If

        If bSifDokOdob = "" Then
            bSifDokOdob = "311"
        End If

        ' Starting value, replaced only when bPocDatFak parses; the empty Catch swallows a bad
        ' date so the form still opens.
        wDat = DatVre.PrvDatumGod(Date.Today)

        Try

            If bPocDatFak <> "" Then
                wDat = Convert.ToDateTime(bPocDatFak)
            End If
        Catch
        End Try

        txtProcOdobr.Text = bProcOdobr.ToString
        txtProcOdobr.Enabled = False

        If DaliKomSpecRabat = "D" OrElse SpecFormaPecSpecRabatKomint = "D" Then
            txtProcOdobr.Visible = False
            lblProcOdobr.Visible = False
        End If

        txtSifDok.Text = bSifDokOdob
        txtSifDok.Enabled = False
        txtPocDatFak.Value = wDat
        txtPocDatFak.Enabled = False

        txtBrKopii.Text = "2"
        txtDozvKasniDena.Text = "2"
        '------------------------------------------------------------------

        lblDozvKasniDena.Height = lblDozvKasniDena.Height + 10

        Dim Gr As Greski
        Dim MojSifDok As BazaTipDok = New BazaTipDok
        ' The order code and the sign both depend on this load; if it fails, txtSifNal stays as it
        ' was and bZnakDok stays -1.
        If MojSifDok.Podigni(bSifDokOdob, PodigniOpcii.Postoecki, Gr) = True Then
            txtSifNal.Text = MojSifDok.Sifra_Nal.ToString
            If MojSifDok.TipDok = "2" Then 'Storniranje- samo obrni znak
                bZnakDok = 1
            End If
        End If

        'Reexporti- na placanje
        If PoUplati = "F" Then
            lbltxtOeZaFakZaOdobr.Text = OeFakZaOdobr
            lblDatOd.Text = resTek.GetStrRob("mp-Datum_dok")
        End If

        '-------------------------------------------------------

        NajdiKonto("120", txtKto.Text, lblImeKto.Text)
        txtRazlPlakOK.Text = "30"

        txtPecOdob.Text = "D" '---------------------------------------
        txtGrpDok.Text = "D"
        '----------------------------


        Dim comBrNal As New SqlClient.SqlCommand("SELECT Broj_Nal FROM BrNal Where Sifra_Nal=@Sifra_Nal", cn)
        comBrNal.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", txtSifNal.Text))
        txtBrNal.Text = ObjVoStr(comBrNal.ExecuteScalar)

        lblBrNal.Text = "/"
        ' Hand layout tweaks that squeeze the order number next to its code behind a "/" label.
        txtBrNal.Left = txtBrNal.Left - 130
        lblBrNal.Left = txtBrNal.Left - 20
        lblBrNal.Width = 15
        grboxOsn.Width = grboxOsn.Width - 30
        lblImeNal.Width = 40

        lblImeNal.SendToBack()

        lblDatOd.Text = lblDatOd.Text & " " & resTek.GetStrRob("od")

        Width = Width + 180
        ' Focus goes to the first field the user must fill: the payment start date when payment
        ' fields exist, otherwise the customer.
        If PoUplati <> "N" Then
            ActiveControl = txtDatOd
        Else
            ActiveControl = txtSifKup
        End If

    End Sub

    Private Function NajdiKonto(ByVal wKtoPoc As String, ByRef KtoNajdeno As String, ByRef ImeKtoNajdeno As String) As Boolean
        Dim comSPNajdiKon As SqlClient.SqlCommand

        comSPNajdiKon = New SqlClient.SqlCommand
        KtoNajdeno = wKtoPoc
        Try
            With comSPNajdiKon
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_lkpSleden"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra", wKtoPoc))
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Anal"))
                .Parameters.Add(New SqlClient.SqlParameter("@Nacin", "SLEDEN"))
                .Parameters.Add(New SqlClient.SqlParameter("@AlfaMoze", "D"))

                ' Char outputs come back blank-padded to their size, hence the Trim when they are
                ' read.
                .Parameters.Add(New SqlClient.SqlParameter("@SlednaSifra", SqlDbType.Char, 10))
                .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                .Parameters("@SlednaSifra").Value = ""

                .Parameters.Add(New SqlClient.SqlParameter("@SlednoIme", SqlDbType.Char, 70))
                .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                .Parameters("@SlednoIme").Value = ""

                .Parameters.Add(New SqlClient.SqlParameter("@SlednoIme2", SqlDbType.Char, 70))
                .Parameters("@SlednoIme2").Direction = ParameterDirection.Output
                .Parameters("@SlednoIme2").Value = ""

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue


                .ExecuteNonQuery()

                ' The procedure's return value is the error code; only zero copies the found code
                ' and name out.
                If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                    KtoNajdeno = Convert.ToString(.Parameters("@SlednaSifra").Value).Trim
                    ImeKtoNajdeno = Convert.ToString(.Parameters("@SlednoIme").Value).Trim
                End If


            End With
        Catch ex As Exception
            ' False only on an exception; a nonzero @Greska still returns True, and DrugoLoad
            ' ignores the result anyway.
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' 20 pixels more when OdobrDenaMalRabat adds the region row in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        If OdobrDenaMalRabat > 0 Then
            Return 600
        End If
        Return 580
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' The button stays disabled during the whole run, so a second click cannot start a
        ' parallel insert.
        cmdObrabotka.Enabled = False
        Dim DatNal As Date
        ' Proverki also opens or creates the order and returns its date through DatNal, which
        ' every generated document uses.
        If Proverki(DatNal) Then
            TekstPoraki.Text = ""
            VnesiOdobrenija(DatNal)
        Else
            TekstPoraki.BackColor = Color.Red
        End If
        cmdObrabotka.Enabled = True

        ActiveControl = cmdKraj
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Runs the chosen stored procedure and copies each row into KupStavki. It also records a
    ''' customer code in KupNiza each time Sifra_Kup differs from the previous row, so grouping
    ''' relies on rows arriving ordered by customer. It then passes both arrays on to ZacuvajFinDok.
    ''' </summary>
    Private Sub VnesiOdobrenija(ByVal DatNal As Date)
        Dim iVk As Integer

        Dim BrKup As Int32
        Dim TekKup As String
        Dim prevkup As String

        Dim SosedenKup As String
        Dim MaxStavki As Integer
        Dim MaxBrKup As Integer
        Dim f As Integer
        Dim wSpecOdobr As String
        Dim PosDozC2 As Integer = 0
        Dim drpDoc As SqlClient.SqlDataReader = Nothing
        Dim KoiCeniKup As String = ""

        ' Turns bSpecFormaPecKoic into a comma list, one character per item: "ABC" becomes
        ' "A,B,C".
        If bSpecFormaPecKoic <> "" Then
            PosDozC2 = bSpecFormaPecKoic.Trim.Length
            For f = 0 To PosDozC2 - 1
                If KoiCeniKup <> "" Then
                    KoiCeniKup &= ","
                End If
                KoiCeniKup &= bSpecFormaPecKoic.Substring(f, 1)
            Next
        End If


        wSpecOdobr = ""

        If OdobrDenaMalRabat > 0 Then
            wSpecOdobr = "D"
        End If

        ' Starting capacities; the arrays grow in steps of 100 and 20 as rows arrive and are
        ' trimmed to the used size after the read.
        MaxStavki = 200
        Dim KupStavki(MaxStavki) As StavZaOdobr
        MaxBrKup = 50
        Dim KupNiza(MaxBrKup) As String

        prevkup = ""
        SosedenKup = ""


        TekstPoraki.Text = ""
        TekstPoraki.BackColor = Color.White
        '-------------------------------------------------------------------
        Dim com As SqlClient.SqlCommand
        com = New SqlClient.SqlCommand
        Try
            ' TekKup is not a customer here but a step marker ("0" to "4") shown in the error
            ' message, so a failure can be traced to the command, the read or the copy of fields.
            TekKup = "0"

            With com

                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                ' Checked in this order, so DaliKomSpecRabat wins over
                ' SpecFormaPecSpecRabatKomint, which wins over wSpecOdobr.
                If DaliKomSpecRabat = "D" Then  'Rabat od kom info
                    .CommandText = "sp_GenOdobrenija_RabatOdKomint"
                ElseIf SpecFormaPecSpecRabatKomint = "D" Then
                    .CommandText = "sp_GenOdobrenija_Dva_Rabati"
                ElseIf wSpecOdobr = "D" Then
                    .CommandText = "sp_GenOdobrenija_Dva_RabatiSP"
                Else
                    .CommandText = "sp_GenOdobrenija"
                End If

                .CommandTimeout = TekOpc.TimeOutOgromen
                .Parameters.Clear()

                ' The extra parameters follow the same branch the procedure was chosen by, except
                ' that with DaliKomSpecRabat "D" the plain @ProcOdob branch runs unless
                ' SpecFormaPecSpecRabatKomint is also "D".
                If wSpecOdobr = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ProcOdob", bProcOdobr))
                    .Parameters.Add(New SqlClient.SqlParameter("@DenoviOdob1", OdobrDenaGolRabat))
                    .Parameters.Add(New SqlClient.SqlParameter("@DenoviOdobMal", OdobrDenaMalRabat))
                    .Parameters.Add(New SqlClient.SqlParameter("@DodRabat", DodRabatZaDenaMaxRabPlak))
                    If Odobr2Rabati = "N" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Odobr2Rabati", "N"))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Odobr2Rabati", "D"))
                    End If

                    If txtReg.Text <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", TxtVoInt(txtReg.Text)))
                    End If

                ElseIf SpecFormaPecSpecRabatKomint <> "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ProcOdob", Convert.ToDecimal(txtProcOdobr.Text)))
                Else
                    ' In this path a CijaFakt of "SWM2" forces @DodRabat to 2; otherwise @DodRabat
                    ' is sent only when the parameter is above zero, leaving the procedure's
                    ' default in place.
                    If CijaFakt = "SWM2" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DodRabat", 2))
                    Else
                        If DodRabatZaDenaMaxRabPlak > 0 Then
                            .Parameters.Add(New SqlClient.SqlParameter("@DodRabat", DodRabatZaDenaMaxRabPlak))
                        End If
                    End If


                    If DenaMaxRabPlakOdOrg = "D" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DenaMaxRabPlakOdOrg", "D"))
                    End If
                    If Odobr2Rabati = "N" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Odobr2Rabati", "N"))
                    End If

                End If

                .Parameters.Add(New SqlClient.SqlParameter("@PocDatFak", txtPocDatFak.Value))
                ' An empty text box is sent as DBNull rather than an empty string, the same for
                ' @Sifra_Kup and @KoiCeniKup.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal_Upl", IIf(txtSifNalUpl.Text = "", DBNull.Value, txtSifNalUpl.Text)))

                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Upl_Od", txtDatOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Upl_Do", txtDatDo.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(txtSifKup.Text = "", DBNull.Value, txtSifKup.Text)))

                .Parameters.Add(New SqlClient.SqlParameter("@Kto", txtKto.Text))

                .Parameters.Add(New SqlClient.SqlParameter("@TolerRazlUpl", TxtVoDec(txtRazlPlakOK.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@GrpOdobKup", txtGrpDok.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiCeniKup", IIf(KoiCeniKup = "", DBNull.Value, KoiCeniKup)))
                ' "D" only for firm "CALNOREL" when CigFirma is not "D".
                .Parameters.Add(New SqlClient.SqlParameter("@DaliIAneks1", IIf(TekParam.KojaFirma = "CALNOREL" AndAlso TekParam.CigFirma <> "D", "D", "N")))

                .Parameters.Add(New SqlClient.SqlParameter("@TolerDenaDocni", TxtVoDec(txtDozvKasniDena.Text)))

                If PoUplati = "N" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PoUplati", PoUplati))
                ElseIf PoUplati = "F" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PoUplati", PoUplati))
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe_Fri", IIf(OeFakZaOdobr <> "", OeFakZaOdobr, DBNull.Value)))
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiDokStornoNeOdobr", IIf(KoiDokStornoNeOdobr <> "", KoiDokStornoNeOdobr, DBNull.Value)))
                End If
                If DaliKomSpecRabat = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@RabatOdKomint", "D"))
                End If

                ' The reader is closed at the end of the read or in the Catch, never left open for
                ' the next command on cn.
                drpDoc = .ExecuteReader

            End With

            iVk = -1
            BrKup = -1
            TekKup = "1"
            With drpDoc
                While .Read

                    TekKup = "2"
                    iVk += 1
                    ' iVk starts at -1, so row 201 (index 201) is the first to trigger growth, to
                    ' 300.
                    If iVk > MaxStavki Then
                        MaxStavki += 100
                        ReDim Preserve KupStavki(MaxStavki)
                    End If

                    TekKup = "3"

                    SosedenKup = ObjVoStr(.Item("Sifra_Kup"))
                    ' A new code is appended only on a change, so the same customer in two
                    ' separate runs of rows appears twice in KupNiza.
                    If SosedenKup <> prevkup Then
                        BrKup += 1
                        If BrKup > MaxBrKup Then
                            MaxBrKup += 20
                            ReDim Preserve KupNiza(MaxBrKup)
                        End If
                        KupNiza(BrKup) = SosedenKup
                        prevkup = SosedenKup
                    End If


                    TekKup = "4"

                    KupStavki(iVk).AnID_Upl = ObjVoInt(.Item("AnID_Upl"))
                    KupStavki(iVk).AnID_Fak = ObjVoInt(.Item("AnID_Fak"))
                    KupStavki(iVk).Sifra_OEF = ObjVoStr(.Item("Sifra_OEF"))
                    KupStavki(iVk).Sifra_DokF = ObjVoStr(.Item("Sifra_DokF"))

                    KupStavki(iVk).Broj_DokF = ObjVoStr(.Item("Broj_DokF"))
                    KupStavki(iVk).Datum_Upl = ObjVoDate(.Item("Datum_Upl"))
                    KupStavki(iVk).Datum_Fak = ObjVoDate(.Item("Datum_Fak"))
                    KupStavki(iVk).Rok = ObjVoInt(.Item("Rok"))
                    KupStavki(iVk).Sifra_Kup = SosedenKup
                    KupStavki(iVk).Iznos_Fak = ObjVoDec(.Item("Iznos_Fak"))
                    KupStavki(iVk).POsn1 = ObjVoDec(.Item("POsn1"))

                    KupStavki(iVk).POsn2 = ObjVoDec(.Item("POsn2"))
                    KupStavki(iVk).Osn1 = ObjVoDec(.Item("Osn1"))
                    KupStavki(iVk).Osn2 = ObjVoDec(.Item("Osn2"))

                    ' Both special procedures return the percent in ProcOdobr; the others return
                    ' Spec_Rabat.
                    If SpecFormaPecSpecRabatKomint = "D" OrElse wSpecOdobr = "D" Then
                        KupStavki(iVk).Spec_Rabat = ObjVoDec(.Item("ProcOdobr"))
                    Else
                        KupStavki(iVk).Spec_Rabat = ObjVoDec(.Item("Spec_Rabat"))
                    End If

                    KupStavki(iVk).Izn_Plateno = ObjVoDec(.Item("Izn_Plat"))


                End While

                .Close()
            End With

        Catch ex As Exception
            ' On failure no document is written; the marker tells how far the read got.
            If drpDoc IsNot Nothing AndAlso Not drpDoc.IsClosed Then
                drpDoc.Close()
            End If
            TekstPoraki.Text = TekKup & ": " & "Greska vo presmetka na odobrenija"
            TekstPoraki.BackColor = Color.Red
            Exit Sub
        End Try

        ' Trims both arrays to the rows and customers actually read; with no rows iVk is -1 and
        ' ReDim to -1 gives empty arrays.
        MaxStavki = iVk

        ReDim Preserve KupStavki(MaxStavki)
        ReDim Preserve KupNiza(BrKup)

        If MaxStavki > -1 Then
            ZacuvajFinDok(KupStavki, KupNiza, DatNal, wSpecOdobr)
        Else
            TekstPoraki.Text = "NE SE NAPRAVI NI EDNO ODOBRENIE"
        End If


    End Sub

    ''' <summary>
    ''' Walks the buffered rows and builds documents: when grouping, an outer pass per customer code
    ''' gathers that customer's rows into one document; otherwise the outer loop runs once and each
    ''' row starts and saves its own document. It then reports counts and, if asked, prints each
    ''' saved document the requested number of times.
    ''' </summary>
    Private Sub ZacuvajFinDok(ByVal TekStavki() As StavZaOdobr, ByVal TekSifKup() As String, ByVal DatNal As Date, ByVal wSpecOdobr As String)
        Dim i As Integer
        Dim j As Integer
        Dim mojIst As Integer
        Dim wArray() As PolinjaZaKluc
        Dim wBrZapArray As Integer
        Dim mojOd As Integer
        Dim MaxDrug As Integer
        Dim MojFinDok2 As BazaFinDok = New BazaFinDok

        Dim wSpecProcOd As Decimal
        Dim wSpecProcOdobr As Decimal
        wSpecProcOdobr = Convert.ToDecimal(txtProcOdobr.Text)
        TekstPoraki.Text = ""
        wBrZapArray = -1
        ' An empty array; AzFinDokVoBaza appends a key per saved document and raises wBrZapArray,
        ' which therefore ends as saved count minus one.
        ReDim wArray(wBrZapArray)
        '------------------------------------------------------------------
        mojOd = UBound(TekStavki)

        If txtGrpDok.Text = "D" Then
            mojIst = UBound(TekSifKup)
        Else
            mojIst = 0
        End If

        Try
            ' In grouped mode this visits every entry of TekSifKup; otherwise mojIst is 0 and the
            ' outer loop runs once, with TekSifKup(0) compared only under the Or.
            For i = 0 To mojIst
                Dim MojIznos As Decimal
                Dim MojDanok1 As Decimal
                Dim MojDanok2 As Decimal
                Dim MojPlateno As Decimal

                Dim StavkiToFinDok() As StaFinOdobr
                Dim ZatvSt() As FinZatv
                Dim BrStavki As Integer
                Dim MaxStavNaFinDok As Integer
                Dim uk As Integer
                Dim dok As Integer
                Dim ZatvIznos As Decimal

                If txtGrpDok.Text = "D" Then
                    InicFinDok(MojFinDok2, TekSifKup(i), DatNal, MojDanok1, MojDanok2, MojIznos, MojPlateno, StavkiToFinDok, ZatvSt, BrStavki, MaxStavNaFinDok)
                End If

                For j = 0 To mojOd
                    If txtGrpDok.Text <> "D" Then
                        InicFinDok(MojFinDok2, TekStavki(j).Sifra_Kup, DatNal, MojDanok1, MojDanok2, MojIznos, MojPlateno, StavkiToFinDok, ZatvSt, BrStavki, MaxStavNaFinDok)
                    End If
                    ' Or rather than OrElse, but both sides are cheap; with grouping off every row
                    ' passes.
                    If TekStavki(j).Sifra_Kup = TekSifKup(i) Or txtGrpDok.Text <> "D" Then

                        ' The screen percent applies only when above zero and not in the
                        ' OdobrDenaMalRabat path; otherwise the row's own percent is used, and the
                        ' next check forces the row percent whenever SpecFormaPecSpecRabatKomint
                        ' is "D".
                        If wSpecProcOdobr > 0 AndAlso wSpecOdobr <> "D" Then
                            wSpecProcOd = wSpecProcOdobr
                        Else
                            wSpecProcOd = TekStavki(j).Spec_Rabat
                        End If

                        If SpecFormaPecSpecRabatKomint = "D" Then
                            wSpecProcOd = TekStavki(j).Spec_Rabat
                        End If


                        Dim IznosPoStavka As Decimal = 0

                        ' Each nonzero base becomes its own line with its own tax percent; a row
                        ' whose two bases are both zero adds no line and no amount.
                        If TekStavki(j).Osn1 <> 0 Then
                            BrStavki += 1
                            If BrStavki > MaxStavNaFinDok Then
                                MaxStavNaFinDok += 20
                                ReDim Preserve StavkiToFinDok(MaxStavNaFinDok)
                            End If
                            StavkiToFinDok(BrStavki).AnID_Fak = TekStavki(j).AnID_Fak
                            StavkiToFinDok(BrStavki).AnID_Upl = TekStavki(j).AnID_Upl

                            StavkiToFinDok(BrStavki).Proc_Odobr = wSpecProcOd
                            StavkiToFinDok(BrStavki).POsn = TekStavki(j).POsn1
                            StavkiToFinDok(BrStavki).Iznos_Fak = TekStavki(j).Osn1
                            IznosPoStavka += TekStavki(j).Osn1 * wSpecProcOd / 100

                            ' The tax share of the gross amount: base 1180 at 5 percent gives 59,
                            ' and with POsn1 18 the tax is 59 - 59 / 1.18 = 9.
                            MojDanok1 += TekStavki(j).Osn1 * wSpecProcOd / 100 - (TekStavki(j).Osn1 * wSpecProcOd / 100 / (1 + TekStavki(j).POsn1 / 100))

                        End If

                        If TekStavki(j).Osn2 <> 0 Then
                            BrStavki += 1
                            If BrStavki > MaxStavNaFinDok Then
                                MaxStavNaFinDok += 20
                                ReDim Preserve StavkiToFinDok(MaxStavNaFinDok)
                            End If
                            StavkiToFinDok(BrStavki).AnID_Fak = TekStavki(j).AnID_Fak
                            StavkiToFinDok(BrStavki).AnID_Upl = TekStavki(j).AnID_Upl

                            StavkiToFinDok(BrStavki).Proc_Odobr = wSpecProcOd
                            StavkiToFinDok(BrStavki).POsn = TekStavki(j).POsn2
                            StavkiToFinDok(BrStavki).Iznos_Fak = TekStavki(j).Osn2
                            IznosPoStavka += TekStavki(j).Osn2 * wSpecProcOd / 100
                            MojDanok2 += TekStavki(j).Osn2 * wSpecProcOd / 100 - (TekStavki(j).Osn2 * wSpecProcOd / 100 / (1 + TekStavki(j).POsn2 / 100))

                            '--------------------------------------------------------------------------------
                        End If

                        ' Rounded to whole units per row before summing, with Math.Round's default
                        ' to-even rule, so 58.5 becomes 58 and 59.5 becomes 60.
                        IznosPoStavka = Math.Round(IznosPoStavka, 0)
                        MojIznos += IznosPoStavka

                        ' The row's open balance, capped at this row's amount: Iznos_Fak 1000 with
                        ' 980 paid closes 20, with 900 paid it closes 59 when IznosPoStavka is 59.
                        ZatvIznos = TekStavki(j).Iznos_Fak - TekStavki(j).Izn_Plateno
                        If ZatvIznos > 0 Then
                            If ZatvIznos > IznosPoStavka Then
                                ZatvIznos = IznosPoStavka
                            End If
                            ' ZatvSt starts empty from InicFinDok, so UBound is -1 and the first
                            ' entry lands at index 0.
                            dok = UBound(ZatvSt)
                            dok += 1
                            ReDim Preserve ZatvSt(dok)
                            uk = dok
                            ZatvSt(uk).AnID = TekStavki(j).AnID_Fak
                            ZatvSt(uk).IznZaZatv = ZatvIznos
                        End If

                        '-------------------------------------
                        If txtGrpDok.Text <> "D" AndAlso BrStavki > -1 Then
                            ReDim Preserve StavkiToFinDok(BrStavki)
                            AzFinDokVoBaza(MojFinDok2, StavkiToFinDok, ZatvSt, MojIznos, MojDanok1, MojDanok2, wArray, wBrZapArray, MaxDrug)
                        End If
                    End If
                Next

                ' Grouped mode saves once after all of the customer's rows; the array is trimmed
                ' so unused slots are not passed on.
                If BrStavki > -1 AndAlso txtGrpDok.Text = "D" Then
                    ReDim Preserve StavkiToFinDok(BrStavki)
                    AzFinDokVoBaza(MojFinDok2, StavkiToFinDok, ZatvSt, MojIznos, MojDanok1, MojDanok2, wArray, wBrZapArray, MaxDrug)
                End If

            Next

            ' MaxDrug is never assigned before AzFinDokVoBaza, so it starts at 0 and counts failed
            ' saves.
            TekstPoraki.Text &= "VNESENI SE " & (wBrZapArray + 1).ToString & " STAVKI " & vbCrLf
            If MaxDrug > 0 Then
                TekstPoraki.Text &= "POSTAPKATA ZAVR[I SO PROBLEMI"
            Else
                TekstPoraki.Text &= "POSTAPKATA ZAVR[I USPE[NO"
            End If

        Catch ex As Exception
            TekstPoraki.Text = "POSTAPKATA ZAVR[I NEUSPE[NO"
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try

        If txtPecOdob.Text = "D" Then

            Dim BrKopijica As Integer
            BrKopijica = TxtVoInt(txtBrKopii.Text)
            ' Prints only documents that were saved; with none, UBound is -1 and the loop does not
            ' run.
            For mojIst = 0 To UBound(wArray)
                IzvMater.FinOdobrenie("P", wArray(mojIst).Sifra_OE.ToString, wArray(mojIst).Sifra_Dok.ToString, wArray(mojIst).Broj_dok.ToString, False, BrKopijica)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Resets the document object and the caller's running totals and line arrays before a new
    ''' document is built. Broj_dok is taken from SledenBroj after Odnovo and ForsNov, and the line
    ''' array starts with room for 21 lines while the closing array starts empty.
    ''' </summary>
    Private Sub InicFinDok(ByRef MojFinDok As BazaFinDok, ByVal wSifKup As String, ByVal DatNal As Date, ByRef wDanok1 As Decimal, ByRef wDanok2 As Decimal, ByRef wIznos As Decimal, ByRef wPlateno As Decimal,
        ByRef MoiStavOdob() As StaFinOdobr, ByRef MoiStZatv() As FinZatv, ByRef iSt As Int32, ByRef iVkst As Integer)
        wDanok1 = 0
        wDanok2 = 0
        wIznos = 0
        wPlateno = 0
        With MojFinDok
            .Odnovo()
            .ProveriGLK = False
            .ForsNov = True
            .Sifra_OE = MojDefOe
            .Sifra_Dok = txtSifDok.Text
            .Broj_dok = .SledenBroj
            .Sifra_Nal = txtSifNal.Text
            .Broj_Nal_BezProv = Convert.ToInt32(txtBrNal.Text)
            .Sifra_Kup = wSifKup
            .Datum_Dok = txtDatDo.Value
            .Datum_Nal = DatNal
            .Kto = txtKto.Text
            .OdKojaMaska = "OD"
            .ProveriGLK = False
        End With

        iSt = -1
        iVkst = 20
        ReDim MoiStavOdob(iVkst)
        ReDim MoiStZatv(-1)

    End Sub

    ''' <summary>
    ''' Applies bZnakDok to the totals, attaches the lines and closing entries, saves the document
    ''' and records its key or counts a failure. An exception from the save is not caught here and
    ''' ends the whole loop in ZacuvajFinDok.
    ''' </summary>
    Private Sub AzFinDokVoBaza(ByVal MojFinDok As BazaFinDok, ByVal MoiStavOdob() As StaFinOdobr, ByVal MoiStZatv() As FinZatv, ByVal wIznos As Decimal, ByVal wDanok1 As Decimal, ByVal wDanok2 As Decimal,
                                ByRef VneseniDok() As PolinjaZaKluc, ByRef iVn As Integer, ByRef iVkNevneseni As Integer)

        Dim Koja_Gr As Greski
        Dim Greski As Integer

        Dim wiznos1 As Decimal

        ' Amount rounded to whole units, taxes to two decimals, after the sign is applied: 59
        ' becomes -59 when bZnakDok is -1.
        wiznos1 = Math.Round(wIznos * bZnakDok, 0)

        MojFinDok.IznosPoNovo = wiznos1
        MojFinDok.Danok1 = Math.Round(wDanok1 * bZnakDok, 2)
        MojFinDok.Danok2 = Math.Round(wDanok2 * bZnakDok, 2)



        MojFinDok.StaOdobr = MoiStavOdob
        MojFinDok.StavkiZatv = MoiStZatv
        If MoiStZatv Is Nothing = False Then
            Dim SumaZatverena As Decimal
            Dim Razlika As Decimal
            SumaZatverena = 0
            For Greski = 0 To UBound(MoiStZatv)
                ' Entries whose IznDok sign is opposite to the document amount are subtracted,
                ' others added.
                If (MoiStZatv(Greski).IznDok < 0 AndAlso wiznos1 > 0) OrElse (MoiStZatv(Greski).IznDok > 0 AndAlso wiznos1 < 0) Then

                    SumaZatverena += MoiStZatv(Greski).IznZaZatv * -1
                Else
                    SumaZatverena += MoiStZatv(Greski).IznZaZatv
                End If
            Next
            Razlika = Math.Abs(SumaZatverena) - Math.Abs(wiznos1)
            ' A difference of up to one unit in favour of the closed sum replaces the document
            ' amount with that sum: closed 100 against -99 gives Razlika 1 and an amount of -100;
            ' larger gaps or a smaller closed sum keep the rounded amount.
            If Razlika <= 1 AndAlso Razlika > 0 Then
                MojFinDok.IznosPoNovo = Math.Abs(SumaZatverena) * bZnakDok
            End If
        End If

        If MojFinDok.Zacuvaj(Koja_Gr) Then
            With TekstPoraki
                .Text += "Vnesen Dok " & MojFinDok.Broj_dok & vbCrLf

            End With

            ' iVn counts from -1, so after the first save the array holds one key at index 0.
            iVn += 1
            ReDim Preserve VneseniDok(iVn)

            VneseniDok(iVn).Sifra_OE = Convert.ToInt32(MojFinDok.Sifra_OE)
            VneseniDok(iVn).Sifra_Dok = Convert.ToInt32(MojFinDok.Sifra_Dok)
            VneseniDok(iVn).Broj_dok = Convert.ToInt32(MojFinDok.Broj_dok)

        Else
            With TekstPoraki
                .Text += "Ne e vnesen dok " & MojFinDok.Broj_dok & " za kup. " & MojFinDok.Sifra_Kup & " GR: " & Koja_Gr.Poraka & vbCrLf

            End With
            iVkNevneseni += 1
        End If

    End Sub

    ''' <summary>
    ''' Loads the order given by txtSifNal and txtBrNal; if it is absent, creates it dated txtDatDo
    ''' with Sts_kniz "N" and VleguvaVoRekap "D". Datum_Nal returns the date of the existing or new
    ''' order; False means the order could not be saved.
    ''' </summary>
    Private Function DajPodZaNalog(ByRef Datum_Nal As Date) As Boolean
        ' Vo slucaj da ne postoi nalogot, se kreira

        Dim Koja_Gr As Greski

        Dim MojNalog As New BazaNalozi
        With MojNalog
            .Sifra_Nal = txtSifNal.Text
            .Broj_Nal = TxtVoInt(txtBrNal.Text)

            If .Podigni(True, PodigniOpcii.Postoecki, Koja_Gr) = False Then

                Datum_Nal = txtDatDo.Value
                .Datum_Nal = Datum_Nal
                .Sts_kniz = "N"
                .VleguvaVoRekap = "D"

                If .Zacuvaj(Koja_Gr) = False Then
                    TekstPoraki.Text = "NE MO@E DA SE OTVORI NALOG " & txtSifNal.Text & "/" & txtBrNal.Text
                    Return False
                End If
            Else
                Datum_Nal = .Datum_Nal
            End If
        End With
        Return True

    End Function

    ''' <summary>
    ''' Checks run in order and stop at the first failure, with its message left in TekstPoraki; the
    ''' order is touched only after all field checks pass.
    ''' </summary>
    Private Function Proverki(ByRef DatNal As Date) As Boolean


        If txtBrNal.Text = "" Then
            TekstPoraki.Text = "VNESETE BROJ NA NALOG"
            Return False
        End If

        Dim wTolerRazlUpl As Decimal

        wTolerRazlUpl = TxtVoDec(txtRazlPlakOK.Text)

        ' Only the upper bound is checked; a negative or unparsable tolerance passes to the
        ' procedure as TxtVoDec returns it.
        If wTolerRazlUpl > 100 Then
            TekstPoraki.Text = "Tolerantniot kusok za uplata ne mo`e da bide pogolem od 100 denari."
            Return False
        End If

        If txtKto.Text = "" Then
            TekstPoraki.Text = "MORA DA SE VNESE KONTO"
            Return False
        End If

        Return DajPodZaNalog(DatNal)

    End Function

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = {"", "a-vnes_finodb", "a-pec_finodb", "a-anal_finodb"}
    End Function

    ''' <summary>
    ''' One row from the stored procedure: the invoice and payment ids and identity, two bases Osn1
    ''' and Osn2 with their percents POsn1 and POsn2, the invoice amount and amount paid used for
    ''' closing, and the per-row percent in Spec_Rabat.
    ''' </summary>
    Private Structure StavZaOdobr
        Dim AnID_Upl As Integer
        Dim AnID_Fak As Integer
        Dim Sifra_OEF As String
        Dim Sifra_DokF As String
        Dim Broj_DokF As String
        Dim Datum_Upl As Date
        Dim Datum_Fak As Date
        Dim Rok As Integer
        Dim Sifra_Kup As String
        Dim Iznos_Fak As Decimal
        Dim POsn1 As Decimal
        Dim POsn2 As Decimal
        Dim Osn1 As Decimal
        Dim Osn2 As Decimal
        Dim Spec_Rabat As Decimal
        Dim Izn_Plateno As Decimal
    End Structure

End Class
