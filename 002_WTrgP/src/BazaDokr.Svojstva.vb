' Exposes the document's header fields, its settings and its item arrays as properties of
' BazaDokr. Most header setters compare the new value with the stored one and call
' ObrabCepnat(True) only when it differs. The array setters write into the stored array slot by
' slot and call ObrabCepnat(True) once for each changed element. Many read-only properties only
' return fields that have no setter here. Shared helpers build and read a control string whose
' three-character prefix is chosen by TekParam.RokKontr, so both sides must see the same setting.
Option Strict Off
Option Explicit On 

Partial Public Class BazaDokr
    Inherits BazaOpstObj

    ''' <summary>
    ''' Changes are detected with VB string &lt;&gt;, which treats Nothing and "" as equal. Setting
    ''' "" over a Nothing field therefore neither stores it nor calls ObrabCepnat(True). The header
    ''' properties below that follow this pattern behave the same way.
    ''' </summary>
    Public Property Sifra_Pat() As String
        Get
            Sifra_Pat = bSifra_pat
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_pat Then
                bSifra_pat = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' The raw Value is compared but the trimmed Value is stored. So assigning " AB" while "AB" is
    ''' held still counts as a change, calls ObrabCepnat(True) and stores "AB" again. A Nothing
    ''' Value that differs from the stored text fails on .Trim with NullReferenceException.
    ''' </summary>
    Public Property Spremil() As String
        Get
            Spremil = bSpremil
        End Get
        Set(ByVal Value As String)
            If Value <> bSpremil Then
                bSpremil = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only pattern as Sifra_Pat, with no trimming, so surrounding spaces are kept and
    ''' do count as a difference.
    ''' </summary>
    Public Property Sifra_Prev() As String
        Get
            Sifra_Prev = bSifra_Prev
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Prev Then
                bSifra_Prev = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given. ObrabCepnat(True) runs only when the text differs from the current
    ''' value.
    ''' </summary>
    Public Property Usluzna() As String
        Get
            Usluzna = bUsluzna
        End Get
        Set(ByVal Value As String)
            If Value <> bUsluzna Then
                bUsluzna = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored untrimmed. An assignment equal to the current value is ignored.
    ''' </summary>
    Public Property SerBr() As String
        Get
            SerBr = bSerBr
        End Get
        Set(ByVal Value As String)
            If Value <> bSerBr Then
                bSerBr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only pattern as the other string header fields.
    ''' </summary>
    Public Property DogBr() As String
        Get
            DogBr = bDogBr
        End Get
        Set(ByVal Value As String)
            If Value <> bDogBr Then
                bDogBr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only pattern. The value is kept as passed, padding included.
    ''' </summary>
    Public Property Sifra_Kor() As String
        Get
            Sifra_Kor = bSifra_Kor
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kor Then
                bSifra_Kor = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Broj_Proekt but backed by bBrojProekt. It follows the same change-only pattern.
    ''' </summary>
    Public Property Broj_Proekt() As String
        Get
            Broj_Proekt = bBrojProekt
        End Get
        Set(ByVal Value As String)
            If Value <> bBrojProekt Then
                bBrojProekt = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only pattern as the other string header fields.
    ''' </summary>
    Public Property KojaSmetka() As String
        Get
            KojaSmetka = bKojaSmetka
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaSmetka Then
                bKojaSmetka = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal comparison is exact. 1.5 and 1.50 are equal as Decimal, so changing only the scale
    ''' does not call ObrabCepnat(True).
    ''' </summary>
    Public Property Kurs() As Decimal
        Get
            Kurs = bKurs
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKurs Then
                bKurs = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only pattern as the other string header fields.
    ''' </summary>
    Public Property KojaVal() As String
        Get
            KojaVal = bKojaVal
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaVal Then
                bKojaVal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same exact Decimal comparison as Kurs. ObrabCepnat(True) fires only on a numeric change.
    ''' </summary>
    Public Property Marza() As Decimal
        Get
            Marza = bMarza
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bMarza Then
                bMarza = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern as Kurs.
    ''' </summary>
    Public Property Toc200() As Decimal
        Get
            Toc200 = bToc200
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bToc200 Then
                bToc200 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern as Kurs.
    ''' </summary>
    Public Property BeseToc200() As Decimal
        Get
            BeseToc200 = bBeseToc200
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bBeseToc200 Then
                bBeseToc200 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern. Danok1 and Danok2 are stored independently; neither setter
    ''' touches the other or the Pdanok fields.
    ''' </summary>
    Public Property Danok1() As Decimal
        Get
            Danok1 = bDanok1
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDanok1 Then
                bDanok1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Danok2() As Decimal
        Get
            Danok2 = bDanok2
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDanok2 Then
                bDanok2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern. Nothing here ties Pdanok1 to Danok1.
    ''' </summary>
    Public Property Pdanok1() As Decimal
        Get
            Pdanok1 = bPdanok1
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPdanok1 Then
                bPdanok1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Pdanok2() As Decimal
        Get
            Pdanok2 = bPdanok2
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPdanok2 Then
                bPdanok2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern. MagVrDan is stored independently of this value.
    ''' </summary>
    Public Property Magvr() As Decimal
        Get
            Magvr = bMagvr
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bMagvr Then
                bMagvr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MagVrDan() As Decimal
        Get
            MagVrDan = bMagvrDan
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bMagvrDan Then
                bMagvrDan = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern as the other amounts.
    ''' </summary>
    Public Property PTrosok() As Decimal
        Get
            PTrosok = bPTrosok
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPTrosok Then
                bPTrosok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern as the other amounts.
    ''' </summary>
    Public Property Plat_PerDan() As Decimal
        Get
            Plat_PerDan = bPlat_PerDan
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPlat_PerDan Then
                bPlat_PerDan = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern as the other amounts.
    ''' </summary>
    Public Property Proc_PerDan() As Decimal
        Get
            Proc_PerDan = bProc_PerDan
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bProc_PerDan Then
                bProc_PerDan = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only string pattern, with no trimming.
    ''' </summary>
    Public Property DanDokCena() As String
        Get
            DanDokCena = bDanDokCena
        End Get
        Set(ByVal Value As String)
            If Value <> bDanDokCena Then
                bDanDokCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only string pattern, with no trimming.
    ''' </summary>
    Public Property DanMagCena() As String
        Get
            DanMagCena = bDanMagCena
        End Get
        Set(ByVal Value As String)
            If Value <> bDanMagCena Then
                bDanMagCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only string pattern, with no trimming.
    ''' </summary>
    Public Property SpecFormaPec() As String
        Get
            SpecFormaPec = bSpecFormaPec
        End Get
        Set(ByVal Value As String)
            If Value <> bSpecFormaPec Then
                bSpecFormaPec = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Unlike Spremil, the value is trimmed before the comparison. "01 " over a stored "01" is
    ''' treated as no change and does not call ObrabCepnat(True).
    ''' </summary>
    Public Property Sifra_Div() As String
        Get
            Sifra_Div = bSifra_Div
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifra_Div Then
                bSifra_Div = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Expects at least four characters in HHmm form and combines them with bDatum_Dok into the
    ''' bDodadenNa timestamp. For example, "0930" becomes bDatum_Dok &amp; " 09:30:00" and is parsed
    ''' with the current culture. bDatum_Dok must already hold the date, or the parse uses whatever
    ''' is there.
    ''' </summary>
    Public Property Vreme_Dok() As String
        Get
            Vreme_Dok = bVreme_Dok
        End Get
        Set(ByVal Value As String)
            ' Nothing, fewer than four characters, or text that cannot be parsed as a date all
            ' raise inside the Try. bVreme_Dok is then cleared, and bDodadenNa keeps its previous
            ' value.
            Try
                If Value.Trim <> "" Then
                    ' bDodadenNa is assigned before bVreme_Dok, so a failed conversion never
                    ' leaves a stored time without a matching timestamp.
                    bDodadenNa = System.Convert.ToDateTime(bDatum_Dok & " " _
                        & Value.Substring(0, 2) & ":" & Value.Substring(2, 2) & ":00")
                    bVreme_Dok = Value.Trim
                Else
                    bVreme_Dok = ""
                End If
            Catch ex As Exception
                bVreme_Dok = ""
            End Try
            ' Runs on every assignment, outside the change check. Setting the same time again, or
            ' an invalid time, still calls ObrabCepnat(True).
            ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' Has no setter. bDatVnes can only be changed by code that reaches the field directly.
    ''' </summary>
    Public ReadOnly Property Datum_Vnes() As DateTime
        Get
            Datum_Vnes = bDatVnes
        End Get
    End Property

    ''' <summary>
    ''' Unlike the header fields above, this property and the next three store the value as given.
    ''' They do not compare it with the old value and do not call ObrabCepnat(True).
    ''' </summary>
    Public Property OdZatvNarStav() As String
        Get
            OdZatvNarStav = bOdZatvNarStav
        End Get
        Set(ByVal Value As String)
            bOdZatvNarStav = Value
        End Set
    End Property

    Public Property ZatvNarStavki() As ZatvNarStav
        Get
            ZatvNarStavki = bZatvNarStav
        End Get
        Set(ByVal Value As ZatvNarStav)
            bZatvNarStav = Value
        End Set
    End Property

    Public Property ParcZatvNar() As String
        Get
            ParcZatvNar = bParcZatvNar
        End Get
        Set(ByVal Value As String)
            bParcZatvNar = Value
        End Set
    End Property

    Public Property OdNarID() As Integer
        Get
            OdNarID = bOdNarId
        End Get
        Set(ByVal Value As Integer)
            bOdNarId = Value
        End Set
    End Property

    ''' <summary>
    ''' These three read-only properties only expose their fields. No code here assigns those
    ''' fields.
    ''' </summary>
    Public ReadOnly Property DokrZbId() As String
        Get
            DokrZbId = bDokrZbId
        End Get
    End Property

    Public ReadOnly Property Pec_Fisc() As Integer
        Get
            Pec_Fisc = bPecFisc
        End Get
    End Property

    Public ReadOnly Property NarIdZatv() As Integer
        Get
            NarIdZatv = bNarIdZatv
        End Get
    End Property


    ''' <summary>
    ''' Shared. It returns the constant OZN_SER_BR_STAV for every instance.
    ''' </summary>
    Public Shared ReadOnly Property OznSerBrStav() As String
        Get
            OznSerBrStav = OZN_SER_BR_STAV
        End Get
    End Property

    ''' <summary>
    ''' Plain stored value with no change check and no ObrabCepnat(True) call. AltBroj below is the
    ''' same.
    ''' </summary>
    Public Property Sifra_Oper() As String
        Get
            Sifra_Oper = bSifOper
        End Get
        Set(ByVal Value As String)
            bSifOper = Value
        End Set
    End Property

    Public Property AltBroj() As String
        Get
            AltBroj = bAltBroj
        End Get
        Set(ByVal Value As String)
            bAltBroj = Value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on assignment, but not compared first. A Nothing Value throws NullReferenceException
    ''' on .Trim.
    ''' </summary>
    Public Property DokrIDDrFirma() As String
        Get
            DokrIDDrFirma = bDokrIDDrFirma
        End Get
        Set(ByVal Value As String)
            bDokrIDDrFirma = Value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Maps a one-character control mode to the three-character prefix used in the control string.
    ''' "K" gives "KK&gt;", "R" gives "RR&gt;" and "2" gives "DD&gt;". Any other input, including
    ''' Nothing or lower case, gives "", so no control string is built or read.
    ''' </summary>
    Public Shared Function OznKontrBr(ByVal Kontr_Rok_2 As String) As String
        If Kontr_Rok_2 = "K" Then
            OznKontrBr = "KK>"
        ElseIf Kontr_Rok_2 = "R" Then
            OznKontrBr = "RR>"
        ElseIf Kontr_Rok_2 = "2" Then
            OznKontrBr = "DD>"
        Else : OznKontrBr = ""
        End If
    End Function

    ''' <summary>
    ''' Reads a control string back into an expiry date and a control number. Both outputs are reset
    ''' first, so an early exit returns an empty KontrBr and the Konv.TxtVoDate("") date.
    ''' </summary>
    Public Shared Sub DajKontrSer(ByVal KontrSer As String, ByRef Rok As Date, _
        ByRef KontrBr As String)
        KontrBr = ""
        Rok = Konv.TxtVoDate("")
        ' A string of three characters or fewer holds at most the prefix, so there is nothing to
        ' extract.
        If KontrSer.Length <= 3 Then Exit Sub
        ' The layout is chosen from the current TekParam.RokKontr, not from the prefix stored in
        ' KontrSer. A string built under another mode is read with the current layout.
        Select Case OznKontrBr(TekParam.RokKontr)
            Case "RR>"
                ' Takes exactly ten characters after the prefix as the date. An "RR>" string
                ' shorter than 13 characters throws ArgumentOutOfRangeException here, and this
                ' method does not catch it.
                Rok = DatVre.NapraviDatumVreme(KontrSer.Substring(3, 10), "00:00:00")
            Case "KK>"
                KontrBr = KontrSer.Substring(3)
            Case "DD>"
                ' Same ten-character date as "RR>". For example, a 16-character string yields a
                ' date from characters 3 to 12 and a three-character KontrBr from character 13
                ' onward. At exactly 13 characters KontrBr stays "".
                Rok = DatVre.NapraviDatumVreme(KontrSer.Substring(3, 10), "00:00:00")
                If KontrSer.Length > 13 Then
                    KontrBr = KontrSer.Substring(13)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds the control string that DajKontrSer reads, using the same TekParam.RokKontr prefix.
    ''' The result is "" unless RokKontrDali is exactly "D" and the mode maps to a prefix.
    ''' </summary>
    Public Shared Sub NapraviKontrSer(ByRef KontrSer As String, ByVal Rok As Date, _
        ByVal KontrBr As String, ByVal RokKontrDali As String)
        KontrSer = ""
        If RokKontrDali <> "D" Then Exit Sub
        Dim Ozn As String = OznKontrBr(TekParam.RokKontr)
        Select Case Ozn
            Case "RR>"
                ' DajKontrSer reads exactly ten characters after the prefix. The round trip
                ' therefore holds only if DatumVoStrDMY returns ten characters.
                KontrSer = Ozn & UnvStr.DatumVoStrDMY(Rok)
            Case "KK>"
                KontrSer = Ozn & KontrBr
            Case "DD>"
                ' Date followed by control number with no separator. DajKontrSer relies on the
                ' fixed date width to split them again.
                KontrSer = Ozn & UnvStr.DatumVoStrDMY(Rok) & KontrBr
        End Select
    End Sub

    ''' <summary>
    ''' Reports whether the data a control string needs is present for the current mode. "R" needs
    ''' only ImaRok. "K" needs only a non-blank KontrBr. Any other mode, including "2", needs both.
    ''' </summary>
    Public Shared Function ImaKontrSer(ByVal ImaRok As Boolean, ByVal Rok As Date, _
        ByVal KontrBr As String) As Boolean
        Select Case TekParam.RokKontr
            Case "R"
                Return ImaRok
            Case "K"
                ' Blank means empty or spaces only. A Nothing KontrBr throws here on .Trim.
                If KontrBr.Trim = "" Then
                    Return False
                Else : Return True
                End If
            Case Else
                ' The date check comes first, so a missing date returns False even when a number
                ' is given.
                If Not ImaRok Then Return False
                If KontrBr.Trim = "" Then
                    Return False
                Else : Return True
                End If
        End Select
    End Function


    ''' <summary>
    ''' Private and read-only; it only exposes bPrimaDanCena.
    ''' </summary>
    Private ReadOnly Property PrimaDanCena() As String
        Get
            PrimaDanCena = bPrimaDanCena
        End Get
    End Property

    ''' <summary>
    ''' From here on, most properties are read-only views of their backing fields. No setter in this
    ''' file changes those fields.
    ''' </summary>
    Public ReadOnly Property DokrID() As Integer
        Get
            DokrID = bDokrId
        End Get
    End Property

    Public ReadOnly Property PrimaDokrID() As Integer
        Get
            PrimaDokrID = bPrimaDokrId
        End Get
    End Property

    Public ReadOnly Property ImeTipDok() As String
        Get
            ImeTipDok = bImeTipDok
        End Get
    End Property

    Public ReadOnly Property AnalProf() As String
        Get
            AnalProf = bAnalProf
        End Get
    End Property

    Public ReadOnly Property PrimaSpecPopust() As Decimal
        Get
            PrimaSpecPopust = bPrimaSpecPopust
        End Get
    End Property

    Public ReadOnly Property OEDanCena() As String
        Get
            OEDanCena = bOeDanCena
        End Get
    End Property

    Public ReadOnly Property OEDanDokMaska() As String
        Get
            OEDanDokMaska = bOeDanDokMaska
        End Get
    End Property

    Public ReadOnly Property DaliZbirenMag() As String
        Get
            DaliZbirenMag = bDaliZbirenMag
        End Get
    End Property

    Public ReadOnly Property DozvTipdok() As String
        Get
            DozvTipdok = bDozvTipdok
        End Get
    End Property

    Public ReadOnly Property ZabrTipdok() As String
        Get
            ZabrTipdok = bZabrTipdok
        End Get
    End Property

    Public ReadOnly Property FixTekstKoi() As String
        Get
            FixTekstKoi = bFixTekstKoi
        End Get
    End Property

    Public ReadOnly Property OePrva() As String
        Get
            OePrva = bOePrva
        End Get
    End Property

    Public ReadOnly Property OeVtora() As String
        Get
            OeVtora = bOeVtora
        End Get
    End Property

    Public ReadOnly Property OeGM() As String
        Get
            OeGM = bOeGM
        End Get
    End Property

    Public ReadOnly Property PosCenaPriPren() As String
        Get
            PosCenaPriPren = bPosCenaPriPren
        End Get
    End Property

    Public ReadOnly Property GolMaloPrim() As String
        Get
            GolMaloPrim = bPrimaGolMalo
        End Get
    End Property

    Public ReadOnly Property PreduprNeg() As String
        Get
            PreduprNeg = bPreduprNeg
        End Get
    End Property

    Public ReadOnly Property DaliRokKontr() As String
        Get
            DaliRokKontr = bDaliRokKontr
        End Get
    End Property

    ''' <summary>
    ''' Settable. The value "A" changes how the Stavki setter stores each changed item.
    ''' </summary>
    Public Property AltKolicDali() As String
        Get
            AltKolicDali = bAltKolicDali
        End Get
        Set(ByVal Value As String)
            bAltKolicDali = Value
        End Set
    End Property

    Public ReadOnly Property DobavStavrKoga() As String
        Get
            DobavStavrKoga = bDobavStavrKoga
        End Get
    End Property

    Public ReadOnly Property CRRStavrKoga() As String
        Get
            CRRStavrKoga = bCRRStavrKoga
        End Get
    End Property

    Public ReadOnly Property SamoNivel() As String
        Get
            SamoNivel = bSamoNivel
        End Get
    End Property

    Public ReadOnly Property LokacijaTipD() As String
        Get
            LokacijaTipD = bLokacijaTipD
        End Get
    End Property

    Public ReadOnly Property PrevzOdSifDok() As String
        Get
            PrevzOdSifDok = bPrevzOdSifDok
        End Get
    End Property

    Public ReadOnly Property VleciPlanskaC() As String
        Get
            VleciPlanskaC = bVleciPlanskaC
        End Get
    End Property

    Public ReadOnly Property LokacijaOE() As String
        Get
            LokacijaOE = bLokacijaOE
        End Get
    End Property

    Public ReadOnly Property WHM_1Lok() As String
        Get
            WHM_1Lok = bWHM1Lok
        End Get
    End Property

    Public ReadOnly Property WHM_1LokPrim() As String
        Get
            WHM_1LokPrim = bWHM1LokPrim
        End Get
    End Property

    Public ReadOnly Property WHM_DefLok() As String
        Get
            WHM_DefLok = bWHM_DefLok
        End Get
    End Property

    Public ReadOnly Property WHM_DefLokPrim() As String
        Get
            WHM_DefLokPrim = bWHM_DefLokPrim
        End Get
    End Property

    Public ReadOnly Property Def_PatnikOE() As String
        Get
            Def_PatnikOE = bDefPatnikOE
        End Get
    End Property

    Public ReadOnly Property ProdCenaVlezOrg() As String
        Get
            ProdCenaVlezOrg = bProdCenaVlez
        End Get
    End Property

    Public ReadOnly Property LotoviEvid() As String
        Get
            LotoviEvid = bLotoviOrgEd
        End Get
    End Property

    Public ReadOnly Property Obrazec() As String
        Get
            Obrazec = bObrazec
        End Get
    End Property

    Public ReadOnly Property TipObr() As String
        Get
            TipObr = bTipObr
        End Get
    End Property

    Public ReadOnly Property Norrelor_Tek_Ceni() As String
        Get
            Norrelor_Tek_Ceni = bNorrelorTekCeni
        End Get
    End Property

    Public ReadOnly Property DaliFisc() As String
        Get
            DaliFisc = bDaliFisc
        End Get
    End Property

    Public ReadOnly Property AmbDali() As String
        Get
            AmbDali = bAmbDali
        End Get
    End Property

    ''' <summary>
    ''' Integer values exposed as stored. No range check is applied here.
    ''' </summary>
    Public ReadOnly Property DenaMaxRabPlak() As Integer
        Get
            DenaMaxRabPlak = bDenaMaxRabPlak
        End Get
    End Property

    Public ReadOnly Property DenaRabPlak() As Integer
        Get
            DenaRabPlak = bDenaRabPlak
        End Get
    End Property

    ''' <summary>
    ''' Unlike the read-only settings around it, this one can be assigned. It is stored without a
    ''' change check or an ObrabCepnat(True) call.
    ''' </summary>
    Public Property ImaDanokTipD() As String
        Get
            ImaDanokTipD = bImaDanokTipd
        End Get
        Set(ByVal Value As String)
            bImaDanokTipd = Value
        End Set
    End Property

    Public ReadOnly Property ForsNetoCTipD() As String
        Get
            ForsNetoCTipD = bForsNetoCTipd
        End Get
    End Property

    Public ReadOnly Property DokCenaDevTipD() As String
        Get
            DokCenaDevTipD = bDokCenaDevTipd
        End Get
    End Property

    Public ReadOnly Property SifKupTipD() As String
        Get
            SifKupTipD = bSifKupTipd
        End Get
    End Property

    Public ReadOnly Property SifKupOrg() As String
        Get
            SifKupOrg = bSifKupOrg
        End Get
    End Property

    Public ReadOnly Property Kom_i_Prim_Tipd() As String
        Get
            Kom_i_Prim_Tipd = bKom_i_Prim_Tipd
        End Get
    End Property

    Public ReadOnly Property Sifra_Dok_Storno() As String
        Get
            Sifra_Dok_Storno = bSifDokStorno
        End Get
    End Property

    Public ReadOnly Property OstaviNabc() As String
        Get
            OstaviNabc = bOstaviNabc
        End Get
    End Property

    Public ReadOnly Property KolkuDokPec() As String
        Get
            KolkuDokPec = bKolkuDokPec
        End Get
    End Property

    Public ReadOnly Property PredlIspr() As String
        Get
            PredlIspr = bPredlIspr
        End Get
    End Property

    Public ReadOnly Property DaliAnalKto() As String
        Get
            DaliAnalKto = bDaliAnalKto
        End Get
    End Property

    Public ReadOnly Property OsnUslProd() As String
        Get
            OsnUslProd = bOsnUslProd
        End Get
    End Property

    Public ReadOnly Property KolicUslRabat() As String
        Get
            KolicUslRabat = bKolicUslRabat
        End Get
    End Property

    Public ReadOnly Property Rabati3() As String
        Get
            Rabati3 = bRabati3
        End Get
    End Property

    Public ReadOnly Property UplDok() As String
        Get
            UplDok = bUplDok
        End Get
    End Property

    Public ReadOnly Property OdmaKP() As String
        Get
            OdmaKP = bOdmaKP
        End Get
    End Property

    Public ReadOnly Property OdmaAz() As String
        Get
            OdmaAz = bOdmaAz
        End Get
    End Property

    Public ReadOnly Property FixOrgPrima() As String
        Get
            FixOrgPrima = bFixOrgPrima
        End Get
    End Property

    Public ReadOnly Property ProvLimit() As String
        Get
            ProvLimit = bProvLimit
        End Get
    End Property

    Public ReadOnly Property DozvKta() As String
        Get
            DozvKta = bDozvKta
        End Get
    End Property

    Public ReadOnly Property DaliDev() As String
        Get
            DaliDev = bDaliDev
        End Get
    End Property

    Public ReadOnly Property Nabavni() As String
        Get
            Nabavni = bNabavni
        End Get
    End Property

    Public ReadOnly Property NabFifo() As String
        Get
            NabFifo = bNabFifo
        End Get
    End Property

    Public ReadOnly Property NabCenaOdLanvenex() As String
        Get
            NabCenaOdLanvenex = bNabCenaOdLanvenex
        End Get
    End Property

    Public ReadOnly Property VleciKatProsORG() As String
        Get
            VleciKatProsORG = bVleciKatProsORG
        End Get
    End Property

    ''' <summary>
    ''' Same change-only string pattern as the header fields, with no trimming.
    ''' </summary>
    Public Property CenaIznos() As String
        Get
            CenaIznos = bCenaIznos
        End Get
        Set(ByVal Value As String)
            If Value <> bCenaIznos Then
                bCenaIznos = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only Decimal pattern, stored separately from Marza.
    ''' </summary>
    Public Property ProcMarza() As Decimal
        Get
            ProcMarza = bProcMarza
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bProcMarza Then
                bProcMarza = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only string pattern, with no trimming.
    ''' </summary>
    Public Property Kod_Danok() As String
        Get
            Kod_Danok = bKod_Danok
        End Get
        Set(ByVal Value As String)
            If Value <> bKod_Danok Then
                bKod_Danok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-only string pattern. TekstPred below is the same.
    ''' </summary>
    Public Property TekstPosle() As String
        Get
            TekstPosle = bTekstPosle
        End Get
        Set(ByVal Value As String)
            If Value <> bTekstPosle Then
                bTekstPosle = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TekstPred() As String
        Get
            TekstPred = bTekstPred
        End Get
        Set(ByVal Value As String)
            If Value <> bTekstPred Then
                bTekstPred = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored array reference itself. Changes made through that reference
    ''' skip the setter's comparison and ObrabCepnat(True).
    ''' </summary>
    Public Property Stavki() As Stavr()
        Get
            Stavki = bStavr
        End Get
        Set(ByVal Value() As Stavr)
            ' Nothing clears the items without calling ObrabCepnat(True).
            If Value Is Nothing Then
                bStavr = Nothing
            Else
                Dim I As Int32
                ' For an empty array UBound returns -1. Tampon and any reallocated bStavr are then
                ' empty, the loop does not run, and ObrabCepnat(True) is not called even if items
                ' were removed.
                Dim N As Int32 = UBound(Value)
                Dim Tampon(N) As Stavr
                Array.Copy(Value, Tampon, N + 1)
                ' If the length changes, ReDim without Preserve replaces the stored array with
                ' default slots. Each incoming element that differs from the default is then
                ' treated as changed. With the same length, the old elements stay and only
                ' differing ones are replaced.
                If bStavr Is Nothing OrElse Tampon.Length <> bStavr.Length Then
                    ReDim bStavr(N)
                End If
                For I = 0 To N
                    ' Uses the element type's Equals to find changes. With 3 of 10 elements
                    ' changed, three slots are written and ObrabCepnat(True) runs three times.
                    If Not Tampon(I).Equals(bStavr(I)) Then
                        bStavr(I) = Tampon(I)
                        ' When alternate quantity mode is "A", STAlt_Kolic is converted to an
                        ' integer and moved into STBrAmbal on the stored element, then set to 0.
                        ' Only changed elements are converted.
                        If bAltKolicDali = "A" Then
                            bStavr(I).STBrAmbal = Konv.ObjVoInt(bStavr(I).STAlt_Kolic)
                            bStavr(I).STAlt_Kolic = 0
                        End If
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same slot-by-slot update as Stavki, but without the alternate-quantity move. An empty array
    ''' yields an empty store without ObrabCepnat(True).
    ''' </summary>
    Public Property NemaStavki() As NemaStavr()
        Get
            NemaStavki = bNemaStavr
        End Get
        Set(ByVal Value() As NemaStavr)
            If Value Is Nothing Then
                bNemaStavr = Nothing
            Else
                Dim I As Int32
                Dim N As Int32 = UBound(Value)
                Dim Tampon(N) As NemaStavr
                Array.Copy(Value, Tampon, N + 1)
                ' A length change reallocates with default slots, so most incoming elements then
                ' count as changed.
                If bNemaStavr Is Nothing OrElse Tampon.Length <> bNemaStavr.Length Then
                    ReDim bNemaStavr(N)
                End If
                For I = 0 To N
                    If Not Tampon(I).Equals(bNemaStavr(I)) Then
                        bNemaStavr(I) = Tampon(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same slot-by-slot update as NemaStavki: one ObrabCepnat(True) call for each element that
    ''' differs from what is stored.
    ''' </summary>
    Public Property KatAmbStavki() As KatAmbStav()
        Get
            KatAmbStavki = bKatAmbStavki
        End Get
        Set(ByVal Value() As KatAmbStav)
            If Value Is Nothing Then
                bKatAmbStavki = Nothing
            Else
                Dim I As Int32
                Dim N As Int32 = UBound(Value)
                Dim Tampon(N) As KatAmbStav
                Array.Copy(Value, Tampon, N + 1)
                If bKatAmbStavki Is Nothing OrElse Tampon.Length <> bKatAmbStavki.Length Then
                    ReDim bKatAmbStavki(N)
                End If
                For I = 0 To N
                    If Not Tampon(I).Equals(bKatAmbStavki(I)) Then
                        bKatAmbStavki(I) = Tampon(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same slot-by-slot update with a change check for each element. A Nothing value clears the
    ''' store without ObrabCepnat(True).
    ''' </summary>
    Public Property DokRasprStavki() As DokRasprStav()
        Get
            DokRasprStavki = bDokRasprStavki
        End Get
        Set(ByVal Value() As DokRasprStav)
            If Value Is Nothing Then
                bDokRasprStavki = Nothing
            Else
                Dim I As Int32
                Dim N As Int32 = UBound(Value)
                Dim Tampon(N) As DokRasprStav
                Array.Copy(Value, Tampon, N + 1)
                If bDokRasprStavki Is Nothing OrElse Tampon.Length <> bDokRasprStavki.Length Then
                    ReDim bDokRasprStavki(N)
                End If
                For I = 0 To N
                    If Not Tampon(I).Equals(bDokRasprStavki(I)) Then
                        bDokRasprStavki(I) = Tampon(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same slot-by-slot update. The getter returns the stored array itself, so editing it directly
    ''' bypasses the change check.
    ''' </summary>
    Public Property BrStavr() As BrStavrPolinja()
        Get
            BrStavr = bBrStavr
        End Get
        Set(ByVal Value() As BrStavrPolinja)
            If Value Is Nothing Then
                bBrStavr = Nothing
            Else
                Dim I As Int32
                Dim N As Int32 = UBound(Value)
                Dim Tampon(N) As BrStavrPolinja
                Array.Copy(Value, Tampon, N + 1)
                If bBrStavr Is Nothing OrElse Tampon.Length <> bBrStavr.Length Then
                    ReDim bBrStavr(N)
                End If
                For I = 0 To N
                    If Not Tampon(I).Equals(bBrStavr(I)) Then
                        bBrStavr(I) = Tampon(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same slot-by-slot update as the other item arrays, with one ObrabCepnat(True) call for each
    ''' changed element.
    ''' </summary>
    Public Property StavkiAkciiProd() As ArtKolic()
        Get
            StavkiAkciiProd = bStavAkciiProd
        End Get
        Set(Value As ArtKolic())
            If Value Is Nothing Then
                bStavAkciiProd = Nothing
            Else
                Dim I As Int32
                Dim N As Int32 = UBound(Value)
                Dim Tampon(N) As ArtKolic
                Array.Copy(Value, Tampon, N + 1)
                If bStavAkciiProd Is Nothing OrElse Tampon.Length <> bStavAkciiProd.Length Then
                    ReDim bStavAkciiProd(N)
                End If
                For I = 0 To N
                    If Not Tampon(I).Equals(bStavAkciiProd(I)) Then
                        bStavAkciiProd(I) = Tampon(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

   
    ''' <summary>
    ''' Unlike the arrays above, this setter writes every slot with no equality check and never
    ''' calls ObrabCepnat(True). The stored array is reallocated only when the length differs.
    ''' </summary>
    Public Property StavkiPlkProm() As BazaPromet.PlkPromStavki()
        Get
            StavkiPlkProm = bPlkPromStavki
        End Get

        Set(ByVal value() As BazaPromet.PlkPromStavki)
            If value Is Nothing Then
                bPlkPromStavki = Nothing
            Else
                ' For an empty array N is -1, and ReDim (-1) leaves an empty store.
                Dim N As Int32 = UBound(value)
                If bPlkPromStavki Is Nothing OrElse value.Length <> bPlkPromStavki.Length Then
                    ReDim bPlkPromStavki(N)
                End If
                Dim i As Int32
                For i = 0 To N
                    bPlkPromStavki(i) = value(i)
                Next
            End If
        End Set
    End Property

    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get
            ZaokrStavkaDok = bZaokrStavkaDok
        End Get
    End Property

    Public ReadOnly Property ZaokrSumaDok() As Integer
        Get
            ZaokrSumaDok = bZaokrSumaDok
        End Get
    End Property

    ''' <summary>
    ''' Always 2, regardless of the value behind ZaokrSumaDok.
    ''' </summary>
    Public ReadOnly Property ZaokrSumaDokInterna() As Integer
        Get
            ZaokrSumaDokInterna = 2
        End Get
    End Property

    ''' <summary>
    ''' Always 15. No field or setting changes it.
    ''' </summary>
    Public ReadOnly Property GranDanok() As Integer
        Get
            GranDanok = 15
        End Get
    End Property

    ''' <summary>
    ''' Plain flag with no change tracking.
    ''' </summary>
    Public Property PovekeObidi() As Boolean
        Get
            PovekeObidi = bPovekeObidi
        End Get
        Set(ByVal Value As Boolean)
            bPovekeObidi = Value
        End Set
    End Property

    Public Property RegKasa() As String
        Get
            RegKasa = bRegKasa
        End Get
        Set(ByVal Value As String)
            bRegKasa = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Sifra_Nivo but backed by bNivo. It follows the same change-only pattern as the
    ''' header fields.
    ''' </summary>
    Public Property Sifra_Nivo() As String
        Get
            Sifra_Nivo = bNivo
        End Get
        Set(ByVal Value As String)
            If Value <> bNivo Then
                bNivo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' This property and the next two store as given, with no change check and no ObrabCepnat(True)
    ''' call.
    ''' </summary>
    Public Property RealOe() As String
        Get
            RealOe = bRealOe
        End Get
        Set(ByVal Value As String)
            bRealOe = Value
        End Set
    End Property

    Public Property RealDok() As String
        Get
            RealDok = bRealDok
        End Get
        Set(ByVal Value As String)
            bRealDok = Value
        End Set
    End Property

    Public Property RealBroj() As String
        Get
            RealBroj = bRealBroj
        End Get
        Set(ByVal Value As String)
            bRealBroj = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. Once set, the value cannot be read through any property here. The four
    ''' write-only properties that follow are the same.
    ''' </summary>
    Public WriteOnly Property RealOper() As String
        Set(ByVal Value As String)
            bRealOper = Value
        End Set
    End Property

    Public WriteOnly Property RealNacinZatv() As String
        Set(ByVal Value As String)
            bRealNacinZatv = Value
        End Set
    End Property

    Public WriteOnly Property DaliCenaSoa() As String
        Set(ByVal Value As String)
            bDaliCenaSoa = Value
        End Set
    End Property

    Public WriteOnly Property IznosKP() As Decimal
        Set(ByVal Value As Decimal)
            bIznosKP = Value
        End Set
    End Property

    Public WriteOnly Property BrojKP() As String
        Set(ByVal Value As String)
            bBrojKP = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only status values. No code here sets them.
    ''' </summary>
    Public ReadOnly Property DokrStat() As String
        Get
            DokrStat = bDokrStat
        End Get
    End Property

    Public ReadOnly Property SpckStat() As String
        Get
            SpckStat = bSpckStat
        End Get
    End Property


    ''' <summary>
    ''' Plain string with no change tracking, unlike the header fields.
    ''' </summary>
    Public Property DokrAzMagStavr() As String
        Get
            DokrAzMagStavr = bAzMagStavr
        End Get
        Set(ByVal Value As String)
            bAzMagStavr = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies every slot from the incoming array with no change check and no ObrabCepnat(True)
    ''' call, as StavkiPlkProm does. The stored array is reallocated only on a length difference.
    ''' </summary>
    Public Property DokrMagStavr() As BazaMagStavr.MagStavrStav()
        Get
            DokrMagStavr = bMagStavr
        End Get
        Set(ByVal Value() As BazaMagStavr.MagStavrStav)
            If Value Is Nothing Then
                bMagStavr = Nothing
            Else
                Dim N As Int32 = UBound(Value)
                If bMagStavr Is Nothing OrElse Value.Length <> bMagStavr.Length Then
                    ReDim bMagStavr(N)
                End If
                Dim i As Int32
                For i = 0 To N
                    bMagStavr(i) = Value(i)
                Next
            End If
        End Set
    End Property

    Public Property TrebaRealNar() As Boolean
        Get
            TrebaRealNar = bTrebaRealNar
        End Get
        Set(ByVal Value As Boolean)
            bTrebaRealNar = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer codes exposed read-only. No setter here changes them.
    ''' </summary>
    Public ReadOnly Property Sifra_Oe_Whm() As Integer
        Get
            Sifra_Oe_Whm = bSifra_Oe_Whm
        End Get
    End Property

    Public ReadOnly Property Sifra_Oe_Whm_Prim() As Integer
        Get
            Sifra_Oe_Whm_Prim = bSifra_Oe_Whm_Prim
        End Get
    End Property

    Public ReadOnly Property Sifra_Div_OE() As String
        Get
            Sifra_Div_OE = bSifraDivOE
        End Get
    End Property


    ''' <summary>
    ''' Write-only. The value is stored but cannot be read back through any property here.
    ''' </summary>
    Public WriteOnly Property NabCKatArtBezDDV() As String
        Set(ByVal Value As String)
            bNabCKatArtBezDDV = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain stored value with no change tracking. VoBrNal_Glk below is the same.
    ''' </summary>
    Public Property SSCC_Oznaka() As String
        Get
            SSCC_Oznaka = bSSCC_Oznaka
        End Get
        Set(Value As String)
            bSSCC_Oznaka = Value
        End Set
    End Property

    Public Property VoBrNal_Glk() As String
        Get
            VoBrNal_Glk = bVoBrNal_Glk
        End Get
        Set(Value As String)
            bVoBrNal_Glk = Value
        End Set
    End Property

    ''' <summary>
    ''' The operands are compared in the reverse order, with the same effect. ObrabCepnat(True) runs
    ''' only when the value differs, and Nothing and "" count as equal.
    ''' </summary>
    Public Property Sifra_Mas() As String
        Get
            Sifra_Mas = bSifra_Mas
        End Get
        Set(ByVal Value As String)
            If bSifra_Mas <> Value Then
                bSifra_Mas = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
