' Holds one record of the Naracki kind (header fields plus an array of StaNaracki line items) and
' moves it to and from SQL Server through stored procedures, filling the parameter and reader
' hooks that BazaOpstObj overrides here. The record is identified by a three-part key (Sifra_oe,
' Sifra_nar, Broj_nar), which ParamKluc sends as numbers to every keyed procedure. Setting
' Sifra_oe loads settings from BazaOrgEd, and setting Sifra_Nar loads settings from BazaTipNar
' through OdrediParamSporedTipNar; both then clear the number through SrediBroj. On load, Smesti
' fills the header from a reader and PodigniDodatno fills bStaNar through DodeliStavkiOdReader; on
' save, ParamOpst sends the header and CistoDodatnoNov writes one procedure call per item. The
' copy methods rebuild the header and items from a BazaDokr or another BazaNaracki, and
' NajdiSmestiZbirovi recomputes Toc200 from the items.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient

Public Class BazaNaracki
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised by SrediBroj, and only when it clears a number that was not already empty.
    ''' </summary>
    Public Event SmenetBroj()
    ''' <summary>
    ''' Raised after each load started by the public Podigni overload or by SebePodigni, whether or
    ''' not the load succeeded.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Used only by SledenBroj, which points it at the current Sifra_oe/Sifra_nar pair and reads
    ''' its Broj_Nar to propose the next number.
    ''' </summary>
    Private WithEvents MojBrNar As New BazaBrNar
    ''' <summary>
    ''' Prefix looked for at the start of an item's KontrSer. DodeliStavkiOdReader sets bImaseSB
    ''' when a loaded item starts with it, and DodBrs then calls sp_BrisiBrStaNarac before the items
    ''' are deleted.
    ''' </summary>
    Private Const OZN_SER_BR_STAV As String = "SB>"

#Region "======================== Polinja =============================="
    Private bPovekeObidi As Boolean = True
    Private bNarID As Int32
    ''' <summary>
    ''' The key parts are kept as text, but ParamKluc converts them with Convert.ToInt16/ToInt32.
    ''' They must therefore hold digits within those ranges whenever a keyed procedure is built; an
    ''' empty string throws FormatException there.
    ''' </summary>
    Private bSifra_oe As String
    Private bSifra_nar As String
    Private bBroj_nar As String

    ''' <summary>
    ''' Either 1 or -1, set from the type's PlusMinus in OdrediParamSporedTipNar. Each item quantity
    ''' is multiplied by it when saved, and NajdiSmestiZbirovi negates Toc200 when it is negative.
    ''' </summary>
    Private bZnak As Int32 = 1
    Private bVlIzl As String = "I"
    ''' <summary>
    ''' The fields from here to bProvLimit, together with bDefF3, bDokCenaDevTipd and bdefTekstDolu,
    ''' are copied from BazaTipNar in OdrediParamSporedTipNar. If that type is not found they keep
    ''' whatever they held before, and DrugoReset does not touch them.
    ''' </summary>
    Private bNacinZatv As String = ""
    Private bVleziCena As String = ""
    Private bVleziCenaM As String = ""
    Private bNorrelorFix As String = ""
    Private bDaliVredn As String = ""
    Private bDaliAltKolic As String = ""
    Private bDaliBO As String = ""
    Private bDaliDev As String = ""
    Private bDozvNeg As String = ""
    Private bOdiVoSifDok As String = ""
    Private bOdiVoSifDokSifZa As String = ""
    Private bObrazec As String = ""
    Private bSifGrNar As String = ""
    Private bVleziRabati As String = ""
    Private bDefF3 As String = "P"
    Private bDaliRokKontr As String
    Private bCRRNarKoga As String = ""
    Private bKontr_Boi_Dali As String = ""
    Private bFraTipdSamo As String = ""
    Private bKojaCenaTipNar As String = ""
    Private bProvLimit As String = ""
    ''' <summary>
    ''' bOeGM, bDaliZbirenMag, bDaliRokKontr, bOeDanCena, bOePrva, bOeVtora, bOsnUslProd,
    ''' bKolicUslRabat, bRabati3 and bSifraDivOE are filled by the Sifra_oe setter from BazaOrgEd.
    ''' </summary>
    Private bOeGM As String = ""
    Private bDaliZbirenMag As String
    Private bAzurTip As String = ""
    Private bNivo As String
    Private bIdentif_Br As String
    Private bOpis As String
    Private bSifra_Kup As String
    Private bSifra_pat As String
    Private bSifra_Obj As String
    Private bDatum_Dok As Date
    Private bUces As Decimal
    Private bKasa As Decimal
    Private bRok As Int32
    Private bKurs As Decimal
    Private bKojaVal As String
    ''' <summary>
    ''' Header total. NajdiSmestiZbirovi recomputes it as the sum of the item amounts, rounded to
    ''' ZaokrSumaDok and signed by bZnak.
    ''' </summary>
    Private bToc200 As Decimal
    Private bDanDokCena As String
    Private bDanMagCena As String
    Private bCenaIznos As String
    Private bTekstPosle As String
    Private bTekstPred As String
    Private bPrenesen As String
    Private bRealiziran As String
    Private bRealiz_na As Date
    Private bDokrID As Int32
    Private bSiteTros As Decimal
    Private bPrevoz As Decimal
    Private bOsiguruv As Decimal
    Private bCarina As Decimal
    Private bSpedicija As Decimal
    Private bSmena As String
    Private bKojaSmetka As String
    Private bPlakOpis As String
    Private bDat_OCek As Date
    Private bDat_Pristig As Date
    Private bDat_Utov As Date
    Private bVet_Broj As String
    Private bDat_Vet_Vazn As Date
    Private bVozilo_Kont As String
    Private bStatNar As String
    Private bStatDokNar As String
    Private bDokCenaDevTipd As String
    ''' <summary>
    ''' These four flags decide whether the matching date is saved. ParamOpst sends DBNull when a
    ''' flag is False, and Smesti sets each flag from whether its column was NULL, so the flag and
    ''' not the date value records "no date".
    ''' </summary>
    Private bDat_Ocek_Dali As Boolean
    Private bDat_Pristig_Dali As Boolean
    Private bDat_Utov_Dali As Boolean
    Private bDat_Vet_Vazn_Dali As Boolean
    ''' <summary>
    ''' Set True by DodeliStavkiOdReader when any loaded item's KontrSer starts with
    ''' OZN_SER_BR_STAV. The reader never sets it back to False; DrugoReset does.
    ''' </summary>
    Private bImaseSB As Boolean
    Private bOsnUslProd As String
    Private bKolicUslRabat As String
    Private bRabati3 As String
    ''' <summary>
    ''' Audit values read by Smesti. They are not sent by ParamOpst, and only bSifOper is exposed
    ''' (SifraOper).
    ''' </summary>
    Private bDatVnes As Date = Date.Today
    Private bDatIzm As Date = Date.Today
    Private bSifOper As String = ""
    Private bSifOpiz As String = ""
    Private bSifraPrev As String = ""
    Private bOeDanCena As String
    Private bKod_Danok As String
    Private bOePrva As String
    Private bOeVtora As String
    

    'Kluc za podigni:
    Private pSifra_oe As String
    ''' <summary>
    ''' The key requested through the public Podigni overload. ParamKluc_OdParam sends these instead
    ''' of the b-fields when ParamPodigni is called with SebePodigni False.
    ''' </summary>
    Private pSifra_dok As String
    Private pBroj_dok As String

    ''' <summary>
    ''' The line items. Nothing means "no items" for every writer here, while a load that returns no
    ''' rows leaves an empty array instead.
    ''' </summary>
    Private bStaNar() As StaNaracki

    'Default vrednosti:
    Private bDefDatNarPlusDena As Int32 = 0
    Private bBrojProekt As String
    Private bSifra_Za_Org As String
    Private bSifra_Za_Dok As String
    Private bSifra_Za_Prim As String
    Private bDat_Isporaka As Date
    ''' <summary>
    ''' Rounding digits for the header total and for each item amount. DrugoReset and
    ''' OdrediParamSporedTipNar both reload them from TekParam.ZaokrFra and TekParam.ZaokrStavka.
    ''' </summary>
    Private bZaokrSumaNar As Int32
    Private bZaokrStavkaNar As Int32

    Private bNarIDOtkaz As String
    Private bNarOtkazSifNar As String
    Private bPodigPodrStaNar As String = ""

    Private bdefTekstDolu As String = ""

    Private bSifraDivOE As String = ""
#End Region

