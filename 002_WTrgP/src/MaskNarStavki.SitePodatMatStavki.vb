' Loads catalogue data into order items and works out prices and rebates for them, both in the
' item array held by bVoForma.MojNar and in the rows of the MojList grid. SitePodatMatStavki and
' the shared DrugiPodatMatStavki fill name, unit, tax rate and prices, and convert each price to
' or from tax-inclusive form as the document and the warehouse require. The two PrimeniXXX
' procedures write rebate bases into the grid's "ucesosn" and "uceskol" columns, and they are only
' active when RabatiPovekeIma is set. The price-type radio buttons drive SrediPredvCeni and
' ProvPomalaCena. DozvBtnFix and VidiBtn share bAbsDozvCeni to decide whether those buttons are
' enabled.
#Region "Imports"
Imports System.Data.SqlClient
Imports WTrgP.Tabeli
Imports WTrgP.Opsto
Imports WTrgP.Unverzalen
Imports WTrgP.Tipovi
Imports WTrgP.UnvRabat
#End Region

Partial Public Class MaskNarStavki
    Inherits System.Windows.Forms.Form

#Region "Var"
    '-- Za da ne go copiram cel dataset
#End Region

#Region " Vo Forma "
#End Region

#Region "Funkcii"

    ''' <summary>
    ''' Compares with the price that was remembered for whichever price-type button is checked. The
    ''' test is strict, so an equal price returns False. If none of these five buttons is checked
    ''' (for example btnCena0 or btnCena4 to btnCena6), the result is False.
    ''' </summary>
    Private Function ProvPomalaCena(ByVal wCena As Decimal) As Boolean
        'Proveruva dali cenata vnesena vo stavkata e pomala od zadadenata cena
        If Me.btnCena1.Checked Then
            If wCena < Me.bBeseDogCena Then Return True
        ElseIf Me.btnCena2.Checked Then
            If wCena < Me.bBeseMalCena Then Return True
        ElseIf Me.btnCena3.Checked Then
            If wCena < Me.bBeseGotCena Then Return True
        ElseIf Me.btnFakturna.Checked Then
            If wCena < Me.bBeseFakturna Then Return True
        ElseIf Me.btnSpeCena.Checked Then
            If wCena < Me.bBeseSpeCena Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Grid rows are 1-based. Returns the first row other than NaKojaRedica that holds the same
    ''' article code, and sets KadeDupla to it. Example: if rows 2 and 5 both hold "A1" and
    ''' NaKojaRedica is 5, KadeDupla becomes 2. An empty code is never reported as a duplicate.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        '-- javuva true ako ima dupla artikl vo gridot
        If wSifArt = "" Then Return False
        Dim i, n As Integer
        Dim PomSifArt As String
        With Me.MojList
            For i = 1 To Me.MojList.BrojNaRedici
                PomSifArt = .Pole("sifra_art", i)
                If PomSifArt = wSifArt AndAlso i <> NaKojaRedica Then
                    KadeDupla = i
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Item numbers STRBr are 1-based. Tax mode for the document and the warehouse comes from the
    ''' two form check boxes, coded "D" or "N".
    ''' </summary>
    Public Sub SitePodatMatStavki(ByVal Stavkite() As StaNaracki)
        'StavkiBarato-i prazni od "StaNaracki" ne se
        'popolneti so nekoi od informaciite od bazata. Ovaa procedura gi popolnuva
        ' tie podatoci od bazata za sekoja stavka od stavki.
        If Stavkite Is Nothing Then Exit Sub
        Dim i As Integer
        Dim vo_dokol_ima, vo_mag_ima As Decimal
        Dim iDanDok, iDanMag As String
        Dim wEdMera, wDanVnes, wTar, wImeArt As String
        If Me.bVoForma.chkSoDanok.Checked Then
            iDanDok = "D"
        Else
            iDanDok = "N"
        End If
        If Me.bVoForma.chkMagSoDanok.Checked Then
            iDanMag = "D"
        Else
            iDanMag = "N"
        End If
        For i = 0 To UBound(Stavkite)
            Stavkite(i).STRBr = i + 1
            ' If the lookup fails, the whole procedure stops, so this item and all later ones keep
            ' whatever values they had before.
            If Not UnvMater.NajdiCeniITar(Me.bVoForma.MojNar.Sifra_oe, Stavkite(i).STSifra_Art, vo_dokol_ima, wTar, vo_mag_ima, wImeArt, wEdMera, wDanVnes) Then Exit Sub
            Stavkite(i).STSEdmera = wEdMera
            Stavkite(i).STImeArt = wImeArt
            Stavkite(i).STDokCena = vo_dokol_ima
            ' Price conversion uses the item's tax rate. Example: base price 118 stored with tax
            ' (wDanVnes "D") at rate 18, on a document without tax, gives 118 / 1.18 = 100. A
            ' price stored without tax on a document with tax is multiplied by 1.18 instead.
            If wDanVnes = "D" AndAlso iDanDok = "N" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena / (1 + vo_mag_ima / 100)
            ElseIf wDanVnes = "N" AndAlso iDanDok = "D" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena * (1 + vo_mag_ima / 100)
            End If
            ' The warehouse price starts from the same base price, but it is converted separately
            ' by the warehouse tax flag, so the two prices can differ.
            Stavkite(i).STMagCena = vo_dokol_ima      'Go nauci maloprodajnata na edinicniot artikl
            If wDanVnes = "D" AndAlso iDanMag = "N" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena / (1 + vo_mag_ima / 100)
            ElseIf wDanVnes = "N" AndAlso iDanMag = "D" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena * (1 + vo_mag_ima / 100)
            End If
            Stavkite(i).STPOsn = vo_mag_ima           'Go nauci PDV-to na edinicniot artikl
            Stavkite(i).STPOsnPren = vo_mag_ima           'Go nauci PDV-to na edinicniot artikl za da ne se vrakja od grid-ot
            Stavkite(i).STPTar = wTar
            ' The following fields are reset so that nothing carries over from an article
            ' previously held in this slot.
            Stavkite(i).STUces = 0
            Stavkite(i).STImeMat = ""
            Stavkite(i).STEdMera = ""                    'Go nuli ova zashto ima pravila od najeden artikl na drug da ostanuva
            Stavkite(i).STCenaIznos = "N"
            Stavkite(i).STNarIdOdNar = 0
            Stavkite(i).STLokacija = ""
            Stavkite(i).STKutijaBr = ""
            Stavkite(i).STKontrSer = ""
            Stavkite(i).STCrr = ""
            Stavkite(i).STSifBoja = ""
            Stavkite(i).STImeBoja = ""
            Stavkite(i).STSifVelic = ""
            Stavkite(i).StImeVelic = ""
        Next
    End Sub

    ''' <summary>
    ''' Copies the document-level rebate MojDokr.Uces into the "ucesosn" column of every grid row
    ''' that has an article. It does nothing unless several rebates are in use, and it also does
    ''' nothing when PovRabatiVoGrid is "2".
    ''' </summary>
    Public Sub PrimeniUsnUslRabatAkoTreba(ByVal MojDokr As BazaNaracki)
        If Not Me.RabatiPovekeIma Then Exit Sub
        If Me.bVoForma.PovRabatiVoGrid = "2" Then Exit Sub
        'UcesOsn = dokolku ima nekoj uslovna OsnRabat tie se prefrleni vo UcesOsn-osnovicata za rabat
        Dim i As Integer
        Dim tr, wSifArt As String
        tr = MojDokr.Uces.ToString
        With Me.MojList
            For i = 1 To Me.MojList.BrojNaRedici
                wSifArt = .Pole("sifra_art", i).Trim
                If wSifArt <> "" Then
                    .Stavi("ucesosn", i, tr)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Only acts when several rebates are in use. With quantity rebates on the order ("D"), it
    ''' fills "uceskol" (and in some cases "ucesosn"). Otherwise it hands over to KolicRabatRaspr
    ''' when that mode is set.
    ''' </summary>
    Public Sub PrimeniKolicRabatAkoTreba(ByVal MojDokr As BazaNaracki)
        'UcesKol = dokolku ima nekoj kolicinski rabat , se dodeluva vo UcesKol za definiranje na rabat
        If Me.RabatiPovekeIma AndAlso Me.bVoForma.MojNar.KolicUslRabat = "D" Then
            Dim i, n As Integer
            Dim vrKol, tr, mkom, TrPre As Decimal
            Dim vaz, wPodelArt As String
            Dim PodRabArt() As String
            Dim mKomerc As Decimal
            Dim wSifArt As String
            Dim iArt As BazaArtikl
            Dim wGreski As Greski
            ' Indexed by grid row, from 1 to BrojNaRedici. It holds each row's grouping code so
            ' the second pass can match rows to their groups.
            ReDim PodRabArt(Me.MojList.BrojNaRedici)        ' Ce go cuvame podelartikalot
            If Me.bVoForma.wRabatPoPodelArt = "D" Then
                'Sega kolickiot rabat vo vo uspos ne se vrakja posto ima rabat so podelart.
                'bidejki umnoski se stavki od 1 artikal, vo ovoj slucai gi aagrupirame po podelartikal
                If Me.bVoForma.SegaKomintSifraTip = "1" Then
                    tr = Me.bVoForma.SegaKomintUcesKol
                    TrPre = MojDokr.Uces
                    For i = 1 To Me.MojList.BrojNaRedici
                        wSifArt = Me.MojList.Pole("sifra_art", i).Trim
                        If wSifArt <> "" Then
                            Me.MojList.Stavi("uceskol", i, tr.ToString)
                            Me.MojList.Stavi("ucesosn", i, TrPre.ToString)
                        End If
                    Next
                Else
                    iArt = New BazaArtikl
                    ' pArt collects one entry per distinct grouping code. kP is the index of the
                    ' last used entry and stays -1 while the array is empty.
                    Dim pArt(Me.MojList.BrojNaRedici) As PodelArtUsl
                    Dim kP As Integer = -1
                    Dim wPostoi As Boolean
                    Dim kAdr As Integer
                    For i = 1 To Me.MojList.BrojNaRedici
                        wSifArt = Me.MojList.Pole("sifra_art", i).Trim
                        If wSifArt <> "" Then
                            mkom = 0
                            vrKol = Konv.ObjVoDec(Me.MojList.Pole("kolic", i))
                            tr = 0
                            wPodelArt = ""
                            If vrKol <> 0 Then
                                If iArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreski) Then
                                    tr = iArt.Imakomerc
                                    wPodelArt = iArt.Drugo1
                                    PodRabArt(i) = wPodelArt
                                    ' The row quantity is turned into packages by dividing by the
                                    ' article's Imakomerc. Example: 24 units with Imakomerc 12
                                    ' give 2 packages. Rows with zero quantity, no Imakomerc, or
                                    ' no grouping code are left out of the totals.
                                    If tr <> 0 Then mkom = vrKol / tr
                                End If
                            End If
                            If mkom > 0 AndAlso wPodelArt <> "" Then
                                wPostoi = False
                                For kAdr = 0 To kP
                                    ' Looks for an existing group with this code. If none is
                                    ' found, a new entry is opened at kP + 1 and kAdr points to
                                    ' it, so the package count is always added to the right group.
                                    If pArt(kAdr).PodelArt = wPodelArt Then wPostoi = True : Exit For
                                Next
                                If Not wPostoi Then kP += 1 : pArt(kP).PodelArt = wPodelArt : pArt(kP).Kolic = 0 : kAdr = kP
                                pArt(kAdr).Kolic += mkom
                            End If
                        End If
                    Next
                    ' Trims pArt to the groups actually used. With no groups, kP is -1, the array
                    ' becomes empty, and the loops below do nothing.
                    ReDim Preserve pArt(kP)
                    'Citanje i stavenje na rabat
                    ' Posebno kolicinskiot rabat a posebo osnovicata za rabat
                    Dim mRabKol, mRabOsn As Decimal
                    For kAdr = 0 To kP
                        ' Rebates are looked up per group from its total package count. Example:
                        ' rows of 2 and 1 packages in the same group are priced as 3 packages. The
                        ' base rebate depends on the partner type, document date and due term.
                        If ZemiKolicRabatSoPodelArt(pArt(kAdr).Kolic, mRabKol, pArt(kAdr).PodelArt, Me.bVoForma.SegaKomintSifraTip) Then   'dodadeno tip na partner
                            pArt(kAdr).UcesKol = mRabKol
                        End If
                        If ZemiOsnRabatSoPodelArt(mRabOsn, pArt(kAdr).PodelArt, Me.bVoForma.SegaKomintSifraTip, MojDokr.Datum_dok, MojDokr.Rok) Then
                            pArt(kAdr).UcesOsn = mRabOsn
                        End If
                    Next
                    For i = 1 To Me.MojList.BrojNaRedici
                        wSifArt = Me.MojList.Pole("sifra_art", i).Trim
                        If wSifArt <> "" Then
                            ' Each article row is first set to zero. It only gets a group's values
                            ' if its grouping code matches a group, so rows that were left out of
                            ' the totals end up with 0.
                            Me.MojList.Stavi("uceskol", i, "0")
                            Me.MojList.Stavi("ucesosn", i, "0")
                            'Barame vrednost vo tekovnata podgrupa
                            For kAdr = 0 To kP
                                If PodRabArt(i) = pArt(kAdr).PodelArt Then
                                    Me.MojList.Stavi("uceskol", i, pArt(kAdr).UcesKol.ToString)
                                    Me.MojList.Stavi("ucesosn", i, pArt(kAdr).UcesOsn.ToString)
                                    Exit For
                                End If
                            Next
                        End If
                    Next

                End If
            Else
                'Mora da ja dobieme kolickata za rabat odnosno sumata u koeshanje na vkupna kolicina.
                Dim wSu As Decimal = Me.OdrSumPaketiPoKolic
                If TekParam.PodelArtZaRabat = "V" Then
                    wPodelArt = Me.bVoForma.MojNar.Sifra_Div_OE
                Else
                    wPodelArt = ""
                End If
                ' If no rebate is found for the total, the grid is left unchanged.
                If UnvRabat.ZemiKolicRabat(wSu, tr, wPodelArt) Then
                    ' Partner settings override the looked-up rebate. A positive partner value
                    ' replaces it. A negative value, partner type "1" or "99", or a matching
                    ' no-rebate channel (either the type itself or "X-" followed by the buyer
                    ' type) sets it to 0.
                    If Me.bVoForma.SegaKomintUcesKol > 0 Then
                        tr = Me.bVoForma.SegaKomintUcesKol
                    ElseIf Me.bVoForma.SegaKomintUcesKol < 0 Then
                        tr = 0
                    ElseIf Me.bVoForma.SegaKomintSifraTip = "1" OrElse Me.bVoForma.SegaKomintSifraTip = "99" Then
                        tr = 0          ' Ako vo UcesKoc nesto stoi na 0 se presnima celata Kolicinska grupa. 
                    ElseIf Me.bVoForma.KanalKupBezKolicRabat <> "" AndAlso Me.bVoForma.SegaKomintSifraTip = Me.bVoForma.KanalKupBezKolicRabat Then
                        tr = 0
                    ElseIf Me.bVoForma.KanalKupBezKolicRabat <> "" AndAlso "X-" & Me.bVoForma.KomintTipKup = Me.bVoForma.KanalKupBezKolicRabat Then
                        tr = 0
                    End If
                    For i = 1 To Me.MojList.BrojNaRedici
                        wSifArt = Me.MojList.Pole("sifra_art", i).Trim
                        If wSifArt <> "" Then
                            Me.MojList.Stavi("uceskol", i, tr.ToString)
                        End If
                    Next
                End If
            End If
        ElseIf Me.RabatiPovekeIma AndAlso Me.KolicRabatRasprDali Then
            Me.KolicRabatRaspr(MojDokr)
        End If
    End Sub

    ''' <summary>
    ''' Returns the total number of packages on the grid. Each row's quantity is divided by the
    ''' article's commercial quantity from ImaKomercArt, and rows with no quantity or no such value
    ''' are skipped. Example: 30 units at 10 per package plus 6 units at 6 per package gives 3 + 1 =
    ''' 4.
    ''' </summary>
    Private Function OdrSumPaketiPoKolic() As Decimal
        'SegaKomint()-redot e biten
        Dim i As Integer
        Dim vr, mkomerc As Decimal
        Dim aPakAkciiArt() As String
        Dim wA, wSifArt As String
        Dim br As Integer
        Dim wSumKol As Decimal = 0
        ReDim aPakAkciiArt(-1)
        br = 0
        For i = 1 To Me.MojList.BrojNaRedici
            wSifArt = Me.MojList.Pole("sifra_art", i).Trim
            wA = ""
            If wSifArt <> "" AndAlso wA <> "" Then
                vr = Konv.TxtVoDec(Me.MojList.Pole("akciikolku", i))
                If vr > 0 Then
                    Dim jac As Integer
                    Dim wPostoi As Boolean = False
                    For jac = 0 To br - 1
                        If aPakAkciiArt(jac) = wA Then wPostoi = True : Exit For
                    Next
                    If Not wPostoi Then
                        wSumKol += vr         ' treba i da se zapisuva vo AchUslov ..
                        br += 1
                        ReDim Preserve aPakAkciiArt(br - 1)
                        aPakAkciiArt(br - 1) = wA
                    End If
                End If
            ElseIf wSifArt <> "" Then
                vr = Konv.TxtVoDec(Me.MojList.Pole("kolic", i))
                If vr > 0 Then
                    mkomerc = UnvMater.ImaKomercArt(wSifArt)
                    If mkomerc <> 0 Then
                        wSumKol += vr / mkomerc
                    End If
                End If
            End If
        Next
        Return wSumKol
    End Function

    ''' <summary>
    ''' Works like SitePodatMatStavki, but the organisational unit and the tax modes are passed in
    ''' instead of read from the form. It also stores those modes on each item. It does not clear
    ''' the colour and size fields.
    ''' </summary>
    Public Shared Sub DrugiPodatMatStavki(ByVal Stavkite() As StaNaracki, ByVal wSifOe As String, ByVal wDanDokBara As String, ByVal wDanMagBara As String)
        'StavkiBarato-i prazni od "StaNaracki" ne se
        'popolneti so nekoi od informaciite od bazata. Ovaa procedura gi popolnuva
        ' tie podatoci od bazata za sekoja stavka od stavki.
        If Stavkite Is Nothing Then Exit Sub
        Dim i As Integer
        Dim vo_dokol_ima, vo_mag_ima As Decimal
        Dim wEdMera, wDanVnes, wTar, wImeArt, wVlIzl As String
        For i = 0 To UBound(Stavkite)
            Stavkite(i).STRBr = i + 1
            ' Flips the sign of every quantity, so calling this twice on the same array restores
            ' the original signs.
            Stavkite(i).STKolic = -Stavkite(i).STKolic          'Ako se raboti za korekstioni dokumenti
            If Not UnvMater.NajdiCeniITar(wSifOe, Stavkite(i).STSifra_Art, vo_dokol_ima, wTar, vo_mag_ima, wImeArt, wEdMera, wDanVnes) Then Exit Sub
            Stavkite(i).STSEdmera = wEdMera
            Stavkite(i).STImeArt = wImeArt
            Stavkite(i).STDokCena = vo_dokol_ima
            If wDanVnes = "D" AndAlso wDanDokBara = "N" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena / (1 + vo_mag_ima / 100)
            ElseIf wDanVnes = "N" AndAlso wDanDokBara = "D" Then
                Stavkite(i).STDokCena = Stavkite(i).STDokCena * (1 + vo_mag_ima / 100)
            End If
            Stavkite(i).STMagCena = vo_dokol_ima      'Go nauci maloprodajnata na edinicniot artikl
            If wDanVnes = "D" AndAlso wDanMagBara = "N" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena / (1 + vo_mag_ima / 100)
            ElseIf wDanVnes = "N" AndAlso wDanMagBara = "D" Then
                Stavkite(i).STMagCena = Stavkite(i).STMagCena * (1 + vo_mag_ima / 100)
            End If
            Stavkite(i).STDanDokCena = wDanDokBara
            Stavkite(i).STDanMagCena = wDanMagBara
            Stavkite(i).STPOsn = vo_mag_ima           'Go nauci PDV-to na edinicniot artikl
            Stavkite(i).STPOsnPren = vo_mag_ima           'Go nauci PDV-to na edinicniot artikl za da ne se vrakja od grid-ot
            Stavkite(i).STPTar = wTar
            Stavkite(i).STUces = 0
            Stavkite(i).STImeMat = ""
            Stavkite(i).STEdMera = ""                    'Go nuli ova zashto ima pravila od najeden artikal na drug da ostanuva
            Stavkite(i).STCenaIznos = "N"
            Stavkite(i).STNarIdOdNar = 0
            Stavkite(i).STLokacija = ""
            Stavkite(i).STKutijaBr = ""
            Stavkite(i).STKontrSer = ""
            Stavkite(i).STCrr = ""
        Next

    End Sub

    ''' <summary>
    ''' Maps the checked price button to a price-type code. Buttons 1 to 3 give "1" to "3", and
    ''' buttons 4 to 6 give "14" to "16". The invoice and special prices are placed after the fixed
    ''' price count, for example CeniFixKolku 5 gives "7" and "8". With no recognised button
    ''' checked, nothing changes.
    ''' </summary>
    Public Sub SrediPredvCeni() 'za svaka stavka od dokumentot gi naoga predloog ceni, pred da se vjle vo grid-ot.
        Dim bG As String = Me.bVoForma.MojNar.VlIzl
        Dim szlipOe As String = Me.bVoForma.MojNar.Sifra_oe
        Dim i As Integer
        Dim Vrednost As Decimal
        Dim SoDanok As Boolean
        Dim TipCena, wLi As String
        If Me.bVoForma.chkSoDanok.Checked Then SoDanok = True Else SoDanok = False
        If Me.btnCena1.Checked = True Then
            TipCena = "1"
        ElseIf Me.btnCena2.Checked = True Then
            TipCena = "2"
        ElseIf Me.btnCena3.Checked = True Then
            TipCena = "3"
        ElseIf Me.btnCena4.Checked = True Then
            TipCena = "14"          'Tendencisko
        ElseIf Me.btnCena5.Checked = True Then
            TipCena = "15"
        ElseIf Me.btnCena6.Checked = True Then
            TipCena = "16"          'Klub
        ElseIf Me.btnFakturna.Checked = True Then          'fakturna cena
            TipCena = (TekParam.CeniFixKolku + 2).ToString
        ElseIf Me.btnSpeCena.Checked = True Then           'Poseben dogovor
            TipCena = (TekParam.CeniFixKolku + 3).ToString
        Else
            Exit Sub
        End If
        With Me.bVoForma
            For i = 0 To UBound(.MojNar.Stavki)
                wLi = .MojNar.Stavki(i).STSifra_Art
                If wLi.Trim <> "" Then
                    ' Vrednost starts as the item's current document price. It goes to
                    ' PresmAltProdCena together with the article, price type and tax flag, and
                    ' whatever it then holds is written back. Items without an article code are
                    ' skipped.
                    Vrednost = .MojNar.Stavki(i).STDokCena
                    UnvMater.PresmAltProdCena(szlipOe, Vrednost, wLi, TipCena, SoDanok)
                    .MojNar.Stavki(i).STDokCena = Vrednost
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Prefix match against the configured subgroup list. Example: an entry "01" matches subgroup
    ''' "0103". With no list configured, the result is False.
    ''' </summary>
    Private Function SlobFixCen(ByVal bTekPgr As String) As Boolean
        Dim i As Integer
        If bVoForma.acPodgSlobFix Is Nothing Then Return False
        For i = 0 To UBound(bVoForma.acPodgSlobFix)
            If bTekPgr.StartsWith(bVoForma.acPodgSlobFix(i)) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only applies when free subgroups are configured and the order direction is "I". Articles in
    ''' a free subgroup get the price buttons enabled. Otherwise the buttons go back to the saved
    ''' setting in bAbsDozvCeni, and the saved price choice is then applied again.
    ''' </summary>
    Private Sub VidiBtn()
        If Not bVoForma.PodgSlobFixIma Then Exit Sub
        If Me.bVoForma.MojNar.VlIzl <> "I" Then Return
        If SlobFixCen(Me.bTekPgr) Then
            Me.DozvBtnInterno(True)
        Else
            Me.DozvBtnInterno(Me.bAbsDozvCeni)
        End If
        Me.PostaviVoMatstavki(Me.bAbsIzborCeni, False)
    End Sub

    ''' <summary>
    ''' Unlike DozvBtnInterno, this stores the setting in bAbsDozvCeni, so VidiBtn can restore it
    ''' after a free subgroup has temporarily enabled the buttons.
    ''' </summary>
    Public Sub DozvBtnFix(ByVal wDozv As Boolean)
        DozvBtnInterno(wDozv)
        Me.bAbsDozvCeni = wDozv
    End Sub

    ''' <summary>
    ''' Enables or disables all nine price-type buttons together, without remembering the setting.
    ''' </summary>
    Private Sub DozvBtnInterno(ByVal wDozv As Boolean)
        Me.btnCena1.Enabled = wDozv
        Me.btnCena2.Enabled = wDozv
        Me.btnCena3.Enabled = wDozv
        Me.btnCena0.Enabled = wDozv
        Me.btnCena4.Enabled = wDozv
        Me.btnCena5.Enabled = wDozv
        Me.btnCena6.Enabled = wDozv
        Me.btnFakturna.Enabled = wDozv
        Me.btnSpeCena.Enabled = wDozv
    End Sub

    ''' <summary>
    ''' For each item, VidiTendCena reports a trend price and rebate through jeCena and jeUces. The
    ''' price is replaced only when one is found and it is positive.
    ''' </summary>
    Public Sub StaviTendCeni()
        Dim i As Integer
        If Me.bVoForma.MojNar.Stavki Is Nothing Then Exit Sub
        For i = 0 To UBound(Me.bVoForma.MojNar.Stavki)
            Dim iCena As Decimal = 0 : Dim iUces As Decimal = 0
            Dim jeCena As Boolean = False : Dim jeUces As Boolean = False
            VidiTendCena(iCena, Me.bVoForma.MojNar.Stavki(i).STSifra_Art, Me.bVoForma.MojNar.Stavki(i).STPOsn, jeCena, jeUces, iUces)
            If jeCena AndAlso iCena > 0 Then
                Me.bVoForma.MojNar.Stavki(i).STDokCena = iCena
            End If
            ' In multi-rebate mode the rebate goes to the rebate base STUcesOsn. Otherwise it goes
            ' to the single rebate STUces.
            If jeUces Then
                If Me.RabatiPovekeIma Then
                    Me.bVoForma.MojNar.Stavki(i).STUcesOsn = iUces
                Else
                    Me.bVoForma.MojNar.Stavki(i).STUces = iUces
                End If
            End If
            'AK NEKOE KUPUVA KATEGORIJA SO AKCIJA TREBA DA SE VIDI DALI IMA AKCISKI RABAT
            If Me.bVoForma.PovRabatiVoGrid = "2" AndAlso Me.bVoForma.AkciiPodelKup = "1" Then
                If UnvMater.DajRabatZaAkcija(Me.bVoForma.MojNar.Stavki(i).STSifra_Art, Me.bVoForma.SegaKomintKDrugo1, Me.bVoForma.txtDatum_dok.Value, iUces, Me.bVoForma.MojNar.Sifra_Kup) Then
                    Me.bVoForma.MojNar.Stavki(i).STUces = iUces
                End If
            End If
        Next
    End Sub
#End Region

End Class
