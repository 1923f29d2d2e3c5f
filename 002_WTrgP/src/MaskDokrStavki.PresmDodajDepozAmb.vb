' Derives purchase, warehouse and document prices for document line items, which are passed around
' as Stavr arrays. ProvPresmUsl spreads the cost of service lines and an extra cost over the
' material lines. PresmDodajDepozAmb appends priced returnable-packaging lines to the item array.
' The shared OdrProvFixCenaTX and OdrKatCenaOEPrimTX look up a selling price for an organisational
' unit and article through the stored procedures and catalog lookup on the shared connection cn,
' returning True when the caller may use wPCena. The remaining members reset or store form-level
' state such as bacAmbStavki, and apply tax-inclusive or tax-exclusive conversions driven by the
' form's checkboxes.
Imports System.Data.SqlClient

Partial Public Class MaskDokrStavki

#Region "Data Definitions"

    '*** Tekovna smetkovodstvena uslovna promenliva za rabota so poseben nor cmb.

#End Region

#Region "Provera Dali E Prezemanje Uslovi"

    '*** Po kopiranjeto ja revalorizira Nabavnata cena na site Smet-Usl stavki.
    Public Function ProvPresmUsl(ByVal SiteStavki() As Stavr, ByVal wPTrosok As Decimal) As Boolean
        ' Always returns True, changing items in place. Service lines ("U") and wPTrosok add up to
        ' a cost that is folded into the material lines; any value other than "U" counts as
        ' material. Example: materials net 1000, services 150 and wPTrosok 50 give NovFaktor
        ' (1000+200)/1000 = 1.2.
        Dim Stavka, BrStavki As Integer
        Dim NovFaktor, VkBezDDV, VkZaSmetUsl, Kasa As Decimal
        Dim MagcZavNabCD As String

        If SiteStavki Is Nothing Then Return True 'se zema prazno

        ' Both loops use the document's cash discount value Kasa when netting each line's document
        ' price.
        Kasa = bVoForma.MojDokr.Kasa
        BrStavki = SiteStavki.Length
        VkBezDDV = 0
        VkZaSmetUsl = wPTrosok
        For Stavka = 0 To BrStavki - 1
            With SiteStavki(Stavka)
                If .STSMatUsl = "U" Then ' OdGues = Uslugi
                    VkZaSmetUsl += (.STKolic * PresmNabCenaNeto(.STDokCena, .STUces, .STDanDokCena, .STPOsnPren, Kasa))

                Else ' OdGues = Materijali
                    VkBezDDV += (.STKolic * PresmNabCenaNeto(.STDokCena, .STUces, .STDanDokCena, .STPOsnPren, Kasa))

                End If
            End With
        Next Stavka
        ' With no materials there is nothing to spread onto, and with nothing to spread the factor
        ' would be 1, so the items are left unchanged.
        If VkZaSmetUsl = 0 Or VkBezDDV = 0 Then Return True

        '*** NOV FAKTOR KOJ TREBA DA SE PRESMETAAT NABAVNITE CENI
        NovFaktor = (VkBezDDV + VkZaSmetUsl) / VkBezDDV
        MagcZavNabCD = bVoForma.MojDokr.Nabavni

        For Stavka = 0 To BrStavki - 1
            With SiteStavki(Stavka)
                If .STSMatUsl = "U" Then ' OdGues = Uslugi
                    ' Service lines carry no price of their own after their cost has been moved
                    ' onto the materials.
                    .STNabCena = 0
                    .STMagCena = 0
                    .STTrsCena = 0
                Else ' OdGues = Materijali
                    '*** .STTrsCena polje se koristi kako pomosno
                    .STTrsCena = (.STNabCena * (NovFaktor - 1))
                    .STNabCena = (.STNabCena * NovFaktor)
                    ' Only when the document's Nabavni flag is "D" does the warehouse price follow
                    ' the new purchase price. With STDanMagCena "D" and STPOsn 18, 60 becomes
                    ' 70.8.
                    If MagcZavNabCD = "D" Then
                        .STMagCena = .STNabCena
                        '*** SLUC. PRESM. NA MAG. CENA ZAV. OD NABAVNA
                        If .STDanMagCena = "D" Then _
                                .STMagCena = .STMagCena * (1 + ((.STPOsn) / 100))
                    End If
                End If
            End With
        Next Stavka

        Return True

    End Function