#Region "======================== Osnovni =============================="
    ''' <summary>
    ''' Fixed internal name of this record kind, returned to the base class.
    ''' </summary>
    Public Overrides Function InternoIme() As String
        Return "Naracki"
    End Function

    ''' <summary>
    ''' Clears the three key parts. It also resets PovekeObidi to True and clears the type's
    ''' DokCenaDev copy.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bSifra_nar = ""
        bBroj_nar = ""
        bPovekeObidi = True
        bDokCenaDevTipd = ""
    End Sub

    ''' <summary>
    ''' Only the Sifra_oe part of the key can be stored from a single code; the type and number stay
    ''' as they are.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_oe = Sifra
    End Sub

    ''' <summary>
    ''' Returns the non-key header fields to defaults and drops the items (bStaNar = Nothing). Type-
    ''' and OE-derived settings, bDanDokCena/bDanMagCena and bDefDatNarPlusDena are not reset here.
    ''' StatNar starts as "N" and Kurs as 1, and the rounding digits are reloaded from TekParam.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bNarID = 0
        bIdentif_Br = ""
        bOpis = ""
        bSifra_Kup = ""
        bSifra_Obj = ""
        ' AddDays takes a Double, hence the CDbl. A DefDatNarPlusDena of 0 simply gives today.
        bDatum_Dok = Date.Today.AddDays(CDbl(bDefDatNarPlusDena))
        bUces = 0
        bKasa = 0
        bRok = 0
        bSifra_pat = ""
        bKojaSmetka = ""
        bKurs = 1
        bKojaVal = ""
        bToc200 = 0
        bNivo = ""
        bSiteTros = 0
        bPrevoz = 0
        bOsiguruv = 0
        bCarina = 0
        bSpedicija = 0
        bSmena = ""
        bSifraPrev = ""
        bCenaIznos = ""
        bTekstPosle = ""
        bTekstPred = ""
        bRealiziran = ""
        bRealiz_na = Date.Today
        bDokrID = 0
        bAzurTip = ""
        bImaseSB = False
        bPrenesen = ""
        bPovekeObidi = True
        bKod_Danok = ""
        bPlakOpis = ""
        bDat_OCek = Date.Today
        bDat_Pristig = Date.Today
        bDat_Utov = Date.Today
        bVet_Broj = ""
        bDat_Vet_Vazn = Date.Today
        bVozilo_Kont = ""
        bDat_Ocek_Dali = False
        bDat_Pristig_Dali = False
        bDat_Utov_Dali = False
        bDat_Vet_Vazn_Dali = False
        bStatNar = "N"
        bStatDokNar = ""
        bStaNar = Nothing
        bNarIDOtkaz = ""
        bNarOtkazSifNar = ""
        bBrojProekt = ""
        bSifra_Za_Org = ""
        bSifra_Za_Dok = ""
        bSifra_Za_Prim = ""
        bDat_Isporaka = Date.Today
        bZaokrSumaNar = TekParam.ZaokrFra
        bZaokrStavkaNar = TekParam.ZaokrStavka
        bSifraDivOE = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
    End Sub
#End Region

#Region "======================== SqlKomandi =============================="
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniNaracki"
            ' The same command object is reused across calls, so old parameters must be removed
            ' before the key is added.
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNaracki"
            ParamOpst(MojCmd, True, False, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniNaracki"
            ParamOpst(MojCmd, False, True, False)
        End With
    End Sub

    ''' <summary>
    ''' Delete of the header, keyed only by the three key parts.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiNaracki"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, _
                        ByVal DaliDokrId As Boolean, _
                        ByVal DaliIzm As Boolean, _
                        ByVal DaliMozePovekeObidi As Boolean)

        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@identif_br", bIdentif_Br))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_obj", IIf(bSifra_Obj = "", DBNull.Value, Konv.TxtVoInt(bSifra_Obj))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_nar", bDatum_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Uces", bUces))
            .Parameters.Add(New SqlClient.SqlParameter("@Kasa", bKasa))
            .Parameters.Add(New SqlClient.SqlParameter("@rok", bRok))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(bSifra_pat = "", DBNull.Value, bSifra_pat)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", IIf(bKojaVal = "", DBNull.Value, bKojaVal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Toc200", bToc200))
            .Parameters.Add(New SqlClient.SqlParameter("@Dandokcena", bDanDokCena))
            .Parameters.Add(New SqlClient.SqlParameter("@DanMagCena", bDanMagCena))
            .Parameters.Add(New SqlClient.SqlParameter("@CenaIznos", bCenaIznos))
            .Parameters.Add(New SqlClient.SqlParameter("@tekstposle", bTekstPosle))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", IIf(bNivo = "", DBNull.Value, bNivo)))
            .Parameters.Add(New SqlClient.SqlParameter("@SiteTros", bSiteTros))
            .Parameters.Add(New SqlClient.SqlParameter("@Prevoz", bPrevoz))
            .Parameters.Add(New SqlClient.SqlParameter("@Osiguruv", bOsiguruv))
            .Parameters.Add(New SqlClient.SqlParameter("@Carina", bCarina))
            .Parameters.Add(New SqlClient.SqlParameter("@Spedicija", bSpedicija))
            .Parameters.Add(New SqlClient.SqlParameter("@Smena", bSmena))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaSmetka", bKojaSmetka))
            ' Only updates carry this marker; ParamNov passes DaliIzm False.
            If DaliIzm Then
                .Parameters.Add(New SqlClient.SqlParameter("@IzmenetPoslePec", "D"))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@PlakOpis", bPlakOpis))
            ' Each optional date is sent only when its Dali flag is set; otherwise DBNull is sent,
            ' whatever date the field holds.
            If bDat_Ocek_Dali Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Ocek", bDat_OCek))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Ocek", DBNull.Value))
            End If
            If bDat_Pristig_Dali Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pristig", bDat_Pristig))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pristig", DBNull.Value))
            End If
            If bDat_Utov_Dali Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Utov", bDat_Utov))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Utov", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Vet_Broj", bVet_Broj))
            If bDat_Vet_Vazn_Dali Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Vet_Vazn", bDat_Vet_Vazn))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Vet_Vazn", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Vozilo_Kont", bVozilo_Kont))
            .Parameters.Add(New SqlClient.SqlParameter("@Stat_Nar", bStatNar))
            ' Omitted rather than sent as NULL when there is no project number.
            If bBrojProekt <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt", bBrojProekt))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@TekstPred", bTekstPred))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", IIf(bSifraPrev = "", DBNull.Value, bSifraPrev)))
            ' Insert-only outputs. @Maxobidi = 1 is added when DaliMozePovekeObidi is False, or
            ' when it is True but PovekeObidi is False. With ParamNov passing True, PovekeObidi =
            ' False adds it and True leaves it out.
            If DaliDokrId Then
                If Not DaliMozePovekeObidi Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Maxobidi", 1))
                ElseIf Not bPovekeObidi Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Maxobidi", 1))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@narid", SqlDbType.Int))
                ' The procedure fills this output; SmestiID reads it into bNarID after execution.
                .Parameters.Item("@narid").Direction = ParameterDirection.Output
                ' @Broj_nar was added as input by ParamKluc above, so this line must come after
                ' it. Making it InputOutput lets the procedure return the number it actually used,
                ' which SmestiID copies back into bBroj_nar.
                .Parameters.Item("@Broj_nar").Direction = ParameterDirection.InputOutput
            End If
        End With
    End Sub

    Protected Overrides Sub SmestiID(ByVal NovCmd As System.Data.SqlClient.SqlCommand, _
                                     ByVal ParalDok As Boolean)
        bNarID = CInt(NovCmd.Parameters.Item("@narid").Value)
        bBroj_nar = Convert.ToString(NovCmd.Parameters.Item("@Broj_nar").Value)
    End Sub

    ''' <summary>
    ''' Writes each item with sp_ZacuvajStaNaracki: the key, the header's bNarID and the item's
    ''' fields, executing once per element. With no items (Nothing) it makes no calls and returns
    ''' True. Otherwise it returns True once the loop finishes, and any procedure exception
    ''' propagates to the caller.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bStaNar Is Nothing Then
            Return True
        End If
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStaNar)
                .CommandText = "sp_ZacuvajStaNaracki"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@RBr", bStaNar(i).STRBr))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bStaNar(i).STSifra_Art))
                ' Items are held with positive quantities (DodeliStavkiOdReader takes Abs), and
                ' the sign is applied here. For example, STKolic 5 with bZnak -1 is sent as -5.
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bZnak * bStaNar(i).STKolic))
                .Parameters.Add(New SqlClient.SqlParameter("@DokCena", bStaNar(i).STDokCena))
                .Parameters.Add(New SqlClient.SqlParameter("@MagCena", bStaNar(i).STMagCena))
                .Parameters.Add(New SqlClient.SqlParameter("@POsn", bStaNar(i).STPOsn))
                .Parameters.Add(New SqlClient.SqlParameter("@PTar", bStaNar(i).STPTar))
                .Parameters.Add(New SqlClient.SqlParameter("@Uces", bStaNar(i).STUces))
                .Parameters.Add(New SqlClient.SqlParameter("@DanDokCena", bStaNar(i).STDanDokCena))
                .Parameters.Add(New SqlClient.SqlParameter("@DanMagCena", bStaNar(i).STDanMagCena))
                .Parameters.Add(New SqlClient.SqlParameter("@CenaIznos", bStaNar(i).STCenaIznos))
                .Parameters.Add(New SqlClient.SqlParameter("@ImeMat", bStaNar(i).STImeMat))
                .Parameters.Add(New SqlClient.SqlParameter("@EdMera", bStaNar(i).STEdMera))
                .Parameters.Add(New SqlClient.SqlParameter("@Narid", bNarID))
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", bStaNar(i).STLokacija))
                .Parameters.Add(New SqlClient.SqlParameter("@Kutija_Br", bStaNar(i).STKutijaBr))
                .Parameters.Add(New SqlClient.SqlParameter("@Paketi", bStaNar(i).STPaketi))
                If bStaNar(i).STNarIdOdNar = 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@NaridOdNar", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@NaridOdNar", bStaNar(i).STNarIdOdNar))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@CarProc", bStaNar(i).STCarProc))
                .Parameters.Add(New SqlClient.SqlParameter("@DrugiTros", bStaNar(i).STDrugiTros))
                ' Price figures are rounded to 6 decimals before sending.
                .Parameters.Add(New SqlClient.SqlParameter("@SrednaNabc", Math.Round(bStaNar(i).STSrednaNabC, 6)))
                .Parameters.Add(New SqlClient.SqlParameter("@TekProdC", Math.Round(bStaNar(i).STTekProdC, 6)))
                If bStaNar(i).STPrifPredlog = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PrifPredlog", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@PrifPredlog", bStaNar(i).STPrifPredlog))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@TekNabC", Math.Round(bStaNar(i).STTekNabC, 6)))
                .Parameters.Add(New SqlClient.SqlParameter("@DokNabC", Math.Round(bStaNar(i).STDokNabC, 6)))
                If bStaNar(i).STKontrSer.Trim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", bStaNar(i).STKontrSer.Trim))
                End If
                ' Percentages go to the database as whole hundredths in an Int16: 12.5 becomes
                ' 1250. Convert.ToInt16 rounds to the nearest integer, with ties to even, so
                ' 12.345 gives 1234. A value above 327.67 overflows and throws.
                .Parameters.Add(New SqlClient.SqlParameter("@UcesOsn", Convert.ToInt16(bStaNar(i).STUcesOsn * 100)))
                .Parameters.Add(New SqlClient.SqlParameter("@UcesKol", Convert.ToInt16(bStaNar(i).STUcesKol * 100)))
                .Parameters.Add(New SqlClient.SqlParameter("@UcesDod", Convert.ToInt16(bStaNar(i).STUcesDod * 100)))
                .Parameters.Add(New SqlClient.SqlParameter("@Alt_Kolic", bStaNar(i).STAlt_Kolic))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_BO", bStaNar(i).STKolic_BO))
                .Parameters.Add(New SqlClient.SqlParameter("@KolicOdZal", bStaNar(i).STKolicOdZal))
                ' A missing CRR code is normalized to "" in the stored item itself before Trim is
                ' called on it. A blank code is then sent as DBNull and any other value as an
                ' integer through Konv.ObjVoInt.
                If bStaNar(i).STCrr Is Nothing Then
                    bStaNar(i).STCrr = ""
                End If
                If bStaNar(i).STCrr.Trim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_CRR", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_CRR", Konv.ObjVoInt(bStaNar(i).STCrr)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", IIf(bStaNar(i).STSifBoja = "", DBNull.Value, bStaNar(i).STSifBoja)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Velic", IIf(bStaNar(i).STSifVelic = "", DBNull.Value, bStaNar(i).STSifVelic)))
                ' When STSifra_KatStatus is Nothing the parameter is not added at all; an empty
                ' string is sent as DBNull.
                If Not bStaNar(i).STSifra_KatStatus Is Nothing Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatStatus", IIf(bStaNar(i).STSifra_KatStatus = "", DBNull.Value, bStaNar(i).STSifra_KatStatus.Trim)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Dekl", IIf(bStaNar(i).STOzn_Dekl = "", DBNull.Value, bStaNar(i).STOzn_Dekl)))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    Private Function ZacuvajStaNaracReal(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        If bStaNar Is Nothing Then
            Return True
        End If
        If TekParam.AzStaNaracReal <> "D" OrElse bNarIDOtkaz = "" Then
            Return True
        End If
        With MojCmd
            ' The procedure name is the same for all items, so it is set once. Only the parameters
            ' are rebuilt on each pass.
            .CommandText = "sp_ZacuvajStaNaracReal"
            For i = 0 To UBound(bStaNar)
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", bNarIDOtkaz))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bStaNar(i).STSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bStaNar(i).STKolic))
                ' Converted so that the parameter value is a Decimal zero rather than an Integer.
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_BO", Convert.ToDecimal(0)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", bNarOtkazSifNar))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Real", bDatum_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis_Real", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Real", ""))
                .Parameters.Add(New SqlClient.SqlParameter("@NarIDOtkaz", bNarID))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Insert path for the items: write the items, and only if that returned True, write the
    ''' realization rows. The realization result does not affect the return value. DodatnoIzm also
    ''' routes through here, so an update writes the current bStaNar array again.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim RetVal As Boolean = CistoDodatnoNov(MojCmd)
        If RetVal Then
            ZacuvajStaNaracReal(MojCmd)
        End If
        Return RetVal
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim RetVal As Boolean = False
        If bImaseSB Then 'Za da gi vrati brojevite nazad
            BrisiImaseSB(MojCmd, ParalDok)
        End If

        BrisiStaNaracReal(MojCmd)

        Try
            With MojCmd
                .CommandText = "sp_BrisiStaNarac"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' CInt of a DBNull output throws; the Catch below then leaves RetVal False.
                Dim Greska As Int32 = CInt(.Parameters.Item("@Greska").Value)
                If Greska = 0 Then
                    RetVal = True
                Else
                    RetVal = False 'Trb. da ima nekoja greska!!!
                End If
            End With
        Catch ex As Exception
        End Try
        Return RetVal
    End Function

    Protected Function BrisiStaNaracReal(ByVal mojCmd As SqlClient.SqlCommand) As Boolean
        Dim RetVal As Boolean = False
        Try
            With mojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiStaNaracRealPoNarIDOtkaz"
                .Parameters.Add(New SqlClient.SqlParameter("@NarIdOtkaz", bNarID))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                Dim Greska As Int32 = CInt(.Parameters.Item("@Greska").Value)
                If Greska = 0 Then
                    RetVal = True
                Else
                    RetVal = False 'Trb. da ima nekoja greska!!!
                End If
            End With
        Catch ex As Exception
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Runs sp_BrisiStaPozic by key. There is no error output, so it returns True whenever the call
    ''' does not throw.
    ''' </summary>
    Protected Function BrisiStaPozic(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim RetVal As Boolean = False
        Try
            With MojCmd
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .CommandText = "sp_BrisiStaPozic"
                .ExecuteNonQuery()
                RetVal = True
            End With
        Catch ex As Exception
        End Try
        Return RetVal
    End Function

    Protected Function BrisiImaseSB(ByVal MojCmd As SqlClient.SqlCommand, _
                                    ByVal ParalDok As Boolean) As Boolean

        Dim RetVal As Boolean = False
        Try
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiBrStaNarac"
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", bNarID))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                Dim Greska As Int32 = CInt(.Parameters.Item("@Greska").Value)
                If Greska = 0 Then
                    RetVal = True
                Else
                    RetVal = False 'Trb. da ima nekoja greska!!!
                End If
            End With
        Catch ex As Exception
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Position rows are removed through BrisiStaPozic as the first extra delete step.
    ''' </summary>
    Protected Overrides Function BrisiExtraDodatnoNajprvo(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return BrisiStaPozic(MojCmd)
    End Function

    ''' <summary>
    ''' Both delete hooks use the same DodBrs cleanup.
    ''' </summary>
    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    ''' <summary>
    ''' An update writes items and realization rows exactly as an insert does.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    ''' <summary>
    ''' Adds the key from the record's own fields. For example "05" is sent as 5. Non-numeric text
    ''' throws FormatException, and a Sifra_oe or Sifra_nar above 32767 throws OverflowException.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nar", Convert.ToInt16(bSifra_nar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_nar", Convert.ToInt32(bBroj_nar)))
        End With
    End Sub

    ''' <summary>
    ''' Same conversions as ParamKluc, but taken from the key remembered by the public Podigni
    ''' overload.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nar", Convert.ToInt16(pSifra_dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_nar", Convert.ToInt32(pBroj_dok)))
        End With
    End Sub

    ''' <summary>
    ''' Loads the items on the given connection with a fresh command. It requires bNarID &gt; 0,
    ''' which Smesti sets from the header row, so it must run after the header load. Problems are
    ''' reported to the user with message boxes instead of being thrown, and the reader is closed on
    ''' the error path.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim mojCmd As New SqlClient.SqlCommand
        Dim mojRead As SqlClient.SqlDataReader = Nothing
        Dim RetVal As Boolean

        Try
            If bNarID <= 0 Then
                MsgBox("Greska -- bNarID")
                Exit Sub
            End If

            With mojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniStaNarac"
                .Parameters.Clear()
                ParamKluc(mojCmd)
                If bPodigPodrStaNar <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", bPodigPodrStaNar))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.Output
                ' DodeliStavkiOdReader consumes every row and rebuilds bStaNar from scratch.
                mojRead = mojCmd.ExecuteReader()
                Me.DodeliStavkiOdReader(mojRead)
                ' Output parameters of a command run with ExecuteReader are only filled after the
                ' reader is closed, so the close must come before @Greska is read.
                mojRead.Close()
                Dim Greska As Int32 = Konv.ObjVoInt(mojCmd.Parameters.Item("@Greska").Value)
                If Greska <> 0 Then
                    MsgBox("Greska - Dodaj STANARAC")
                    Exit Sub
                End If
            End With
        Catch ex As Exception
            RetVal = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not mojRead Is Nothing AndAlso Not mojRead.IsClosed Then
                mojRead.Close()
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Validation before saving: it fails with "Nedefiniran" while the state is
    ''' SostDataObj.Nedefiniran and otherwise passes. Failure messages are prefixed with the two
    ''' resource strings.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
                                    ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim pTmp As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim aTmp As String = modPrv.resTek.GetStrRob("pole")

        Dim GreskaTekst As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If GreskaTekst <> "" Then
            NasaGreska.Poraka = pTmp & aTmp & GreskaTekst
            Return False
        End If

        Return True
    End Function

#Region "======================== DodeliStavkiOdReader =============================="
    ''' <summary>
    ''' Each row grows the array by one with ReDim Preserve, so STRBr is renumbered 1..n in reader
    ''' order rather than taken from the database. Columns read through CDec/CInt (kolic, dokcena,
    ''' magcena, posn, uces, StaNarID) throw on NULL, while columns read through Konv.ObjVo*
    ''' tolerate it.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlClient.SqlDataReader)
        'Ova proc. ja polni toj niz, So stavki od mojRead

        Dim IntTekRed As Int32 = -1
        ' An empty array, not Nothing, so a load with no rows still leaves a valid zero-length
        ' bStaNar.
        ReDim bStaNar(-1)
        Do While sqlRead.Read = True
            IntTekRed = IntTekRed + 1
            ReDim Preserve bStaNar(IntTekRed)

            With bStaNar(IntTekRed)
                Dim pTmp As String

                .STRBr = IntTekRed + 1
                pTmp = sqlRead.Item("sifra_art").ToString
                .STSifra_Art = sqlRead.Item("sifra_art").ToString
                ' The stored sign is dropped here and reapplied from bZnak when saving. For
                ' example, a stored -5 becomes 5 and is written back as -5 when bZnak is -1.
                .STKolic = Math.Abs(CDec(sqlRead.Item("kolic")))
                .STDokCena = CDec(sqlRead.Item("dokcena"))
                .STMagCena = CDec(sqlRead.Item("magcena"))
                .STPOsn = CDec(sqlRead.Item("posn"))
                ' The transferred rate starts equal to the base rate. IznosRed uses STPOsnPren for
                ' the document side and STPOsn for the warehouse side.
                .STPOsnPren = CDec(sqlRead.Item("posn"))
                .STPTar = sqlRead.Item("ptar").ToString
                .STUces = CDec(sqlRead.Item("uces"))
                .STDanDokCena = sqlRead.Item("dandokcena").ToString
                .STDanMagCena = sqlRead.Item("danmagcena").ToString
                .STCenaIznos = sqlRead.Item("cenaiznos").ToString
                .STImeMat = sqlRead.Item("imemat").ToString
                .STEdMera = sqlRead.Item("edmera").ToString

                .STNarIdOdNar = Konv.ObjVoInt(sqlRead.Item("naridodnar"))
                .STLokacija = Konv.ObjVoStr(sqlRead.Item("lokacija"))
                .STKutijaBr = Konv.ObjVoStr(sqlRead.Item("kutija_br"))
                .STPaketi = Konv.ObjVoDec(sqlRead.Item("paketi"))
                .STCarProc = Konv.ObjVoDec(sqlRead.Item("CarProc"))
                .STDrugiTros = Konv.ObjVoDec(sqlRead.Item("DrugiTros"))
                .STSrednaNabC = Konv.ObjVoDec(sqlRead.Item("SrednaNabC"))
                .STTekProdC = Konv.ObjVoDec(sqlRead.Item("TekProdC"))
                .STPrifPredlog = Konv.ObjVoStr(sqlRead.Item("PrifPredlog"))
                .STTekProsC = Konv.ObjVoDec(sqlRead.Item("NNabcena"))
                .STTekKolic = Konv.ObjVoDec(sqlRead.Item("TekSostojba"))
                .STMarzaGol = Konv.ObjVoDec(sqlRead.Item("Marza_Gol"))
                .STMarzaMal = Konv.ObjVoDec(sqlRead.Item("Marza_Mal"))
                .STTekNabC = Konv.ObjVoDec(sqlRead.Item("TekNabC"))
                .STDokNabC = Konv.ObjVoDec(sqlRead.Item("DokNabC"))
                .STKatDogCena = Konv.ObjVoDec(sqlRead.Item("dogcena"))
                ' When TekProdC is zero, the item falls back to the column read as dogcena.
                If .STTekProdC = 0 Then
                    .STTekProdC = Konv.ObjVoDec(sqlRead.Item("DogCena"))
                End If

                .StStaNarID = CInt(sqlRead.Item("StaNarID"))
                .StRealiziran = Konv.ObjVoStr(sqlRead.Item("Realiziran"))
                .StRealKolic = Konv.ObjVoDec(sqlRead.Item("Realiz_Kolic"))
                .STKontrSer = Konv.ObjVoStr(sqlRead.Item("KontrSer"))
                ' A single matching item is enough to make DodBrs call sp_BrisiBrStaNarac on
                ' delete.
                If .STKontrSer.StartsWith(OZN_SER_BR_STAV) Then
                    bImaseSB = True
                End If
                ' Stored hundredths are turned back into percentages, the reverse of
                ' CistoDodatnoNov. For example 1250 / 100 gives 12.5.
                .STUcesOsn = CDec(Konv.ObjVoInt(sqlRead.Item("UcesOsn")) / 100)
                .STUcesKol = CDec(Konv.ObjVoInt(sqlRead.Item("UcesKol")) / 100)
                .STUcesDod = CDec(Konv.ObjVoInt(sqlRead.Item("UcesDod")) / 100)
                .STAlt_Kolic = Konv.ObjVoDec(sqlRead.Item("Alt_Kolic"))
                .STKolic_BO = Konv.ObjVoDec(sqlRead.Item("Kolic_BO"))
                .STRealFlag_KBO = Konv.ObjVoStr(sqlRead.Item("RealFlag_KBO"))
                .STKolicOdZal = Konv.ObjVoDec(sqlRead.Item("KolicOdZal"))
                .STCrr = Konv.ObjVoStr(sqlRead.Item("Sifra_CRR"))

                .STImeArt = sqlRead.Item("imeart").ToString
                .STSEdmera = sqlRead.Item("sedmera").ToString
                .STSMatUsl = sqlRead.Item("smatusl").ToString

                .STTezina = Konv.ObjVoDec(sqlRead.Item("tezina"))
                .STSifBoja = Konv.ObjVoStr(sqlRead.Item("Sifra_Boja"))
                .STImeBoja = Konv.ObjVoStr(sqlRead.Item("ImeBoja"))
                .STSifVelic = Konv.ObjVoStr(sqlRead.Item("Sifra_Velic"))
                .StImeVelic = Konv.ObjVoStr(sqlRead.Item("ImeVelic"))
                .STSifra_KatStatus = Konv.ObjVoStr(sqlRead.Item("Sifra_KatStatus"))
                .STNarLokac = Konv.ObjVoStr(sqlRead.Item("NarLokac"))
                .STOzn_Dekl = Konv.ObjVoStr(sqlRead.Item("Ozn_Dekl"))

                .STBarKod = Konv.ObjVoStr(sqlRead.Item("BarKod")).Trim
                .STNekojPodat = Konv.ObjVoStr(sqlRead.Item("Alt_Sifra")).Trim


            End With
        Loop
    End Sub

    ''' <summary>
    ''' Fills the header from the current reader row. The key is restored (trimmed) only when
    ''' DaliSifra is set. Any exception is shown in a message box and swallowed, so the fields after
    ''' the failing column keep their previous values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                'Kluc:
                bSifra_oe = Convert.ToString(sqlRead.Item("Sifra_oe")).Trim
                bSifra_nar = Convert.ToString(sqlRead.Item("Sifra_nar")).Trim
                bBroj_nar = Convert.ToString(sqlRead.Item("Broj_nar")).Trim
            End If

            'Ostanati:
            bNarID = CInt(sqlRead.Item("narid"))
            bIdentif_Br = Convert.ToString(sqlRead.Item("identif_br"))
            bSifra_Kup = Konv.ObjVoStr(sqlRead.Item("Sifra_Kup"))
            bSifra_Obj = Konv.ObjVoStr(sqlRead.Item("Sifra_Obj"))
            bDatum_Dok = CDate(sqlRead.Item("Datum_nar"))
            bUces = CDec(sqlRead.Item("Uces"))
            bRok = CInt(sqlRead.Item("rok"))
            bSifra_pat = Konv.ObjVoStr(sqlRead.Item("sifra_pat"))
            bKurs = Konv.ObjVoDec(sqlRead.Item("Kurs"))
            bKojaVal = Konv.ObjVoStr(sqlRead.Item("KojaVal"))
            bKasa = Konv.ObjVoDec(sqlRead.Item("Kasa"))
            bToc200 = CDec(sqlRead.Item("Toc200"))
            bDanDokCena = Convert.ToString(sqlRead.Item("Dandokcena"))
            bDanMagCena = Convert.ToString(sqlRead.Item("DanMagCena"))
            bCenaIznos = Convert.ToString(sqlRead.Item("CenaIznos"))
            bTekstPosle = Konv.ObjVoStr(sqlRead.Item("tekstposle"))
            bSiteTros = Konv.ObjVoDec(sqlRead.Item("SiteTros"))
            bPrevoz = Konv.ObjVoDec(sqlRead.Item("Prevoz"))
            bOsiguruv = Konv.ObjVoDec(sqlRead.Item("Osiguruv"))
            bCarina = Konv.ObjVoDec(sqlRead.Item("Carina"))
            bSpedicija = Konv.ObjVoDec(sqlRead.Item("Spedicija"))
            bSmena = Konv.ObjVoStr(sqlRead.Item("Smena"))
            bKojaSmetka = Konv.ObjVoStr(sqlRead.Item("kojasmetka"))
            bNivo = Konv.ObjVoStr(sqlRead.Item("Sifra_Nivo"))
            bRealiz_na = Konv.ObjVoDate(sqlRead.Item("Realiz_Na"))
            bRealiziran = Konv.ObjVoStr(sqlRead.Item("Realiziran"))
            bDokrID = Konv.ObjVoInt(sqlRead.Item("DokrID"))
            bPrenesen = Konv.ObjVoStr(sqlRead.Item("prenesen"))
            bDatVnes = Konv.ObjVoDate(sqlRead.Item("datum_vnes"))
            bDatIzm = Konv.ObjVoDate(sqlRead.Item("datum_izm"))
            bSifOper = Konv.ObjVoStr(sqlRead.Item("sifra_oper"))
            bSifOpiz = Konv.ObjVoStr(sqlRead.Item("sifra_opiz"))
            bPlakOpis = Konv.ObjVoStr(sqlRead.Item("PlakOpis"))

            ' For each optional date, the Dali flag records whether the column was NULL, and the
            ' date field is still assigned through Konv.ObjVoDate. ParamOpst looks at the flag,
            ' not the date, when saving.
            Dim pTmp As Object
            pTmp = sqlRead.Item("Dat_Ocek")
            If pTmp Is DBNull.Value Then
                bDat_Ocek_Dali = False
            Else
                bDat_Ocek_Dali = True
            End If
            bDat_OCek = Konv.ObjVoDate(pTmp)

            pTmp = sqlRead.Item("Dat_Pristig")
            If pTmp Is DBNull.Value Then
                bDat_Pristig_Dali = False
            Else
                bDat_Pristig_Dali = True
            End If
            bDat_Pristig = Konv.ObjVoDate(pTmp)

            pTmp = sqlRead.Item("Dat_Utov")
            If pTmp Is DBNull.Value Then
                bDat_Utov_Dali = False
            Else
                bDat_Utov_Dali = True
            End If
            bDat_Utov = Konv.ObjVoDate(pTmp)

            bVet_Broj = Konv.ObjVoStr(sqlRead.Item("Vet_Broj"))

            pTmp = sqlRead.Item("Dat_Vet_Vazn")
            If pTmp Is DBNull.Value Then
                bDat_Vet_Vazn_Dali = False
            Else
                bDat_Vet_Vazn_Dali = True
            End If
            bDat_Vet_Vazn = Konv.ObjVoDate(pTmp)

            bVozilo_Kont = Konv.ObjVoStr(sqlRead.Item("Vozilo_Kont"))
            bStatNar = Konv.ObjVoStr(sqlRead.Item("Stat_Nar"))
            bStatDokNar = Konv.ObjVoStr(sqlRead.Item("Stat_Dok_Nar"))
            bBrojProekt = Konv.ObjVoStr(sqlRead.Item("Broj_Proekt"))
            bSifraPrev = Konv.ObjVoStr(sqlRead.Item("Sifra_Prev"))
            bSifra_Za_Org = Konv.ObjVoStr(sqlRead.Item("Sifra_Za_Org"))
            bSifra_Za_Dok = Konv.ObjVoStr(sqlRead.Item("Sifra_Za_Dok"))
            bSifra_Za_Prim = Konv.ObjVoStr(sqlRead.Item("Sifra_Za_Prim"))
            bDat_Isporaka = Konv.ObjVoDate(sqlRead.Item("Dat_Isporaka"))
            bTekstPred = Konv.ObjVoStr(sqlRead.Item("TekstPred"))

        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

