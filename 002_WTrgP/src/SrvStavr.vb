' Builds document line items. StavrOdMagStavr collapses warehouse lines into one line per trimmed
' article code, summing the quantities. NapolniStavr then prices each line and attaches the array
' to the document. An instance must be constructed before NapolniStavr is called, because
' ProcitajKonfig loads the Konfig settings that the instance pricing methods read. NapolniStavr
' takes one price option for the document price and one for the warehouse price from the first
' character of configured strings. PresmFixProdCena and PresmFixProdCenaM turn each option into a
' price and add or remove the percentage returned by UnvMater.NajdiCeniITar to match the
' document's "D"/"N" flags.
Option Strict Off
Option Explicit On
Public Class SrvStavr
#Region "Svojstva"
    ''' <summary>
    ''' Map passed to UnvUslKomerc.NajdiUslCena for price options 1, 2 and 3; empty when Konfig
    ''' holds none.
    ''' </summary>
    Private UslCeniFixMap As String = ""
    ''' <summary>
    ''' True only when UslCeniFixMap has non-blank text, so a whitespace-only map counts as absent
    ''' and the NajdiUslCena lookup is skipped.
    ''' </summary>
    Private UslCeniFixIma As Boolean = False
    ''' <summary>
    ''' When "D", option 1 of the document price looks up a price by the customer's KDrugo1 value,
    ''' but only if neither the UnvForsSer nor the UslCeniFixMap source applied first.
    ''' </summary>
    Private CenovZaKDrugo1 As String = ""
    ''' <summary>
    ''' When "D", the warehouse price for option 0 skips the OdrNNabCena shortcut and falls through
    ''' to TekCena; the document price does not read this flag.
    ''' </summary>
    Private IgnVleciKatProsPrima As String = ""
    Private SegaKomintKDrugo1 As String = ""
