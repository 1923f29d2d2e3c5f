' Generates processing records for one organisational unit from a stock snapshot. IzvrsiObrabotka
' runs sp_Zaliha_ZaEvtZap for the chosen date and unit, keeps each row as a PodZaZapisnik, and
' reads the unit's tax-inclusive price mode. It then makes two passes: first for rows marked R
' with positive stock, then for rows marked P with negative stock. In each pass PresmPoSostav
' expands every selected article through its composition (Presm_1_PoSostav, Merge_Surov) into a
' produced-lines array and a consumed-lines array, converting prices with VratiCena.
' ZapisiZapisnik then stores that pair as one record and can print it. The form collects the unit,
' the date and a print flag, and it locks the unit when the user is restricted to one.
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrAvtZapisnik
    ''' <summary>
    ''' One row of the stock query. Cena is priced in the DanCena tax mode, NabCena comes from the
    ''' DokCena column, and Oznaka comes from VoPDA, which decides whether the row takes part in the
    ''' R pass or the P pass.
    ''' </summary>
    Public Structure PodZaZapisnik
        Public Sifra_Art As String
        Public Zaliha As Decimal
        Public Cena As Decimal
        Public DanCena As String
        Public NabCena As Decimal
        Public Sifra_Tar As String
        Public ProcOsn As Decimal
        Public Oznaka As String
    End Structure

    ''' <summary>
    ''' One-shot timer, created only when the unit is restricted; its first tick disables it.
    ''' </summary>
    Dim WithEvents bTimer As System.Windows.Forms.Timer
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim TipDokPotrosok As String = "191"
    Dim TipDokPriem As String = "192"
    Private lblOdDo As New System.Windows.Forms.Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPecRabNal As New System.Windows.Forms.Label
    Private lblDaNe As New System.Windows.Forms.Label
    ''' <summary>
    ''' One-character flag; ZapisiZapisnik prints each saved record only when it holds D.
    ''' </summary>
    Dim WithEvents txtPecRabNal As New StrTextBox(1, "ND", False, Nothing)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "Vnesi zapisnici"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out a single group holding the unit code with its name label, the date, and the print
    ''' flag with its own label.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 10, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        SetFontSizeTxtLbl(10, 9)

        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("datum", 8, lblOdDo, txtOd)
        DodPole("m-pec_rab_nalog", 2, lblPecRabNal, txtPecRabNal, lblDaNe, "m-dod-dane")
        ZavrsiGroup(550)

    End Sub

    ''' <summary>
    ''' When Zemi.OgraniciSamoNaOrgedVns is non-empty, the unit is filled in and made read-only, and
    ''' the timer applies it once more 200 ms later. The message box is enlarged to hold the result
    ''' lines that IzvrsiObrabotka writes.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width + 200
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            txtOrgEd.ReadOnly = True
            bTimer = New System.Windows.Forms.Timer
            bTimer.Interval = 200
            bTimer.Enabled = True
        End If
        TekstPoraki.Height = 60
        TekstPoraki.Width = 560
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 12)
        DefKontrola(True)
    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' Disabling the timer first makes the tick body run only once.
        bTimer.Enabled = False
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            txtOrgEd.ReadOnly = True
        End If
    End Sub

    ''' <summary>
    ''' Puts the focus on the unit field.
    ''' </summary>
    Private Sub DefKontrola(ByVal wGore As Boolean)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim acSqlCmd As New SqlCommand
        Dim rDrFP As SqlDataReader
        Dim SOEPodZaZapi() As PodZaZapisnik
        Dim XX As Integer
        Dim DanCeniOE As String
        Dim rBazaOrgEd As BazaOrgEd
        Dim Gr As Greski
        Dim sStavrProizalnaOE() As Stavr
        Dim sStavrTrosalnaOE() As Stavr

        TekstPoraki.Text = ""

        Try
            With acSqlCmd
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                ' This replaces the 500 set two lines above, so TekOpc.TimeOutGolem is the timeout
                ' actually used.
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandText = "sp_Zaliha_ZaEvtZap"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Datum", txtOd.Value))
                ' An empty unit leaves @Sifra_Oe out of the call entirely instead of sending an
                ' empty string.
                If txtOrgEd.Text.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", txtOrgEd.Text.Trim))
                rDrFP = .ExecuteReader
            End With
            ' ReDim to -1 gives a zero-length array, not Nothing. With no rows, both passes
            ' therefore loop zero times and ZapisiZapisnik returns without saving.
            XX = -1
            ReDim SOEPodZaZapi(XX)
            With rDrFP
                While .Read
                    XX = XX + 1
                    ' The array grows by one element for each row read, so its upper bound always
                    ' equals XX.
                    ReDim Preserve SOEPodZaZapi(XX)
                    SOEPodZaZapi(XX).Sifra_Art = Konv.ObjVoStr(.Item("Sifra_Art"))
                    SOEPodZaZapi(XX).Zaliha = Konv.ObjVoDec(.Item("Zaliha"))
                    SOEPodZaZapi(XX).Cena = Konv.ObjVoDec(.Item("Cena"))
                    SOEPodZaZapi(XX).DanCena = Konv.ObjVoStr(.Item("DanCena"))
                    SOEPodZaZapi(XX).NabCena = Konv.ObjVoDec(.Item("DokCena"))
                    SOEPodZaZapi(XX).Sifra_Tar = Konv.ObjVoStr(.Item("Sifra_Tar"))
                    SOEPodZaZapi(XX).ProcOsn = Konv.ObjVoDec(.Item("ProcOsn"))
                    SOEPodZaZapi(XX).Oznaka = Konv.ObjVoStr(.Item("VoPDA"))
                End While
                .Close()
            End With

            DanCeniOE = ""
            rBazaOrgEd = New BazaOrgEd
            ' If the unit cannot be loaded nothing is recorded and a message is written.
            If rBazaOrgEd.Podigni(txtOrgEd.Text, PodigniOpcii.Postoecki, Gr) Then
                ' The unit's tax mode (compared with D or N in VratiCena) becomes the price mode
                ' of every line and of every price field of both records.
                DanCeniOE = rBazaOrgEd.CeniSoDanok
            Else
                TekstPoraki.Text = "Ne e vnesen zapisnik za " & txtOrgEd.Text.Trim & vbCrLf
                Exit Sub
            End If

            ' Both passes reuse the same two arrays. PresmPoSostav reallocates them at its start,
            ' so the P record never contains R lines.
            PresmPoSostav(SOEPodZaZapi, "R", DanCeniOE, sStavrProizalnaOE, sStavrTrosalnaOE)
            ZapisiZapisnik(txtOrgEd.Text, "R", DanCeniOE, sStavrProizalnaOE, sStavrTrosalnaOE)

            PresmPoSostav(SOEPodZaZapi, "P", DanCeniOE, sStavrProizalnaOE, sStavrTrosalnaOE)
            ZapisiZapisnik(txtOrgEd.Text, "P", DanCeniOE, sStavrProizalnaOE, sStavrTrosalnaOE)

        Catch ex As Exception
            ' A failure anywhere in the run, including inside either pass, ends processing here
            ' with only the exception text shown.
            MessageBox.Show(ex.Message)
        End Try


    End Sub

#Region " Sifrarnicki kontroli "

    ''' <summary>
    ''' If the user is restricted to one unit, any edit away from it is undone on validation and the
    ''' name label is refreshed.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            If txtOrgEd.Text.Trim <> Zemi.OgraniciSamoNaOrgedVns Then
                txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
                lblImeOrgEd.Text = BazaOrgEd.ImeDaj(txtOrgEd.Text)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds the lines for one pass. A row qualifies when its Oznaka equals wOznaka and its stock
    ''' is positive for R or negative for P; rows whose article has no composition are skipped. In
    ''' the R pass the article is consumed (I) and each of its components is produced (V). In the P
    ''' pass the article is produced, and the components of all produced articles are gathered and
    ''' consumed together at the end.
    ''' </summary>
    Private Sub PresmPoSostav(ByVal wPodZaZap() As PodZaZapisnik, ByVal wOznaka As String, ByVal wDanCeniOE As String, ByRef wStavrProiz() As Stavr, ByRef wStavrTros() As Stavr)
        Dim VratiKod As String
        Dim wCenaNab2() As Decimal
        Dim wSifArt2 As String
        Dim wBrojStr As Integer = -1
        Dim wBrojStrST As Integer = -1
        Dim bStavra As Boolean
        Dim wSifArtPodZap As String
        Dim wKolicArtPodZap As Decimal
        Dim wBrZapPodZap As Integer
        Dim wTipCena, wCena As Decimal
        Dim wCeNab As Decimal
        Dim wCeNab2 As Decimal
        Dim wPOsn As Decimal
        Dim wTar As String
        Dim wSoDanokString As String
        Dim wTekstGreska As String
        Dim wMsgLogPorackaNeDaden As String

        Dim i, j As Integer
        Dim wSifTrosMat() As String
        Dim wKolicTrosMat() As Decimal

        ' Nothing returns at once and leaves the ByRef arrays exactly as the caller passed them.
        If wPodZaZap Is Nothing Then
            Exit Sub
        End If

        ' Both counters start at -1, so both output arrays begin empty and line numbers STRBr
        ' start at 0.
        ReDim wStavrProiz(wBrojStr)
        ReDim wStavrTros(wBrojStrST)

        For i = 0 To UBound(wPodZaZap)
            bStavra = False
            If wPodZaZap(i).Oznaka = "R" Then
                If wPodZaZap(i).Zaliha > 0 Then
                    bStavra = True
                End If
            ElseIf wPodZaZap(i).Oznaka = "P" Then
                If wPodZaZap(i).Zaliha < 0 Then
                    bStavra = True
                End If
            End If
            If bStavra = True Then
                If wPodZaZap(i).Oznaka = wOznaka Then
                    wBrZapPodZap = i
                    ' Negative P stock is made positive so it counts as units to produce. The
                    ' write lands in the caller's array, because arrays are reference types even
                    ' when passed ByVal.
                    If wPodZaZap(i).Zaliha < 0 Then
                        wPodZaZap(i).Zaliha = wPodZaZap(i).Zaliha * -1
                    End If
                    wSifArtPodZap = wPodZaZap(wBrZapPodZap).Sifra_Art
                    wKolicArtPodZap = wPodZaZap(i).Zaliha
                    VratiKod = ""
                    ' Fills the component codes and quantities (this article's totals in R,
                    ' running totals across articles in P) and the per-unit purchase cost in
                    ' wTipCena. VratiKod is set to X when no composition exists.
                    Presm_1_PoSostav(wSifTrosMat, wKolicTrosMat, wCenaNab2, wSifArtPodZap, wKolicArtPodZap, wTipCena, VratiKod, wPodZaZap(i))
                    If VratiKod <> "X" Then
                        If wOznaka = "P" Then
                            wBrojStr = wBrojStr + 1
                            ReDim Preserve wStavrProiz(wBrojStr)
                            wStavrProiz(wBrojStr).STRBr = wBrojStr
                            wStavrProiz(wBrojStr).STSifra_Art = wSifArtPodZap
                            wStavrProiz(wBrojStr).STKolic = wKolicArtPodZap
                            wStavrProiz(wBrojStr).STDanDokCena = wDanCeniOE
                            wStavrProiz(wBrojStr).STDanMagCena = wDanCeniOE
                            ' The document price is the composition-based purchase cost, which is
                            ' a without-tax (N) value, converted to the unit's mode. The stock
                            ' price comes from the row's own Cena and DanCena.
                            wStavrProiz(wBrojStr).STDokCena = VratiCena(wTipCena, "N", wDanCeniOE, wPodZaZap(wBrZapPodZap).ProcOsn)
                            wStavrProiz(wBrojStr).STMagCena = VratiCena(wPodZaZap(wBrZapPodZap).Cena, wPodZaZap(wBrZapPodZap).DanCena, wDanCeniOE, wPodZaZap(wBrZapPodZap).ProcOsn)
                            wStavrProiz(wBrojStr).STVlIzl = "V"
                            wStavrProiz(wBrojStr).STPTar = wPodZaZap(wBrZapPodZap).Sifra_Tar
                            wStavrProiz(wBrojStr).STPOsn = wPodZaZap(wBrZapPodZap).ProcOsn
                            wStavrProiz(wBrojStr).STPOsnPren = wPodZaZap(wBrZapPodZap).ProcOsn
                            wStavrProiz(wBrojStr).STDobav = ""
                            wStavrProiz(wBrojStr).STCenaIznos = "N"
                            wStavrProiz(wBrojStr).STKod_Danok = "D"
                            wStavrProiz(wBrojStr).STKontrSer = ""
                            wStavrProiz(wBrojStr).STTros = ""
                            wStavrProiz(wBrojStr).STImeMat = ""
                            wStavrProiz(wBrojStr).STEdMera = ""
                            wStavrProiz(wBrojStr).STUces = 0
                        Else
                            wBrojStrST = wBrojStrST + 1
                            ReDim Preserve wStavrTros(wBrojStrST)
                            wStavrTros(wBrojStrST).STRBr = wBrojStrST
                            wStavrTros(wBrojStrST).STSifra_Art = wSifArtPodZap
                            wStavrTros(wBrojStrST).STKolic = wKolicArtPodZap
                            wStavrTros(wBrojStrST).STDanDokCena = wDanCeniOE
                            wStavrTros(wBrojStrST).STDanMagCena = wDanCeniOE
                            ' Both prices of the consumed article come from its stock price;
                            ' wTipCena is always zero in the R pass.
                            wStavrTros(wBrojStrST).STDokCena = VratiCena(wPodZaZap(wBrZapPodZap).Cena, wPodZaZap(wBrZapPodZap).DanCena, wDanCeniOE, wPodZaZap(wBrZapPodZap).ProcOsn)
                            wStavrTros(wBrojStrST).STMagCena = VratiCena(wPodZaZap(wBrZapPodZap).Cena, wPodZaZap(wBrZapPodZap).DanCena, wDanCeniOE, wPodZaZap(wBrZapPodZap).ProcOsn)
                            wStavrTros(wBrojStrST).STVlIzl = "I"
                            wStavrTros(wBrojStrST).STPTar = wPodZaZap(wBrZapPodZap).Sifra_Tar
                            wStavrTros(wBrojStrST).STPOsn = wPodZaZap(wBrZapPodZap).ProcOsn
                            wStavrTros(wBrojStrST).STPOsnPren = wPodZaZap(wBrZapPodZap).ProcOsn
                            wStavrTros(wBrojStrST).STDobav = ""
                            wStavrTros(wBrojStrST).STCenaIznos = "N"
                            wStavrTros(wBrojStrST).STKod_Danok = "D"
                            wStavrTros(wBrojStrST).STKontrSer = ""
                            wStavrTros(wBrojStrST).STTros = ""
                            wStavrTros(wBrojStrST).STImeMat = ""
                            wStavrTros(wBrojStrST).STEdMera = ""
                            wStavrTros(wBrojStrST).STUces = 0

                            ' In the R pass wSifTrosMat holds only this article's components,
                            ' already scaled by its stock. For example, 1.5 per unit with stock 4
                            ' produces 6.
                            For j = 0 To UBound(wSifTrosMat)
                                ' Each component's purchase price, then its selling price, tariff,
                                ' percent and tax mode, are looked up for the unit. The purchase
                                ' price is treated as without tax for the document price.
                                UnvMater.NajdiNabcKomercSoa(txtOrgEd.Text, wSifTrosMat(j), False, wCeNab, wCeNab2, "", wPOsn, "", "")

                                UnvMater.NajdiCeniITar(txtOrgEd.Text, wSifTrosMat(j), wCena, wTar, wPOsn, wTekstGreska, wMsgLogPorackaNeDaden, wSoDanokString)

                                wBrojStr = wBrojStr + 1
                                ReDim Preserve wStavrProiz(wBrojStr)
                                wStavrProiz(wBrojStr).STRBr = wBrojStr
                                wStavrProiz(wBrojStr).STSifra_Art = wSifTrosMat(j)
                                wStavrProiz(wBrojStr).STKolic = wKolicTrosMat(j)
                                wStavrProiz(wBrojStr).STDanDokCena = wDanCeniOE
                                wStavrProiz(wBrojStr).STDanMagCena = wDanCeniOE
                                wStavrProiz(wBrojStr).STDokCena = VratiCena(wCeNab, "N", wDanCeniOE, wPOsn)
                                wStavrProiz(wBrojStr).STMagCena = VratiCena(wCena, wSoDanokString, wDanCeniOE, wPOsn)
                                wStavrProiz(wBrojStr).STVlIzl = "V"
                                wStavrProiz(wBrojStr).STPTar = wTar
                                wStavrProiz(wBrojStr).STPOsn = wPOsn
                                wStavrProiz(wBrojStr).STPOsnPren = wPOsn
                                wStavrProiz(wBrojStr).STDobav = ""
                                wStavrProiz(wBrojStr).STCenaIznos = "N"
                                wStavrProiz(wBrojStr).STKod_Danok = "D"
                                wStavrProiz(wBrojStr).STKontrSer = ""
                                wStavrProiz(wBrojStr).STTros = ""
                                wStavrProiz(wBrojStr).STImeMat = ""
                                wStavrProiz(wBrojStr).STEdMera = ""
                                wStavrProiz(wBrojStr).STUces = 0
                            Next
                        End If
                    End If
                End If
            End If
        Next

        ' These only confirm the final sizes; a pass that selected nothing leaves both arrays at
        ' length zero.
        ReDim Preserve wStavrProiz(wBrojStr)
        ReDim Preserve wStavrTros(wBrojStrST)

        ' Trosok ne e sostaven 
        If wOznaka = "P" Then
            Dim TekBroj As Integer = -1
            If wSifTrosMat Is Nothing = False Then
                TekBroj = UBound(wSifTrosMat)
            End If
            For i = 0 To TekBroj
                wSifArt2 = wSifTrosMat(i)

                UnvMater.NajdiCeniITar(txtOrgEd.Text, wSifArt2, wCena, wTar, wPOsn, wTekstGreska, wMsgLogPorackaNeDaden, wSoDanokString)

                wBrojStrST = wBrojStrST + 1
                ReDim Preserve wStavrTros(wBrojStrST)
                wStavrTros(wBrojStrST).STRBr = wBrojStrST
                wStavrTros(wBrojStrST).STSifra_Art = wSifArt2
                wStavrTros(wBrojStrST).STKolic = wKolicTrosMat(i)
                wStavrTros(wBrojStrST).STDanDokCena = wDanCeniOE
                wStavrTros(wBrojStrST).STDanMagCena = wDanCeniOE
                wStavrTros(wBrojStrST).STDokCena = VratiCena(wCena, wSoDanokString, wDanCeniOE, wPOsn)
                wStavrTros(wBrojStrST).STMagCena = VratiCena(wCena, wSoDanokString, wDanCeniOE, wPOsn)
                wStavrTros(wBrojStrST).STVlIzl = "I"
                wStavrTros(wBrojStrST).STPTar = wTar
                wStavrTros(wBrojStrST).STPOsn = wPOsn
                wStavrTros(wBrojStrST).STPOsnPren = wPOsn
                wStavrTros(wBrojStrST).STDobav = ""
                wStavrTros(wBrojStrST).STCenaIznos = "N"
                wStavrTros(wBrojStrST).STKod_Danok = "D"
                wStavrTros(wBrojStrST).STKontrSer = ""
                wStavrTros(wBrojStrST).STTros = ""
                wStavrTros(wBrojStrST).STImeMat = ""
                wStavrTros(wBrojStrST).STEdMera = ""
                wStavrTros(wBrojStrST).STUces = 0
            Next
            ReDim Preserve wStavrTros(wBrojStrST)
        End If
    End Sub

    ''' <summary>
    ''' Reads the composition of wSifArt through sp_PodigniSostav and turns it into per-unit
    ''' component quantities. For an R row it returns fresh arrays scaled by wKolicProizvod. For a P
    ''' row it merges into the arrays passed in, so totals build up across calls, and it returns the
    ''' purchase cost of one produced unit in wCenaNab.
    ''' </summary>
    Private Sub Presm_1_PoSostav(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, ByRef acCenaSur() As Decimal, ByVal wSifArt As String, ByRef wKolicProizvod As Decimal, ByRef wCenaNab As Decimal, ByRef VratiKod As String, ByVal w1PodZaZap As PodZaZapisnik)
        Dim i As Integer
        Dim wNab As Decimal
        Dim cmd3 As New SqlCommand
        Dim rDrFP As SqlDataReader
        Dim acCenaSur2() As Decimal
        Dim acKolicSur2() As Decimal
        Dim acSifraSur2() As String
        Dim acFormula() As String
        Dim wKolic As Decimal
        Dim wFormula As String
        Dim wSifraArt As String
        Dim XX As Integer = -1
        Dim VodeckiA As String
        Dim wNabc As Decimal
        Dim wPOsn As Decimal
        Dim wVkupnoNabc As Decimal
        Dim bSoNab As Boolean
        Dim wKoef As Decimal
        Dim VodArt() As String

        With cmd3
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        End With

        rDrFP = cmd3.ExecuteReader

        Try
        While rDrFP.Read
            wKoef = Konv.ObjVoDec(rDrFP.Item("Za_Kolku"))
            ' A missing or non-positive batch size counts as 1, which also keeps the division
            ' below from failing.
            If wKoef <= 0 Then
                wKoef = 1
            End If
            wSifraArt = Convert.ToString(rDrFP.Item("Sifra_Sur"))
            wKolic = Convert.ToDecimal(rDrFP.Item("Ima_kolic"))
            wFormula = Konv.ObjVoStr(rDrFP.Item("Sifra_Formula"))
            VodeckiA = Konv.ObjVoStr(rDrFP.Item("VodeckiArtikal"))

            XX = XX + 1
            ReDim Preserve acSifraSur2(XX)
            ReDim Preserve acKolicSur2(XX)
            ReDim Preserve acCenaSur2(XX)
            ReDim Preserve acFormula(XX)
            ReDim Preserve VodArt(XX)

            acSifraSur2(XX) = wSifraArt
            ' Quantity needed per produced unit: Ima_kolic 3 for Za_Kolku 2 gives 1.5.
            acKolicSur2(XX) = wKolic / wKoef
            acCenaSur2(XX) = w1PodZaZap.NabCena * (wKolic / wKoef)

            acFormula(XX) = wFormula
            VodArt(XX) = VodeckiA
        End While
        Finally
            rDrFP.Close()
        End Try

        ' No composition rows: a message names the article, and X tells PresmPoSostav to skip it.
        If XX < 0 Then
            Msg.Kazi("nema-sostav", " " + wSifArt)
            VratiKod = "X"
            Exit Sub
        End If

        bSoNab = False
        wVkupnoNabc = 0
        If w1PodZaZap.Oznaka = "R" Then
            ' R overwrites the caller's arrays with this article's components only, each
            ' multiplied by its stock; 1.5 per unit with stock 4 becomes 6.
            ReDim acSifraSurov(XX)
            ReDim acKolicSurov(XX)
            ReDim acCenaSur(XX)
            Array.Copy(acSifraSur2, acSifraSurov, XX + 1)
            Array.Copy(acKolicSur2, acKolicSurov, XX + 1)
            Array.Copy(acCenaSur2, acCenaSur, XX + 1)
            For i = 0 To XX
                acKolicSurov(i) = acKolicSurov(i) * wKolicProizvod
            Next
        Else
            ' Le ispecifikuvaj surovinata
            For i = 0 To XX
                wSifraArt = acSifraSur2(i)
                wKolic = acKolicSur2(i)

                ' P keeps the caller's arrays and adds this article's needs, so a code shared by
                ' several articles ends up as one entry.
                Merge_Surov(acSifraSurov, acKolicSurov, wKolicProizvod, wSifraArt, wKolic)

                bSoNab = UnvMater.NajdiNabcKomercSoa(txtOrgEd.Text, wSifraArt, False, wNabc, wNab, "", wPOsn, "", "")
                If bSoNab = True Then
                    ' Only components with a found purchase price add to the cost. For example,
                    ' 1.5 per unit times 4 units at price 10 adds 60.
                    wVkupnoNabc = wVkupnoNabc + (wKolic * wKolicProizvod * wNabc)
                End If
            Next
        End If
        ' Dividing by the produced quantity gives the cost per unit (60 / 4 = 15 in that example).
        ' In the R pass the total stays zero, and a zero quantity also yields zero.
        wCenaNab = 0
        If wKolicProizvod > 0 Then
            wCenaNab = wVkupnoNabc / wKolicProizvod
        End If

    End Sub

    ''' <summary>
    ''' Converts a price between with-tax (D) and without-tax modes using the percent POsn, and
    ''' returns it unchanged when both modes match. D to N divides, so 118 at 18 gives 100; any
    ''' other mismatch multiplies, so 100 at 18 gives 118.
    ''' </summary>
    Private Function VratiCena(ByVal Cena As Decimal, ByVal SoDanok As String, ByVal VratiSoDan As String, ByVal POsn As Decimal) As Decimal
        ' Trebes cena So Dan (vlezna cena vo PDA e So Danok) a vo Fil e bez
        If SoDanok <> VratiSoDan Then
            If SoDanok = "D" And VratiSoDan = "N" Then
                Cena = Cena / (1 + (POsn / 100))
            Else
                Cena = Cena * (1 + (POsn / 100))
            End If
        End If
        VratiCena = Cena
    End Function

    ''' <summary>
    ''' Adds wKolicProizvod × wKolicSurov of one component to the parallel code and quantity arrays.
    ''' It sums into the existing entry when the code is already present (6 plus 4 × 0.5 gives 8)
    ''' and appends a new entry otherwise. A Nothing array counts as empty, and both arrays are
    ''' grown together so their indexes stay aligned.
    ''' </summary>
    Private Sub Merge_Surov(ByRef acSifraSurov() As String, ByRef acKolicSurov() As Decimal, ByVal wKolicProizvod As Decimal, ByVal wSifSur As String, ByVal wKolicSurov As Decimal)
        Dim wBr As Integer
        Dim j As Integer
        Dim bStavra As Boolean

        Dim wNajdenaS As Integer = -1
        If acSifraSurov Is Nothing = False Then
            wNajdenaS = UBound(acSifraSurov)
        End If

        For wBr = 0 To wNajdenaS
            If acSifraSurov(wBr) = wSifSur Then
                bStavra = True
                Exit For
            End If
        Next

        ' bStavra starts False and is set only when the search stops on a match, which is also
        ' when wBr holds that match's index.
        If bStavra = False Then
            ReDim Preserve acSifraSurov(wNajdenaS + 1)
            ReDim Preserve acKolicSurov(wNajdenaS + 1)
            j = wNajdenaS + 1
            acSifraSurov(j) = wSifSur
            acKolicSurov(j) = wKolicProizvod * wKolicSurov
        Else
            j = wBr
            acKolicSurov(j) = acKolicSurov(j) + (wKolicProizvod * wKolicSurov)
        End If
    End Sub

    ''' <summary>
    ''' Saves one pass as a record whose producing and consuming unit are both SifOE, with the pass
    ''' mark stored in Opis. Each outcome is appended to TekstPoraki. An exception shows a message
    ''' box and returns False.
    ''' </summary>
    Private Function ZapisiZapisnik(ByVal SifOE As String, ByVal wOznaka As String, ByVal DanCeni As String, ByVal wStavrProiz() As Stavr, ByVal wStavrTros() As Stavr) As Boolean
        Dim rBazaZapPrerab As BazaZapPrerab
        Dim Gr As Greski

        ' A Nothing or empty produced list saves no record and still returns True.
        If wStavrProiz Is Nothing Then
            Return True
        End If
        If UBound(wStavrProiz) < 0 Then
            Return True
        End If

        Try
            rBazaZapPrerab = New BazaZapPrerab
            With rBazaZapPrerab
                .Sifra_OeTros = SifOE
                ' The number is fetched before saving, so the same value appears in the message
                ' and is passed to printing.
                .BrojRabN = .SledenBroj(cn, "N")
                .Sifra_OeProiz = SifOE
                .Datum_Otv = txtOd.Value
                .Opis = wOznaka
                .DanCenaProiz = DanCeni
                .DanCenaTros = DanCeni
                .DanMagCenaProiz = DanCeni
                .DanMagCenaTros = DanCeni
                .MatTrosStavki = wStavrTros
                .MatProizStavki = wStavrProiz
                If .Zacuvaj(Gr) Then
                    With TekstPoraki
                        .Text = .Text & "Vnesen zapisnik (" & wOznaka & ") " & SifOE & "/" & rBazaZapPrerab.BrojRabN & vbCrLf
                        ' Printing reuses the unit and number just saved, and runs only after a
                        ' successful Zacuvaj.
                        If txtPecRabNal.Text = "D" Then
                            IzvMater.PecRabNal("P", rBazaZapPrerab.Sifra_OeTros, rBazaZapPrerab.BrojRabN, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)
                        End If
                    End With
                Else
                    With TekstPoraki
                        .Text = .Text & "Ne e vnesen zapisnik (" & wOznaka & ") za " & SifOE & vbCrLf
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

End Class
