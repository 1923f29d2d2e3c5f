''' <summary>
''' Checks whether saving or deleting a stock document would drive current stock below zero, either
''' per article (ProvMinusDokr) or per warehouse key of article, location, lot, status,
''' organisational unit and SSCC (ProvMinusDokrWMS). Each check fills a fresh Hashtable in four
''' steps: it adds the document's signed item quantities as the new amounts (unless deleting), then
''' the stored version's amounts as the previous ones (unless new), then the current stock for every
''' key collected so far, and finally analyses each key for a shortfall. Steps three and four only
''' see keys added by the first two steps, so the order cannot change. When Sifra_Za is "3", the
''' same check is repeated against the receiving unit with the sign reversed.
''' </summary>
Public Class ProvMinusJako

    ''' <summary>
    ''' Per-article accumulator kept as a Hashtable value under the article code. KolicZal is
    ''' current stock, KolicPreth the stored document's signed quantity and KolicSega the edited
    ''' document's signed quantity.
    ''' </summary>
    Private Structure ArtKolic
        Public Sifra_Art As String
        Public KolicZal As Decimal
        Public KolicPreth As Decimal
        Public KolicSega As Decimal

        Public BrisiGo As Boolean
    End Structure 'ArtKolic
    ''' <summary>
    ''' The same accumulator for warehouse keys. It copies the key's fields except Sifra_Oe_WHM,
    ''' which lives only in the KlucWMS key.
    ''' </summary>
    Private Structure ArtKolicWMS
        Public Sifra_Art As String
        Public Lokac_ID As String
        Public LotBr As String
        Public Sifra_KatSts As String
        Public SSCC As String
        Public KolicZal As Decimal
        Public KolicPreth As Decimal
        Public KolicSega As Decimal

        Public BrisiGo As Boolean
    End Structure 'ArtKolicWMS
    ''' <summary>
    ''' Hashtable key for the WMS maps. Being a structure, it compares by value over all six fields,
    ''' so rows differing in any one field, including Nothing versus an empty string, are counted
    ''' separately.
    ''' </summary>
    Public Structure KlucWMS
        Public Sifra_Art As String
        Public Lokac_ID As String
        Public LotBr As String
        Public Sifra_KatSts As String
        Public Sifra_Oe_WHM As Integer
        Public SSCC As String
    End Structure 'KlucWMS

    ''' <summary>
    ''' Selects which of the three accumulator fields DodajKolic and DodajKolicWMS add to.
    ''' </summary>
    Public Enum VoKojaKolic
        VoKolicZal
        VoKolicPreth
        VoKolicSega
    End Enum 'VoKojaKolic

    ''' <summary>
    ''' Returns the previous-document quantity for an article. It returns zero when the article is
    ''' absent, and also when the stored value is not an ArtKolic, because the failed cast is
    ''' caught.
    ''' </summary>
    Public Shared Function MapArtNetoIzlez(ByVal wArt As String, _
             ByVal wMojMapArt As Hashtable) As Decimal
        Try
            Dim mObjValue As Object = wMojMapArt.Item(wArt)
            If mObjValue Is Nothing Then Return Decimal.Zero

            Dim wArtKolic As ArtKolic = _
               CType(mObjValue, ProvMinusJako.ArtKolic)

            Return wArtKolic.KolicPreth

        Catch ex As System.Exception
            Return Decimal.Zero
        End Try

    End Function 'MapArtNetoIzlez

    ''' <summary>
    ''' WMS counterpart of MapArtNetoIzlez. The key must match on all six KlucWMS fields, otherwise
    ''' the result is zero.
    ''' </summary>
    Public Shared Function MapArtNetoIzlezWMS(ByVal wKlucWMS As KlucWMS, _
             ByVal wMojMapArtWMS As Hashtable) As Decimal
        Try
            Dim mObjValue As Object = wMojMapArtWMS.Item(wKlucWMS)
            If mObjValue Is Nothing Then Return Decimal.Zero

            Dim wArtKolicWMS As ArtKolicWMS = _
               CType(mObjValue, ProvMinusJako.ArtKolicWMS)

            Return wArtKolicWMS.KolicPreth

        Catch ex As System.Exception
            Return Decimal.Zero
        End Try

    End Function 'MapArtNetoIzlezWMS

    'fun ProvMinusDokr
    Public Shared Function ProvMinusDokr(ByVal wMojDokr As BazaDokr, ByVal wDaliNov As Boolean, _
           ByVal wDaliBris As Boolean, ByVal wZboruvaj As Boolean) As Boolean

        ' Builds a per-article map and returns False as soon as reading the stored document fails
        ' or any article would go negative. It returns True otherwise, or the receiving-side
        ' result when Sifra_Za is "3".
        Dim mMapArt As Hashtable = New Hashtable
        Dim mAcStav As Stavr() = wMojDokr.Stavki
        Dim mBrStav As Integer
        If mAcStav Is Nothing Then
            mBrStav = 0
        Else
            mBrStav = mAcStav.Length
        End If
        Dim mZnak As Decimal
        Dim i As Integer

        ' Any Znak of zero or below counts as negative, so the quantities are always multiplied by
        ' exactly 1 or -1.
        If wMojDokr.Znak > 0 Then mZnak = 1 Else mZnak = -1

        '1-va faza: Vo mMapArt se smestuvaat kolicinite od Preth i se pravi odzimanje vo Sega
        If Not wDaliBris Then
            For i = 0 To mBrStav - 1
                ' Items marked "U" in STSMatUsl are left out here and in ZapisiDokPreth alike.
                ' When deleting, no new amounts are added, so KolicSega stays zero and only the
                ' stored quantities count.
                If Not ((mAcStav(i).STSMatUsl IsNot Nothing) AndAlso _
                      (mAcStav(i).STSMatUsl = "U")) Then _
                    DodajKolic(mMapArt, mAcStav(i).STSifra_Art, _
                           mZnak * mAcStav(i).STKolic, _
                           ProvMinusJako.VoKojaKolic.VoKolicSega)
            Next
        End If

        'vo 2-ra faza: ja proveruvam razlikata preth=nov
        If Not wDaliNov Then
            ' For an edit or a delete, the stored document's items go into KolicPreth with the
            ' same sign, so that AnalizaPodat sees only the difference.
            If Not ZapisiDokPreth(mMapArt, wMojDokr, mZnak) Then _
               Return False
        End If

        '3-ta faza: Vo mMapArt se smestuvaat i kolicinite (Zal) od Tekovniot Zaliha
        If Not ZapisiTekZal(mMapArt, wMojDokr.Sifra_oe) Then _
           Return False

        ' 4-rta faza, site ArtKolic za koi vo tek.zaliha ima pomalku od kolicinata
        'vo mMapArt(ArtKolic.KolicSega), vo dokolku ne go sakame stockot vo minus          
        Dim acProbl() As ArtKolic
        ' acProbl comes back trimmed to the number of problem articles, and holds zero elements
        ' when there are none.
        AnalizaPodat(mMapArt, wMojDokr, wDaliNov, wDaliBris, acProbl, wZboruvaj, wMojDokr.Sifra_oe)

        Dim wProv As Boolean = True

        ' Tests Length and not only Nothing, because AnalizaPodat always returns an array,
        ' possibly an empty one.
        If (acProbl IsNot Nothing) AndAlso (acProbl.Length <> 0) Then
            If wDaliBris Then
                Msg.Por("dok-nemoze-brisi") : Return False
            Else
                Return False
            End If
        End If

        ' Only documents with Sifra_Za "3" get the second check against the receiving unit; all
        ' others pass here.
        If wMojDokr.Sifra_Za <> "3" Then Return True
        Return ProvMinusPrima(wMojDokr, wDaliNov, wDaliBris, wZboruvaj)

    End Function 'ProvMinusDokr
    'fun ProvMinusPrima
    Public Shared Function ProvMinusPrima(ByVal wMojDokr As BazaDokr, ByVal wDaliNov As Boolean, _
           ByVal wDaliBris As Boolean, ByVal wZboruvaj As Boolean) As Boolean

        ' Mirrors ProvMinusDokr for the receiving unit Sifra_prim: it uses the reversed sign,
        ' reads stock from Sifra_prim and does not recurse further.
        Dim mMapArt As Hashtable = New Hashtable
        Dim mAcStav As Stavr() = wMojDokr.Stavki
        Dim mBrStav As Integer
        If mAcStav Is Nothing Then
            mBrStav = 0
        Else
            mBrStav = mAcStav.Length
        End If
        Dim mZnak As Decimal
        Dim i As Integer

        If wMojDokr.Znak > 0 Then mZnak = 1 Else mZnak = -1
        'za da go isfrli pozitivniot priem
        mZnak = -mZnak

        '1-va faza: Vo mMapArt se smestuvaat kolicinite od Preth i se pravi odzimanje vo Sega
        If Not wDaliBris Then
            For i = 0 To mBrStav - 1
                If Not ((mAcStav(i).STSMatUsl IsNot Nothing) AndAlso _
                      (mAcStav(i).STSMatUsl = "U")) Then _
                    DodajKolic(mMapArt, mAcStav(i).STSifra_Art, _
                           mZnak * mAcStav(i).STKolic, _
                           ProvMinusJako.VoKojaKolic.VoKolicSega)
            Next
        End If

        'vo 2-ra faza: ja proveruvam razlikata preth=nov
        If Not wDaliNov Then
            If Not ZapisiDokPreth(mMapArt, wMojDokr, mZnak) Then _
               Return False
        End If

        '3-ta faza: Vo mMapArt se smestuvaat i kolicinite (Zal) od Tekovniot Zaliha
        If Not ZapisiTekZal(mMapArt, wMojDokr.Sifra_prim) Then _
           Return False

        ' 4-rta faza, site ArtKolic za koi vo tek.zaliha ima pomalku od kolicinata
        'vo mMapArt(ArtKolic.KolicSega), vo dokolku ne go sakame stockot vo minus          
        Dim acProbl() As ArtKolic
        ' Messages name Sifra_prim as the unit, so the user sees which side fell short.
        AnalizaPodat(mMapArt, wMojDokr, wDaliNov, wDaliBris, acProbl, wZboruvaj, wMojDokr.Sifra_prim)

        Dim wProv As Boolean = True

        If (acProbl IsNot Nothing) AndAlso (acProbl.Length <> 0) Then
            If wDaliBris Then
                Msg.Por("dok-nemoze-brisi") : Return False
            Else
                Return False
            End If
        End If

        Return True

    End Function 'ProvMinusPrima

    'fun DodajKolic
    Public Shared Sub DodajKolic(ByVal MapArt As Hashtable, ByVal wSifArt As String, _
         ByVal wKolic As Decimal, ByVal wVoKojaKolic As ProvMinusJako.VoKojaKolic)

        ' Adds wKolic to the chosen field of the article's entry, creating the entry when it is
        ' missing. A new entry starts with its other quantities at zero. For example, 5 into
        ' KolicSega and then 3 into KolicSega for the same code leaves 8.
        Dim mObjValue As Object = MapArt.Item(wSifArt)

        Dim mArtKolic As ProvMinusJako.ArtKolic
        If mObjValue Is Nothing Then
            mArtKolic.Sifra_Art = wSifArt
            If wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicPreth Then
                mArtKolic.KolicPreth = wKolic
            ElseIf wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicSega Then
                mArtKolic.KolicSega = wKolic
            Else
                mArtKolic.KolicZal = wKolic
            End If

        Else
            ' Unboxing a structure yields a copy, so the updated value must be written back below,
            ' or the change is lost.
            mArtKolic = CType(mObjValue, ProvMinusJako.ArtKolic)

            If wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicPreth Then
                mArtKolic.KolicPreth += wKolic
            ElseIf wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicSega Then
                mArtKolic.KolicSega += wKolic
            Else
                mArtKolic.KolicZal += wKolic
            End If 'wVoKojaKolic

        End If 'mObjValue

        'ja smestuva promenata vo Hashtable-ot
        MapArt.Item(wSifArt) = mArtKolic

    End Sub 'DodajKolic

    'fun DodajKolicWMS
    Public Shared Sub DodajKolicWMS(ByVal MapArt As Hashtable, ByVal wKlucWMS As KlucWMS, _
         ByVal wKolic As Decimal, ByVal wVoKojaKolic As ProvMinusJako.VoKojaKolic)

        ' Same accumulate-and-store-back logic as DodajKolic, keyed by KlucWMS. A new entry copies
        ' the key's descriptive fields into the value.
        Dim mObjValue As Object = MapArt.Item(wKlucWMS)

        Dim mArtKolicWMS As ArtKolicWMS
        If mObjValue Is Nothing Then

            mArtKolicWMS.Sifra_Art = wKlucWMS.Sifra_Art
            mArtKolicWMS.Lokac_ID = wKlucWMS.Lokac_ID
            mArtKolicWMS.LotBr = wKlucWMS.LotBr
            mArtKolicWMS.Sifra_KatSts = wKlucWMS.Sifra_KatSts
            mArtKolicWMS.SSCC = wKlucWMS.SSCC

            If wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicPreth Then
                mArtKolicWMS.KolicPreth = wKolic
            ElseIf wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicSega Then
                mArtKolicWMS.KolicSega = wKolic
            Else
                mArtKolicWMS.KolicZal = wKolic
            End If

        Else
            mArtKolicWMS = CType(mObjValue, ProvMinusJako.ArtKolicWMS)

            If wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicPreth Then
                mArtKolicWMS.KolicPreth += wKolic
            ElseIf wVoKojaKolic = ProvMinusJako.VoKojaKolic.VoKolicSega Then
                mArtKolicWMS.KolicSega += wKolic
            Else
                mArtKolicWMS.KolicZal += wKolic
            End If 'wVoKojaKolic

        End If 'mObjValue

        'ja smestuva promenata vo Hashtable-ot
        MapArt.Item(wKlucWMS) = mArtKolicWMS

    End Sub 'DodajKolicWMS

    'fun ZapisiDokPreth
    Private Shared Function ZapisiDokPreth(ByVal MapArt As Hashtable, ByVal wMojDokr As BazaDokr, _
         ByVal mZnak As Decimal) As Boolean

        ' Reads the stored version of the document by its unit, type and number. It adds the item
        ' quantities into KolicPreth, using the same sign and the same "U" exclusion as the new
        ' items.
        Dim mMojDokrPreth As New BazaDokr
        With mMojDokrPreth
            .Sifra_oe = wMojDokr.Sifra_oe
            .Sifra_dok = wMojDokr.Sifra_dok
            .Broj_dok = wMojDokr.Broj_dok
            ' If the object is not in the DefiniranOdBaza state after the key fields are set, a
            ' read error is shown and the whole check fails.
            If .SostObj <> SostDataObj.DefiniranOdBaza Then
                Msg.Por("greska-citanje", UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok)) : Return False
            End If
        End With

        Dim mAcStav As Stavr() = mMojDokrPreth.Stavki
        Dim mBrStav As Integer
        If mAcStav Is Nothing Then
            mBrStav = 0
        Else
            mBrStav = mAcStav.Length
        End If
        Dim i As Integer
        For i = 0 To mBrStav - 1
            If Not ((mAcStav(i).STSMatUsl IsNot Nothing) AndAlso _
                 (mAcStav(i).STSMatUsl = "U")) Then _
               DodajKolic(MapArt, mAcStav(i).STSifra_Art, _
                  mZnak * mAcStav(i).STKolic, ProvMinusJako.VoKojaKolic.VoKolicPreth)
        Next
        Return True
    End Function 'ZapisiDokPreth

    'fun ZapisiDokPrethWMS
    Private Shared Function ZapisiDokPrethWMS(ByVal MapArt As Hashtable, _
           ByVal wMojDokr As BazaDokr, _
           ByVal mZnak As Decimal, ByVal Prima As Boolean) As Boolean

        ' WMS variant. It also loads the stored warehouse rows by DokrID and adds their quantities
        ' into KolicPreth. Prima selects the receiving location and unit so that the keys match
        ' those built by ProvMinusPrimaWMS.
        Dim mMojDokrPreth As New BazaDokr
        Dim mAcMagStav As BazaMagStavr.MagStavrStav()
        With mMojDokrPreth
            .Sifra_oe = wMojDokr.Sifra_oe
            .Sifra_dok = wMojDokr.Sifra_dok
            .Broj_dok = wMojDokr.Broj_dok
            If .SostObj <> SostDataObj.DefiniranOdBaza Then
                Msg.Por("greska-citanje", UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok)) : Return False
            End If

            ' Failing to load the warehouse rows fails the whole check, without a message here.
            If Not BazaMagStavr.UnvPodigniMagStavr(modPrv.cn, .DokrID, mAcMagStav) Then Return False
            .DokrMagStavr = mAcMagStav

        End With

        mAcMagStav = mMojDokrPreth.DokrMagStavr
        Dim mBrStav As Integer
        If mAcMagStav Is Nothing Then
            mBrStav = 0
        Else
            mBrStav = mAcMagStav.Length
        End If
        Dim mKlucWMS As KlucWMS
        Dim i As Integer
        For i = 0 To mBrStav - 1

            mKlucWMS.Sifra_Art = mMojDokrPreth.DokrMagStavr(i).Sifra_Art
            ' Keys must be built exactly as the caller's new rows are; otherwise previous and new
            ' quantities land under different keys and no difference is seen.
            If Prima Then
                mKlucWMS.Lokac_ID = mMojDokrPreth.DokrMagStavr(i).LokacPrima
                mKlucWMS.Sifra_Oe_WHM = Konv.TxtVoInt(wMojDokr.Sifra_prim)
            Else
                mKlucWMS.Lokac_ID = mMojDokrPreth.DokrMagStavr(i).Lokacija
                mKlucWMS.Sifra_Oe_WHM = mMojDokrPreth.DokrMagStavr(i).Sifra_Oe_WHM
            End If
            mKlucWMS.LotBr = mMojDokrPreth.DokrMagStavr(i).LotBr
            mKlucWMS.Sifra_KatSts = mMojDokrPreth.DokrMagStavr(i).SifraKatStatus
            mKlucWMS.SSCC = mMojDokrPreth.DokrMagStavr(i).SSCC

            DodajKolicWMS(MapArt, mKlucWMS, _
                mZnak * mMojDokrPreth.DokrMagStavr(i).Kolic, _
                ProvMinusJako.VoKojaKolic.VoKolicPreth)
        Next
        Return True
    End Function 'ZapisiDokPrethWMS

    'fun ZapisiTekZal
    Private Shared Function ZapisiTekZal(ByVal MapArt As Hashtable, _
        ByVal wSifOe As String) As Boolean

        'vo MapArt gi zapisuvam site klucevi (vistinski) od MapArt
        Dim CapMapArtKeys As Integer = 1000
        ' The keys are copied to an array first because DodajKolic writes to the Hashtable, and
        ' writing while enumerating its Keys would make the enumeration throw. The array starts
        ' with 1001 slots.
        Dim acMapArtKeys(CapMapArtKeys) As String
        Dim wObj As Object

        Dim wIterator As Integer = -1
        For Each wObj In MapArt.Keys
            Dim wSifArt As String = CStr(wObj)
            wIterator += 1
            ' Grows by 1000 slots whenever the index passes the last slot, so the count of keys is
            ' never limited.
            If wIterator > CapMapArtKeys Then
                CapMapArtKeys += 1000
                ReDim Preserve acMapArtKeys(CapMapArtKeys)
            End If
            acMapArtKeys(wIterator) = wSifArt
        Next

        Dim i As Integer
        ' wIterator ends as the key count minus one. With an empty map it stays -1 and the loop
        ' does not run.
        For i = 0 To wIterator
            Dim wSifArt As String = acMapArtKeys(i)
            Dim mZal As Decimal = UnvMater.NajdiZal(wSifOe, wSifArt)
            DodajKolic(MapArt, wSifArt, mZal, VoKojaKolic.VoKolicZal)
        Next
        Return True

    End Function 'ZapisiTekZal

    'fun ZapisiTekZalWMS
    Private Shared Function ZapisiTekZalWMS(ByVal MapArt As Hashtable, _
        ByVal wSifOe As String) As Boolean

        'vo MapArt gi zapisuvam site klucevi (vistinski) od MapArt
        Dim CapMapArtKeys As Integer = 1000
        ' WMS variant. It takes a snapshot of the keys for the same enumeration reason, then adds
        ' each key's stock into KolicZal.
        Dim acMapArtKeysWMS(CapMapArtKeys) As KlucWMS
        Dim wObj As Object

        Dim wIterator As Integer = -1
        For Each wObj In MapArt.Keys
            Dim wKlucWMS As KlucWMS = CType(wObj, WTrgP.ProvMinusJako.KlucWMS)

            wIterator += 1
            If wIterator > CapMapArtKeys Then
                CapMapArtKeys += 1000
                ReDim Preserve acMapArtKeysWMS(CapMapArtKeys)
            End If
            acMapArtKeysWMS(wIterator) = wKlucWMS

        Next

        Dim i As Integer
        Dim mOE As String
        Dim mZal As Decimal
        mOE = wSifOe
        For i = 0 To wIterator

            ' An empty unit code means each key carries its own unit in Sifra_Oe_WHM. This is used
            ' by ProvMinusDokrWMS, whose rows can belong to different units.
            If wSifOe = "" Then
                mOE = Konv.ObjVoStr(acMapArtKeysWMS(i).Sifra_Oe_WHM)
            End If
            ' A failed stock lookup for any key fails the whole check.
            If Not UnvMater.NajdiSostWMS(mOE, _
                      acMapArtKeysWMS(i).Sifra_Art, _
                      acMapArtKeysWMS(i).Lokac_ID, _
                      acMapArtKeysWMS(i).LotBr, _
                      acMapArtKeysWMS(i).Sifra_KatSts, mZal, _
                      acMapArtKeysWMS(i).SSCC) Then Return False

            DodajKolicWMS(MapArt, acMapArtKeysWMS(i), mZal, _
               VoKojaKolic.VoKolicZal)
        Next
        Return True

    End Function 'ZapisiTekZalWMS

    'fun AnalizaPodat
    Private Shared Function AnalizaPodat(ByVal MapArt As Hashtable, ByVal wMojDokr As BazaDokr, _
         ByVal wDaliNov As Boolean, ByVal wDaliBris As Boolean, _
         ByRef acProbl() As ArtKolic, ByVal wZboruvaj As Boolean, _
         ByVal wOrgEd As String) As Boolean

        ' Collects every key whose change would push stock below zero, optionally reporting each
        ' one, and returns the problems trimmed in acProbl. It always returns True.
        Dim CapacAcProbl As Integer = 1000
        ReDim acProbl(CapacAcProbl)

        Dim wObj As Object
        Dim mArtKolic As ArtKolic
        Dim i As Integer = -1
        Dim wVlIzl As String = wMojDokr.VlIzl

        Dim bProv As Boolean = True
        Dim wZal As Decimal
        For Each wObj In MapArt.Keys
            Dim wSifArt As String = CStr(wObj)
            mArtKolic = CType(MapArt.Item(wSifArt), ProvMinusJako.ArtKolic)

            Dim wRamazl As Decimal
            ' With VlIzl "V" the change is new minus previous, otherwise previous minus new; only
            ' a negative change can cause a shortfall. Example with VlIzl not "V": previous 10 and
            ' new 15 give -5, and a stock of 3 then gives -2, so the article is flagged.
            If wVlIzl = "V" Then
                wRamazl = mArtKolic.KolicSega - mArtKolic.KolicPreth
            Else
                wRamazl = -mArtKolic.KolicSega + mArtKolic.KolicPreth
            End If
            If wRamazl < Decimal.Zero Then
                wZal = mArtKolic.KolicZal + wRamazl

                ' A result of exactly zero is allowed; only stock below zero is flagged.
                If wZal < Decimal.Zero Then
                    Dim bArtProbl As Boolean = True
                    Dim acMsg() As String

                    ' wZboruvaj only controls the message, built as unit/article -- resulting
                    ' stock. The article is recorded as a problem either way.
                    If wZboruvaj Then
                        Dim wPorTxt As String = "zal-kebide"
                        ReDim acMsg(4)
                        acMsg(0) = wOrgEd
                        acMsg(1) = "/"
                        acMsg(2) = mArtKolic.Sifra_Art
                        acMsg(3) = " -- "
                        acMsg(4) = wZal.ToString()
                        Msg.Por(wPorTxt, String.Concat(acMsg))

                    End If

                    If bArtProbl Then
                        ' The index starts at -1 and grows the array by 1000 whenever it passes
                        ' the last slot.
                        i += 1
                        If i > CapacAcProbl Then
                            CapacAcProbl += 1000
                            ReDim Preserve acProbl(CapacAcProbl)
                        End If
                        acProbl(i) = mArtKolic

                    End If

                End If
            End If
        Next
        ' Trims to i + 1 elements. With i at -1 this leaves an empty array, which callers detect
        ' through Length.
        ReDim Preserve acProbl(i)

        Return True

    End Function 'AnalizaPodat

    'fun AnalizaPodatWMS
    Private Shared Function AnalizaPodatWMS(ByVal MapArt As Hashtable, ByVal wMojDokr As BazaDokr, _
         ByVal wDaliNov As Boolean, ByVal wDaliBris As Boolean, _
         ByRef acProbl() As ArtKolicWMS, ByVal wZboruvaj As Boolean, _
         ByVal wOrgEd As String) As Boolean

        ' WMS counterpart of AnalizaPodat, working on ArtKolicWMS entries. Its message also
        ' includes the location.
        Dim CapacAcProbl As Integer = 1000
        ReDim acProbl(CapacAcProbl)

        Dim wObj As Object
        Dim mArtKolicWMS As ArtKolicWMS
        Dim mKlucWMS As KlucWMS
        Dim i As Integer = -1
        Dim wVlIzl As String = wMojDokr.VlIzl

        Dim bProv As Boolean = True
        Dim wZal As Decimal
        For Each wObj In MapArt.Keys
            mKlucWMS = CType(wObj, KlucWMS)

            Dim wSifArt As String = mKlucWMS.Sifra_Art
            mArtKolicWMS = CType(MapArt.Item(mKlucWMS), WTrgP.ProvMinusJako.ArtKolicWMS)

            Dim wRamazl As Decimal
            If wVlIzl = "V" Then
                wRamazl = mArtKolicWMS.KolicSega - mArtKolicWMS.KolicPreth
            Else
                wRamazl = -mArtKolicWMS.KolicSega + mArtKolicWMS.KolicPreth
            End If
            If wRamazl < Decimal.Zero Then
                wZal = mArtKolicWMS.KolicZal + wRamazl

                If wZal < Decimal.Zero Then
                    Dim bArtProbl As Boolean = True
                    Dim acMsg() As String

                    If wZboruvaj Then
                        Dim wPorTxt As String = "zal-kebide"
                        ReDim acMsg(6)
                        acMsg(0) = wOrgEd
                        acMsg(1) = "/"
                        acMsg(2) = mArtKolicWMS.Sifra_Art
                        acMsg(3) = " Loc "
                        acMsg(4) = mKlucWMS.Lokac_ID
                        acMsg(5) = " -- "
                        acMsg(6) = wZal.ToString()
                        Msg.Por(wPorTxt, String.Concat(acMsg))
                    End If

                    If bArtProbl Then
                        i += 1
                        If i > CapacAcProbl Then
                            CapacAcProbl += 1000
                            ReDim Preserve acProbl(CapacAcProbl)
                        End If
                        acProbl(i) = mArtKolicWMS

                    End If

                End If
            End If
        Next
        ReDim Preserve acProbl(i)

        Return True

    End Function 'AnalizaPodatWMS

    'fun ProvMinusDokrWMS
    Public Shared Function ProvMinusDokrWMS(ByVal wMojDokr As BazaDokr, _
           ByVal wDaliNov As Boolean, ByVal wDaliBris As Boolean, _
           ByVal wZboruvaj As Boolean) As Boolean

        ' Runs only when TekParam.WHMNov10 is set and the document's LotoviEvid is not "X";
        ' otherwise it passes at once. It then performs the four steps on warehouse rows keyed by
        ' location, lot, status, unit and SSCC.
        Dim mMapArt As Hashtable = New Hashtable
        Dim mAcMagStav As BazaMagStavr.MagStavrStav() = wMojDokr.DokrMagStavr
        Dim i As Integer
        If Not TekParam.WHMNov10 Then Return True
        If wMojDokr.LotoviEvid = "X" Then Return True
        Dim mBrMagStav As Integer
        If mAcMagStav Is Nothing Then
            mBrMagStav = 0
        Else
            mBrMagStav = mAcMagStav.Length
        End If
        Dim mZnak As Decimal
        Dim mKlucWMS As KlucWMS

        If wMojDokr.Znak > 0 Then mZnak = 1 Else mZnak = -1

        '1-va faza: Vo mMapArt se smestuvaat kolicinite od Preth i se pravi odzimanje vo Sega
        If Not wDaliBris Then
            For i = 0 To mBrMagStav - 1
                If Not ((mAcMagStav(i).SMatUsl IsNot Nothing) AndAlso _
                      (mAcMagStav(i).SMatUsl = "U")) Then

                    ' Keys use the issuing location and each row's own unit; ZapisiDokPrethWMS
                    ' with Prima False builds them the same way.
                    mKlucWMS.Sifra_Art = mAcMagStav(i).Sifra_Art
                    mKlucWMS.Lokac_ID = mAcMagStav(i).Lokacija
                    mKlucWMS.LotBr = mAcMagStav(i).LotBr
                    mKlucWMS.Sifra_KatSts = mAcMagStav(i).SifraKatStatus
                    mKlucWMS.Sifra_Oe_WHM = mAcMagStav(i).Sifra_Oe_WHM
                    mKlucWMS.SSCC = mAcMagStav(i).SSCC

                    DodajKolicWMS(mMapArt, mKlucWMS, _
                           mZnak * mAcMagStav(i).Kolic, _
                           ProvMinusJako.VoKojaKolic.VoKolicSega)
                End If
            Next
        End If

        'vo 2-ra faza: ja proveruvam razlikata preth=nov
        If Not wDaliNov Then
            ' Stock is then read with an empty unit code, so each key's own Sifra_Oe_WHM is used.
            If Not ZapisiDokPrethWMS(mMapArt, wMojDokr, mZnak, False) Then Return False
        End If

        '3-ta faza: Vo mMapArt se smestuvaat i kolicinite (Zal) od Tekovniot Zaliha
        If Not ZapisiTekZalWMS(mMapArt, "") Then _
           Return False

        ' 4-rta faza, site ArtKolicWMS za koi vo tek.zaliha ima pomalku od kolicinata
        'vo mMapArt(ArtKolicWMS.KolicSega), vo dokolku ne go sakame stockot vo minus          
        Dim acProbl() As ArtKolicWMS
        ' Messages use Sifra_oe as the unit label, even though the stock was read per key's unit.
        AnalizaPodatWMS(mMapArt, wMojDokr, wDaliNov, wDaliBris, acProbl, wZboruvaj, wMojDokr.Sifra_oe)

        Dim wProv As Boolean = True

        If (acProbl IsNot Nothing) AndAlso (acProbl.Length <> 0) Then
            If wDaliBris Then
                Msg.Por("dok-nemoze-brisi") : Return False
            Else
                Return False
            End If
        End If

        Dim mGreski As Greski
        Dim mOrgEd As BazaOrgEd
        ' For Sifra_Za "3", the receiving check runs only if the receiving unit loads and does not
        ' have LotoviEvid "X". If loading fails, the document passes.
        If wMojDokr.Sifra_Za = "3" Then
            mOrgEd = New BazaOrgEd
            With mOrgEd
                If .Podigni(wMojDokr.Sifra_prim, PodigniOpcii.Postoecki, mGreski) AndAlso _
                   .LotoviEvid <> "X" Then
                    Return ProvMinusPrimaWMS(wMojDokr, wDaliNov, wDaliBris, wZboruvaj)
                End If
            End With
        End If

        Return True

    End Function 'ProvMinusDokrWMS

    'fun ProvMinusPrimaWMS
    Public Shared Function ProvMinusPrimaWMS(ByVal wMojDokr As BazaDokr, _
           ByVal wDaliNov As Boolean, ByVal wDaliBris As Boolean, _
           ByVal wZboruvaj As Boolean) As Boolean

        ' Receiving-side WMS check: it reverses the sign, keys rows by LokacPrima and the
        ' receiving unit, and reads stock only from Sifra_prim.
        Dim mMapArt As Hashtable = New Hashtable
        Dim mAcMagStav As BazaMagStavr.MagStavrStav() = wMojDokr.DokrMagStavr
        Dim mBrMagStav As Integer
        If mAcMagStav Is Nothing Then
            mBrMagStav = 0
        Else
            mBrMagStav = mAcMagStav.Length
        End If
        Dim mZnak As Decimal
        Dim mKlucWMS As KlucWMS

        If wMojDokr.Znak > 0 Then mZnak = 1 Else mZnak = -1
        'za da go isfrli pozitivniot priem
        mZnak = -mZnak

        '1-va faza: Vo mMapArt se smestuvaat kolicinite od Preth i se pravi odzimanje vo Sega
        If Not wDaliBris Then
            Dim i As Integer
            For i = 0 To mBrMagStav - 1
                If Not ((mAcMagStav(i).SMatUsl IsNot Nothing) AndAlso _
                      (mAcMagStav(i).SMatUsl = "U")) Then
                ' Every key uses Sifra_prim as its unit, matching the fixed unit passed to
                ' ZapisiTekZalWMS below.
                mKlucWMS.Sifra_Art = mAcMagStav(i).Sifra_Art
                mKlucWMS.Lokac_ID = mAcMagStav(i).LokacPrima
                mKlucWMS.LotBr = mAcMagStav(i).LotBr
                mKlucWMS.Sifra_KatSts = mAcMagStav(i).SifraKatStatus
                mKlucWMS.Sifra_Oe_WHM = Konv.TxtVoInt(wMojDokr.Sifra_prim)
                mKlucWMS.SSCC = mAcMagStav(i).SSCC

                DodajKolicWMS(mMapArt, mKlucWMS, _
                       mZnak * mAcMagStav(i).Kolic, _
                       ProvMinusJako.VoKojaKolic.VoKolicSega)
                End If
            Next
        End If

        'vo 2-ra faza: ja proveruvam razlikata preth=nov
        If Not wDaliNov Then
            ' Prima True makes the stored rows use LokacPrima and Sifra_prim, so they combine with
            ' the keys built above.
            If Not ZapisiDokPrethWMS(mMapArt, wMojDokr, mZnak, True) Then Return False
        End If

        '3-ta faza: Vo mMapArt se smestuvaat i kolicinite (Zal) od Tekovniot Zaliha
        If Not ZapisiTekZalWMS(mMapArt, wMojDokr.Sifra_prim) Then _
           Return False

        ' 4-rta faza, site ArtKolicWMS za koi vo tek.zaliha ima pomalku od kolicinata
        'vo mMapArt(ArtKolicWMS.KolicSega), vo dokolku ne go sakame stockot vo minus          
        Dim acProbl() As ArtKolicWMS
        ' Problems are labelled with the receiving unit.
        AnalizaPodatWMS(mMapArt, wMojDokr, wDaliNov, wDaliBris, acProbl, wZboruvaj, wMojDokr.Sifra_prim)

        Dim wProv As Boolean = True

        If (acProbl IsNot Nothing) AndAlso (acProbl.Length <> 0) Then
            If wDaliBris Then
                Msg.Por("dok-nemoze-brisi") : Return False
            Else
                Return False
            End If
        End If
        Return True

    End Function 'ProvMinusPrimaWMS

End Class 'ProvMinusJako
