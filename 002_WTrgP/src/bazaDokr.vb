' Holds the state of one document record and supplies the stored-procedure names and parameters
' for the overriding hooks of BazaOpstObj: SP_PodigniDokr, SP_ZacuvajDokr, SP_IzmeniDokr and
' SP_BrisiDokr. KlucReset clears the key fields and the settings kept with them, SmestiKluc places
' a given key string, and DrugoReset clears the document body. The Param methods fill a SqlCommand
' by delegating to ParamOpst or ParamKluc. Each save or delete method has a Paral twin that
' differs only in the Boolean flags it passes on. All values live in private b-prefixed fields
' that these hooks share.
Option Strict On
Imports System.Data.SqlClient
Imports WTrgP.modConst
Imports WTrgP.Konv
Imports WTrgP.KonvLokal


Imports WTrgP.bazaFin
Imports WTrgP.bazaOec
Imports WTrgP.bazaKat
Imports WTrgP.cslFin
Imports WTrgP.cslOec

Imports WTrgP.bazaPromet
Imports WTrgP.bazaPlanmanStav

Partial Public Class BazaDokr
    Inherits BazaOpstObj

    Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function InternoIme() As String
        InternoIme = "Dokr"
    End Function

    ''' <summary>
    ''' Declared WithEvents with a new instance per object, so methods with Handles clauses on
    ''' MojBrDok can react to its events; SmenetBroj is the event this class itself exposes.
    ''' </summary>
    Private WithEvents MojBrDok As New BazaBrDok
    Public Event SmenetBroj As SmenetBrojEventHandler

    ''' <summary>
    ''' Same WithEvents pattern as MojBrDok, paired with the DodeliOdObj event that this class
    ''' exposes.
    ''' </summary>
    Private WithEvents MojNalog As New BazaNalozi
    Public Event DodeliOdObj As DodeliOdObjEventHandler

    ' Moj reset na klucot
    Protected Overrides Sub KlucReset()
        ' Most text fields go to "", but some get fixed defaults: bImaDanokTipd "D", bRegKasa "N",
        ' and the two rounding fields. Those take TekParam.ZaokrFra and TekParam.ZaokrStavka at
        ' each call, so they follow the current parameters.
        bSifra_oe = ""
        bSifra_dok = ""
        bBroj_dok = ""
        bSifra_prim = ""
        ' bImaDodatna resets to a single space, not "", so a test against "" does not match right
        ' after KlucReset.
        bImaDodatna = " "
        bOrigSifra_prim = ""
        bPovekeObidi = True
        bImeTipDok = ""
        bAnalProf = ""
        bImaDanokTipd = "D"
        bZaokrSumaDok = TekParam.ZaokrFra
        bForsNetoCTipd = ""
        bDokCenaDevTipd = ""
        bKom_i_Prim_Tipd = ""
        bOstaviNabc = ""
        bSifKupTipd = ""
        bSifKupOrg = ""
        bSifDokStorno = ""
        bRegKasa = "N"
        bZaokrStavkaDok = TekParam.ZaokrStavka

        bSamoNivel = ""
        bLokacijaTipD = ""
        bLokacijaOE = ""
        bWHM1Lok = ""
        bWHM1LokPrim = ""
        bWHM_DefLok = ""
        bWHM_DefLokPrim = ""

        ' The two WHM integers go to 0 and bSifraDivOE to "". DrugoReset leaves them alone, so
        ' only a key reset clears them.
        bSifra_Oe_Whm = 0
        bSifra_Oe_Whm_Prim = 0
        bSifraDivOE = ""
    End Sub

    ' Smestuvanje na daden klul vo ovoj objekt
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Only bSifra_oe is taken from the given string; the other key fields keep whatever
        ' KlucReset or later assignments left in them.
        bSifra_oe = Sifra
    End Sub

    ' Dopolnitelen reset vo slucaj kada vo baza se vnesuvaat novi dokumenti
    Public Overrides Sub DrugoReset()
        ' DrugoReset clears the document body but none of the key fields cleared by KlucReset. The
        ' two ids and the two Nal numbers, each with its Prima counterpart, go to 0 together.
        bBroj_Nal = 0
        bPrimaBroj_Nal = 0
        bDokrId = 0
        bPrimaDokrId = 0

        bIdentif_Br = ""
        bIspratnica = ""
        bOpis = ""
        bSifra_Kup = ""
        bSifra_Obj = ""
        bSifra_Mest = ""
        ' All three dates take today's date, so after a reset bDatum_Dok, bDatIspor and bDatVnes
        ' are equal; bDodadenNa instead gets DefDatum.
        bDatum_Dok = Today
        bDatIspor = Today
        bDatVnes = Today
        bUces = 0
        bKasa = 0
        bKasaPoDDV = 0
        bKto = ""
        bRok = 0
        bSifra_pat = ""
        bSpremil = ""
        bUsluzna = ""
        bSerBr = ""
        bDogBr = ""
        bSifra_Kor = ""
        bKojaSmetka = ""
        ' bKurs starts at 1, the neutral factor, while every other numeric amount in this block
        ' starts at 0.
        bKurs = 1
        bKojaVal = ""
        bToc200 = 0
        bBeseToc200 = 0
        bMarza = 0
        bDanok1 = 0
        bDanok2 = 0
        bPdanok1 = 0
        bPdanok2 = 0
        bMagvr = 0
        bMagvrDan = 0
        bPTrosok = 0
        bPlat_PerDan = 0
        bProc_PerDan = 0
        bSifra_Prev = ""
        bDokrZbId = "" 'nova sifra za Vo Prod - Vo Fin prenos 
        bBrojProekt = ""
        ' bSifOper gets "1" here while its field initializer gives "", so its value differs before
        ' and after the first DrugoReset.
        bSifOper = "1"
        bAltBroj = ""
        bDokrIDDrFirma = ""

        ' These fields get fixed non-empty defaults ("D", "D", 0, "N", "G") instead of "".
        bDaliCenaSoa = "D"
        bPrimaDanCena = "D"
        bPrimaSpecPopust = 0
        bPosCenaPriPren = "N"
        bPrimaGolMalo = "G"
        bCenaIznos = ""
        bProcMarza = 0
        bKod_Danok = ""
        bTekstPosle = ""
        bTekstPred = ""
        bPrenesen = ""
        bSMST = ""
        bNivo = ""
        bBlokiran = ""
        ' bPovekeObidi is set True in both resets and by its initializer, so every reset path
        ' leaves it True.
        bPovekeObidi = True
        bLikvid = ""
        bSpecFormaPec = ""
        bSifra_Div = ""
        bDodadenNa = DefDatum
        bVreme_Dok = ""

        ' The Imase flags all go False.
        bImaseSB = False
        bImaseAmb = False
        bImaseAP = False

        bImaseDokRaspr = False

        bRealOe = ""
        bRealDok = ""
        bRealBroj = ""
        bRealNacinZatv = ""
        bRealOper = ""
        bTrebaRealNar = False

        bDokrStat = ""
        bSpckStat = ""
        bPrifaten = ""
        bParcZatvNar = ""

        bIznosKP = 0
        bBrojKP = ""

        bPecFisc = 0

        ' Dimamizam objekti
        bStavr = Nothing
        ' These item arrays, with bStavr above, are set to Nothing rather than emptied, so any
        ' reader must check for Nothing before using a length.
        bNemaStavr = Nothing
        bKatAmbStavki = Nothing
        bPlkPromStavki = Nothing
        bDokRasprStavki = Nothing

        bOdZatvNarStav = "N"
        ' Unlike the arrays, bZatvNarStav gets a fresh instance, so it is never Nothing after
        ' DrugoReset.
        bZatvNarStav = New ZatvNarStav

        'Ova veke ke ostane
        bOdNarId = 0
        bNarIdZatv = 0

        'Vo planmanStav vo globalni promenlivi
        bSSCC_Oznaka = ""
        bSifra_Mas = ""
        ' bRegKasa is set to "N" here as in KlucReset, so either reset leaves it at "N".
        bRegKasa = "N"

        ' The remaining arrays are also dropped to Nothing; no array field declared in this class
        ' survives DrugoReset.
        bMagStavr = Nothing
        bBrStavr = Nothing
        bStavAkciiProd = Nothing
        bVoBrNal_Glk = ""
    End Sub

    ' Doodatok na biranje/podigenje
    Protected Overrides Sub DodatnoRaise()
    End Sub

    ' Parametri za podigni 
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, _
        ByVal SebePodigni As Boolean)
        ' Parameters are cleared first so nothing from an earlier command remains. When
        ' SebePodigni is True, ParamKluc gets both flags False; otherwise ParamKluc_OdParam fills
        ' the key.
        With MojCmd
            .CommandText = "SP_PodigniDokr"
            .Parameters.Clear()

            If SebePodigni Then
                ParamKluc(MojCmd, False, False)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ' Parametri za zacuvaj nov
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        ' No Parameters.Clear call is made here, unlike ParamPodigni and the delete methods. The
        ' fourth ParamOpst flag is True only in this method.
        With MojCmd
            .CommandText = "SP_ZacuvajDokr"
            ParamOpst(MojCmd, True, False, False, True)
        End With
    End Sub

    ''' <summary>
    ''' Same procedure as ParamNov, but the second flag is True and the fourth False. Among the
    ''' ParamOpst callers, the second flag is True exactly in the two Paral methods.
    ''' </summary>
    Protected Overrides Sub ParamNovParal(ByVal MojCmd As SqlCommand, _
        ByVal ParalDok As Boolean)
        With MojCmd
            .CommandText = "SP_ZacuvajDokr"
            ParamOpst(MojCmd, True, True, False, False)
        End With
    End Sub

    ' Parametri za zacuvaj izmena
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        ' The third flag is True in both SP_IzmeniDokr callers, and the first flag is True in both
        ' SP_ZacuvajDokr callers.
        With MojCmd
            .CommandText = "SP_IzmeniDokr"
            ParamOpst(MojCmd, False, False, True, False)
        End With
    End Sub

    ' Parametri za zacuvaj izmena
    Protected Overrides Sub ParamIzmParal(ByVal MojCmd As SqlCommand, _
        ByVal ParalDok As Boolean)
        ' Differs from ParamIzm only in the second ParamOpst flag.
        With MojCmd
            .CommandText = "SP_IzmeniDokr"
            ParamOpst(MojCmd, False, True, True, False)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        ' ParamKluc gets the second flag True in both SP_BrisiDokr methods, while ParamPodigni
        ' passes False there.
        With MojCmd
            .CommandText = "SP_BrisiDokr"
            .Parameters.Clear()
            ParamKluc(MojCmd, False, True)
        End With
    End Sub

    Protected Overrides Sub ParamBrisiParal(ByVal MojCmd As SqlCommand, _
    ByVal ParalDok As Boolean)
        ' Differs from ParamBrisi only in the first ParamKluc flag, which is True here.
        With MojCmd
            .CommandText = "SP_BrisiDokr"
            .Parameters.Clear()
            ParamKluc(MojCmd, True, True)
        End With
    End Sub


    ' Site promenlivi
    Private bDokrId As Int32
    ''' <summary>
    ''' bPrimaDokrId pairs with bDokrId as bPrimaBroj_Nal pairs with bBroj_Nal; DrugoReset zeroes
    ''' both sides together.
    ''' </summary>
    Private bPrimaDokrId As Int32
    Private bSifra_oe As String 'Se zema od default vo param!!
    Private bSifra_dok As String
    Private bBroj_dok As String
    Private bSifra_prim As String
    Private bOrigSifra_prim As String
    ''' <summary>
    ''' The initializers on bPovekeObidi and bRegKasa match what KlucReset sets, so these values
    ''' hold even before any reset.
    ''' </summary>
    Private bPovekeObidi As Boolean = True
    Private bOdNarId As Int32
    Private bImaDodatna As String

    'Doplni
    Private bZnak As Int32
    ''' <summary>
    ''' bZnak, bVlIzl, bSifra_Za, bPrevzOdSifDok and bSifra_Nal are cleared by neither KlucReset nor
    ''' DrugoReset, so they keep their values across both.
    ''' </summary>
    Private bVlIzl As String
    Private bSifra_Za As String
    Private bPrevzOdSifDok As String
    Private bSifra_Nal As String
    Private bBroj_Nal As Int32
    Private bPrimaBroj_Nal As Int32
    Private bIdentif_Br As String
    Private bIspratnica As String
    Private bOpis As String
    Private bSifra_Kup As String
    Private bSifra_pat As String
    Private bSpremil As String
    Private bRegKasa As String = "N"        ' Kasa CRR?
    Private bDaliCenaSoa As String
    Private bSifra_Obj As String
    Private bSifra_Mest As String
    Private bDatum_Dok As Date
    Private bDatIspor As Date
    Private bDatVnes As Date
    Private bUces As Decimal
    Private bKasa As Decimal
    Private bKasaPoDDV As Decimal
    Private bKto As String
    Private bRok As Int32
    Private bSerBr As String
    Private bKojaSmetka As String
    Private bKurs As Decimal
    Private bKojaVal As String
    Private bToc200 As Decimal
    Private bBeseToc200 As Decimal
    Private bMarza As Decimal
    Private bDanok1 As Decimal
    Private bDanok2 As Decimal
    Private bPdanok1 As Decimal
    Private bPdanok2 As Decimal
    Private bMagvr As Decimal
    Private bMagvrDan As Decimal
    Private bPTrosok As Decimal
    Private bPlat_PerDan As Decimal
    Private bProc_PerDan As Decimal
    Private bDanDokCena As String
    Private bDanMagCena As String
    Private bCenaIznos As String
    Private bProcMarza As Decimal
    Private bKod_Danok As String
    Private bTekstPosle As String
    Private bTekstPred As String
    Private bPrenesen As String
    Private bNivo As String
    Private bBlokiran As String
    Private bOeDanCena As String
    Private bOeDanDokMaska As String
    Private bPrimaDanCena As String
    Private bPrimaGolMalo As String
    Private bPrimaSpecPopust As Decimal
    Private bOeGM As String
    Private bDaliZbirenMag As String
    Private bNabFifo As String
    Private bNabavni As String
    Private bPreduprNeg As String
    Private bDaliRokKontr As String
    Private bPosCenaPriPren As String
    Private bSpecFormaPec As String
    Private bSifra_Div As String
    Private bDodadenNa As Date
    Private bVreme_Dok As String
    Private bSifra_Prev As String
    Private bLikvid As String
    Private bAltKolicDali As String
    Private bDobavStavrKoga As String
    Private bVleciPlanskaC As String
    Private bFixOrgPrima As String
    Private bProdCenaVlez As String
    Private bDenaMaxRabPlak As Int32
    Private bDenaRabPlak As Int32
    Private bCRRStavrKoga As String = ""
    Private bDogBr As String
    Private bSifra_Kor As String
    Private bSamoNivel As String
    Private bDokrZbId As String
    Private bSifOper As String = ""
    Private bDefPatnikOE As String = ""
    Private bLokacijaOE As String = ""
    Private bLokacijaTipD As String = ""
    Private bWHM1Lok As String
    Private bWHM_DefLok As String
    Private bWHM1LokPrim As String
    Private bWHM_DefLokPrim As String
    Private bSMST As String
    Private bNabCKatArtBezDDV As String = ""
    Private bAltBroj As String = ""
    Private bDokrIDDrFirma As String = ""
    Private bBrojProekt As String
    Private bUsluzna As String

    Private bImaseSB As Boolean
    Private bImaseAmb As Boolean
    Private bImaseAP As Boolean
    Private bImaseDokRaspr As Boolean

    ''' <summary>
    ''' Neither reset assigns the fields from bDozvTipdok through bProvLimit, except bImaDanokTipd
    ''' and bParcZatvNar.
    ''' </summary>
    Private bDozvTipdok As String
    Private bZabrTipdok As String
    Private bOePrva As String
    Private bOeVtora As String
    Private bObrazec As String
    Private bTipObr As String
    Private bNorrelorTekCeni As String
    Private bUplDok As String
    Private bOdmaKP As String
    Private bOdmaAz As String
    Private bDaliDev As String
    Private bDaliFisc As String
    Private bDaliAnalKto As String
    Private bFixTekstKoi As String
    Private bParcZatvNar As String

    Private bDozvKta As String
    Private bAmbDali As String
    Private bImaDanokTipd As String
    Private bKolkuDokPec As String
    Private bPredlIspr As String

    Private bProvLimit As String

    ' So zatvoren nar na stavki?
    Private bOdZatvNarStav As String
    ''' <summary>
    ''' Paired with bOdZatvNarStav; DrugoReset always replaces it with a new ZatvNarStav.
    ''' </summary>
    Private bZatvNarStav As ZatvNarStav

    Private bForsNetoCTipd As String
    Private bDokCenaDevTipd As String
    Private bKom_i_Prim_Tipd As String
    Private bOstaviNabc As String
    Private bSifKupTipd As String
    Private bSifKupOrg As String
    Private bSifDokStorno As String
    Private bOsnUslProd As String
    Private bKolicUslRabat As String
    Private bRabati3 As String
    Private bLotoviOrgEd As String

    Private bPecFisc As Int32
    Private bZaokrSumaDok As Int32
    Private bZaokrStavkaDok As Int32
    Private bIznosKP As Decimal
    Private bBrojKP As String
    Private bImeTipDok As String
    Private bAnalProf As String

    ''' <summary>
    ''' These five bReal fields are Public, unlike their neighbours. DrugoReset sets them to "" and
    ''' bTrebaRealNar to False.
    ''' </summary>
    Public bRealOe As String
    Public bRealDok As String
    Public bRealBroj As String
    Public bRealNacinZatv As String
    Public bRealOper As String
    Private bTrebaRealNar As Boolean = False

    Private bNarIdZatv As Int32

    Private bDokrStat As String
    Private bSpckStat As String
    Private bPrifaten As String
    Private bNabCenaOdLanvenex As String
    Private bVleciKatProsORG As String

    Private bSSCC_Oznaka As String
    Private bSifra_Mas As String

    ''' <summary>
    ''' The p fields match the five key fields cleared by KlucReset in name and type, but KlucReset
    ''' does not touch them.
    ''' </summary>
    Private pSifra_oe As String
    Private pSifra_dok As String
    Private pBroj_dok As String
    Private pSifra_prim As String
    Private pImaDodatna As String

    Private bVoBrNal_Glk As String

    Private bAzMagStavr As String

    ''' <summary>
    ''' All eight array fields from here to the end of the class are set to Nothing by DrugoReset.
    ''' </summary>
    Private bMagStavr As BazaMagStavr.MagStavrStav()

    ' Stavki
    Private bStavr As Stavr()
    Private bNemaStavr As NemaStavr()

    Private bKatAmbStavki As KatAmbStav()
    ' Plknik stavki
    Private bPlkPromStavki As BazaPromet.PlkPromStavki()

    Private bDokRasprStavki As DokRasprStav()

    'NOVO zbog SaPromet ... lok peletizacija 08 2013
    Public bDat_Zatv_PoslPopis As Date
    ''' <summary>
    ''' These two Public dates are reset by neither method, so they keep their values from one
    ''' document to the next.
    ''' </summary>
    Public bDat_Zatv_PoslPopisPrim As Date

    ''' <summary>
    ''' Cleared to 0 only by KlucReset.
    ''' </summary>
    Private bSifra_Oe_Whm As Int32
    Private bSifra_Oe_Whm_Prim As Int32

    Private bSifraDivOE As String

    Private bBrStavr As BrStavrPolinja()
    Private bStavAkciiProd As ArtKolic()
End Class