#End Region

#Region "======================== KopirajOdDrug( Dokr/Nar )Obj =============================="

    ''' <summary>
    ''' Takes header data from a BazaDokr in independent groups chosen by the flags, writing the
    ''' fields directly so the setters (and their ObrabCepnat calls) are bypassed. CenaIznos,
    ''' TekstPosle and TekstPred are always cleared, whatever the flags. Items are rebuilt only when
    ''' DaliStavki is set.
    ''' </summary>
    Public Sub KopirajOdDokr(ByVal DrugObj As BazaDokr, _
                             ByVal DaliStavki As Boolean, _
                             ByVal DaliIdentif As Boolean, _
                             ByVal DaliKomint As Boolean, _
                             ByVal DaliZbirni As Boolean, _
                             ByVal DaliDan As Boolean, _
                             ByVal DaliUslugi As Boolean, _
                             ByVal DaliPrevzRabatStavki As Boolean)
        If DaliIdentif Then
            bIdentif_Br = DrugObj.Identif_Br
        End If
        If DaliKomint Then
            bOpis = DrugObj.Opis
            bSifra_Kup = DrugObj.Sifra_Kup
            bSifra_Obj = DrugObj.Sifra_Obj
            bDatum_Dok = DrugObj.Datum_dok
            bUces = DrugObj.Uces
            bKasa = DrugObj.Kasa
            bRok = DrugObj.Rok
            bNivo = DrugObj.Sifra_Nivo
            bSifra_pat = DrugObj.Sifra_Pat
            bKojaSmetka = DrugObj.KojaSmetka
            bKurs = DrugObj.Kurs
            bKojaVal = DrugObj.KojaVal
            bBrojProekt = DrugObj.Broj_Proekt
        End If
        If DaliZbirni Then
            bToc200 = DrugObj.Toc200
        End If
        If DaliDan Then
            bDanDokCena = DrugObj.DanDokCena
            bDanMagCena = DrugObj.DanMagCena
        End If

        bCenaIznos = ""
        bTekstPosle = ""
        bTekstPred = ""
        If DaliStavki Then
            Me.KopirajStavkiDokr(DrugObj, DaliUslugi, DaliPrevzRabatStavki)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds bStaNar from the source items. AndAlso binds tighter than OrElse, so an item is
    ''' taken when it is not a service, or when DaliUslugi is set and TekParam.KopirajUslStavki is
    ''' "D". Items with zero quantity are skipped. Example: four items, one service excluded and one
    ''' with quantity 0, gives two items numbered 1 and 2.
    ''' </summary>
    Private Sub KopirajStavkiDokr(ByVal DrugObj As BazaDokr, _
                                  ByVal DaliUslugi As Boolean, _
                                  ByVal DaliPrevzRabatStavki As Boolean)
        If DrugObj.Stavki Is Nothing Then
            bStaNar = Nothing
            Exit Sub
        End If
        ' Sized for every source item first, then trimmed to the count actually copied at the end.
        ReDim bStaNar(UBound(DrugObj.Stavki))
        Dim bStavka As Stavr

        Dim j As Integer = 0
        For i As Integer = 0 To UBound(DrugObj.Stavki)
            bStavka = DrugObj.Stavki(i)
            ' DaliUsluga loads an article from the database, and thanks to OrElse it only runs
            ' when the left side is False.
            If DaliUslugi AndAlso TekParam.KopirajUslStavki = "D" OrElse Not DaliUsluga(bStavka.STSifra_Art) Then
                If bStavka.STKolic = 0 Then
                Else
                    j = j + 1
                    Dim k As Int32 = j - 1
                    bStaNar(k).STRBr = j
                    bStaNar(k).STSifra_Art = bStavka.STSifra_Art
                    bStaNar(k).STKolic = bStavka.STKolic
                    ' Copied items are always marked with both price flags set to "D", whatever
                    ' the source held.
                    bStaNar(k).STDanDokCena = "D"
                    bStaNar(k).STDanMagCena = "D"

                    bStaNar(k).STDokCena = bStavka.STDokCena
                    bStaNar(k).STMagCena = bStavka.STMagCena
                    bStaNar(k).STPOsn = bStavka.STPOsn
                    bStaNar(k).STPOsnPren = bStavka.STPOsnPren
                    bStaNar(k).STPTar = bStavka.STPTar
                    ' Without DaliPrevzRabatStavki, all four discount percentages start at zero.
                    If DaliPrevzRabatStavki Then
                        bStaNar(k).STUces = bStavka.STUces
                        bStaNar(k).STUcesOsn = bStavka.STUcesOsn
                        bStaNar(k).STUcesKol = bStavka.STUcesKol
                        bStaNar(k).STUcesDod = bStavka.STUcesDod
                    Else
                        bStaNar(k).STUces = 0
                        bStaNar(k).STUcesOsn = 0
                        bStaNar(k).STUcesKol = 0
                        bStaNar(k).STUcesDod = 0
                    End If
                    bStaNar(k).STCenaIznos = "N"

                    ' Fields that belong to the source document (serial control, CRR, bar code,
                    ' location, colour, size and so on) are blanked rather than copied.
                    bStaNar(k).STKontrSer = ""
                    bStaNar(k).STCrr = ""
                    bStaNar(k).STBarKod = ""
                    bStaNar(k).STNekojPodat = ""
                    bStaNar(k).STImeMat = ""
                    bStaNar(k).STEdMera = ""
                    bStaNar(k).STNarIdOdNar = 0
                    bStaNar(k).STLokacija = ""
                    bStaNar(k).STKutijaBr = ""
                    bStaNar(k).STAlt_Kolic = bStavka.STAlt_Kolic
                    bStaNar(k).STKolic_BO = 0
                    bStaNar(k).STKolicOdZal = 0

                    bStaNar(k).STSifBoja = ""
                    bStaNar(k).STImeBoja = ""
                    bStaNar(k).STSifVelic = ""
                    bStaNar(k).StImeVelic = ""
                    bStaNar(k).STSifra_KatStatus = ""
                    bStaNar(k).STNarLokac = ""
                    bStaNar(k).STOzn_Dekl = ""

                    bStaNar(k).STImeArt = bStavka.STImeArt
                    bStaNar(k).STSEdmera = bStavka.STSEdmera
                    bStaNar(k).STSMatUsl = bStavka.STSMatUsl
                End If
            End If
        Next
        ' With j = 0 this becomes ReDim Preserve bStaNar(-1), an empty array rather than Nothing.
        ReDim Preserve bStaNar(j - 1)
    End Sub


    ''' <summary>
    ''' Same grouping as KopirajOdDokr, but from another BazaNaracki. Here TekstPred/TekstPosle
    ''' travel with the DaliKomint group and are cleared only when that group is not copied;
    ''' CenaIznos is always cleared.
    ''' </summary>
    Public Sub KopirajOdDrugObj(ByVal DrugObj As BazaNaracki, _
                                ByVal DaliStavki As Boolean, _
                                ByVal DaliIdentif As Boolean, _
                                ByVal DaliKomint As Boolean, _
                                ByVal DaliZbirni As Boolean, _
                                ByVal DaliDan As Boolean, _
                                ByVal DaliUslugi As Boolean, _
                                ByVal DaliPrevzRabatStavki As Boolean)
        If DaliIdentif Then
            bIdentif_Br = DrugObj.Identif_Br
        End If
        If DaliKomint Then
            bOpis = DrugObj.Opis
            bSifra_Kup = DrugObj.Sifra_Kup
            bSifra_Obj = DrugObj.Sifra_Obj
            bDatum_Dok = DrugObj.Datum_dok
            bUces = DrugObj.Uces
            bKasa = DrugObj.Kasa
            bRok = DrugObj.Rok
            bNivo = DrugObj.Sifra_Nivo
            bSifra_pat = DrugObj.Sifra_Pat
            bKojaSmetka = DrugObj.KojaSmetka
            bKurs = DrugObj.Kurs
            bKojaVal = DrugObj.KojaVal
            bBrojProekt = DrugObj.Broj_Proekt
            bTekstPred = DrugObj.TekstPred
            bTekstPosle = DrugObj.TekstPosle
        End If
        If DaliZbirni Then
            bToc200 = DrugObj.Toc200
        End If
        If DaliDan Then
            bDanDokCena = DrugObj.DanDokCena
            bDanMagCena = DrugObj.DanMagCena
        End If

        bCenaIznos = ""
        If Not DaliKomint Then
            bTekstPosle = ""
            bTekstPred = ""
        End If
        If DaliStavki Then
            Me.KopirajStavki(DrugObj, DaliUslugi, DaliPrevzRabatStavki)
        End If

    End Sub

    ''' <summary>
    ''' Same filter and renumbering as KopirajStavkiDokr, but without the zero-quantity skip. More
    ''' item data is kept (location, box, BO quantity, colour, size, status, declaration mark); only
    ''' serial, CRR, bar code, unit text and the source link are cleared.
    ''' </summary>
    Private Sub KopirajStavki(ByVal DrugObj As BazaNaracki, _
                              ByVal DaliUslugi As Boolean, _
                              ByVal DaliPrevzRabatStavki As Boolean)
        If DrugObj.Stavki Is Nothing Then
            bStaNar = Nothing
            Exit Sub
        End If
        ReDim bStaNar(UBound(DrugObj.Stavki))
        Dim bStavka As StaNaracki

        Dim j As Integer = 0
        For i As Integer = 0 To UBound(DrugObj.Stavki)
            bStavka = DrugObj.Stavki(i)

            If DaliUslugi AndAlso TekParam.KopirajUslStavki = "D" OrElse Not DaliUsluga(bStavka.STSifra_Art) Then

                j = j + 1
                Dim k As Int32 = j - 1
                bStaNar(k).STRBr = j
                bStaNar(k).STSifra_Art = bStavka.STSifra_Art
                bStaNar(k).STKolic = bStavka.STKolic
                bStaNar(k).STDanDokCena = "D"
                bStaNar(k).STDanMagCena = "D"

                bStaNar(k).STDokCena = bStavka.STDokCena
                bStaNar(k).STMagCena = bStavka.STMagCena
                bStaNar(k).STPOsn = bStavka.STPOsn
                bStaNar(k).STPOsnPren = bStavka.STPOsnPren
                bStaNar(k).STPTar = bStavka.STPTar
                If DaliPrevzRabatStavki Then
                    bStaNar(k).STUces = bStavka.STUces
                    bStaNar(k).STUcesOsn = bStavka.STUcesOsn
                    bStaNar(k).STUcesKol = bStavka.STUcesKol
                    bStaNar(k).STUcesDod = bStavka.STUcesDod
                Else
                    bStaNar(k).STUces = 0
                    bStaNar(k).STUcesOsn = 0
                    bStaNar(k).STUcesKol = 0
                    bStaNar(k).STUcesDod = 0
                End If
                bStaNar(k).STCenaIznos = "N"

                bStaNar(k).STKontrSer = ""
                bStaNar(k).STCrr = ""
                bStaNar(k).STImeMat = bStavka.STImeMat
                bStaNar(k).STEdMera = ""
                bStaNar(k).STBarKod = ""
                bStaNar(k).STNekojPodat = ""
                bStaNar(k).STNarIdOdNar = 0
                bStaNar(k).STLokacija = bStavka.STLokacija
                bStaNar(k).STKutijaBr = bStavka.STKutijaBr
                bStaNar(k).STAlt_Kolic = bStavka.STAlt_Kolic
                bStaNar(k).STKolic_BO = bStavka.STKolic_BO
                bStaNar(k).STKolicOdZal = bStavka.STKolicOdZal

                bStaNar(k).STSifBoja = bStavka.STSifBoja
                bStaNar(k).STImeBoja = bStavka.STImeBoja
                bStaNar(k).STSifVelic = bStavka.STSifVelic
                bStaNar(k).StImeVelic = bStavka.StImeVelic
                bStaNar(k).STSifra_KatStatus = bStavka.STSifra_KatStatus
                bStaNar(k).STNarLokac = bStavka.STNarLokac
                bStaNar(k).STOzn_Dekl = bStavka.STOzn_Dekl

                bStaNar(k).STImeArt = bStavka.STImeArt
                bStaNar(k).STSEdmera = bStavka.STSEdmera
                bStaNar(k).STSMatUsl = bStavka.STSMatUsl
            End If
        Next
        ReDim Preserve bStaNar(j - 1)
    End Sub

    ''' <summary>
    ''' True only when the article loads and its SMatUsl is "U". An article that cannot be loaded
    ''' counts as not a service, so the copy filters keep it. Each call is one database load.
    ''' </summary>
    Private Function DaliUsluga(ByVal wSifra_art As String) As Boolean
        Dim mojArtikl As New BazaArtikl
        Dim mojaGreska As Greski
        If mojArtikl.Podigni(wSifra_art, PodigniOpcii.Postoecki, mojaGreska) AndAlso _
            mojArtikl.SMatUsl = "U" Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Type and OE are always required; the number is required only when GledajBroj is True. For
    ''' example, OE "1", type "2", number "" gives False with GledajBroj True and True with it
    ''' False.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_oe = "" OrElse bSifra_nar = "" Then
            Return False
        End If
        If GledajBroj AndAlso bBroj_nar = "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the record for an explicit key. The key is remembered in pSifra_*, the b-key is
    ''' cleared, and then OE and type are set through their properties so that OE and type settings
    ''' are loaded. The number reaches the loader only through pBroj_dok. DodeliOdObj is raised
    ''' after the load whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_OeNar As String, _
                            ByVal Sifra_dok As String, _
                            ByVal Broj_dok As String, _
                            ByVal OpcPostoi As PodigniOpcii, _
                            Optional ByRef NasaGreska As Greski = Nothing) As Boolean
        pSifra_oe = Sifra_OeNar
        pSifra_dok = Sifra_dok
        pBroj_dok = Broj_dok
        bSifra_oe = ""
        bSifra_nar = ""
        ' Clearing the number first means SrediBroj, run by the setters below, finds it empty and
        ' does not raise SmenetBroj.
        bBroj_nar = ""
        Me.Sifra_oe = pSifra_oe
        Me.Sifra_Nar = pSifra_dok
        Dim RetBool As Boolean = Me.Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return RetBool
    End Function

    ''' <summary>
    ''' Reloads using the record's own key, accepting both existing and new records
    ''' (PostoiNepostoi), and always raises DodeliOdObj afterwards.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim mojaGreska As Greski
        Dim RetVal As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, mojaGreska)
        RaiseEvent DodeliOdObj()
        Return RetVal
    End Function

    ''' <summary>
    ''' Called whenever OE or type changes. The number is dropped (raising SmenetBroj only if there
    ''' was one), the state goes back to Nedefiniran and MojRaise is called.
    ''' </summary>
    Private Sub SrediBroj()
        If bBroj_nar <> "" Then
            bBroj_nar = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    ''' <summary>
    ''' Proposes the next number for the current OE and type. It returns "" when either is missing,
    ''' "1" when no counter record loads, and otherwise the stored number plus one; for example a
    ''' stored "41" gives "42". Nothing is reserved, so two callers can receive the same proposal.
    ''' </summary>
    Public Function SledenBroj() As String
        If Not KompletenKluc(False) Then
            Return ""
        End If
        Dim mojaGreska As Greski
        With MojBrNar
            .Sifra_OE = bSifra_oe
            .Sifra_Nar = bSifra_nar
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, mojaGreska) Then
                Return CStr(Konv.TxtVoInt(.Broj_Nar) + 1)
            Else
                Return "1"
            End If
        End With
    End Function

    'Specijalni Set-ovi:
    Public Sub PostaviOeAkoMoras(ByVal Sifra_oe As String)
        bSifra_oe = Sifra_oe
    End Sub
    Public Sub PostaviNarAkoMoras(ByVal Sifra_nar As String)
        bSifra_nar = Sifra_nar
    End Sub
    Public Sub PostaviBrNarAkoMoras(ByVal wBroj_Nar As String)
        bBroj_nar = wBroj_Nar
    End Sub

#Region "======================== Podatoci od Tip/TipDok =============================="
    ''' <summary>
    ''' Reads type settings from BazaTipNar for the current Sifra_nar. PlusMinus "+" gives Znak 1,
    ''' and any other value gives -1. If the type does not load, every setting keeps its previous
    ''' value. The linked BazaTipDok is looked up only when OdiVo_Sifra_Dok is non-empty, and only
    ''' then is its Sifra_Za stored.
    ''' </summary>
    Public Sub OdrediParamSporedTipNar()

        Dim MojTipNar As New BazaTipNar
        Dim IzlTipNar As Greski
        Dim MojTipDok As BazaTipDok
        Dim IzlTipDok As Greski
        With MojTipNar
            If .Podigni(bSifra_nar, PodigniOpcii.Postoecki, IzlTipNar) Then
                If .PlusMinus = "+" Then
                    bZnak = 1
                Else
                    bZnak = -1
                End If

                bVlIzl = .VlIzl
                bNacinZatv = .NacinZatv
                bVleziCena = .VleziCena
                bVleziCenaM = .VleziMCena
                bNorrelorFix = .NorrelorFix
                bDaliVredn = .DaliVredn
                bDaliAltKolic = .DaliAltKolic
                bDaliBO = .DaliBO
                bDaliDev = .DaliDev
                bDozvNeg = .DozvNeg
                bOdiVoSifDok = .OdiVo_Sifra_Dok
                ' Cleared before the lookup below so that a linked document type that cannot be
                ' loaded leaves it empty instead of stale.
                bOdiVoSifDokSifZa = ""
                bZaokrSumaNar = TekParam.ZaokrFra
                bZaokrStavkaNar = TekParam.ZaokrStavka
                bObrazec = .Obrazec
                bSifGrNar = .Sifra_GrNar
                bVleziRabati = .VleziRabati
                bCRRNarKoga = .Dali_CRR
                bDokCenaDevTipd = .DokCenaDev
                bKontr_Boi_Dali = .Kontr_Boi
                bFraTipdSamo = .FraTipdSamo
                bKojaCenaTipNar = .KojaCena
                bProvLimit = .ProvLimit
                bDefF3 = .def3Kade
                bdefTekstDolu = .DefTekstDolu
            End If
        End With
        If bOdiVoSifDok <> "" Then
            MojTipDok = New BazaTipDok
            If MojTipDok.Podigni(bOdiVoSifDok, PodigniOpcii.Postoecki, IzlTipDok) Then
                bOdiVoSifDokSifZa = MojTipDok.Sifra_Za
            End If
        End If
    End Sub
#End Region

#Region "======================== Sva podatocna Polinja =============================="
    ''' <summary>
    ''' Setting OE trims the value and loads BazaOrgEd. Only when it is found are the OE-derived
    ''' fields refreshed; otherwise they keep their previous values. Afterwards the number is always
    ''' reset through SrediBroj.
    ''' </summary>
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            Dim mojaGreska As Greski
            bSifra_oe = Trim(Value)

            Dim mojaOE As New BazaOrgEd
            With mojaOE
                If .Podigni(bSifra_oe, PodigniOpcii.Postoecki, mojaGreska) Then
                    bOeDanCena = .CeniSoDanok
                    bOeGM = .GM
                    bDaliZbirenMag = .DaliZbirenMag
                    bOePrva = .OePrva
                    bOeVtora = .OeVtora
                    bOsnUslProd = .OsnUslProd
                    bKolicUslRabat = .KolicUslRabat
                    bRabati3 = .Rabati3
                    bDaliRokKontr = .DaliRokKontr
                    bSifraDivOE = .Sifra_Div
                End If
            End With
            SrediBroj()
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting the type trims it, reloads the type settings (Znak, flags, rounding) and resets the
    ''' number through SrediBroj.
    ''' </summary>
    Public Property Sifra_Nar() As String
        Get
            Return bSifra_nar
        End Get
        Set(ByVal Value As String)
            bSifra_nar = Trim(Value)
            OdrediParamSporedTipNar()
            SrediBroj()
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Normalizes the number through Konv.TxtVoInt: "007" is stored as "7", and anything that
    ''' converts to 0 is stored as "". A complete key then triggers a reload. Unlike the other
    ''' setters, it does not reset state or call ObrabCepnat.
    ''' </summary>
    Public Property Broj_Nar() As String
        Get
            Return bBroj_nar
        End Get
        Set(ByVal Value As String)
            Dim pTmp As Int32
            Dim pTmp2 As String = Trim(Value)
            pTmp = Konv.TxtVoInt(pTmp2)
            If pTmp = 0 Then
                pTmp2 = ""
            Else
                pTmp2 = pTmp.ToString
            End If
            bBroj_nar = pTmp2
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like most setters below, it assigns and calls ObrabCepnat(True) only when the new value
    ''' differs, so setting the same value again has no effect.
    ''' </summary>
    Public Property Znak() As Int32
        Get
            Return bZnak
        End Get
        Set(ByVal Value As Int32)
            If Value <> bZnak Then
                bZnak = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property VlIzl() As String
        Get
            Return bVlIzl
        End Get
        Set(ByVal Value As String)
            If Value <> bVlIzl Then
                bVlIzl = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property Sifra_GrNar() As String
        Get
            Return bSifGrNar
        End Get
    End Property

    Public Property Identif_Br() As String
        Get
            Return bIdentif_Br
        End Get
        Set(ByVal Value As String)
            If Value <> bIdentif_Br Then
                bIdentif_Br = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Obj() As String
        Get
            Return bSifra_Obj
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Obj Then
                bSifra_Obj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Datum_dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Uces() As Decimal
        Get
            Return bUces
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bUces Then
                bUces = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SiteTros() As Decimal
        Get
            Return bSiteTros
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bSiteTros Then
                bSiteTros = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Prevoz() As Decimal
        Get
            Return bPrevoz
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPrevoz Then
                bPrevoz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Osiguruv() As Decimal
        Get
            Return bOsiguruv
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bOsiguruv Then
                bOsiguruv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Carina() As Decimal
        Get
            Return bCarina
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bCarina Then
                bCarina = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Spedicija() As Decimal
        Get
            Return bSpedicija
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bSpedicija Then
                bSpedicija = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Kasa() As Decimal
        Get
            Return bKasa
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKasa Then
                bKasa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Rok() As Integer
        Get
            Return bRok
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRok Then
                bRok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sifra_Pat and KojaSmetka change the field without calling ObrabCepnat, unlike the
    ''' neighbouring setters.
    ''' </summary>
    Public Property Sifra_Pat() As String
        Get
            Return bSifra_pat
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_pat Then
                bSifra_pat = Value
            End If
        End Set
    End Property

    Public Property KojaSmetka() As String
        Get
            Return bKojaSmetka
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaSmetka Then
                bKojaSmetka = Value
            End If
        End Set
    End Property

    Public Property Kurs() As Decimal
        Get
            Return bKurs
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKurs Then
                bKurs = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property KojaVal() As String
        Get
            Return bKojaVal
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaVal Then
                bKojaVal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Smena() As String
        Get
            Return bSmena
        End Get
        Set(ByVal Value As String)
            If Value <> bSmena Then
                bSmena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Toc200() As Decimal
        Get
            Return bToc200
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bToc200 Then
                bToc200 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Nivo() As String
        Get
            Return bNivo
        End Get
        Set(ByVal Value As String)
            If Value <> bNivo Then
                bNivo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DanDokCena() As String
        Get
            Return bDanDokCena
        End Get
        Set(ByVal Value As String)
            If Value <> bDanDokCena Then
                bDanDokCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DanMagCena() As String
        Get
            Return bDanMagCena
        End Get
        Set(ByVal Value As String)
            If Value <> bDanMagCena Then
                bDanMagCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' OEDanCena and the following OE properties are read-only copies filled by the Sifra_oe
    ''' setter.
    ''' </summary>
    Public ReadOnly Property OEDanCena() As String
        Get
            Return bOeDanCena
        End Get
    End Property


    Public ReadOnly Property SifraOper() As String
        Get
            Return bSifOper
        End Get
    End Property

    Public ReadOnly Property DaliZbirenMag() As String
        Get
            Return bDaliZbirenMag
        End Get
    End Property

    Public ReadOnly Property OePrva() As String
        Get
            Return bOePrva
        End Get
    End Property

    Public ReadOnly Property OeVtora() As String
        Get
            Return bOeVtora
        End Get
    End Property

    Public ReadOnly Property OeGM() As String
        Get
            Return bOeGM
        End Get
    End Property


    ''' <summary>
    ''' NacinZatv through NorrelorFix are read-only copies of the type settings from
    ''' OdrediParamSporedTipNar.
    ''' </summary>
    Public ReadOnly Property NacinZatv() As String
        Get
            Return bNacinZatv
        End Get
    End Property
    Public ReadOnly Property DaliVredn() As String
        Get
            Return bDaliVredn
        End Get
    End Property
    Public ReadOnly Property DaliAltKolic() As String
        Get
            Return bDaliAltKolic
        End Get
    End Property
    Public ReadOnly Property DaliBO() As String
        Get
            Return bDaliBO
        End Get
    End Property
    Public ReadOnly Property DozvNeg() As String
        Get
            Return bDozvNeg
        End Get
    End Property
    Public ReadOnly Property Obrazec() As String
        Get
            Return bObrazec
        End Get
    End Property

    Public ReadOnly Property DaliDev() As String
        Get
            Return bDaliDev
        End Get
    End Property

    Public ReadOnly Property VleziCena() As String
        Get
            Return bVleziCena
        End Get
    End Property

    Public ReadOnly Property VleziCenaM() As String
        Get
            Return bVleziCenaM
        End Get
    End Property
    Public ReadOnly Property VleziRabati() As String
        Get
            Return bVleziRabati
        End Get
    End Property
    Public ReadOnly Property NorrelorFix() As String
        Get
            Return bNorrelorFix
        End Get
    End Property

    Public Property CenaIznos() As String
        Get
            Return bCenaIznos
        End Get
        Set(ByVal Value As String)
            If Value <> bCenaIznos Then
                bCenaIznos = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TekstPosle() As String
        Get
            Return bTekstPosle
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
            Return bTekstPred
        End Get
        Set(ByVal Value As String)
            If Value <> bTekstPred Then
                bTekstPred = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public WriteOnly Property AzurTip() As String
        Set(ByVal Value As String)
            bAzurTip = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter first copies the incoming elements into a new array. It resizes bStaNar only when
    ''' the length differs, and then compares element by element with Equals, assigning and calling
    ''' ObrabCepnat(True) for each element that changed. For example, with three items of which one
    ''' differs, there is one assignment and one ObrabCepnat call. Passing Nothing clears the items
    ''' without calling ObrabCepnat.
    ''' </summary>
    Public Property Stavki() As StaNaracki()
        Get
            Return bStaNar
        End Get
        Set(ByVal Value As StaNaracki())
            If Value Is Nothing Then
                bStaNar = Nothing
                Exit Property
            End If
            Dim PoslIndeks As Int32 = UBound(Value)

            Dim pValue(PoslIndeks) As StaNaracki
            Array.Copy(Value, pValue, PoslIndeks + 1)

            ' After a resize every element starts at its default value, so each incoming element
            ' counts as changed unless it equals that default.
            If bStaNar Is Nothing OrElse pValue.Length <> bStaNar.Length Then
                ReDim bStaNar(PoslIndeks)
            End If
            For i As Integer = 0 To PoslIndeks
                If pValue(i).Equals(bStaNar(i)) Then
                Else
                    bStaNar(i) = pValue(i)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    Public ReadOnly Property ZaokrStavkaDok() As Int32
        Get
            Return bZaokrStavkaNar
        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDok() As Int32
        Get
            Return bZaokrSumaNar
        End Get
    End Property
    ''' <summary>
    ''' Fixed at 2 digits, unlike ZaokrSumaDok which comes from TekParam.
    ''' </summary>
    Public ReadOnly Property ZaokrSumaDokInterna() As Int32
        Get
            Return 2
        End Get
    End Property
    Public ReadOnly Property GranDanok() As Int32
        Get
            Return 15
        End Get
    End Property
    Public Property PovekeObidi() As Boolean
        Get
            Return bPovekeObidi
        End Get
        Set(ByVal Value As Boolean)
            bPovekeObidi = Value
        End Set
    End Property

    ''' <summary>
    ''' Compared after trimming, so "A " over "A" is not a change.
    ''' </summary>
    Public Property Prenesen() As String
        Get
            Return bPrenesen
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bPrenesen Then
                bPrenesen = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Realiziran() As String
        Get
            Return bRealiziran
        End Get
        Set(ByVal Value As String)
            If Value <> bRealiziran Then
                bRealiziran = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Realiz_na() As Date
        Get
            Return bRealiz_na
        End Get
        Set(ByVal Value As Date)
            If Value <> bRealiz_na Then
                bRealiz_na = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DokrIDEden() As Int32
        Get
            Return bDokrID
        End Get
        Set(ByVal Value As Int32)
            If Value <> bDokrID Then
                bDokrID = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Kod_Danok() As String
        Get
            Return bKod_Danok
        End Get
        Set(ByVal Value As String)
            If Value <> bKod_Danok Then
                bKod_Danok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property NarID() As Int32
        Get
            Return bNarID
        End Get
    End Property

    Public Property PlakOpis() As String
        Get
            Return bPlakOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bPlakOpis Then
                bPlakOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting a date does not set its Dali flag; the date is saved only when Dat_Ocek_Dali (or the
    ''' matching flag) is True.
    ''' </summary>
    Public Property Dat_Ocek() As Date
        Get
            Return bDat_OCek
        End Get
        Set(ByVal Value As Date)
            If Value <> bDat_OCek Then
                bDat_OCek = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj_Proekt() As String
        Get
            Return bBrojProekt
        End Get
        Set(ByVal Value As String)
            If Value <> bBrojProekt Then
                bBrojProekt = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Dat_Pristig() As Date
        Get
            Return bDat_Pristig
        End Get
        Set(ByVal Value As Date)
            If Value <> bDat_Pristig Then
                bDat_Pristig = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Dat_Utov() As Date
        Get
            Return bDat_Utov
        End Get
        Set(ByVal Value As Date)
            If Value <> bDat_Utov Then
                bDat_Utov = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Vet_Broj() As String
        Get
            Return bVet_Broj
        End Get
        Set(ByVal Value As String)
            If Value <> bVet_Broj Then
                bVet_Broj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Dat_Vet_Vazn() As Date
        Get
            Return bDat_Vet_Vazn
        End Get
        Set(ByVal Value As Date)
            If Value <> bDat_Vet_Vazn Then
                bDat_Vet_Vazn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Vozilo_Kont() As String
        Get
            Return bVozilo_Kont
        End Get
        Set(ByVal Value As String)
            If Value <> bVozilo_Kont Then
                bVozilo_Kont = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dat_Ocek_Dali() As Boolean
        Get
            Return bDat_Ocek_Dali
        End Get
        Set(ByVal Value As Boolean)
            If Value <> bDat_Ocek_Dali Then
                bDat_Ocek_Dali = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dat_Pristig_Dali() As Boolean
        Get
            Return bDat_Pristig_Dali
        End Get
        Set(ByVal Value As Boolean)
            If Value <> bDat_Pristig_Dali Then
                bDat_Pristig_Dali = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dat_Utov_Dali() As Boolean
        Get
            Return bDat_Utov_Dali
        End Get
        Set(ByVal Value As Boolean)
            If Value <> bDat_Utov_Dali Then
                bDat_Utov_Dali = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dat_Vet_Vazn_Dali() As Boolean
        Get
            Return bDat_Vet_Vazn_Dali
        End Get
        Set(ByVal Value As Boolean)
            If Value <> bDat_Vet_Vazn_Dali Then
                bDat_Vet_Vazn_Dali = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property StatNar() As String
        Get
            Return bStatNar
        End Get
        Set(ByVal Value As String)
            If Value <> bStatNar Then
                bStatNar = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sifra_Za_Org, Sifra_Za_Dok and Sifra_Za_Prim are only ever filled by Smesti from the loaded
    ''' row and are cleared by DrugoReset.
    ''' </summary>
    Public ReadOnly Property Sifra_Za_Org() As String
        Get
            Return bSifra_Za_Org
        End Get
    End Property

    Public ReadOnly Property Sifra_Za_Dok() As String
        Get
            Return bSifra_Za_Dok
        End Get
    End Property

    Public ReadOnly Property Sifra_Za_Prim() As String
        Get
            Return bSifra_Za_Prim
        End Get
    End Property

    Public Property Dat_Isporaka() As Date
        Get
            Return bDat_Isporaka
        End Get
        Set(ByVal Value As Date)
            If Value <> bDat_Isporaka Then
                bDat_Isporaka = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property StatDokNar() As String
        Get
            Return bStatDokNar
        End Get
    End Property
    Public ReadOnly Property OdiVo_Sifra_Dok() As String
        Get
            Return bOdiVoSifDok
        End Get
    End Property

    Public ReadOnly Property OdiVo_Sifra_Dok_Sifra_Za() As String
        Get
            Return bOdiVoSifDokSifZa
        End Get
    End Property

    Public ReadOnly Property OsnUslProd() As String
        Get
            Return bOsnUslProd
        End Get
    End Property
    Public ReadOnly Property KolicUslRabat() As String
        Get
            Return bKolicUslRabat
        End Get
    End Property
    Public ReadOnly Property Rabati3() As String
        Get
            Return bRabati3
        End Get
    End Property

#End Region

#Region "======================== NajdiSmestiZbirovi (Toc200) =============================="

    ''' <summary>
    ''' Recomputes the header total from the items and stores it, together with the three passed
    ''' codes, through the properties, so ObrabCepnat runs for each value that changes. The local
    ''' bToc200 shadows the field while summing; each item's NabIznos is computed with the header's
    ''' Kasa and the given tax code. The sum is rounded to ZaokrSumaDok and negated when Znak is
    ''' negative. With no items the total becomes 0.
    ''' </summary>
    Public Sub NajdiSmestiZbirovi(ByVal wDanDokCena As String, _
                                  ByVal wDanMagCena As String, _
                                  ByVal wKod_Danok As String)
        Dim MSRed As Integer
        Dim MagIznosRed As Decimal
        Dim NabIznosRed As Decimal
        Dim bToc200 As Decimal = 0
        With Me
            If Not bStaNar Is Nothing Then
                For MSRed = 0 To UBound(bStaNar)
                    IznosRed(bStaNar(MSRed), NabIznosRed, MagIznosRed, MSRed, wKod_Danok, bKasa)
                    bToc200 = bToc200 + NabIznosRed
                Next
            End If
            bToc200 = Math.Round(bToc200, ZaokrSumaDok)
            .Toc200 = bToc200
            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .Kod_Danok = wKod_Danok
            ' The sign is applied after the unsigned total has been stored, so a negative Znak
            ' makes a second Toc200 assignment.
            If .Znak < 0 Then .Toc200 = -.Toc200
        End With
    End Sub

    ''' <summary>
    ''' Computes one item's document amount (NabIznos) and warehouse amount (MagIznos), each rounded
    ''' to ZaokrStavkaDok. Tax code "C" zeroes the document-side rate. Example: Kolic 10, DokCena
    ''' 100, DanDokCena "N", STPOsnPren 18, Uces 10, Kasa 2 gives 10 × 100 × 1.18 × 0.9 × 0.98 =
    ''' 1040.76. For MagIznos with DanMagCena "D", STPOsn 18 and MagCena 118, it gives 10 × 118 /
    ''' 1.18 = 1000.
    ''' </summary>
    Private Sub IznosRed(ByVal Stavka As StaNaracki, _
                         ByRef NabIznos As Decimal, _
                         ByRef MagIznos As Decimal, _
                         ByVal KojRed As Int32, _
                         ByVal wKod_danok As String, _
                         ByVal ProcKasa As Decimal)
        Dim DokKoe As Decimal
        Dim NabKoe As Decimal
        Dim NabPar As Decimal
        Dim MagPar As Decimal
        Dim MagKol As Decimal
        Dim Kolic As Decimal
        Dim CenaPar As Decimal
        Dim ProcUces As Decimal
        Dim BeseJaCena As Decimal
        Dim Posn As Decimal
        Dim Sekoj As String

        ' Only the single STUces percentage is applied here; the three split percentages
        ' (UcesOsn/Kol/Dod) are not used.
        ProcUces = Stavka.STUces

        If wKod_danok = "C" Then
            Posn = 0
            BeseJaCena = Stavka.STPOsn
        Else
            Posn = Stavka.STPOsnPren
            BeseJaCena = Stavka.STPOsn
        End If
        Sekoj = Stavka.STDanDokCena
        ' "D" leaves the document price as it is (factor 1); any other value multiplies it by 1 +
        ' rate/100.
        If Sekoj = "D" Then
            NabKoe = 1
            NabPar = 1 + (Posn / 100)
        Else
            NabKoe = 1 + (Posn / 100)
            NabPar = 1
        End If

        Sekoj = Stavka.STDanMagCena
        ' "D" divides the warehouse amount by 1 + rate/100; any other value leaves it undivided
        ' (MagPar 1).
        If Sekoj = "D" Then
            MagPar = 1 + (BeseJaCena / 100)
            MagKol = 1
        Else
            MagPar = 1
            MagKol = 1 + (BeseJaCena / 100)
        End If

        Kolic = Stavka.STKolic
        DokKoe = Stavka.STDokCena
        CenaPar = Stavka.STMagCena

        NabIznos = Math.Round(Kolic * DokKoe * NabKoe * (1 - (ProcUces / 100)) * (1 - (ProcKasa / 100)), _
                                ZaokrStavkaDok)
        MagIznos = Math.Round((Kolic * CenaPar) / MagPar, ZaokrStavkaDok)

    End Sub

#End Region

    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
    End Sub

    Public Shared Function KolkuNarackiVekeIma(ByVal wSifKup As String, _
                                               ByVal wSifObj As String, _
                                               ByVal wDatum As Date, _
                                               ByVal wSifNar As String) As Integer
        Dim RetVal As Int32 = 0
        Dim mojCmd As New SqlClient.SqlCommand
        Dim cmdName As String = "SP_BrNaracZaKup"
        Dim mojaGreska As Boolean
        Try
            With mojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdName
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", wDatum))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Konv.TxtVoInt(wSifNar)))
                If wSifObj = "" OrElse wSifObj = "0" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Konv.TxtVoInt(wSifObj)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Narac", SqlDbType.Int))
                .Parameters.Item("@Broj_Narac").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Dim Greska As Int32 = CInt(.Parameters.Item("@Greska").Value)

                If Greska = 0 Then
                    mojaGreska = True
                Else
                    mojaGreska = False
                End If

                If mojaGreska Then
                    RetVal = Konv.ObjVoInt(mojCmd.Parameters.Item("@Broj_Narac").Value)
                End If
            End With
        Catch ex As Exception
            mojaGreska = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Only affects the default date set by the next DrugoReset; the current Datum_dok is not
    ''' changed.
    ''' </summary>
    Public Property DefDatNarPlusDena() As Integer
        Get
            DefDatNarPlusDena = bDefDatNarPlusDena
        End Get
        Set(ByVal Value As Integer)
            bDefDatNarPlusDena = Value
        End Set
    End Property

    ''' <summary>
    ''' Link to another record used by ZacuvajStaNaracReal; an empty value disables the realization
    ''' rows on save.
    ''' </summary>
    Public Property NarIDOtkaz() As String
        Get
            NarIDOtkaz = bNarIDOtkaz
        End Get
        Set(ByVal Value As String)
            bNarIDOtkaz = Value
        End Set
    End Property

    Public WriteOnly Property NarOtkazSifNar() As String
        Set(ByVal Value As String)
            bNarOtkazSifNar = Value
        End Set
    End Property

    Public ReadOnly Property CRRNarKoga() As String
        Get
            Return bCRRNarKoga
        End Get
    End Property

    Public ReadOnly Property DokCenaDevTipD() As String
        Get
            Return bDokCenaDevTipd
        End Get
    End Property
    Public ReadOnly Property Kontr_Boi_Dali() As String
        Get
            Return bKontr_Boi_Dali
        End Get
    End Property
    ''' <summary>
    ''' Returned trimmed, unlike the other type settings.
    ''' </summary>
    Public ReadOnly Property FraTipdSamo() As String
        Get
            Return bFraTipdSamo.Trim
        End Get
    End Property
    Public ReadOnly Property KojaCenaTipNar() As String
        Get
            Return bKojaCenaTipNar
        End Get
    End Property
    Public ReadOnly Property ProvLimit() As String
        Get
            Return bProvLimit
        End Get
    End Property

    Public ReadOnly Property DaliRokKontr() As String
        Get
            Return bDaliRokKontr
        End Get
    End Property

    ''' <summary>
    ''' Filter for the next item load; it stays set until changed, because no reset clears it.
    ''' </summary>
    Public WriteOnly Property PodigPodrStaNar() As String
        Set(ByVal Value As String)
            bPodigPodrStaNar = Value
        End Set
    End Property

    Public Property Sifra_Prev() As String
        Get
            Return bSifraPrev
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraPrev Then
                bSifraPrev = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing it does not call ObrabCepnat. OdrediParamSporedTipNar overwrites it from the type's
    ''' def3Kade whenever that type loads.
    ''' </summary>
    Public Property DefF3() As String
        Get
            Return bDefF3
        End Get
        Set(ByVal Value As String)
            If Value <> bDefF3 Then
                bDefF3 = Value
            End If
        End Set
    End Property


    Public ReadOnly Property Sifra_Div_OE() As String
        Get
            Return bSifraDivOE
        End Get
    End Property

End Class
