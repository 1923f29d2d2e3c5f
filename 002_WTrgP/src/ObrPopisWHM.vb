' Builds a stock-balancing document for one organisational unit as of a chosen date.
' IzvrsiObrabotka checks that a unit was entered, then CistObrab runs two steps in order.
' FormirajMagStavki reads balances through the stored procedure sp_somag_datum and turns each
' nonzero balance into an item. CistoZacuvaj saves those items as a new BazaMagStavr document.
' Progress and failures are written to TekstPoraki, which turns red on failure and is reset when
' the date field is validated.
Option Strict Off
Option Explicit On

Imports WTrgP.TekProm
Imports System.Data.SqlClient


Public Class ObrPopisWHM
	Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' Document code given to every document this form saves, and used again in the success
    ''' message.
    ''' </summary>
    Private SifraDokPopis As String = "861"

    ''' <summary>
    ''' Only the org-unit code box receives this error provider; the other code boxes get Nothing.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblObjasni As New Label
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Each code box is paired with the name label that DodPoleOpisMe places beside it.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblSifArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtSifArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblSifArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtSifArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblSifPodgr As New Label
    Private lblImePodgr As New Label
    Private WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Private lblSifGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtSifGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblLokacija As New Label
    Private txtLokacija As New OpstTextBox
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox
    Private grboxKoiArt As New GroupBox
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optPoz As New OpstRadioButton
    Private WithEvents optNeg As New OpstRadioButton

    Public Sub New(ByVal AktMoznost As String)
	MyBase.New("", AktMoznost)
	
	'This call is required by the Windows Form Designer.
	InitializeComponent()
	
	'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The error provider must be tied to this form before txtOrgEd can show errors through it.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promcena", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        DodLabelaMe("kazi-izramn", lblObjasni)
        lblObjasni.AutoSize = True

        NadoluTekMe(0.2)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("p-zakl_so", 8, lblDatum, txtDatum)

        NadoluTekMe(0.3)
        DodPoleOpisMe("p-art_od", 6, lblSifArtOd, txtSifArtOd, lblImeArtOd, 20)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 20)
        DodPoleOpisMe("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)
        DodPoleOpisMe("Grupa", 3, lblSifGr, txtSifGr, lblImeGr, 20)
        DodPoleMe("Lokacija", 6, lblLokacija, txtLokacija)

        ZavrsiNovBezGroup()

        ' The radio group is added after ZavrsiNovBezGroup closes the plain field block, so it
        ' sits below the filter fields in pnlLev.
        NovGroupRadio(grboxKoiArt, pnlLev, "p-zaliha")
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ZavrsiGroupRadio(190)
    End Sub
    Protected Overrides Sub DrugoLoad()
        txtOrgEd.Text = ""

        ActiveControl = txtOrgEd

        TekstPoraki.Height = 100
        TekstPoraki.Top = TekstPoraki.Top - 30
        optSite.Checked = True
        Width = Width + 100
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function

    ''' <summary>
    ''' The org unit is the only required input. Article, group, location and date filters may stay
    ''' empty.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtOrgEd.Text.Trim = "" Then
            MessageBox.Show("Vnesete org.edinica")
            Exit Sub
        End If

        TekstPoraki.Text = ""

        CistObrab()
        ' Focus moves to the first article field whether processing succeeded or not, ready for
        ' another filtered run.
        ActiveControl = txtSifArtOd
    End Sub

    ''' <summary>
    ''' Stops at the first failing step. Saving is reached only when reading succeeded and produced
    ''' at least one item. DoEvents repaints the message box while the work runs on the UI thread.
    ''' </summary>
    Private Sub CistObrab()
        Dim acMagStavki As BazaMagStavr.MagStavrStav()

        If Not FormirajMagStavki(txtOrgEd.Text, acMagStavki) Then
            TekstPoraki.Text &= "Neuspeh." & vbNewLine
            TekstPoraki.BackColor = Color.Red
            Application.DoEvents()
            Exit Sub
        End If

        If acMagStavki.Length <= 0 Then
            TekstPoraki.Text &= "Nema niedna stavka za izramnuvawe." & vbNewLine
            Application.DoEvents()
            Exit Sub
        End If

        If Not CistoZacuvaj(txtOrgEd.Text, txtDatum.Value, acMagStavki) Then
            TekstPoraki.Text &= "Neuspeh." & vbNewLine
            TekstPoraki.BackColor = Color.Red
            Application.DoEvents()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if the whole result set was read. The items come back through the ByRef
    ''' array, which is trimmed to exactly the nonzero rows.
    ''' </summary>
    Private Function FormirajMagStavki(ByVal wSifOe As String, ByRef acMagStavki As BazaMagStavr.MagStavrStav()) As Boolean
        Dim Rezultat As Boolean = False
        Dim cmd As SqlCommand
        Dim rsSostMagPodatoci As SqlDataReader
        Dim intDim As Integer
        Dim BrojNemaNiedenKomerc As Integer

        Dim intVtor As Integer
        Dim dblSostojba As Decimal

        Try
            cmd = New SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_somag_datum"

                .Parameters.Clear()

                ' Only the unit and date are always sent. Each optional filter is added only when
                ' its box is non-empty, so an empty box sends no parameter at all.
                .Parameters.Add(New SqlParameter("@Sifra_oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                If txtSifArtOd.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Od", txtSifArtOd.Text))
                End If
                If txtSifArtDo.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Do", txtSifArtDo.Text))
                End If
                If txtSifPodgr.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", txtSifPodgr.Text))
                End If
                If txtSifGr.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", txtSifGr.Text))
                End If
                If txtLokacija.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", txtLokacija.Text))
                End If
                ' optSite adds nothing. optPoz sends "P" and optNeg sends "N".
                If optPoz.Checked Then
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", "P"))
                ElseIf optNeg.Checked Then
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", "N"))
                End If

                TekstPoraki.Text &= "^itam sostojba na datum" & vbNewLine
                Application.DoEvents()
                rsSostMagPodatoci = .ExecuteReader
            End With

            ' The array grows in blocks of 500. ReDim takes an upper bound, so 500 gives slots 0
            ' to 500. When the 502nd nonzero row arrives, intVtor is 501, which exceeds 500, so
            ' the bound rises to 1000.
            intDim = 500
            ReDim acMagStavki(intDim)

            intVtor = -1

            TekstPoraki.Text &= "Formiram stavki za izramnuvawe" & vbNewLine
            Application.DoEvents()

            While rsSostMagPodatoci.Read

                dblSostojba = ObjVoDec(rsSostMagPodatoci("Sostojba"))
                ' Rows with a zero balance produce no item. STRbr numbers the kept items from 1
                ' with no gaps.
                If Not (dblSostojba = 0) Then
                    intVtor = intVtor + 1
                    If intVtor > intDim Then
                        intDim = intDim + 500
                        ReDim Preserve acMagStavki(intDim)
                    End If

                    acMagStavki(intVtor).STRbr = intVtor + 1
                    acMagStavki(intVtor).STVlIzl = "V"
                    acMagStavki(intVtor).Sifra_Art = Convert.ToString(rsSostMagPodatoci("Sifra_Art"))
                    ' The item carries the negated balance, always with direction "V". A balance
                    ' of 12 becomes -12, and -3 becomes 3.
                    acMagStavki(intVtor).Kolic = -dblSostojba
                    acMagStavki(intVtor).Paketi = 0
                    acMagStavki(intVtor).LotBr = ObjVoStr(rsSostMagPodatoci("LotBr"))
                    acMagStavki(intVtor).Lokacija = Convert.ToString(rsSostMagPodatoci("Lokacija"))
                    acMagStavki(intVtor).SifraKatPak = Convert.ToString(rsSostMagPodatoci("Sifra_KatPak"))
                    acMagStavki(intVtor).SifraKatStatus = Convert.ToString(rsSostMagPodatoci("Sifra_KatStatus"))
                    acMagStavki(intVtor).RokRed = Convert.ToString(rsSostMagPodatoci("RokRed"))
                    acMagStavki(intVtor).SSCC = ObjVoStr(rsSostMagPodatoci("SSCC_Oznaka"))

                    If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex _
                    OrElse TekParam.TipWhm = WHMVarijanti.Telnevex Then
                        acMagStavki(intVtor).SpecOzn = ""
                    Else
                        ' Outside the Telnevex variants, the result set must contain an ImaKomerc
                        ' column. Reading it by name fails otherwise, and the Catch then returns
                        ' False.
                        BrojNemaNiedenKomerc = ObjVoInt(rsSostMagPodatoci("ImaKomerc"))
                        acMagStavki(intVtor).SpecOzn = ""
                    End If
                    ' With WHMNov10 set, each item is flagged "D" and carries the unit code
                    ' converted to an integer.
                    If TekParam.WHMNov10 Then
                        acMagStavki(intVtor).WHMSys = "D"
                        acMagStavki(intVtor).Sifra_Oe_WHM = TxtVoInt(wSifOe)
                    End If
                End If
            End While

            rsSostMagPodatoci.Close()
            rsSostMagPodatoci = Nothing

            ' This trims the spare slots. If no row had a nonzero balance, intVtor is still -1 and
            ' the array ends up empty, which CistObrab reports as nothing to balance.
            ReDim Preserve acMagStavki(intVtor)
            Rezultat = True
        Catch ex As Exception
            MsgBox(ex.Message)
            Try
                rsSostMagPodatoci.Close()
            Catch ex2 As Exception
            End Try
        End Try
        Return Rezultat
    End Function

    ''' <summary>
    ''' Creates a fresh document, numbers it with SledenBroj, fills header fields with neutral
    ''' values, attaches the items and saves. Returns what Zacuvaj returns.
    ''' </summary>
    Private Function CistoZacuvaj(ByVal wSifOe As String, ByVal wDatum As Date, ByVal acMagStavki As BazaMagStavr.MagStavrStav()) As Boolean
        Dim dokPopis As New BazaMagStavr
        Dim Greska As Greski
        Dim uspeh As Boolean
        With dokPopis
            ' Odnovo is called first. ForsNov then marks the document as new before any fields are
            ' set.
            .Odnovo()

            .ForsNov = True
            .Sifra_oe = wSifOe
            .Sifra_dok = SifraDokPopis
            .Broj_dok = .SledenBroj.ToString
            .Sifra_prim = ""

            .Imadodatna = ""
            .Sifra_Kup = ""
            .Broj_nal = 0
            ' "Izramn." in Identif_Br is the marker that identifies documents produced by this
            ' form.
            .Identif_Br = "Izramn."
            .Ispratnica = ""
            .Opis = ""
            .Sifra_Obj = ""
            .Datum_dok = wDatum
            .Sifra_Mest = ""
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            .Kto = "" ' bez smisla
            .Kurs = 1 ' bez smisla
            .KojaVal = "" ' bez smisla

            .Toc200 = 0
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
            .Kod_Danok = "" ' besmislica
            ' The document is saved with Blokiran set to "D".
            .Blokiran = "D"
            .Sifra_Div = ""
            .Stavki = Nothing ' Ova koga ima stavki na dokument (prenos)
            ' Totals are requested before the items are assigned on the next line.
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            .MagStavr = acMagStavki
        End With

        TekstPoraki.Text &= "Zapi{uvam dokument" & vbNewLine
        Application.DoEvents()

        uspeh = dokPopis.Zacuvaj(Greska)

        ' Only success is reported here. CistObrab writes the failure text and turns the box red.
        If uspeh Then
            TekstPoraki.Text &= "Zapi{an dokument " & UnvFormat.OeDokBroj(dokPopis.Sifra_oe, dokPopis.Sifra_dok, dokPopis.Broj_dok) & vbNewLine
            Application.DoEvents()
        End If
        Return uspeh
    End Function

    ''' <summary>
    ''' After confirmation, focus returns to the unit field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

	''' <summary>
	''' Variants with the Telnevex masks or WHM type get a longer side menu than the others.
	''' </summary>
	Protected Overrides Function DefMeniLevo() As String()
        Dim aMeniLevo() As String
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex _
        OrElse TekParam.TipWhm = WHMVarijanti.Telnevex Then
            ' ReDim takes an upper bound, so 12 gives the thirteen entries filled below.
            ReDim aMeniLevo(12)
            aMeniLevo(0) = "a-magstavr"
            aMeniLevo(1) = "a-magstatus"
            aMeniLevo(2) = "a-mag_priemizlez"
            aMeniLevo(3) = "a-mag_promlokstatus"
            aMeniLevo(4) = "a-mag_sost"
            aMeniLevo(5) = "a-mag_kartart"
            aMeniLevo(6) = "a-mag_sporedba"
            aMeniLevo(7) = "a-anal_scan_lista"
            aMeniLevo(8) = "a-mag_etiketi"
            aMeniLevo(9) = "a-pecetik_slob"
            aMeniLevo(10) = "a-katstatus"
            aMeniLevo(11) = "a-tippakuv"
            aMeniLevo(12) = "a-katpakuv"
            Return aMeniLevo
        Else
            ReDim aMeniLevo(2)
            aMeniLevo(0) = "a-magstavr"
            aMeniLevo(1) = "a-zalart_kontrbr"
            aMeniLevo(2) = "a-kart_nalot"
            Return aMeniLevo
        End If
    End Function

    ''' <summary>
    ''' Leaving the date field clears the messages. It also restores the message box colour, using
    ''' txtOrgEd's background, after an earlier red failure.
    ''' </summary>
    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        TekstPoraki.Text = ""
        TekstPoraki.BackColor = txtOrgEd.BackColor
    End Sub
	
End Class