#End Region
    ''' <summary>
    ''' Configuration is loaded once per instance. The success flag is not acted on, so after a
    ''' failure the message box has been shown and each field keeps its default or whatever was read
    ''' before the error.
    ''' </summary>
    Public Sub New()
        Dim wOK As Boolean
        wOK = ProcitajKonfig()
    End Sub
    Private Function ProcitajKonfig() As Boolean
        Dim wSQLCom As New SqlClient.SqlCommand
        Dim MojRed As SqlClient.SqlDataReader
        Dim wOK As Boolean = False

        Try
            With wSQLCom
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM Konfig" 'OPT.
                MojRed = .ExecuteReader
                wOK = True
            End With
            With MojRed
                ' Only the first Konfig row is used.
                .Read()
                UslCeniFixMap = TekParam.ZemiStrOdReader("usl_ceni_fix_map", MojRed)
                If UslCeniFixMap.Trim <> "" Then
                    UslCeniFixIma = True
                Else
                    UslCeniFixIma = False
                End If
                CenovZaKDrugo1 = TekParam.ZemiStrOdReader("CenovZaKDrugo1", MojRed)
                IgnVleciKatProsPrima = TekParam.ZemiStrOdReader("Ign_Vleci_Kat_Pros_Prima", MojRed)
                .Close()
            End With
        Catch ex As Exception
            ' wOK becomes True only after ExecuteReader returns, so this Close runs only when a
            ' reader was actually opened; without the guard a failing ExecuteReader would lead to
            ' Close on an unassigned reader inside the handler.
            If wOK Then MojRed.Close()
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Keeps the first-appearance order and sets only the article code and quantity on each output
    ''' line. For example, lines A 2, B 1, A 3 give A 5, B 1. A Nothing input yields Nothing and
    ''' still returns True.
    ''' </summary>
    Public Shared Function StavrOdMagStavr(ByVal acMagStavr() As BazaMagStavr.MagStavrStav, ByRef acStavr() As Stavr) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim wTekSifArt As String
        Dim wTekKol As Decimal
        Dim ImaStav As Boolean
        ' Index of the last filled output slot. -1 means none yet, so the inner search loop runs
        ' zero times for the first line.
        Dim BrojStav As Integer = -1
        Dim BrElem As Integer
        Dim m As Integer
        If acMagStavr Is Nothing Then
            acStavr = Nothing
            Return True
        End If

        BrElem = acMagStavr.Length
        ' Allocates BrElem + 1 slots, which covers the case where every article is distinct; the
        ' array is trimmed after the loop.
        ReDim acStavr(BrElem) 'Pravime OPT prostor da vo blokot so IDENTICNI Sifra_Art ima vo MagStavr
        For i = 0 To BrElem - 1 Step 1
            wTekSifArt = acMagStavr(i).Sifra_Art.Trim
            wTekKol = acMagStavr(i).Kolic
            ImaStav = False
            ' Linear search over the slots filled so far, so the cost grows with the square of the
            ' number of distinct articles.
            For j = 0 To BrojStav Step 1
                If acStavr(j).STSifra_Art.Trim = wTekSifArt Then
                    acStavr(j).STKolic += wTekKol
                    ImaStav = True
                    Exit For
                End If
            Next
            If Not ImaStav Then
                BrojStav += 1
                m = BrojStav
                acStavr(m).STSifra_Art = wTekSifArt
                acStavr(m).STKolic = wTekKol
                'Nema, prefrli vo ovaa tabela za prikaz
            End If
        Next
        ' Shrinks the array to the BrojStav + 1 filled slots; with an empty input BrojStav stays
        ' -1.
        ReDim Preserve acStavr(BrojStav)
        Return True
    End Function
    ''' <summary>
    ''' Prices every line in place, and every shown path returns True. The customer is loaded first
    ''' because option 1 pricing reads SegaKomintKDrugo1. Both price options are resolved once per
    ''' document, not per line.
    ''' </summary>
    Public Function NapolniStavr( _
        ByVal MojDokr As BazaDokr, _
        ByVal acStavki() As Stavr _
        ) As Boolean

        If acStavki Is Nothing Then
            MojDokr.Stavki = Nothing
            Return True
        End If

        Dim wGreski As Greski
        Dim wAlKomint As New BazaKomint

        Dim wKonfICeni As String
        Dim wKoiCeni As String
        Dim wKoiCeniM As String
        Dim wDaliNeZaoKrPos As String
        Dim wVrstaNalog As String
        Dim wBrojNalog As String
        Dim wRab As Decimal
        Dim wTarifa As String
        Dim wPOsn As Decimal

        Dim FCena As Decimal
        Dim FCenaM As Decimal

        Dim BrElem As Integer
        Dim i As Integer, j As Integer

        Dim wFixOpcija As Integer
        Dim wFixOpcijaM As Integer

        ' SegaKomintKDrugo1 is an instance field; it takes the loaded customer's value and is
        ' cleared when the customer does not load.
        If wAlKomint.Podigni(MojDokr.Sifra_Kup, PodigniOpcii.Postoecki, wGreski) Then
            SegaKomintKDrugo1 = wAlKomint.KDrugo1
        Else
            SegaKomintKDrugo1 = ""
        End If


        wKonfICeni = TekParam.KonfICeni


        ' -1 means no option. In both pricing methods it falls to the final Else branch and takes
        ' the NajdiPlanskaC or TekCena price, never the OdrNNabCena shortcut, which requires
        ' exactly 0.
        wFixOpcija = -1
        wFixOpcijaM = -1

        ' Options are read only when KonfICeni is "D" or "C". Otherwise, or when DajKoiCeniIMoze
        ' fails or returns empty strings, both options stay -1.
        If wKonfICeni = "D" OrElse wKonfICeni = "C" Then
            If UnvMater.DajKoiCeniIMoze( _
               MojDokr.Sifra_dok, MojDokr.Sifra_oe, _
               MojDokr.Sifra_prim, wKoiCeni, wKoiCeniM, _
               wDaliNeZaoKrPos, wVrstaNalog, wBrojNalog) Then

                ' wKoiCeni drives STDokCena and wKoiCeniM drives STMagCena; the empty check
                ' matters because NajdiFixOpc calls Substring(0, 1).
                If wKoiCeni <> "" Then wFixOpcija = NajdiFixOpc(wKoiCeni)
                If wKoiCeniM <> "" Then wFixOpcijaM = NajdiFixOpc(wKoiCeniM)
            End If
        End If


        BrElem = acStavki.Length
        For i = 0 To BrElem - 1 Step 1
            j = i
            'Namesto Insert prezemaj od Stavk
            PresmFixProdCena(MojDokr, _
                 acStavki(j).STSifra_Art, _
                 wFixOpcija, _
                 FCena, wRab, wTarifa, wPOsn _
                 )
            '-----PresmFixProdCenaM
            PresmFixProdCenaM(MojDokr, _
                 acStavki(j).STSifra_Art, _
                 wFixOpcijaM, _
                 FCenaM)

            acStavki(j).STDokCena = FCena
            acStavki(j).STUces = 0
            acStavki(j).STMagCena = FCenaM
            ' Row numbers are 1-based and follow the array order.
            acStavki(j).STRBr = i + 1
            acStavki(j).STVlIzl = MojDokr.VlIzl
            ' STPOsn and STPTar come from the NajdiCeniITar lookup inside PresmFixProdCena for
            ' this article, and STPOsnPren starts equal to STPOsn.
            acStavki(j).STPOsn = wPOsn
            acStavki(j).STPOsnPren = acStavki(j).STPOsn
            acStavki(j).STPTar = wTarifa

            acStavki(j).STUcesOsn = 0
            acStavki(j).STUcesKol = 0
            acStavki(j).STUcesDod = 0


            ' The remaining fields are set to fixed values, overwriting whatever the caller left
            ' in them.
            acStavki(j).STDanDokCena = MojDokr.DanDokCena
            acStavki(j).STDanMagCena = MojDokr.DanMagCena
            acStavki(j).STNabCena = 0
            acStavki(j).STTrsCena = 0
            acStavki(j).STCenaIznos = "N"
            acStavki(j).STKod_Danok = "D"
            acStavki(j).STKontrSer = ""
            acStavki(j).STTros = ""
            acStavki(j).STAlt_Kolic = 0
            acStavki(j).STDobav = ""
            acStavki(j).STImeMat = ""
            acStavki(j).STEdMera = ""
            acStavki(j).STSMatUsl = "M"
            acStavki(j).STNarVrska = ""
            acStavki(j).STNarSifra_Nar = 0
            acStavki(j).STNabCenaZadad = ""
        Next i
        ' The caller's own array, now filled, becomes the document's lines.
        MojDokr.Stavki = acStavki
        Return True
    End Function
    
    ''' <summary>
    ''' Only the first character of the option string is converted, so any characters after it are
    ''' ignored. Callers must not pass an empty string, because Substring(0, 1) throws on it.
    ''' </summary>
    Private Shared Function NajdiFixOpc(ByVal wKoiCeni As String) As Integer
        Dim wFval As Integer

        wFval = Konv.TxtVoInt(wKoiCeni.Substring(0, 1))
        Return wFval

    End Function
    ''' <summary>
    ''' Fetches prices from UnvMater.NajdiSoaDokCeni and brings them to the form wDanCenaSaka. With
    ''' NabCenaOdLanvenex "F" it takes wEdCenaSoRab, treated as including the percentage, and
    ''' reports wRabat. Otherwise it takes wEdCenaSoDDVBezR, treated as excluding it. On a failed
    ''' lookup it returns False and leaves Cena untouched, so callers that zero Cena first get 0.
    ''' </summary>
    Private Shared Function PresmNabCenaOdLanvenex( _
        ByVal MojDokr As BazaDokr, _
        ByVal wSifArt As String, _
        ByVal wPOsn As Decimal, _
        ByVal wDanCenaSaka As String, _
        ByRef Cena As Decimal, _
        ByRef wSoaRabat As Decimal _
        ) As Boolean

        ' -1 marks that no discount came from Lanvenex; it is replaced only when NabCenaOdLanvenex is
        ' "F".
        wSoaRabat = -1
        Dim wEdCenaSoRab As Decimal
        Dim wRabat As Decimal
        Dim wEdCenaSoDDVBezR As Decimal
        Dim wEdCenaSoDDV As Decimal = 0

        If Not UnvMater.NajdiSoaDokCeni(MojDokr.Sifra_oe, _
            wSifArt, _
            wEdCenaSoRab, wRabat, wEdCenaSoDDVBezR, wEdCenaSoDDV) Then
            'OprPr
            Return False
        End If

        If MojDokr.NabCenaOdLanvenex = "F" Then
            Cena = wEdCenaSoRab
            wSoaRabat = wRabat
            If wDanCenaSaka = "N" Then
                ' Example: 118 with wPOsn 18 and target "N" gives 118 / 1.18 = 100.
                Cena = Cena / (1 + (wPOsn / 100))
            End If
        Else
            Cena = wEdCenaSoDDVBezR
            If wDanCenaSaka = "D" Then
                ' Example: 100 with wPOsn 18 and target "D" gives 100 * 1.18 = 118.
                Cena = Cena * (1 + (wPOsn / 100))
            End If


        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns the fourth price output of NajdiSoaDokCeni and adds the wPOsn percentage when the
    ''' target form is "D". It never divides, so that output is treated as excluding the percentage.
    ''' It is used by the option 0 shortcut in both pricing methods.
    ''' </summary>
    Private Shared Function OdrNNabCena( _
        ByVal MojDokr As BazaDokr, _
        ByVal wSifArt As String, _
        ByVal wPOsn As Decimal, _
        ByVal wDanCenaSaka As String, _
        ByRef Cena As Decimal _
        ) As Boolean

        Dim wEdCenaSoRab As Decimal = 0
        Dim wEdCenaSoDDV As Decimal
        Dim wEdCenaSoDDVBezR As Decimal = 0
        Dim wSoaRabat As Decimal = 0

        If Not UnvMater.NajdiSoaDokCeni(MojDokr.Sifra_oe, _
            wSifArt, _
            wSoaRabat, wEdCenaSoRab, wEdCenaSoDDVBezR, wEdCenaSoDDV) Then
            'OprPr
            Return False
        End If

        Cena = wEdCenaSoDDV
        If wDanCenaSaka = "D" Then
            Cena = Cena * (1 + (wPOsn / 100))
        End If
        Return True
    End Function
    Private Shared Sub NajdiPlanskaC( _
       ByVal MojDokr As BazaDokr, _
       ByVal wSifArt As String, _
       ByVal wPOsn As Decimal, _
       ByVal wDanCenaSaka As String, _
       ByRef PCena As Decimal _
       )
        ' PDanCen starts as "D", so unless NajdiPlanskaCena changes it the price is taken as
        ' including the percentage. A flag other than "D" or "N", or one matching wDanCenaSaka,
        ' leaves the price as found.
        PCena = 0
        Dim PDanCen As String = "D"
        UnvMater.NajdiPlanskaCena( _
        MojDokr.Sifra_oe, _
        wSifArt, _
        MojDokr.Datum_dok, _
        PCena, PDanCen)
        If PDanCen = "D" AndAlso wDanCenaSaka = "N" Then
            PCena = PCena / (1 + (wPOsn / 100))
        ElseIf PDanCen = "N" AndAlso wDanCenaSaka = "D" Then
            PCena = PCena * (1 + (wPOsn / 100))
        End If
    End Sub
    ''' <summary>
    ''' Computes the document price for one article from wPredvidenaCena. Options 1, 2, 3 and 9
    ''' start from FCena, FCena1, VCena and FCena2, option 7 uses FCenaQ, and option 8 uses a
    ''' purchase price. Any other value takes NajdiPlanskaC or TekCena. Each branch then converts to
    ''' DanDokCena using wPOsn, which NajdiCeniITar also returns to the caller together with wTar.
    ''' wSoaRabat is written only on the option 8 path through PresmNabCenaOdLanvenex.
    ''' </summary>
    Private Sub PresmFixProdCena( _
        ByVal MojDokr As BazaDokr, _
        ByVal wSifArt As String, _
        ByVal wPredvidenaCena As Integer, _
        ByRef Cena As Decimal, _
        ByRef wSoaRabat As Decimal, _
        ByRef wTar As String, _
        ByRef wPOsn As Decimal _
        )

        Dim wOtkupnaC As Decimal
        Dim KoiCeni As String
        Dim FCena As Decimal
        Dim FCena2 As Decimal
        Dim VCena As Decimal
        Dim FCena1 As Decimal
        Dim NCena As Decimal = 0
        Dim Marza As Decimal = 0
        Dim FCenaMPlus As Decimal
        Dim FCenaMPom As Decimal
        Dim FCenaQ As Decimal
        Dim TekCena As Decimal
        Dim wSifOe As String = MojDokr.Sifra_oe
        Dim wVleciKatProsORG As String

        'Tuka najdi ja cenata i procentot za daniv

        UnvMater.NajdiCeniITar( _
            wSifOe, _
            wSifArt, _
            TekCena, _
            wTar, _
            wPOsn, _
            "", _
            "", _
            KoiCeni, _
            NCena, _
            FCena, _
            FCena1, _
            VCena, _
            FCenaQ, _
            Marza, _
            FCenaMPlus, _
            FCenaMPom, _
            FCena2 _
        )
        ' Read only by the option 0 branch below.
        wVleciKatProsORG = MojDokr.VleciKatProsORG

        If wPredvidenaCena = 1 Then
            Cena = FCena
            ' Only the first matching source replaces FCena: UnvForsSer for codes accepted by
            ' Kluc.DozvKakoSifraNaVozilo, then the UslCeniFixMap lookup, then the customer's
            ' KDrugo1 value. The KonvZelezo branch changes nothing.
            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) Then
                UnvForsSer.PresmBaznaCenaSer(wSifOe, wSifArt, "1", Cena)
            ElseIf UslCeniFixIma Then
                UnvUslKomerc.NajdiUslCena(True, 1, wSifArt, MojDokr.Sifra_Kup, Cena, MojDokr.Datum_dok, UslCeniFixMap, wOtkupnaC)
            ElseIf CenovZaKDrugo1 = "D" AndAlso SegaKomintKDrugo1 <> "" Then

                UnvUslKomerc.NajdiUslCena1(1, wSifArt, SegaKomintKDrugo1, Cena, MojDokr.Datum_dok, wOtkupnaC)
            ElseIf TekParam.KonvZelezo = "D" Then
            End If

            ' Cena1SoDanok states the form of option 1 prices. The price is converted only when
            ' that flag differs from DanDokCena, so equal flags leave it unchanged.
            If TekParam.Cena1SoDanok = "D" AndAlso MojDokr.DanDokCena = "N" Then
                Cena = Cena / (1 + (wPOsn / 100))
            ElseIf TekParam.Cena1SoDanok = "N" AndAlso MojDokr.DanDokCena = "D" Then
                Cena = Cena * (1 + (wPOsn / 100))
            End If

        ElseIf wPredvidenaCena = 2 Then
            ' Same as option 1 without the KDrugo1 source, and converted with Cena2SoDanok.
            Cena = FCena1
            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) Then
                UnvForsSer.PresmBaznaCenaSer(wSifOe, wSifArt, "2", Cena)
            ElseIf UslCeniFixIma Then
                UnvUslKomerc.NajdiUslCena(True, 2, wSifArt, MojDokr.Sifra_Kup, Cena, MojDokr.Datum_dok, UslCeniFixMap, wOtkupnaC)
            ElseIf TekParam.KonvZelezo = "D" Then
            End If

            If TekParam.Cena2SoDanok = "D" AndAlso MojDokr.DanDokCena = "N" Then
                Cena = Cena / (1 + (wPOsn / 100))
            ElseIf TekParam.Cena2SoDanok = "N" AndAlso MojDokr.DanDokCena = "D" Then
                Cena = Cena * (1 + (wPOsn / 100))
            End If


        ElseIf wPredvidenaCena = 3 Then
            ' Option 3 has only the UnvForsSer and UslCeniFixMap overrides.
            Cena = VCena
            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) Then
                UnvForsSer.PresmBaznaCenaSer(wSifOe, wSifArt, "3", Cena)
            ElseIf UslCeniFixIma Then
                UnvUslKomerc.NajdiUslCena(True, 3, wSifArt, MojDokr.Sifra_Kup, Cena, MojDokr.Datum_dok, UslCeniFixMap, wOtkupnaC)
            End If

            If TekParam.Cena3SoDanok = "D" AndAlso MojDokr.DanDokCena = "N" Then
                Cena = Cena / (1 + (wPOsn / 100))
            ElseIf TekParam.Cena3SoDanok = "N" AndAlso MojDokr.DanDokCena = "D" Then
                Cena = Cena * (1 + (wPOsn / 100))
            End If


        ElseIf wPredvidenaCena = 7 Then
            ' FCenaQ takes no overrides.
            Cena = FCenaQ
            If TekParam.CenaSpeSoDanok = "D" AndAlso MojDokr.DanDokCena = "N" Then
                Cena = Cena / (1 + (wPOsn / 100))
            ElseIf TekParam.CenaSpeSoDanok = "N" AndAlso MojDokr.DanDokCena = "D" Then
                Cena = Cena * (1 + (wPOsn / 100))
            End If
        ElseIf wPredvidenaCena = 8 Then
            ' With "D" or "F" the price starts at 0, so a failed lookup leaves 0. Any other value
            ' uses NCena, which is only ever divided and is therefore treated as including the
            ' percentage.
            Select Case MojDokr.NabCenaOdLanvenex

                'namesto golemoto ili
                Case "D", "F"
                    '--------------Presmetki------------------
                    Cena = 0
                    PresmNabCenaOdLanvenex( _
                        MojDokr, _
                        wSifArt, _
                        wPOsn, _
                        MojDokr.DanDokCena, _
                        Cena, wSoaRabat)

                Case Else
                    Cena = NCena
                    If MojDokr.DanDokCena = "N" Then
                        Cena = Cena / (1 + (wPOsn / 100))
                    End If
            End Select
        ElseIf wPredvidenaCena = 9 Then
            ' Option 9 uses FCena2 but converts with the option 1 flag Cena1SoDanok.
            Cena = FCena2

            If TekParam.Cena1SoDanok = "D" AndAlso MojDokr.DanDokCena = "N" Then
                Cena = Cena / (1 + (wPOsn / 100))
            ElseIf TekParam.Cena1SoDanok = "N" AndAlso MojDokr.DanDokCena = "D" Then
                Cena = Cena * (1 + (wPOsn / 100))
            End If


        Else

            If wPredvidenaCena = 0 Then
                '---Slu4aj 4: Ovo ne zema predvidena cena
                '---Slu4aj 4a: Tuka e slu4ajot za vleci kat pros. DAICI I NaBF e D
                If TekParam.VleciKatPros = "D" OrElse wVleciKatProsORG = "D" Then
                    ' For option 0, an issue document with FIFO purchase pricing takes the Lanvenex
                    ' purchase price and skips the planned and current prices.
                    If MojDokr.NabFifo = "D" AndAlso MojDokr.VlIzl = "I" Then
                        'ako treba nabavna
                        '--------------Presmetki------------------
                        Cena = 0
                        OdrNNabCena( _
                            MojDokr, _
                            wSifArt, _
                            wPOsn, _
                            MojDokr.DanDokCena, _
                            Cena)
                        Exit Sub  '^-- Go zema NABAVNA CENA od Lanvenex
                    End If
                End If
            End If
            ' Reached for option 0 without the shortcut and for every unlisted option, including
            ' -1.
            If MojDokr.VleciPlanskaC = "D" Then
                NajdiPlanskaC(MojDokr, wSifArt, wPOsn, MojDokr.DanDokCena, Cena)
            Else
                Cena = TekCena
                ' KoiCeni, returned by NajdiCeniITar, gives the form of TekCena. Example: TekCena
                ' 118, KoiCeni "D", DanDokCena "N" and wPOsn 18 give 100.
                If KoiCeni = "D" AndAlso MojDokr.DanDokCena = "N" Then
                    Cena = Cena / (1 + (wPOsn / 100))
                ElseIf KoiCeni = "N" AndAlso MojDokr.DanDokCena = "D" Then
                    Cena = Cena * (1 + (wPOsn / 100))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors PresmFixProdCena for the warehouse price but converts to DanMagCena. Option 1 has no
    ''' KDrugo1 source, and the discount from PresmNabCenaOdLanvenex is dropped. Option 0 honours
    ''' IgnVleciKatProsPrima, and there is no NajdiPlanskaC branch, so unlisted options always take
    ''' TekCena.
    ''' </summary>
    Private Sub PresmFixProdCenaM( _
       ByVal MojDokr As BazaDokr, _
       ByVal wSifArt As String, _
       ByVal wPredvidenaCenaM As Integer, _
       ByRef Cena As Decimal _
       )

        Dim wOtkupnaC As Decimal
        Dim KoiCeni As String
        Dim FCena As Decimal
        Dim FCena2 As Decimal
        Dim VCena As Decimal
        Dim FCena1 As Decimal
        Dim NCena As Decimal
        Dim Marza As Decimal
        Dim FCenaMPlus As Decimal
        Dim FCenaMPom As Decimal
        Dim wMarzaM As Decimal
        Dim FCenaQ As Decimal
        Dim Tar As String
        Dim TekCena As Decimal
        Dim wSifOe As String = MojDokr.Sifra_oe
        Dim wVleciKatProsORG As String

        'Tuka najdi ja cenata i procentot za daniv
        UnvMater.NajdiCeniITar( _
            wSifOe, _
            wSifArt, TekCena, Tar, wMarzaM, "", "", _
            KoiCeni, NCena, FCena, FCena1, VCena, FCenaQ, Marza, _
            FCenaMPlus, FCenaMPom, FCena2)


        wVleciKatProsORG = MojDokr.VleciKatProsORG

        ' wMarzaM receives the fifth output of NajdiCeniITar, the same slot PresmFixProdCena reads
        ' as wPOsn, so both prices convert with the same percentage.
        If wPredvidenaCenaM = 7 Then
            Cena = FCenaQ
            If TekParam.CenaSpeSoDanok = "D" AndAlso MojDokr.DanMagCena = "N" Then
                Cena = Cena / (1 + (wMarzaM / 100))
            ElseIf TekParam.CenaSpeSoDanok = "N" AndAlso MojDokr.DanMagCena = "D" Then
                Cena = Cena * (1 + (wMarzaM / 100))
            End If
        ElseIf wPredvidenaCenaM = 8 Then
            Select Case MojDokr.NabCenaOdLanvenex
                Case "D", "F"
                    'presmetki------------------
                    Cena = 0
                    ' A literal 0 fills the ByRef discount argument, so the wRabat found on the
                    ' "F" path is discarded.
                    PresmNabCenaOdLanvenex( _
                        MojDokr, _
                        wSifArt, _
                        wMarzaM, _
                        MojDokr.DanMagCena, _
                        Cena, 0)
                Case Else
                    Cena = NCena
                    If MojDokr.DanMagCena = "N" Then
                        Cena = Cena / (1 + (wMarzaM / 100))
                    End If
            End Select
        ElseIf wPredvidenaCenaM = 1 Then
            Cena = FCena
            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) Then
                UnvForsSer.PresmBaznaCenaSer(wSifOe, wSifArt, "1", Cena)
            ElseIf UslCeniFixIma Then
                UnvUslKomerc.NajdiUslCena(True, 1, wSifArt, MojDokr.Sifra_Kup, Cena, MojDokr.Datum_dok, UslCeniFixMap, wOtkupnaC)
            End If

            If TekParam.Cena1SoDanok = "D" AndAlso MojDokr.DanMagCena = "N" Then
                Cena = Cena / (1 + (wMarzaM / 100))
            ElseIf TekParam.Cena1SoDanok = "N" AndAlso MojDokr.DanMagCena = "D" Then
                Cena = Cena * (1 + (wMarzaM / 100))
            ElseIf TekParam.KonvZelezo = "D" Then
            End If


        ElseIf wPredvidenaCenaM = 2 Then
            Cena = FCena1
            If TekParam.PrefixForsSer <> "" AndAlso TekParam.CeniForsSer = "D" AndAlso Kluc.DozvKakoSifraNaVozilo(wSifArt) Then
                UnvForsSer.PresmBaznaCenaSer(wSifOe, wSifArt, "2", Cena)
            ElseIf UslCeniFixIma Then
                UnvUslKomerc.NajdiUslCena(True, 2, wSifArt, MojDokr.Sifra_Kup, Cena, MojDokr.Datum_dok, UslCeniFixMap, wOtkupnaC)
            End If

            If TekParam.Cena2SoDanok = "D" AndAlso MojDokr.DanMagCena = "N" Then
                Cena = Cena / (1 + (wMarzaM / 100))
            ElseIf TekParam.Cena2SoDanok = "N" AndAlso MojDokr.DanMagCena = "D" Then
                Cena = Cena * (1 + (wMarzaM / 100))
            End If

        ElseIf wPredvidenaCenaM = 3 Then
            Cena = VCena
            ' Option 3 uses only the UslCeniFixMap override, not UnvForsSer.
            If UslCeniFixIma Then UnvUslKomerc.NajdiUslCena(True, 3, wSifArt, MojDokr.Sifra_Kup, Cena, MojDokr.Datum_dok, UslCeniFixMap, wOtkupnaC)
            If TekParam.Cena3SoDanok = "D" AndAlso MojDokr.DanMagCena = "N" Then
                Cena = Cena / (1 + (wMarzaM / 100))
            ElseIf TekParam.Cena3SoDanok = "N" AndAlso MojDokr.DanMagCena = "D" Then
                Cena = Cena * (1 + (wMarzaM / 100))
            End If
        ElseIf wPredvidenaCenaM = 9 Then
            ' As for the document price, option 9 converts with Cena1SoDanok.
            Cena = FCena2
            If TekParam.Cena1SoDanok = "D" AndAlso MojDokr.DanMagCena = "N" Then
                Cena = Cena / (1 + (wMarzaM / 100))
            ElseIf TekParam.Cena1SoDanok = "N" And MojDokr.DanMagCena = "D" Then
                Cena = Cena * (1 + (wMarzaM / 100))
            End If
        Else

            If wPredvidenaCenaM = 0 Then
                '---Slu4aj 4: Ovo ne zema predvidena cena
                '---Slu4aj 4a: Tuka e slu4ajot za vleci kat pros. DAICI I NaBF e D
                If TekParam.VleciKatPros = "D" OrElse wVleciKatProsORG = "D" Then
                    ' A "D" in IgnVleciKatProsPrima turns off the shortcut here only, so the
                    ' warehouse price falls through to TekCena while the document price for the
                    ' same line may still come from OdrNNabCena.
                    If MojDokr.NabFifo = "D" AndAlso MojDokr.VlIzl = "I" _
                      AndAlso IgnVleciKatProsPrima <> "D" Then
                        'ako treba nabavna
                        '--------------Presmetki------------------
                        Cena = 0
                        OdrNNabCena( _
                        MojDokr, _
                        wSifArt, _
                        wMarzaM, _
                        MojDokr.DanMagCena, _
                        Cena)
                        Exit Sub  '^-- Go zema NABAVNA CENA od Lanvenex
                    End If
                End If
            End If

            ' VleciPlanskaC has no effect on the warehouse price.
            Cena = TekCena
            If KoiCeni = "D" AndAlso MojDokr.DanMagCena = "N" Then
                Cena = Cena / (1 + (wMarzaM / 100))
            ElseIf KoiCeni = "N" AndAlso MojDokr.DanMagCena = "D" Then
                Cena = Cena * (1 + (wMarzaM / 100))
            End If
        End If

    End Sub

End Class