#End Region

#Region "Privatni Proceduri"

    ''' <summary>
    ''' SiteStavki is ByRef because the array is regrown with ReDim Preserve. Each new line takes
    ''' the next sequence number: with 5 items, the first packaging line gets STRBr 6 at index 5. A
    ''' packaging entry whose article NajdiCeniITar cannot find adds no line.
    ''' </summary>
    Public Sub PresmDodajDepozAmb(ByVal MojDokr As BazaDokr, ByVal wKod_Danok As String, ByVal wDaliPresmNab As Boolean, ByRef SiteStavki() As Stavr)
        Dim wSoDanok As Boolean = True

        If SiteStavki Is Nothing Then Exit Sub

        Dim DepozAmbOrg() As UnvDepozAmb.DepozAmbStr
        Dim MaxStavka As Integer
        Dim i, sz As Integer
        Dim ifa, ila As Integer
        Dim wCena, wProcOsn As Decimal
        Dim wSifArt, wImeTar As String

        MaxStavka = SiteStavki.Length
        If MaxStavka <= 0 Then Exit Sub

        ' DepozAmbOrg is filled from the current items. A Nothing result means no packaging lines
        ' are added.
        UnvDepozAmb.PresmDepozAmb(SiteStavki, DepozAmbOrg)
        If DepozAmbOrg Is Nothing Then
            Exit Sub
        End If
        ifa = 0
        ila = UBound(DepozAmbOrg)
        For i = ifa To ila
            wSifArt = DepozAmbOrg(i).Sifra_Art
            wCena = DepozAmbOrg(i).Cena
            ' za nabavnata ima proverka NajdiCeniITar(...) ako vrati true da se dodeli vrednosta
            If UnvMater.NajdiCeniITar(MojDokr.Sifra_oe, wSifArt, _
                    0, wImeTar, wProcOsn, "", "", "") Then
                'SoDanok
                Dim wDokCena As Decimal = wCena
                Dim wMagCena As Decimal = wCena
                ' wSoDanok is always True, so this tests whether chkMagSoDanok is checked.
                ' Example: Cena 10 with 18% becomes 11.8.
                If bVoForma.chkMagSoDanok.Checked = wSoDanok Then wMagCena *= (1 + (wProcOsn / 100))
                If bVoForma.chkSoDanok.Checked Then wDokCena *= (1 + (wProcOsn / 100))
                ' MaxStavka is kept equal to the array length after each append, so sz is always
                ' the last index.
                MaxStavka += 1 'go zgolemuvame brojot na stavki
                sz = MaxStavka - 1
                ReDim Preserve SiteStavki(MaxStavka - 1)
                With SiteStavki(sz)
                    .STRBr = MaxStavka
                    .STVlIzl = MojDokr.VlIzl
                    .STSifra_Art = wSifArt
                    .STKolic = DepozAmbOrg(i).Kolic
                    .STDokCena = wDokCena
                    .STMagCena = wMagCena
                    .STPTar = wImeTar
                    .STPOsn = wProcOsn
                    ' Under tax code "C" no tax is passed on, and for documents whose Sifra_Za is
                    ' "1" the line's own rate is cleared as well.
                    If wKod_Danok = "C" Then
                        .STPOsnPren = 0
                        If MojDokr.Sifra_Za = "1" Then .STPOsn = 0
                    Else
                        .STPOsnPren = .STPOsn
                    End If
                    .STDobav = ""
                    .STUces = 0
                    If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                        .STDanDokCena = "D"
                    Else
                        .STDanDokCena = "N"
                    End If
                    If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
                        .STDanMagCena = "D"
                    Else
                        .STDanMagCena = "N"
                    End If
                    If wDaliPresmNab Then
                        ' The purchase price is netted from the document price with no discount
                        ' and no cash value. Because this runs before the zeroing below, STNabCena
                        ' keeps its value even when the document and warehouse prices are cleared.
                        .STNabCena = PresmNabCenaNeto(.STDokCena, 0, .STDanDokCena, .STPOsnPren, 0)
                    Else
                        .STNabCena = 0
                    End If
                    .STTrsCena = 0
                    '*** Problem so replicirna stavka
                    If bVoForma.OrgEdPrenBezDepoz <> "" Then        'prenosot ja ima vo sostav
                        '*** Ja otstranuvame prezasilenosta so depozit.amb. od replicirnata stavka
                        If bVoForma.MojDokr.Sifra_Za = "3" Then
                            ' The list is split on commas without trimming, so an entry matches
                            ' Sifra_prim only if it is written exactly the same. This check reads
                            ' bVoForma.MojDokr, not the MojDokr parameter.
                            Dim ArrRepl() As String = bVoForma.OrgEdPrenBezDepoz.Split(","c)
                            If Array.IndexOf(ArrRepl, bVoForma.MojDokr.Sifra_prim) >= 0 Then
                                .STDokCena = 0
                                .STMagCena = 0
                            End If
                        End If
                    End If
                    '***
                    .STCenaIznos = "N"
                    .STKod_Danok = "D"
                    .STKontrSer = ""
                    .STTros = ""
                    .STImeMat = ""
                    .STEdMera = ""
                    ' An empty STSMatUsl is not "U", so ProvPresmUsl treats the added packaging
                    ' lines as materials.
                    .STSMatUsl = ""
                    .STSifBoja = ""
                    .STimeBoja = ""
                    .STSifVelic = ""
                    .STImeVelic = ""
                End With
            End If
        Next
    End Sub

    '*** vrakja true ako e depozitna ambalaza
    Public Function DepozAmbDaliE(ByVal wSifArt As String) As Boolean
        ' The article is tested only when the form's DepozAmbDali flag is "D". In every other case
        ' the function falls through to the Boolean default, False.
        If bVoForma.DepozAmbDali = "D" Then
            If UnvDepozAmb.DepozAmbDaliE(wSifArt) Then
                Return True
            End If
        End If
    End Function

#End Region

#Region "Povik Na PrenosJaNapraviZasiluvka_MOJAver"

    ''' <summary>
    ''' Copies the form's current packaging items onto the document object. After AmbOdPocetok has
    ''' run, this stores Nothing.
    ''' </summary>
    Public Sub ZacuvajAmbVoObj(ByVal MojDokr As BazaDokr)

        MojDokr.KatAmbStavki = bacAmbStavki

    End Sub

    ''' <summary>
    ''' Does the same as ZacuvajAmbVoObj for the distribution items in bacDokRasprStavki.
    ''' </summary>
    Public Sub ZacuvajDokRasprVoObj(ByVal MojDokr As BazaDokr)

        MojDokr.DokRasprStavki = bacDokRasprStavki

    End Sub

