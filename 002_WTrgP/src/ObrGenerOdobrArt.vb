' Splits an entered amount across organisational units in proportion to each unit's sales of one
' article, and saves one document per unit. IzvrsiObrabotka validates the form and clears the
' previous run. NajdiProdazbaZaOrged then runs sp_Prod_PoOE with the unit or group, the date
' range, the article and the checked sales document types, and fills listaOeVredn with each unit's
' value and share. Next the article's tariff and rate and the chosen document type are loaded
' once. NapraviDokZaEdnaOe then saves a document per list entry, with progress and errors written
' to TekstPoraki.
Imports System.Data.SqlClient


Partial Public Class ObrGenerOdobrArt

    ''' <summary>
    ''' Replaced by a new instance for every unit in NapraviDokZaEdnaOe, so after a run it holds
    ''' only the last document built.
    ''' </summary>
    Public WithEvents MojDokr As BazaDokrOdobr
    ''' <summary>
    ''' Shared error holder passed to the Podigni and Zacuvaj calls. It is reset to Nothing before
    ''' each document, and its Poraka is shown when a save fails.
    ''' </summary>
    Private greska As Greski = Nothing
    ''' <summary>
    ''' Holds OeVrednost entries. NajdiProdazbaZaOrged fills it, IzvrsiObrabotka reads it and
    ''' ResetirajParam clears it, so units from an earlier run are not processed twice.
    ''' </summary>
    Private listaOeVredn As New ArrayList
    ''' <summary>
    ''' Loaded by txtTipDok_Validated and again by IzvrsiObrabotka; its Sifra_Za and Plus_Minus
    ''' decide the direction and sign of every generated document.
    ''' </summary>
    Private wMojTipDok As New BazaTipDok

    ''' <summary>
    ''' One unit's row from the sales query. VkProdazba is the same total for every entry, and
    ''' ProcentOdProdazba is the fraction of the entered amount this unit receives.
    ''' </summary>
    Private Class OeVrednost
        Public Sifra_oe As String = ""
        Public Vrednost As Decimal = 0
        Public VkProdazba As Decimal = 0
        Public ProcentOdProdazba As Decimal = 0
    End Class

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "GENERIRANJE ODOBRENIJA"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out the filter fields first (group, supplier, article, date range, sales document
    ''' types), then leaves a gap before the fields that describe the generated documents.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", TocnaVisina, TekProm.fontTekNum, 9, 1100)

        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovBezGroup()
        DodPoleOpisMe("p-gr_orged", 4, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("m-dobavuvac", 7, lblSifra_Kup, txtKomint, lblImeKup, 20)
        DodPoleOpisMe("m-skrart", 7, lblArt, txtSifArt, lblImeArt, 20)
        DodPoleMe("m-prodazba", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblDo, txtDo)
        DodPoleMe("meni-TD", 16, lblTipDokProd, lstTipDokProd)

        NadoluTekMe(1.5)
        DodPoleMe("oz-i", 8, lblIznosOdobr, txtIznos)
        NadoluTekMe(0.3)
        DodPoleMe("m-ododat", 8, lblDatumDok, txtDatumDok)
        DodPoleOpisMe("m-tipdokodobr", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleMe("m-opis", 15, lblOpis, txtOpis)

        ZavrsiNovBezGroup()

    End Sub

    ''' <summary>
    ''' Moves the message box below the form fields and makes it read-only. It also fills the sales
    ''' document type list from sp_PodigniMatTipDok and prechecks the codes in sTipDokProd.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.TekstPoraki.Top += 330
        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        Me.TekstPoraki.ReadOnly = True

        Me.TekstPoraki.PrivFiltAkt = True
        Me.TekstPoraki.PrivFiltLock_RO = True

        Me.lblIznosOdobr.BackColor = Color.Yellow
        Me.lblTipDok.BackColor = Color.Orange

        lstTipDokProd.Height = 70
        lstTipDokProd.Width = 200

        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Dim sTipDokProd As String() = New String() {"100", "101"} ' Lista od tipovi na finansiski dokument

    ''' <summary>
    ''' Set only when every unit's document is saved; DaliMozePak returns its negation.
    ''' </summary>
    Private daliUspesnaObrabotka As Boolean = False
    Protected Overrides Sub IzvrsiObrabotka()
        ' Clearing first means a second run starts with an empty unit list and a white message
        ' box.
        ResetirajParam()
        If ProveriPolinja() = False Then
            Exit Sub
        End If

        Dim pomDaliUspesno As Boolean = True

        Try
            ' An empty or failed sales query writes its own message and returns False, so nothing
            ' is generated and no final success or failure line is added.
            If NajdiProdazbaZaOrged() = True AndAlso listaOeVredn.Count > 0 Then
                Dim i As Integer
                Dim miEd As New BazaArtikl, wSifTar As String
                Dim wPOsn As Decimal = 0
                ' The tariff code comes from the article record. The rate in wPOsn starts at 0 and
                ' is sent with every document line.
                If miEd.Podigni(txtSifArt.Text, CType(1, PodigniOpcii), Nothing) Then
                    wSifTar = miEd.Sifra_Tar
                End If

                If UnvMater.NajdiPOsnZaArt(Artikal, wPOsn) = True Then

                End If
                ' The document type is loaded once for all units; if it cannot be loaded, no
                ' document is created.
                If Not wMojTipDok.Podigni(TipDokOdobrenie, PodigniOpcii.Postoecki, greska) Then
                    TekstPoraki.BackColor = Color.Red
                    TekstPoraki.AppendText(vbCrLf & "Postapkata e NEuspesno zavrsena!")
                    Exit Sub
                End If
                Dim wKto As String = BazaTipDok.PrvoKonto(TipDokOdobrenie)
                ' The loop does not stop at the first failed unit. Documents already saved for
                ' earlier units stay saved, and only the final message reports the failure.
                For i = 0 To listaOeVredn.Count - 1
                    If NapraviDokZaEdnaOe(listaOeVredn.Item(i), wSifTar, wPOsn, wKto) = False Then
                        pomDaliUspesno = False
                    End If
                Next
                If pomDaliUspesno = True Then
                    TekstPoraki.BackColor = Color.LightGreen
                    TekstPoraki.AppendText(vbCrLf & "Postapkata e uspesno zavrsena!")
                    daliUspesnaObrabotka = True
                Else
                    TekstPoraki.BackColor = Color.Red
                    TekstPoraki.AppendText(vbCrLf & "Postapkata e NEuspesno zavrsena!")
                End If
            End If
        Catch ex As Exception
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.AppendText(vbCrLf & "Postapkata e NEuspesno zavrsena! -" & ex.Message)
        End Try
    End Sub

    Protected Overrides Function DaliMozePak() As Boolean
        Return Not daliUspesnaObrabotka
    End Function

    ''' <summary>
    ''' Returns True only when the procedure returned at least one row. Each row becomes an
    ''' OeVrednost, and every empty filter is sent as DBNull.
    ''' </summary>
    Private Function NajdiProdazbaZaOrged() As Boolean
        Dim sqlCDod As New SqlCommand
        Dim sqlDAdapter As New SqlDataAdapter
        Dim ds As New DataSet

        Dim uspMarz As Boolean = False

        Try
            With sqlCDod
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()

                .CommandText = "sp_Prod_PoOE"

                ' The group's unit list is sent, or the single unit when no group is entered. An empty value goes as NULL.
                Dim pom As String = KoiOrgEd
                ' A non-empty group list takes precedence; the single unit field is used only when
                ' the group yields nothing.
                If pom = "" Then pom = SifOrgEd
                If pom = "" Then
                    .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiOE", pom))
                End If

                If DatOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                End If
                If DatDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
                End If
                ' The same article code is sent as both bounds, so the query covers exactly one
                ' article.
                If Artikal = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", Artikal))
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Artikal))
                End If

                ' TipDokProd is whatever the list returns for its checked items; with nothing
                ' checked it may be empty and go as NULL.
                If TipDokProd = "" Then
                    .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
                End If

            End With

            sqlDAdapter = New SqlDataAdapter(sqlCDod)
            sqlDAdapter.Fill(ds)

            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ' Gi polnime vistinskite podatoci
                    Dim vkVrednost As Decimal = 0
                    ' The total must be known before the loop, because each unit's share is its
                    ' value divided by this total. For example, units with 600 and 400 give a
                    ' total of 1000 and shares of 0.6 and 0.4.
                    VkupnaVrednostProdazba(ds, vkVrednost)
                    Dim i As Integer
                    For i = 0 To ds.Tables(0).Rows.Count - 1
                        Dim pomOeVredn As New OeVrednost
                        pomOeVredn.Sifra_oe = Konv.ObjVoStr(ds.Tables(0).Rows(i)("Sifra_oe"))
                        pomOeVredn.Vrednost = Konv.ObjVoDec(ds.Tables(0).Rows(i)("Vr_krajna"))
                        pomOeVredn.VkProdazba = vkVrednost
                        pomOeVredn.ProcentOdProdazba = UnvFunkcii.PodeliDvaBroja(pomOeVredn.Vrednost, pomOeVredn.VkProdazba)
                        listaOeVredn.Add(pomOeVredn)
                    Next
                    TekstPoraki.AppendText("Prevzemeni podatoci za prodazba." & vbCrLf)
                    uspMarz = True
                Else
                    TekstPoraki.BackColor = Color.Yellow
                    ' Text is replaced rather than appended here, so earlier messages in the box
                    ' are lost.
                    TekstPoraki.Text = "NEMA PODATOCI za prodazba za izbranite filtri!"
                End If
            Else
                TekstPoraki.BackColor = Color.Yellow
                TekstPoraki.Text = "NEMA PODATOCI za prodazba za izbranite filtri!"
            End If
        Catch e As Exception
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.Text = "Greska pri proverka na prodazba:" & e.Message
        End Try

        Return uspMarz
    End Function

    ''' <summary>
    ''' Builds and saves one document for one unit with a single line for the selected article.
    ''' Returns the result of Zacuvaj, or False when an exception is caught.
    ''' </summary>
    Private Function NapraviDokZaEdnaOe(ByVal pomOeVredn As OeVrednost, ByVal wSifTar As String, ByVal wPOsn As Decimal, ByVal wKto As String) As Boolean
        Dim wDaliZacuvano As Boolean = True
        MojDokr = New BazaDokrOdobr

        Dim DDVSto() As BazaDokrOdobr.StaOdobr
        Dim miEd As New BazaArtikl
        Dim DaliUspesno As Boolean
        Dim vkDanok1 As Decimal = 0, vkDanok2 As Decimal = 0
        DaliUspesno = False

        Me.greska = Nothing
        Try
            With MojDokr

                ' Odnovo resets the object before any field is set, and ForsNov marks it as new
                ' before the number is taken.
                .Odnovo()
                .ForsNov = True
                .Sifra_oe = pomOeVredn.Sifra_oe
                .Sifra_dok = Konv.ObjVoStr(wMojTipDok.Sifra_Dok)
                .Broj_dok = .SledenBroj
                .Sifra_Za = wMojTipDok.Sifra_Za

                .Sifra_prim = ""
                .Broj_nal = 0

                .Identif_Br = Opis
                .Ispratnica = ""
                .Opis = ""
                .Sifra_Kup = Dobavuvac
                .Sifra_Obj = ""

                .Datum_dok = Konv.ObjVoDate(DatumOdbr)

                .Uces = 0
                .Kasa = 0
                .KasaPoDDV = 0

                .Rok = 0
                .Sifra_Pat = ""

                .SerBr = ""
                .Kurs = 1
                .KojaVal = ""

                .Marza = 0
                .Magvr = 0
                .MagVrDan = 0
                .Danok1 = 0
                .Danok2 = 0
                .Pdanok1 = 0
                .Pdanok2 = 0
                .PTrosok = 0
                .DanDokCena = "D"
                .DanMagCena = "D"
                .CenaIznos = ""
                .ProcMarza = 0
                .TekstPosle = ""
                .TekstPred = ""
                .NacinPresm = "I"

                .ZadolzDali = ""
                .Imadodatna = "Z"

                .Kto = wKto
                ' Only Sifra_Za "1" and "2" set VlIzl; any other value leaves whatever Odnovo set.
                If wMojTipDok.Sifra_Za = "1" Then
                    .VlIzl = "I"
                ElseIf wMojTipDok.Sifra_Za = "2" Then
                    .VlIzl = "V"
                End If

                ' Znak is -1 for a document type with Plus_Minus "-" and 1 otherwise. Every amount
                ' below is multiplied by it, so that sign carries through to the line and the
                ' totals.
                If wMojTipDok.Plus_Minus = "-" Then
                    .ZadolzDali = "O"
                    .Znak = -1
                Else
                    .ZadolzDali = "Z"
                    .Znak = 1
                End If


            End With

            ReDim DDVSto(0)
            With DDVSto(0)
                .STRbr = 1
                .Sifra_Art = Artikal
                .Kolic = 0

                .ImeMat = ""
                .BaznaCena = 0
                .ProcOz = 0
                .POsn = wPOsn
                .Sifra_Tar = wSifTar
                ' For example, an amount of 500 with a share of 0.6 and Znak 1 gives 300. With
                ' POsn 18, OdobrNeto is 300 / 1.18 = 254.2373, and the difference of 45.7627 goes
                ' to vkDanok1 because 18 > 15. A rate of 5 or less than 15 sends its difference to
                ' vkDanok2.
                .OdobrBruto = Math.Round((VkIznosOdobrenie * pomOeVredn.ProcentOdProdazba), 4) * MojDokr.Znak
                .OdobrNeto = Math.Round(UnvFunkcii.PodeliDvaBroja(.OdobrBruto, (1 + (wPOsn / 100))), 4)
                .EdOdobrNeto = .OdobrNeto
                If .POsn > 15 Then
                    vkDanok1 += .OdobrBruto - .OdobrNeto
                Else
                    vkDanok2 += .OdobrBruto - .OdobrNeto
                End If
            End With

            With MojDokr
                .StavkiOdobr = DDVSto
                ' The header total is rounded to TekParam.ZaokrFra places while the line uses 4
                ' places, so the two can differ slightly. Abs followed by Znak makes the sign
                ' depend only on the document type.
                .Toc200 = Math.Abs(Math.Round((VkIznosOdobrenie * pomOeVredn.ProcentOdProdazba), TekParam.ZaokrFra)) * MojDokr.Znak
                .Danok1 = Math.Abs(Math.Round(vkDanok1, 4)) * MojDokr.Znak
                .Danok2 = Math.Abs(Math.Round(vkDanok2, 4)) * MojDokr.Znak
                DaliUspesno = .Zacuvaj(greska)
            End With

            ' wDaliZacuvano is always True, so this branch simply tests whether Zacuvaj succeeded.
            If DaliUspesno = wDaliZacuvano Then
                TekstPoraki.AppendText("Vnesen dokument: " & VratiDokumentVoString(MojDokr) & vbCrLf)
            Else
                TekstPoraki.BackColor = Color.Red
                TekstPoraki.AppendText("Greska pri generiranje dokumenti:" & greska.Poraka & vbCrLf)

            End If

        Catch e As Exception
            TekstPoraki.BackColor = Color.Red
            ' Text is replaced, which wipes the list of documents already reported in this run.
            TekstPoraki.Text = "Greska pri zapisuvanje dokumenti:" & e.Message
        End Try
        Return DaliUspesno
    End Function

    ''' <summary>
    ''' Sums Vr_krajna over all rows. A row whose value fails conversion throws inside the Try and
    ''' adds nothing, so the total still covers the other rows.
    ''' </summary>
    Private Sub VkupnaVrednostProdazba(ByVal dsProd As DataSet, ByRef vkVrednost As Decimal)
        vkVrednost = 0
        If dsProd.Tables.Count > 0 Then
            If dsProd.Tables(0).Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To dsProd.Tables(0).Rows.Count - 1
                    Try
                        vkVrednost += Konv.ObjVoDec(dsProd.Tables(0).Rows(i)("Vr_krajna"))
                    Catch e As Exception
                        vkVrednost += 0
                    End Try
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Produces "unit-doctype/number", which is used in the per-document success line.
    ''' </summary>
    Private Function VratiDokumentVoString(ByVal bDokr As BazaDokr) As String
        With bDokr
            Return .Sifra_oe & "-" & .Sifra_dok & "/" & .Broj_dok
        End With
    End Function

    Private Sub ResetirajParam()
        TekstPoraki.BackColor = Color.White
        TekstPoraki.Text = ""
        listaOeVredn.Clear()
    End Sub

    ''' <summary>
    ''' Accepts only document types whose DaliMater is "N". Any other loaded type triggers a message
    ''' and a reset, clears the field and returns focus. A code that cannot be loaded is left in
    ''' place and checked again when IzvrsiObrabotka loads it.
    ''' </summary>
    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDok.Validated
        Dim wSifra As String = txtTipDok.Text.Trim
        If wSifra = "" Then
            Exit Sub
        End If

        If wSifra <> "" AndAlso wMojTipDok.Podigni(wSifra, PodigniOpcii.Postoecki, greska) Then
            If wMojTipDok.DaliMater <> "N" Then
                Msg.Por("tipdok-nemater")
                IzvrsiPonistuvanje()
                txtTipDok.Text = ""
                txtTipDok.Focus()
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' The group and the single unit are mutually exclusive: entering one clears the other.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

#Region " Properties zosnovno "
    Private ReadOnly Property Opis() As String
        Get
            Return txtOpis.Text.Trim
        End Get
    End Property

    Private ReadOnly Property DatumOdbr() As String
        Get
            Return txtDatumDok.Text
        End Get
    End Property

    Private ReadOnly Property Dobavuvac() As String
        Get
            Return txtKomint.Text.Trim
        End Get
    End Property

    Private ReadOnly Property Artikal() As String
        Get
            Return txtSifArt.Text.Trim
        End Get
    End Property

    Private ReadOnly Property DatOd() As String
        Get
            Return txtOd.Text
        End Get
    End Property

    Private ReadOnly Property DatDo() As String
        Get
            Return txtDo.Text
        End Get
    End Property

    Private ReadOnly Property SifOrgEd() As String
        Get
            Return txtOrgEd.Text.Trim()
        End Get
    End Property

    ''' <summary>
    ''' Loads the group on every access and returns its unit list. It returns an empty string when
    ''' the group code is blank or cannot be loaded, which makes the query fall back to SifOrgEd.
    ''' Each access also overwrites greska.
    ''' </summary>
    Private ReadOnly Property KoiOrgEd() As String
        Get
            Dim ok As Boolean = True
            Dim pomNizaOrgED As String, wGrOrg As New BazaGrOrg
            pomNizaOrgED = ""

            With wGrOrg
                If .Podigni(txtGOrgEd.Text.Trim, PodigniOpcii.Postoecki, greska) = ok Then
                    pomNizaOrgED = .DajNizaOrgEd
                End If
            End With
            Return pomNizaOrgED.Trim
        End Get
    End Property

    ''' <summary>
    ''' Parsed from the text on each access; ProveriPolinja rejects 0, but the sign is not checked.
    ''' </summary>
    Private ReadOnly Property VkIznosOdobrenie() As Decimal
        Get
            Return Konv.ObjVoDec(txtIznos.Text)
        End Get
    End Property

    Private ReadOnly Property TipDokProd() As String
        Get
            Return lstTipDokProd.DajCekiraniPoNovo
        End Get
    End Property

    Private ReadOnly Property TipDokOdobrenie() As String
        Get
            Return txtTipDok.Text
        End Get
    End Property


#End Region
    ''' <summary>
    ''' Stops at the first missing value, shows its message, focuses the field and colours a field
    ''' red. When neither a unit nor a group is given, focus goes to txtOrgEd but txtGOrgEd is the
    ''' field coloured.
    ''' </summary>
    Private Function ProveriPolinja() As Boolean

        If SifOrgEd = "" AndAlso KoiOrgEd = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            txtOrgEd.Focus()
            NaprajPozadinaCrvena(txtGOrgEd)
            Return False
        End If

        If Dobavuvac.Trim = "" Then
            Msg.Por("VnDobav")
            txtKomint.Focus()
            NaprajPozadinaCrvena(txtKomint)
            Return False
        End If

        If Artikal = "" Then
            Msg.Por("VnArtikl")
            txtSifArt.Focus()
            NaprajPozadinaCrvena(txtSifArt)
            Return False
        End If

        If VkIznosOdobrenie = 0 Then
            Msg.Por("VnDenIzn", "(0)")
            txtIznos.Focus()
            NaprajPozadinaCrvena(txtIznos)
            Return False
        End If

        If TipDokOdobrenie = "" Then
            Msg.Por("VnTipDok")
            txtTipDok.Focus()
            NaprajPozadinaCrvena(txtTipDok)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Colours a field red; this colour is not reset anywhere in this class.
    ''' </summary>
    Private Sub NaprajPozadinaCrvena(ByVal txtBx As OpstTextBox)
        txtBx.BackColor = Color.Red
    End Sub

End Class
