' Loads a document's items into the grid MojList and then adjusts the discount columns of the
' loaded rows. ZemiStavkiOdObj clears the grid and adds one 39-column string row per non-deposit
' item, plus a trailing blank row. PrimeniUsnUslRabatAkoTreba, PrimeniKolicRabatAkoTreba and
' KolicRabatRaspr then read the grid back by column name and write "ucesosn" or "uceskol" on rows
' whose "sifra_art" is not blank, so they depend on the rows already being loaded.
' SitePodatMatStavki works on an item array instead of the grid, filling prices from UnvMater. All
' of these share the form state in bVoForma, the settings in TekParam and the grid MojList.
Partial Public Class MaskDokrStavki

    ''' <summary>
    ''' Rebuilds the grid from MojDokr.Stavki between PocniCrtanje and ZavrsiCrtanjeBezFokus. Rows
    ''' are appended in item order, and deposit items are left out. The price columns are shown or
    ''' hidden only after drawing ends, and the grid is then started without focus.
    ''' </summary>
    Public Sub ZemiStavkiOdObj(ByVal MojDokr As BazaDokr)
        Dim i, MaxR As Integer
        Dim ZapisVoList() As String
        Dim MatVred, MatVred1 As String
        Dim vSumaKolForm As Decimal
        Dim vKatBr As String
        Dim vKolFakt As Decimal
        Dim vKomint, vMarza, qNarVrska As String
        ' The status is read once before the loop, so every row gets the same value in column 23.
        Dim vStat As String = MojList.DobarRStatus()
        Dim vPakuv As String = ""
        Dim PakuvPovekeIma As Boolean = False
        ' With TrosPakuv set to "D", a positive STTros on the item is taken as its packaging value
        ' and is only computed when STTros is not positive.
        If bVoForma.TrosPakuv = "D" Then
            PakuvPovekeIma = True
        End If

        vKatBr = ""
        qNarVrska = ""
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        Dim vPakuvPoStranka As Boolean = False
        ' When PakuvPolniGrid is "D", OdrPakuv fills the packaging column for items that have no
        ' stored packaging value.
        If TekParam.PakuvPolniGrid = "D" Then
            vPakuvPoStranka = True
        End If

        vMarza = ""
        ' A null item array gives MaxR = -1, so the loop is skipped and the grid ends up holding
        ' only the trailing blank row.
        If MojDokr.Stavki Is Nothing Then
            MaxR = -1
        Else
            MaxR = MojDokr.Stavki.GetUpperBound(0)
        End If
        Dim vDanokIznos, ImeMat, qCrr, EvidDan, vTek_Edm_Mera, qSMatUsl, JaTrosok As String
        Dim vRabIzn, vSubRedStav, vUces, qCenaTotal As String
        Dim q1, q2, q3, q4, q5, vKatEdMera As String
        Dim vKatKoef As Decimal
        Dim vCenso As Decimal
        For i = 0 To MaxR
            ' Items for which DepozAmbDaliE returns True get no grid row at all.
            If DepozAmbDaliE(MojDokr.Stavki(i).STSifra_Art) = True Then
                'deposit artikal
            Else
                ' The quantity shown comes from STKolic, or from STAlt_Kolic when the form's
                ' document has SamoNivel = "D".
                vKolFakt = MojDokr.Stavki(i).STKolic
                '
                If bVoForma.MojDokr.SamoNivel = "D" Then
                    vKolFakt = MojDokr.Stavki(i).STAlt_Kolic
                End If
                '
                If PakuvPovekeIma = True Then
                    ' For example, STTros "12" shows as "12", while "0" or text that converts to 0
                    ' falls through to OdrPakuv or to an empty value.
                    If Konv.TxtVoDec(MojDokr.Stavki(i).STTros) > 0 Then
                        vPakuv = MojDokr.Stavki(i).STTros
                    Else
                        vPakuv = ""
                        If vPakuvPoStranka = True Then
                            vPakuv = OdrPakuv(vKolFakt, MojDokr.Stavki(i).STSifra_Art)
                        End If
                    End If
                Else
                    vPakuv = ""
                    If vPakuvPoStranka = True Then
                        vPakuv = OdrPakuv(vKolFakt, MojDokr.Stavki(i).STSifra_Art)
                    End If
                End If

                ' vSumaKolForm and q1 are reset for each item, because only the token branch below
                ' or the Kgr_AltKolic "D" branch gives them a new value.
                vSumaKolForm = 0
                q1 = ""
                If MojDokr.Stavki(i).STImeMat Is Nothing Then
                    ImeMat = ""
                Else
                    ' For token document types, where the document's Sifra_dok is listed in
                    ' acTipDokTokenOtkup and KonvZelezo is not "D", STImeMat holds packed data. It
                    ' is unpacked with DePakKolic, its first part goes into vSumaKolForm, and
                    ' ImeMat is blanked so the packed text never reaches column 29.
                    If TekParam.KonvZelezo <> "D" AndAlso bVoForma.TipDokTokenOtkup <> "" _
                      AndAlso Array.IndexOf(bVoForma.acTipDokTokenOtkup, bVoForma.MojDokr.Sifra_dok) >= 0 Then
                        'go zema vredata od dok.stavki.imemat
                        If MojDokr.Stavki(i).STImeMat <> "" Then
                            MaskOtkup.DePakKolic(MojDokr.Stavki(i).STImeMat, 0, 0, q1, q2, q3, q4, q5)
                            vSumaKolForm = Konv.TxtVoDec(q1)
                        End If
                        ImeMat = ""
                    Else
                        ImeMat = MojDokr.Stavki(i).STImeMat
                    End If
                End If
                ' A null STKontrSer is turned into "" so that column 30 never holds Nothing.
                If MojDokr.Stavki(i).STKontrSer Is Nothing Then
                    vKomint = ""
                Else
                    vKomint = MojDokr.Stavki(i).STKontrSer
                End If

                'Pravam proverka dali ima povekevo rabati i dali ima da frlam rabati rasporedeno!!!
                If RabatiPovekeIma() = True AndAlso KolicRabatRasprDali() = True Then
                    vSubRedStav = ""
                    vRabIzn = ""
                    vUces = MojDokr.Stavki(i).STUcesOsn.ToString
                ElseIf RabatiPovekeIma() = True Then
                    vSubRedStav = MojDokr.Stavki(i).STUcesOsn.ToString
                    vRabIzn = MojDokr.Stavki(i).STUcesKol.ToString
                    vUces = MojDokr.Stavki(i).STUcesDod.ToString
                Else
                    vSubRedStav = ""
                    vRabIzn = ""
                    vUces = MojDokr.Stavki(i).STUces.ToString
                End If

                ' Konv.ObjVoStr turns these possibly-null fields into strings before they go into
                ' grid columns.
                qSMatUsl = Konv.ObjVoStr(MojDokr.Stavki(i).STSMatUsl)
                JaTrosok = Konv.ObjVoStr(MojDokr.Stavki(i).STTros)
                vTek_Edm_Mera = Konv.ObjVoStr(MojDokr.Stavki(i).STEdMera)
                EvidDan = Konv.ObjVoStr(MojDokr.Stavki(i).STDobav)
                qNarVrska = Konv.ObjVoStr(MojDokr.Stavki(i).STNarVrska)
                qCrr = Konv.ObjVoStr(MojDokr.Stavki(i).STCrr)
                '
                MatVred1 = Konv.ObjVoStr(MojDokr.Stavki(i).STSifra_Art_Paket).Trim
                ' The "0" format shows the count with no decimals.
                MatVred = MojDokr.Stavki(i).STKolku_Akcii.ToString("0")

                ' The line total uses STUces whichever discount layout was picked above. For
                ' example, 3 × 100.00 × (1 − 10/100) = 270 gives "270.00".
                vCenso = vKolFakt * MojDokr.Stavki(i).STDokCena * (1 - MojDokr.Stavki(i).STUces / 100)
                qCenaTotal = vCenso.ToString("0.00")

                ' Column 17 stays empty unless PrikRazlMatDokMaska is on, in which case it holds
                ' what PresmRazlStr leaves in vDanokIznos.
                vDanokIznos = ""
                '
                If TekParam.PrikRazlMatDokMaska = True Then
                    PresmRazlStr(MojDokr.Stavki(i).STDokCena, MojDokr.Stavki(i).STMagCena, MojDokr.Stavki(i).STUces, MojDokr.Stavki(i).STPOsnPren, vDanokIznos)
                End If
                ' vKatBr is cleared for each item so that a catalogue number is never carried over
                ' from the previous row. The Boolean result of DajEdmKatBr is not used, so the
                ' column holds whatever the call leaves in vKatBr.
                vKatBr = ""
                '
                If TekParam.KatalBrSys = "D" Then
                    If UnvMater.DajEdmKatBr(MojDokr.Stavki(i).STSifra_Art, vKatEdMera, vKatBr, vKatKoef) = True Then
                    End If
                End If
                ' The margin is computed only when both margin flags are "D" and the document's
                ' Sifra_Za is "2" or "3". Because these conditions do not change inside the loop,
                ' vMarza otherwise stays at the "" set before the loop.
                If (bVoForma.PrikKolonaMarza = "D" _
                    AndAlso bVoForma.SysKolonaMarza = "D") _
                    AndAlso (bVoForma.MojDokr.Sifra_Za = "2" OrElse bVoForma.MojDokr.Sifra_Za = "3") Then
                    vMarza = ""
                    ' This margin call passes STPOsn, whereas the difference call above passes
                    ' STPOsnPren.
                    PresmMarzaStr(MojDokr.Stavki(i).STDokCena, MojDokr.Stavki(i).STMagCena, MojDokr.Stavki(i).STUces, MojDokr.Stavki(i).STPOsn, vMarza)
                End If
                ' All four branches build the same 39 positions and differ only in columns 8 to
                ' 11. "AltKolicEDevCena" puts the shown quantity unformatted in column 9 and the
                ' alternate quantity in column 10. The Kgr "D" and "P" branches swap those two
                ' columns. The last branch moves the alternate quantity to column 8 and the
                ' packaging to column 9. The positions must stay in step with the grid's column
                ' layout.
                If bVoForma.AltKolicEDevCena = "D" Then
                    ReDim ZapisVoList(38)
                    ZapisVoList(0) = MojDokr.Stavki(i).STSifra_Art
                    ZapisVoList(1) = MojDokr.Stavki(i).STImeArt
                    ZapisVoList(2) = vKatBr
                    ZapisVoList(3) = MojDokr.Stavki(i).STSEdmera
                    ZapisVoList(4) = MojDokr.Stavki(i).STSifBoja
                    ZapisVoList(5) = MojDokr.Stavki(i).STimeBoja
                    ZapisVoList(6) = MojDokr.Stavki(i).STSifVelic
                    ZapisVoList(7) = MojDokr.Stavki(i).StImeVelic
                    ZapisVoList(8) = vPakuv
                    ZapisVoList(9) = vKolFakt.ToString
                    ZapisVoList(10) = MojDokr.Stavki(i).STAlt_Kolic.ToString(bKolicFormat)
                    ZapisVoList(11) = vSumaKolForm.ToString(bCenaFormat)
                    ZapisVoList(12) = MojDokr.Stavki(i).STDokCena.ToString(bCenaFormat)
                    ZapisVoList(13) = vUces
                    ZapisVoList(14) = qCenaTotal
                    ZapisVoList(15) = vMarza
                    ZapisVoList(16) = MojDokr.Stavki(i).STMagCena.ToString(bCenaFormat)
                    ZapisVoList(17) = vDanokIznos
                    ZapisVoList(18) = EvidDan
                    ZapisVoList(19) = ""
                    ZapisVoList(20) = qCrr
                    ZapisVoList(21) = ""
                    ZapisVoList(22) = qNarVrska
                    ZapisVoList(23) = vStat
                    ZapisVoList(24) = MojDokr.Stavki(i).STPTar.ToString
                    ZapisVoList(25) = MojDokr.Stavki(i).STPOsn.ToString
                    ZapisVoList(26) = ""
                    ZapisVoList(27) = ""
                    ZapisVoList(28) = MojDokr.Stavki(i).STNabCena.ToString
                    ZapisVoList(29) = ImeMat
                    ZapisVoList(30) = vKomint
                    ZapisVoList(31) = vSubRedStav
                    ZapisVoList(32) = vRabIzn
                    ZapisVoList(33) = JaTrosok
                    ZapisVoList(34) = vTek_Edm_Mera
                    ZapisVoList(35) = qSMatUsl
                    ZapisVoList(36) = MojDokr.Stavki(i).STTezina.ToString
                    ZapisVoList(37) = MatVred1
                    ZapisVoList(38) = MatVred
                ElseIf TekParam.Kgr_AltKolic = "D" Then
                    ' Only this branch replaces vSumaKolForm, using a Kgr price computed from the
                    ' item's price, tax rate, both quantities and the form's with-tax checkbox.
                    vSumaKolForm = PresmCenaKgrNeTekovenRed(MojDokr.Stavki(i).STSifra_Art, MojDokr.Stavki(i).STDokCena, bVoForma.chkSoDanok.Checked, MojDokr.Stavki(i).STPOsn, vKolFakt, MojDokr.Stavki(i).STAlt_Kolic)
                    ReDim ZapisVoList(38)
                    ZapisVoList(0) = MojDokr.Stavki(i).STSifra_Art
                    ZapisVoList(1) = MojDokr.Stavki(i).STImeArt
                    ZapisVoList(2) = vKatBr
                    ZapisVoList(3) = MojDokr.Stavki(i).STSEdmera
                    ZapisVoList(4) = MojDokr.Stavki(i).STSifBoja
                    ZapisVoList(5) = MojDokr.Stavki(i).STimeBoja
                    ZapisVoList(6) = MojDokr.Stavki(i).STSifVelic
                    ZapisVoList(7) = MojDokr.Stavki(i).StImeVelic
                    ZapisVoList(8) = vPakuv
                    ZapisVoList(9) = MojDokr.Stavki(i).STAlt_Kolic.ToString(bKolicFormat)
                    ZapisVoList(10) = vKolFakt.ToString
                    ZapisVoList(11) = vSumaKolForm.ToString(bCenaFormat) 'Potreen Brojof Decimali sekako
                    ZapisVoList(12) = MojDokr.Stavki(i).STDokCena.ToString(bCenaFormat)
                    '
                    ZapisVoList(13) = vUces
                    ZapisVoList(14) = qCenaTotal
                    '
                    ZapisVoList(15) = vMarza
                    '
                    ZapisVoList(16) = MojDokr.Stavki(i).STMagCena.ToString(bCenaFormat)
                    '
                    ZapisVoList(17) = vDanokIznos

                    ZapisVoList(18) = EvidDan
                    ZapisVoList(19) = ""
                    ZapisVoList(20) = qCrr
                    ZapisVoList(21) = ""
                    '
                    ZapisVoList(22) = qNarVrska
                    ZapisVoList(23) = vStat
                    ZapisVoList(24) = MojDokr.Stavki(i).STPTar.ToString
                    ZapisVoList(25) = MojDokr.Stavki(i).STPOsn.ToString
                    ZapisVoList(26) = ""
                    ZapisVoList(27) = ""

                    ZapisVoList(28) = MojDokr.Stavki(i).STNabCena.ToString
                    ZapisVoList(29) = ImeMat
                    ZapisVoList(30) = vKomint
                    ZapisVoList(31) = vSubRedStav
                    ZapisVoList(32) = vRabIzn
                    ZapisVoList(33) = JaTrosok
                    ZapisVoList(34) = vTek_Edm_Mera
                    ZapisVoList(35) = qSMatUsl
                    ZapisVoList(36) = MojDokr.Stavki(i).STTezina.ToString
                    ZapisVoList(37) = MatVred1
                    ZapisVoList(38) = MatVred
                ElseIf TekParam.Kgr_AltKolic = "P" Then
                    ' This branch has the same layout as the Kgr "D" branch, but column 11 keeps
                    ' the vSumaKolForm set earlier and is not recomputed.
                    ReDim ZapisVoList(38)
                    ZapisVoList(0) = MojDokr.Stavki(i).STSifra_Art
                    ZapisVoList(1) = MojDokr.Stavki(i).STImeArt
                    ZapisVoList(2) = vKatBr
                    ZapisVoList(3) = MojDokr.Stavki(i).STSEdmera
                    ZapisVoList(4) = MojDokr.Stavki(i).STSifBoja
                    ZapisVoList(5) = MojDokr.Stavki(i).STimeBoja
                    ZapisVoList(6) = MojDokr.Stavki(i).STSifVelic
                    ZapisVoList(7) = MojDokr.Stavki(i).StImeVelic
                    ZapisVoList(8) = vPakuv
                    ZapisVoList(9) = MojDokr.Stavki(i).STAlt_Kolic.ToString(bKolicFormat)
                    ZapisVoList(10) = vKolFakt.ToString
                    ZapisVoList(11) = vSumaKolForm.ToString(bCenaFormat) 'Potreen Brojof Decimali sekako

                    ZapisVoList(12) = MojDokr.Stavki(i).STDokCena.ToString(bCenaFormat)

                    '
                    ZapisVoList(13) = vUces
                    ZapisVoList(14) = qCenaTotal
                    '
                    ZapisVoList(15) = vMarza
                    '
                    ZapisVoList(16) = MojDokr.Stavki(i).STMagCena.ToString(bCenaFormat)
                    '
                    ZapisVoList(17) = vDanokIznos

                    ZapisVoList(18) = EvidDan
                    ZapisVoList(19) = ""
                    ZapisVoList(20) = qCrr
                    ZapisVoList(21) = ""
                    '
                    ZapisVoList(22) = qNarVrska
                    ZapisVoList(23) = vStat
                    ZapisVoList(24) = MojDokr.Stavki(i).STPTar.ToString
                    ZapisVoList(25) = MojDokr.Stavki(i).STPOsn.ToString
                    ZapisVoList(26) = ""
                    ZapisVoList(27) = ""

                    ZapisVoList(28) = MojDokr.Stavki(i).STNabCena.ToString
                    ZapisVoList(29) = ImeMat
                    ZapisVoList(30) = vKomint
                    ZapisVoList(31) = vSubRedStav
                    ZapisVoList(32) = vRabIzn
                    ZapisVoList(33) = JaTrosok
                    ZapisVoList(34) = vTek_Edm_Mera
                    ZapisVoList(35) = qSMatUsl
                    ZapisVoList(36) = MojDokr.Stavki(i).STTezina.ToString
                    ZapisVoList(37) = MatVred1
                    ZapisVoList(38) = MatVred
                Else
                    ' This is the default layout, with the alternate quantity unformatted in
                    ' column 8 and the shown quantity in column 10 formatted with bKolicFormat.
                    ReDim ZapisVoList(38)
                    ZapisVoList(0) = MojDokr.Stavki(i).STSifra_Art
                    ZapisVoList(1) = MojDokr.Stavki(i).STImeArt
                    ZapisVoList(2) = vKatBr
                    ZapisVoList(3) = MojDokr.Stavki(i).STSEdmera
                    ZapisVoList(4) = MojDokr.Stavki(i).STSifBoja
                    ZapisVoList(5) = MojDokr.Stavki(i).STimeBoja
                    ZapisVoList(6) = MojDokr.Stavki(i).STSifVelic
                    ZapisVoList(7) = MojDokr.Stavki(i).StImeVelic
                    ZapisVoList(8) = MojDokr.Stavki(i).STAlt_Kolic.ToString
                    ZapisVoList(9) = vPakuv
                    ZapisVoList(10) = vKolFakt.ToString(bKolicFormat)
                    ZapisVoList(11) = vSumaKolForm.ToString(bCenaFormat) 'Potreen Brojof Decimali sekako

                    ZapisVoList(12) = MojDokr.Stavki(i).STDokCena.ToString(bCenaFormat)

                    '
                    ZapisVoList(13) = vUces
                    ZapisVoList(14) = qCenaTotal
                    '
                    ZapisVoList(15) = vMarza
                    '
                    ZapisVoList(16) = MojDokr.Stavki(i).STMagCena.ToString(bCenaFormat)
                    '
                    ZapisVoList(17) = vDanokIznos

                    ZapisVoList(18) = EvidDan
                    ZapisVoList(19) = ""
                    ZapisVoList(20) = qCrr
                    ZapisVoList(21) = ""
                    '
                    ZapisVoList(22) = qNarVrska
                    ZapisVoList(23) = vStat
                    ZapisVoList(24) = MojDokr.Stavki(i).STPTar.ToString
                    ZapisVoList(25) = MojDokr.Stavki(i).STPOsn.ToString
                    ZapisVoList(26) = ""
                    ZapisVoList(27) = ""

                    ZapisVoList(28) = MojDokr.Stavki(i).STNabCena.ToString
                    ZapisVoList(29) = ImeMat
                    ZapisVoList(30) = vKomint
                    ZapisVoList(31) = vSubRedStav
                    ZapisVoList(32) = vRabIzn
                    ZapisVoList(33) = JaTrosok
                    ZapisVoList(34) = vTek_Edm_Mera
                    ZapisVoList(35) = qSMatUsl
                    ZapisVoList(36) = MojDokr.Stavki(i).STTezina.ToString
                    ZapisVoList(37) = MatVred1
                    ZapisVoList(38) = MatVred
                End If
                ' After DodajRedica, BrojNaRedici is the 1-based index of the row just added, and
                ' ReadOnlyStavi relies on that.
                MojList.DodajRedica(ZapisVoList)
                ' When AkciiProdTab is on, rows that carry a package article code are locked
                ' against editing.
                If TekParam.AkciiProdTab Then
                    If MatVred1 <> "" Then
                        'toa cime vo frakcija treba da ima nesto. 
                        'Znaci de ako se raboti za prodajni akcii
                        MojList.ReadOnlyStavi(MojList.BrojNaRedici, True)
                    End If
                End If
            End If
        Next
        ' A blank row is added at the end. The discount methods below skip rows whose "sifra_art"
        ' is blank, so they do not fill this row.
        MojList.DodajRedica()

        MojList.ZavrsiCrtanjeBezFokus()

        ' Price columns are shown or hidden only after drawing has ended, so the new rows already
        ' exist when this happens.
        PrikSkrijMagCena()
        PrikSkrijDokCena()

        MojList.PocniBezFokus()
    End Sub
    ''' <summary>
    ''' Returns the number of packages as text only when the quantity divides evenly by the
    ''' article's "imakomerc" from katart. For example, 24 with imakomerc 6 gives 4 in bPakuvFormat,
    ''' while 25 gives "".
    ''' </summary>
    Private Function OdrPakuv(ByVal wKolic As Decimal, ByVal wSifArt As String) As String
        ' It returns "" when the packaging mask is off or the quantity is 0.
        If bVoForma.PakuvMaska <> "D" OrElse wKolic = 0 Then
            Return ""
        End If
        Dim vBrPakuv As Decimal
        Dim vVoPakuv As Decimal = UnvBrzQuer.EdnoPoleDec("katart", "sifra_art", wSifArt, "imakomerc")
        ' A zero per-package count returns "" before the division, which would otherwise fail.
        If vVoPakuv = 0 Then
            Return ""
        End If
        vBrPakuv = wKolic / vVoPakuv
        Dim vRez As String
        ' Decimal.Floor equal to the value means the number of packages is whole.
        If Decimal.Floor(vBrPakuv) = vBrPakuv Then
            vRez = vBrPakuv.ToString(bPakuvFormat)
        Else
            vRez = ""
        End If
        Return vRez
    End Function
    ''' <summary>
    ''' Takes the ambalage item list from the form's document into bacAmbStavki.
    ''' </summary>
    Public Sub ZemiAmbOdObj(ByVal MojDokr As BazaDokr)
        bacAmbStavki = bVoForma.MojDokr.KatAmbStavki
    End Sub
    ''' <summary>
    ''' Takes the distribution items from the form's document into bacDokRasprStavki.
    ''' </summary>
    Public Sub ZemiDokRasprOdObj(ByVal MojDokr As BazaDokr)
        bacDokRasprStavki = bVoForma.MojDokr.DokRasprStavki
    End Sub
    Public Sub ResetPomosni()
        bFceForsiran = False
    End Sub
    ''' <summary>
    ''' Renumbers the items from 1 and fills each one's name, unit and prices from
    ''' UnvMater.NajdiCeniITar for the document's Sifra_oe. All other item fields are cleared. A
    ''' null array does nothing.
    ''' </summary>
    Public Sub SitePodatMatStavki(ByVal Stavkite() As Stavr)
        If Stavkite Is Nothing Then
            Exit Sub
        End If
        Dim CcenaNaPan As Decimal
        Dim vStop, i As Integer
        vStop = UBound(Stavkite)
        Dim vImeArt, vSEdmera, qCenaSoDanok As String
        Dim vRabat As Decimal
        Dim mPRORP As String
        Dim qDanokCena, qMagCena As String
        ' The two checkboxes give separate with-tax flags, one for the document price and one for
        ' the warehouse price, and each is converted on its own.
        If bVoForma.chkSoDanok.Checked = True Then
            qDanokCena = "D"
        Else
            qDanokCena = "N"
        End If
        If bVoForma.chkMagSoDanok.Checked = True Then
            qMagCena = "D"
        Else
            qMagCena = "N"
        End If

        ' STRBr is set before the lookup. If the lookup fails, the method exits, so that item
        ' keeps its new number but no prices, and the items after it are not touched.
        For i = 0 To vStop
            Stavkite(i).STRBr = i + 1
            '
            If UnvMater.NajdiCeniITar(bVoForma.MojDokr.Sifra_oe, Stavkite(i).STSifra_Art, CcenaNaPan, mPRORP, vRabat, vImeArt, vSEdmera, qCenaSoDanok) _
              = False Then Exit Sub
            Stavkite(i).STSEdmera = vSEdmera
            Stavkite(i).STImeArt = vImeArt
            Stavkite(i).STDokCena = CcenaNaPan
            ' vRabat is used as the percentage for moving a price between with-tax and
            ' without-tax. For example, a list price of 118 that includes the rate, with 18, on a
            ' form without tax gives 118 / 1.18 = 100. When both flags match, the price is used as
            ' returned.
            If qCenaSoDanok = "D" AndAlso qDanokCena = "N" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena / (1 + vRabat / 100)
            ElseIf qCenaSoDanok = "N" AndAlso qDanokCena = "D" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena * (1 + vRabat / 100)
            End If
            ' The warehouse price starts again from the looked-up price, not from the converted
            ' document price.
            Stavkite(i).STMagCena = CcenaNaPan
            '
            If qCenaSoDanok = "D" AndAlso qMagCena = "N" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena / (1 + vRabat / 100)
            ElseIf qCenaSoDanok = "N" AndAlso qMagCena = "D" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena * (1 + vRabat / 100)
            End If
            '
            Stavkite(i).STPOsn = vRabat
            Stavkite(i).STPOsnPren = vRabat
            Stavkite(i).STPTar = mPRORP
            Stavkite(i).STDobav = ""
            Stavkite(i).STUces = 0
            Stavkite(i).STCrr = ""
            Stavkite(i).STNabCena = 0
            Stavkite(i).STImeMat = ""
            Stavkite(i).STEdMera = ""
            Stavkite(i).STSMatUsl = ""
            Stavkite(i).STSifBoja = ""
            Stavkite(i).STimeBoja = ""
            Stavkite(i).STSifVelic = ""
            Stavkite(i).StImeVelic = ""
            Stavkite(i).STSifra_Art_Paket = ""
            Stavkite(i).STKolku_Akcii = 0
        Next
    End Sub
    ''' <summary>
    ''' Copies the document's Uces into "ucesosn" on every filled row. It does nothing when there
    ''' are no multiple discounts or when PovRabatiVoGrid is "2".
    ''' </summary>
    Public Sub PrimeniUsnUslRabatAkoTreba(ByVal MojDokr As BazaDokr)
        If RabatiPovekeIma() = False Then Exit Sub
        If bVoForma.PovRabatiVoGrid = "2" Then Exit Sub
        '
        Dim vDaliDaGo_Staa As Boolean = True
        ' This skips the copy for outgoing documents with Rabati3 = "3" whose Sifra_oe is in the
        ' comma-separated PrikRabati3BezKU list. For example, a list of "10,20" with Sifra_oe "20"
        ' skips it. Entries are not trimmed, so " 20" would not match.
        If bVoForma.PrikRabati3BezKU <> "" Then
            If MojDokr.VlIzl = "I" AndAlso MojDokr.Rabati3 = "3" Then
                Dim vNizaNabavki() As String = bVoForma.PrikRabati3BezKU.Split(","c)
                If Array.IndexOf(vNizaNabavki, MojDokr.Sifra_oe) >= 0 Then
                    vDaliDaGo_Staa = False
                End If
            End If
        End If
        If vDaliDaGo_Staa = False Then Exit Sub
        '
        Dim vSegaUces As Decimal = MojDokr.Uces
        ' The rate is turned into a string once and written as the same text into each row.
        Dim vSegaSt As String = vSegaUces.ToString
        For i As Integer = 1 To MojList.BrojNaRedici
            Dim vQSifArt As String = MojList.Pole("sifra_art", i).Trim
            If vQSifArt <> "" Then
                MojList.Stavi("ucesosn", i, vSegaSt)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sets the quantity discount ("uceskol") and possibly the base discount ("ucesosn") on the
    ''' filled grid rows, either per article group or as one rate for the whole document.
    ''' </summary>
    Public Sub PrimeniKolicRabatAkoTreba(ByVal MojDokr As BazaDokr)
        Dim i As Integer
        '
        Dim vKolic, vUces, vUces1 As Decimal
        '
        Dim vFiltSamoArtCode, vSifArt As String
        ' When multiple discounts are off or the document's KolicUslRabat is not "D", the only
        ' work left is the distributed rate from KolicRabatRaspr, and only if both multiple and
        ' distributed discounts apply.
        If RabatiPovekeIma() = False OrElse MojDokr.KolicUslRabat <> "D" Then
            If RabatiPovekeIma() = True AndAlso KolicRabatRasprDali() = True Then
                Call KolicRabatRaspr(MojDokr)
            End If
            Exit Sub
        End If
        '
        Dim PodelArtIznosi(MojList.BrojNaRedici) As String
        ' Per-group mode. Each row's article group ("Drugo1") collects an amount, and the
        ' discounts are looked up for each group.
        If bVoForma.wRabatPoPodelArt = "D" Then
            Dim vVkUcesKol, vTUcesKol As Decimal
            Dim vSSS As String
            '
            If bVoForma.SegaKomintSifraTip = "1" Then
                'ovaa oznaka e samo kolicinata da se sevne
                vUces = bVoForma.SegaKomintUcesKol
                vUces1 = MojDokr.Uces
                For i = 1 To MojList.BrojNaRedici
                    vSSS = MojList.Pole("sifra_art", i).Trim
                    If vSSS <> "" Then
                        MojList.Stavi("uceskol", i, vUces.ToString)
                        MojList.Stavi("ucesosn", i, vUces1.ToString)
                    End If
                Next
            Else
                Dim kk As String
                Dim qCenaMat As Decimal
                Dim vMagacKol As Decimal
                Dim vTezina As Decimal
                '
                Dim qOSt As New BazaArtikl
                Dim j As Integer
                Dim qText As String
                Dim vVkKolD As Greski

                Dim SamoPodelArt() As PodelArtUsl
                ReDim SamoPodelArt(MojList.BrojNaRedici)
                Dim NovaGoTeka As Integer = -1
                '
                Dim vTema As Boolean
                '
                For i = 1 To MojList.BrojNaRedici
                    kk = MojList.Pole("sifra_art", i).Trim
                    If kk <> "" Then
                        vKolic = 0
                        ' qCenaMat is read from the "kolic" column, so it holds the row's
                        ' quantity.
                        qCenaMat = Konv.ObjVoDec(MojList.Pole("kolic", i))
                        '
                        vMagacKol = 0
                        qText = ""

                        If qCenaMat <> 0 Then
                            ' Rows whose article cannot be loaded get no group in PodelArtIznosi,
                            ' and they end up with 0 in both columns.
                            If qOSt.Podigni(kk, PodigniOpcii.Postoecki, vVkKolD) = True Then
                                vMagacKol = CDec(qOSt.Imakomerc)

                                qText = qOSt.Drugo1
                                vTezina = Konv.ObjVoDec(qOSt.Tezina)
                                PodelArtIznosi(i) = qText
                                ' By default the amount is the number of packages, quantity /
                                ' imakomerc. "K" uses the raw quantity and "T" uses quantity ×
                                ' weight / 1000. For example, 24 with imakomerc 6 gives 4, and
                                ' with "T" and weight 250 it gives 6.
                                If vMagacKol <> 0 Then
                                    vKolic = qCenaMat / vMagacKol
                                End If
                                If bVoForma.wKolicRabatPoVredn = "K" Then
                                    vKolic = qCenaMat
                                ElseIf bVoForma.wKolicRabatPoVredn = "T" Then
                                    vKolic = qCenaMat * vTezina / 1000
                                End If

                            End If
                        End If

                        ' Amounts are added into the group with the same key, found by a linear
                        ' search over the groups seen so far. A new key is appended and j points
                        ' at it.
                        If vKolic > 0 AndAlso qText <> "" Then
                            vTema = False
                            For j = 0 To NovaGoTeka
                                If SamoPodelArt(j).PodelArt = qText Then
                                    vTema = True
                                    Exit For
                                End If

                            Next
                            If vTema = False Then
                                NovaGoTeka = NovaGoTeka + 1
                                SamoPodelArt(NovaGoTeka).PodelArt = qText
                                SamoPodelArt(NovaGoTeka).Kolic = 0
                                j = NovaGoTeka
                            End If
                            SamoPodelArt(j).Kolic = SamoPodelArt(j).Kolic + vKolic
                        End If
                    End If
                Next
                ' With no groups, NovaGoTeka is -1, so the array becomes empty and the loops below
                ' do not run. Every filled row then gets 0 in both columns.
                ReDim Preserve SamoPodelArt(NovaGoTeka)
                Dim BrMat As Integer
                For BrMat = 0 To NovaGoTeka
                    ' Each group's total amount picks its quantity rate, and the base rate is
                    ' looked up by group, customer type, document date and Rok. If a lookup fails,
                    ' that group field keeps the value it already had.
                    If UnvRabat.ZemiKolicRabatSoPodelArt(SamoPodelArt(BrMat).Kolic, vVkUcesKol, SamoPodelArt(BrMat).PodelArt, bVoForma.SegaKomintSifraTip) = True Then
                        SamoPodelArt(BrMat).UcesKol = vVkUcesKol
                    End If
                    If UnvRabat.ZemiOsnRabatSoPodelArt(vTUcesKol, SamoPodelArt(BrMat).PodelArt, bVoForma.SegaKomintSifraTip, MojDokr.Datum_dok, MojDokr.Rok) = True Then
                        SamoPodelArt(BrMat).UcesOsn = vTUcesKol
                    End If
                Next
                ' Each filled row is first set to 0, so rows whose group has no entry end up with
                ' 0 instead of a stale rate.
                For i = 1 To MojList.BrojNaRedici
                    kk = MojList.Pole("sifra_art", i).Trim
                    If kk <> "" Then
                        MojList.Stavi("uceskol", i, "0")
                        MojList.Stavi("ucesosn", i, "0")

                        For BrMat = 0 To NovaGoTeka

                            If PodelArtIznosi(i) = SamoPodelArt(BrMat).PodelArt Then
                                MojList.Stavi("uceskol", i, SamoPodelArt(BrMat).UcesKol.ToString)
                                MojList.Stavi("ucesosn", i, SamoPodelArt(BrMat).UcesOsn.ToString)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Else
            ' Whole-document mode. One total decides a single quantity rate for all rows.
            Dim ssStr As Decimal = 0
            ' With "D", the total is the value of the rows with a positive quantity after the
            ' document discount, with tax removed when prices include tax. For example, 2 × 118 ×
            ' 0.9 / 1.18 = 180.
            If bVoForma.wKolicRabatPoVredn = "D" Then
                Dim qDaliDanokPopust As String = "D"
                If bVoForma.chkSoDanok.Checked = False Then
                    qDaliDanokPopust = "N"
                End If
                Dim vKolic1, vCena, vDanM As Decimal
                Dim vUces2 As Decimal = 0
                vUces1 = MojDokr.Uces
                For i = 1 To MojList.BrojNaRedici
                    If MojList.Pole("sifra_art", i).Trim <> "" Then
                        vCena = Konv.TxtVoDec(MojList.Pole("cena", i))
                        vDanM = Konv.TxtVoDec(MojList.Pole("procosn", i))
                        vKolic1 = Konv.TxtVoDec(MojList.Pole("kolic", i))
                        If vKolic1 > 0 Then
                            If qDaliDanokPopust = "N" Then
                                vUces2 = vUces2 + vKolic1 * vCena * (1 - vUces1 / 100)
                            Else
                                vUces2 = vUces2 + vKolic1 * vCena * (1 - vUces1 / 100) / (1 + vDanM / 100)
                            End If
                        End If
                    End If
                Next
                ssStr = vUces2
            Else
                ssStr = OdrSumPaketiPoKolic()
            End If
            ' With PodelArtZaRabat set to "V", the rate lookup is limited to the document's
            ' Sifra_Div_OE.
            If TekParam.PodelArtZaRabat = "V" Then
                vFiltSamoArtCode = bVoForma.MojDokr.Sifra_Div_OE
            Else
                vFiltSamoArtCode = ""
            End If
            ' If the lookup fails, the grid is left unchanged. A positive customer rate replaces
            ' the looked-up rate, and a negative one forces 0. With a customer rate of 0, the rate
            ' is also forced to 0 for customer types "1" and "99", and for the excluded channel.
            If UnvRabat.ZemiKolicRabat(ssStr, vKolic, vFiltSamoArtCode) = True Then
                If bVoForma.SegaKomintUcesKol > 0 Then
                    vKolic = bVoForma.SegaKomintUcesKol
                ElseIf bVoForma.SegaKomintUcesKol < 0 Then
                    vKolic = 0
                Else
                    If bVoForma.SegaKomintSifraTip = "1" OrElse bVoForma.SegaKomintSifraTip = "99" Then
                        'sega ova na vakov nacin go raboti baranjeto za vraka vo normala!!
                        vKolic = 0
                    ElseIf bVoForma.KanalKupBezKolicRabat <> "" AndAlso bVoForma.SegaKomintSifraTip = bVoForma.KanalKupBezKolicRabat Then
                        vKolic = 0
                    ElseIf bVoForma.KanalKupBezKolicRabat <> "" AndAlso "X-" & bVoForma.KomintTipKup = bVoForma.KanalKupBezKolicRabat Then
                        vKolic = 0
                    End If
                End If
                For i = 1 To MojList.BrojNaRedici
                    vSifArt = MojList.Pole("sifra_art", i).Trim
                    If vSifArt <> "" Then
                        MojList.Stavi("uceskol", i, vKolic.ToString)
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Spreads the quantity discount as one percentage: the share that quantity-discount articles
    ''' make up of the net value of quantity-discount and normal articles together. For example, 50
    ''' out of 50 + 950 gives "5.00" on the rows of both types, and 0 on rows of other types.
    ''' </summary>
    Public Sub KolicRabatRaspr(ByVal MojDokr As BazaDokr)
        Dim i As Integer
        Dim qSifArt As String
        Dim qKolic, qCena, qRabat, qIznos As Decimal
        Dim KolicRabatIznos, NormalaIznos As Decimal
        Dim qType As UnvMater.KolicRabatTip
        KolicRabatIznos = 0
        NormalaIznos = 0
        '
        For i = 1 To MojList.BrojNaRedici
            qSifArt = MojList.Pole("sifra_art", i).Trim
            If qSifArt <> "" Then
                qKolic = Konv.TxtVoDec(MojList.Pole("kolic", i).Trim)
                qCena = Konv.TxtVoDec(MojList.Pole("cena", i).Trim)
                qRabat = Konv.TxtVoDec(MojList.Pole("rabat", i).Trim)
                ' The row's net value is quantity × price × (1 − "rabat"/100).
                qIznos = qKolic * qCena * (1 - qRabat / 100)
                qType = TipKolicRabDaj(qSifArt)
                If qType = UnvMater.KolicRabatTip.Artikl_Koj_E_KolicRabat Then
                    KolicRabatIznos = KolicRabatIznos + qIznos
                ElseIf qType = UnvMater.KolicRabatTip.NormalenArtikl Then
                    NormalaIznos = NormalaIznos + qIznos
                End If
            End If
        Next
        ' With no value from quantity-discount articles, every grid row, including blank ones,
        ' gets 0.
        If KolicRabatIznos <> 0 Then
            Dim qKolicRabatProc As Decimal = KolicRabatIznos / (KolicRabatIznos + NormalaIznos) * 100
            ' A share that is not positive, or that is above KolicRabat_Raspr_Max, leaves the grid
            ' unchanged.
            If qKolicRabatProc > 0 AndAlso qKolicRabatProc <= bVoForma.KolicRabat_Raspr_Max Then
                Dim vProcZaZable As String = qKolicRabatProc.ToString("0.00")
                For i = 1 To MojList.BrojNaRedici
                    qSifArt = MojList.Pole("sifra_art", i).Trim
                    If qSifArt <> "" Then
                        qType = TipKolicRabDaj(qSifArt)
                        If qType = UnvMater.KolicRabatTip.Artikl_Koj_E_KolicRabat _
                          OrElse qType = UnvMater.KolicRabatTip.NormalenArtikl Then
                            MojList.Stavi("uceskol", i, vProcZaZable)
                        Else
                            MojList.Stavi("uceskol", i, "0")
                        End If
                    End If
                Next i
            End If
        Else
            For i = 1 To MojList.BrojNaRedici
                MojList.Stavi("uceskol", i, "0")
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Articles whose type lookup fails are treated as normal articles, so their value counts in
    ''' the normal total.
    ''' </summary>
    Private Function TipKolicRabDaj(ByVal wSifArt As String) As UnvMater.KolicRabatTip
        Dim qType As UnvMater.KolicRabatTip
        If UnvMater.KolicRabatTipDaj(wSifArt, qType) = False Then
            qType = UnvMater.KolicRabatTip.NormalenArtikl
        End If
        Return qType
    End Function

End Class