#End Region

#Region "SostojbaVoMagacin Prof. - Ne Menjaj"

#End Region

#Region "Privatni Royne"

    ''' <summary>
    ''' Returns 0 when the lookup fails. wProcOsn receives the tariff percentage from the lookup.
    ''' </summary>
    Private Function NajdiFixcSporedBaza(ByVal wSifoe As String, ByVal wSifArt As String, ByVal wKojaCena As Integer, _
            ByRef wProcOsn As Decimal) As Decimal

        Dim wVratiCena As Decimal = 0
        Dim wCFix1, wCFix2, wCFix3, wCFix4 As Decimal
        Dim wProdKM, wProdE As Decimal

        If UnvMater.NajdiCeniITar(wSifoe, wSifArt, _
                    wCFix1, "", wProcOsn, "", "", "", wProdE, wCFix2, wCFix3, wCFix4, wProdKM, 0, 0, 0, 0) Then
        Else
            Return 0
        End If
        wVratiCena = 0
        ' Selector values 0 to 3 pick fixed prices 1 to 4, 7 picks wProdKM and 8 picks wProdE. Any
        ' other value returns 0.
        If wKojaCena = 0 Then
            wVratiCena = wCFix1
        ElseIf wKojaCena = 1 Then
            wVratiCena = wCFix2
        ElseIf wKojaCena = 2 Then
            wVratiCena = wCFix3
        ElseIf wKojaCena = 3 Then
            wVratiCena = wCFix4
        ElseIf wKojaCena = 7 Then
            wVratiCena = wProdKM
        ElseIf wKojaCena = 8 Then
            wVratiCena = wProdE
        End If

        Return wVratiCena

    End Function

    ''' <summary>
    ''' The list is cleared and given one row between PocniCrtanje and ZavrsiCrtanje, and only then
    ''' are Pocni and NazadStavki called.
    ''' </summary>
    Public Sub StavkiOdPocetok()

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        MojList.Pocni()

        NazadStavki()

    End Sub

    Public Sub AmbOdPocetok()

        bacAmbStavki = Nothing

    End Sub

    Public Sub DokrRasprOdPocetok()

        bacDokRasprStavki = Nothing

    End Sub

#End Region

#Region "CrtajTikaKomentar Ne Menuvajja "

#End Region

#Region "Sporedba So Nosiv Mag Cena "

#End Region

#Region "Handlers"

    Private Sub txtMarza_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMarza.KeyPress

        If (e.KeyChar = Chr(13)) Then   'Enter
            ' Marking the Enter key handled stops the text box from processing it further. Focus
            ' then goes back to the list cell.
            e.Handled = True
            MojList.VratiSeVoKelija()
        End If
    End Sub

    Private Sub txtSifraTar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSifraTar.KeyPress

        If (e.KeyChar = Chr(13)) Then   'Enter
            e.Handled = True
            MojList.VratiSeVoKelija()
        End If
    End Sub

#End Region

#Region "Baza Provizija"

    Private Function TekArtFaktorDanok() As Decimal
        ' Turns the percentage typed in txtPloviProcOsn into a multiplier; "18" gives 1.18.
        Return 1 + (Konv.TxtVoDec(txtPloviProcOsn.Text) / 100)
    End Function

#End Region

#Region "Proc. Marza "

    Private Sub AzurProcMarza(ByVal wSifArt As String, ByVal SegaMarza As Decimal)
        ' Does nothing for a blank article code, or when the parameter MarzaOdMatVoArt is "N".
        If wSifArt.Trim = "" Then Exit Sub
        If TekParam.MarzaOdMatVoArt = "N" Then Exit Sub

        Dim MyCmd As New SqlCommand
        Dim stpProc As String = "SP_IzmeniMarza"
        With MyCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = stpProc
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@proc_marza", SegaMarza))
            ' The margin parameter is declared with scale 0.
            .Parameters("@proc_marza").Scale = 0
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            ' The procedure's return value is its error code. Only a nonzero code is reported,
            ' shown together with the procedure name and the article.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
            Else
                MsgBox(stpProc & " " & wSifArt.Trim & ": " & Convert.ToInt32(.Parameters("@Greska").Value).ToString())
            End If
        End With
    End Sub

#End Region

#Region "Baza Provizija"

    Private Function NajdiProcOsnOdTar(ByVal Sifra_Tar As String, ByRef ProcOsn As Decimal) As Boolean

        Dim BazaTar As New BazaTarifi
        Dim Greska As Greski

        ' The tariff code is trimmed before loading. On failure ProcOsn keeps the caller's value
        ' and the function returns False.
        If BazaTar.Podigni(Sifra_Tar.Trim, PodigniOpcii.Postoecki, Greska) Then

            ProcOsn = BazaTar.ProcOsn

            Return True

        Else

            Return False

        End If

    End Function

#End Region

#Region "Procenti Vlez Izlez Cena On Line"

    Public Shared Function OdrProvFixCenaTX(ByVal wSifOe As String _
                                         , ByVal wSifArt As String _
                                         , ByRef wPCena As Decimal _
                                         , ByVal wImeArt As String _
                                         , ByVal OdPgUpDn As Boolean _
                                         , ByVal OrigOrg As Boolean) As Boolean

        'Dali na izlez se naplakuva fixna cena - proverka
        Dim wProvFix As Boolean = False
        Dim MyCmd As New SqlCommand
        Dim stpProc As String
        Dim wAktivna As String
        Dim OptDozvoleno As String
        Dim wFixC As Decimal

        ' Results count only when the procedure's return code is 0. Otherwise the function returns
        ' False, leaves wPCena unchanged and shows nothing.
        stpProc = "SP_PodigniCenaZaGrOrg"
        With MyCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = stpProc
            .Connection = cn

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@sifra_oe", wSifOe))
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))

            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal, 40))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlParameter("@dozvoleno", SqlDbType.Char, 1))
            .Parameters("@dozvoleno").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@aktivna", SqlDbType.Char, 1))
            .Parameters("@aktivna").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@OptDozvoleno", SqlDbType.Char, 1))
            .Parameters("@OptDozvoleno").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then 'no error
                wAktivna = Konv.ObjVoStr(.Parameters("@aktivna").Value)
                OptDozvoleno = Konv.ObjVoStr(.Parameters("@OptDozvoleno").Value)
                ' The question repeats for as long as Msg.Norrelor returns False.
                If OrigOrg AndAlso OptDozvoleno = "N" AndAlso TekParam.ProvOptDozv = "D" Then 'proveri dali treba
                    'Proverka opt. prod. cena
                    Do
                    Loop While Not Msg.Norrelor("art-opt-nedozv", "Art:" & wSifArt & "-" & wImeArt.Trim & " Org:" & wSifOe, DaNe.Ne, True)
                End If
                ' A missing price and a price of zero or less are handled the same way. Under
                ' OdPgUpDn, wPCena is set to 0 and the result is True. Otherwise the user is
                ' warned, the result is False and wPCena is left as it was.
                If MyCmd.Parameters("@cena").Value Is DBNull.Value Then
                    If OdPgUpDn Then
                        wPCena = 0 'go zema postoecka cena
                        wProvFix = True
                    Else
                        Beep()
                        Msg.Kazi("art-nema-prod-cena", "." & wSifArt & " " & wImeArt.Trim)
                    End If
                Else
                    wFixC = Convert.ToDecimal(MyCmd.Parameters("@cena").Value)
                    If wFixC <= 0 Then
                        If OdPgUpDn Then
                            wPCena = 0 'go zema postoecka cena
                            wProvFix = True
                        Else
                            Beep()
                            Msg.Kazi("art-nema-prod-cena", "." & wSifArt & " " & wImeArt.Trim)
                        End If
                    Else
                        ' Only a positive price is passed back, and it marks a fixed price as
                        ' found.
                        wPCena = wFixC
                        wProvFix = True
                    End If
                End If
            End If
        End With
        Return wProvFix

    End Function

#End Region

#Region "Podnesuvanje na Org*****Prim.DAliPostoi vo Katmat ULaz So DDV Postoi Bi Zemi nea inaku katart."

    Public Shared Function OdrKatCenaOEPrimTX(ByVal wSifOe As String _
                                        , ByVal wSifArt As String _
                                        , ByRef wPCena As Decimal _
                                        , ByVal wImeArt As String _
                                        , ByVal OdPgUpDn As Boolean _
                                        , ByVal OrigOrg As Boolean _
                                        , ByVal wMagCSoDan As Boolean) As Boolean
        Dim wZevc As Decimal
        Dim wMagCSoDanD As String
        Dim wProvFix As Boolean = False

        wZevc = 0
        wMagCSoDanD = ""
        Dim wMagPProcOsn As Decimal = 0
        ' If the lookup fails, wPCena keeps the value the caller passed in, and that value decides
        ' the result below.
        If UnvMater.NajdiCeniITar(wSifOe, wSifArt, wZevc, "", wMagPProcOsn, "", "", wMagCSoDanD) Then
            wPCena = wZevc
            'treba sporedba so SoDanok
            If wMagCSoDanD = "D" And wMagCSoDan = False Then
                wPCena = wPCena / (1 + (wMagPProcOsn / 100))
            ElseIf wMagCSoDanD = "N" And wMagCSoDan = True Then
                wPCena = wPCena * (1 + (wMagPProcOsn / 100))
            End If
        End If

        ' A zero price counts as usable only under OdPgUpDn. Any nonzero price returns True.
        If wPCena = 0 Then
            If OdPgUpDn Then
                wPCena = 0 'go zema postoecka cena
                wProvFix = True
            End If
        Else
            wProvFix = True
        End If

        Return wProvFix

    End Function

#End Region

#Region "Dodadeno 30.06.2004 Menuvanje Nab Cena So Celo Ambalaza "

    ''' <summary>
    ''' Cena is set only from selCmd's values, or by the delegated call. wSoaRabat is touched only
    ''' in the delegated branch.
    ''' </summary>
    Private Sub NajdiFixNabCena(ByRef Cena As Decimal, _
                                ByVal selCmd As SqlCommand, _
                                ByRef wSoaRabat As Decimal)

        'Vo slucaj da dojde ovde od tip-uslugi i izbral da podlezhi na smetkovodstvena uslovna promenliva,
        'ne se menuva cenata.
        If bTekSmatUsl = "U" Then Exit Sub

        ' selCmd must already hold @nabavna and @procosn values. On the soartikli path ("D" or
        ' "F") the price and wSoaRabat come from PresmNabCenaNeto's sibling PresmNabCenaOdLanvenex
        ' instead.
        Dim wNabCenaOdLanvenex As String = bVoForma.MojDokr.NabCenaOdLanvenex
        ' Flags "D" and "F" hand the whole calculation to PresmNabCenaOdLanvenex, passing the flag
        ' and the document tax checkbox.
        If wNabCenaOdLanvenex = "D" OrElse wNabCenaOdLanvenex = "F" Then
            'Nabavna cena od soartikli
            PresmNabCenaOdLanvenex(selCmd, Cena, wNabCenaOdLanvenex, bVoForma.chkSoDanok.Checked, wSoaRabat)
        Else
            'Procenti Bruto nabavna
            Cena = Konv.ObjVoDec(selCmd.Parameters("@nabavna").Value)
            '********  WIN NABAVNA GO PREZENTIRA FAKTOROT SO I BEZ DDV. 
            If bVoForma.bNabCKatArtBezDDV = "D" Then
                'Proveri dali WIN nabavna cena e so ili bez DDV
                If bVoForma.chkSoDanok.Checked Then
                    ' The catalog price here is stored without tax, so it is grossed up only when
                    ' the document shows prices with tax. Example: 100 at 18% becomes 118.
                    Dim wProcOsnA As Decimal
                    wProcOsnA = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                    Cena = Cena * (1 + (wProcOsnA / 100))
                End If
            Else
                'proveri dali treba da ja napravi BEZ DDV
                If Not bVoForma.chkSoDanok.Checked Then
                    ' The catalog price here includes tax, so it is netted only when the document
                    ' shows prices without tax. Example: 118 at 18% becomes 100.
                    Dim wProcOsnA As Decimal
                    wProcOsnA = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                    Cena = Cena / (1 + (wProcOsnA / 100))
                End If
            End If
        End If

    End Sub

#End Region

End Class
