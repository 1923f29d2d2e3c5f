' Holds one document-type record from the TipDok table in private fields, loads it from a data
' reader, checks it, and builds the stored-procedure calls that fetch, insert, update and delete
' it, as overrides of BazaOpstObj. Smesti fills the fields from a row and takes a snapshot of
' seven type-defining values. VoRed compares the current values against that snapshot and refuses
' a change when ProvImaDokum finds documents in Dokr or AnFinDok that already use this code.
' DrugoReset clears the fields for a new record, can keep a group of them when OstaviVrednosti is
' set, and raises DodeliOdObj. Most property setters trim the input and call ObrabCepnat(True)
' only when the value really changes. The shared helpers PrvoKonto and DajIme each load a
' temporary instance to read a single value.
Imports System.Data.SqlClient
Imports WTrgP.Konv
Public Class BazaTipDok
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised at the end of every DrugoReset and from DodatnoRaise, so listeners can copy the
    ''' freshly reset or loaded values out of the object.
    ''' </summary>
    Public Event DodeliOdObj()
    ''' <summary>
    ''' When True, DrugoReset keeps the guarded block of fields (numbering, titles, type flags, book
    ''' flags) after the first reset instead of clearing them again.
    ''' </summary>
    Private bOstaviVrednosti As Boolean
    ''' <summary>
    ''' Set by the first DrugoReset and never cleared here, so the guarded block is always cleared
    ''' at least once even when OstaviVrednosti is True from the start.
    ''' </summary>
    Private bEdnasResetiran As Boolean
    ''' <summary>
    ''' Record key; KlucReset, SmestiKluc and Smesti write it, and ParamOpst and ParamBrisi send it
    ''' as the procedure key.
    ''' </summary>
    Private bSifra_Dok As Integer
    Private bImeDok As String
    Private bSifra_Nal As Integer
    Private bNaslovDok As String
    Private bNaslovIspr As String
    Private bNaslovPrIme As String
    Private bNaslovObicPr As String
    Private bNaslovKList As String
    Private bDaliMarza As String
    Private bProTar As String
    Private bVoTrg_Knig As String
    Private bVoDDV_Knig As String
    Private bDaliFin As String
    Private bKoeKto As String
    Private bDaliMater As String
    Private bDev As String
    Private bPlus_Minus As String
    Private bVl_Izl As String
    Private bTipDok As String
    Private bSifra_Za As String
    Private bAnal_Prof As String
    Private bAnKupDob As String
    Private bObrazec As String
    Private bTipObr As String
    Private bNorrelorTekCeni As String
    Private bUpl_Dok As Integer
    Private bOdma_KP As Integer
    Private bOdma_Az As String
    Private bPecBrDok As String
    Private bPecImeKup As String
    Private bPecImeNase As String

    Private bTekstDolu1 As String
    Private bTekstDolu2 As String
    Private bTekstDolu3 As String
    Private bTekstDolu4 As String
    Private bTekstDolu5 As String
    Private bTekstDolu6 As String
    Private bSif_GrDok As String
    Private bDaliFisc As String
    Private bKoiFixText As String
    Private bAmbDali As String
    Private bMozeRasknKaf As String

    Private bImaDanok As String
    Private bSifra_Dok_Raskn As String
    Private bSifra_Dok_RasknNeg As String
    Private bKolkuDokPec As String
    Private bPredlIspr As String
    Private bProvLimit As String
    Private bDiskOe As String
    ''' <summary>
    ''' Raw rounding code from the Zaokr_Suma_Dok column; values of 10 and above carry an explicit
    ''' number of places, which the ZaokrSumaDok property decodes.
    ''' </summary>
    Private bZaokrSumaDok As Integer
    Private bDali_Accru As String
    Private bDaliStorno As String
    Private bSifraDokStorno As String
    Private bFixOrgPrima As String
    Private bForsNetoC As String
    Private bDokCenaDev As String
    Private bKom_i_Prim As String
    Private bOstaviNabc As String
    Private bSifraKup As String
    Private bOznObrazec As String
    Private bDali_CRR As String
    Private bSamoNivel As String
    Private bLokacija As String
    Private bPrevzOdSifDok As String

    Private bFix_Rabat As Decimal

    ''' <summary>
    ''' Snapshot of the seven fields that VoRed forbids changing once documents exist; Smesti copies
    ''' them after a load, and DrugoReset clears them to "".
    ''' </summary>
    Private stDaliMater, stDev, stPlus_Minus, stVl_Izl, stTipDok, stSifra_Za, stAnal_Prof As String
  
    Public Overrides Function InternoIme() As String
        Return "TipDok"
    End Function
    ''' <summary>
    ''' Only a setter exists; the flag is read solely by DrugoReset.
    ''' </summary>
    Public WriteOnly Property OstaviVrednosti() As Boolean
        Set(ByVal OstaviVred As Boolean)
            bOstaviVrednosti = OstaviVred
        End Set
    End Property
    Protected Overrides Sub KlucReset()
        bSifra_Dok = 0
    End Sub
    ''' <summary>
    ''' Two overloads let the key arrive as a number or as text; the text form goes through
    ''' TxtVoInt.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Dok = Sifra
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Dok = TxtVoInt(Sifra)
    End Sub
    ''' <summary>
    ''' bImeDok and everything after the If block are cleared on every call, while the block inside
    ''' is cleared only when values are not being kept or on the very first reset. Example: with
    ''' OstaviVrednosti True, a second reset keeps Dev and TipDok from the previous record but
    ''' empties ImeDok.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeDok = ""
        ' OrElse: the first reset always enters the block, because bEdnasResetiran is still False.
        If Not bOstaviVrednosti OrElse Not bEdnasResetiran Then
            bEdnasResetiran = True
            bSifra_Nal = 0
            bNaslovDok = ""
            bNaslovIspr = ""
            bNaslovPrIme = ""
            bNaslovObicPr = ""
            bNaslovKList = ""
            bDaliMater = ""
            bDev = ""
            bPlus_Minus = ""
            bSifra_Za = ""
            bVl_Izl = ""
            bTipDok = ""
            bAnal_Prof = ""
            bDaliFin = ""
            bDaliMarza = ""
            ' DaliFisc is the only guarded field reset to a non-empty default.
            bDaliFisc = "N"
            bProTar = ""
            bVoDDV_Knig = ""
            bVoTrg_Knig = ""
            bKoeKto = ""
            bAnKupDob = ""
            bSif_GrDok = ""
            bAmbDali = ""
            bMozeRasknKaf = ""
            bImaDanok = ""
            bProvLimit = ""
            bDaliStorno = ""
            bForsNetoC = ""
            bDokCenaDev = ""
        End If
        bSifraDokStorno = ""
        bKoiFixText = ""
        bObrazec = ""
        bTipObr = ""
        bNorrelorTekCeni = ""
        bUpl_Dok = 0
        bOdma_KP = 0
        bOdma_Az = ""
        bPecBrDok = ""
        bPecImeKup = ""
        bPecImeNase = ""
        bTekstDolu1 = ""
        bTekstDolu2 = ""
        bTekstDolu3 = ""
        bTekstDolu4 = ""
        bTekstDolu5 = ""
        bTekstDolu6 = ""
        bSifra_Dok_Raskn = ""
        bSifra_Dok_RasknNeg = ""
        bKolkuDokPec = ""
        bPredlIspr = ""
        bDiskOe = ""
        bZaokrSumaDok = 0
        bDali_Accru = ""
        bFixOrgPrima = ""
        bDali_CRR = ""
        bSamoNivel = ""
        bLokacija = ""
        bPrevzOdSifDok = ""
        bFix_Rabat = 0D
        bKom_i_Prim = ""
        bOstaviNabc = ""
        bSifraKup = ""
        
        bOznObrazec = ""

        ' The snapshot is emptied so that a new record compares against "" in VoRed.
        stDaliMater = ""
        stDev = ""
        stPlus_Minus = ""
        stVl_Izl = ""
        stTipDok = ""
        stSifra_Za = ""
        stAnal_Prof = ""

        ' Raised after all fields are reset, so handlers see the cleared state.
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_TD As Integer)
        With MojCmd
           .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_TD))
            .Parameters.Add(New SqlParameter("@Tabela", "TipDok"))
        End With
    End Sub
    ''' <summary>
    ''' The text key is converted with TxtVoInt16 before it is sent, whereas SmestiKluc uses
    ''' TxtVoInt for the same kind of input.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_TD As String)
        With MojCmd
           .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", TxtVoInt16(pSifra_TD)))
            .Parameters.Add(New SqlParameter("@Tabela", "TipDok"))
        End With


    End Sub
    ''' <summary>
    ''' Insert and update differ only in the procedure name; both use the parameter list from
    ''' ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTipDok"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTipDok"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Clears the command and adds one parameter per persisted column; the procedure must declare
    ''' the same names. Values held in fields not listed here, for example SifraDokStorno, Lokacija
    ''' or Fix_Rabat, are not passed by this method.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifra_Dok))
            .Parameters.Add(New SqlParameter("@Sifra_Nal", bSifra_Nal))
            .Parameters.Add(New SqlParameter("@ImeDok", bImeDok))
            .Parameters.Add(New SqlParameter("@NaslovDok", bNaslovDok))
            .Parameters.Add(New SqlParameter("@NaslovIspr", bNaslovIspr))
            .Parameters.Add(New SqlParameter("@NaslovPrIme", bNaslovPrIme))
            .Parameters.Add(New SqlParameter("@NaslovObicPr", bNaslovObicPr))
            .Parameters.Add(New SqlParameter("@NaslovKList", bNaslovKList))
            .Parameters.Add(New SqlParameter("@DaliMater", bDaliMater))
            .Parameters.Add(New SqlParameter("@Dev", bDev))
            .Parameters.Add(New SqlParameter("@Plus_Minus", bPlus_Minus))
            .Parameters.Add(New SqlParameter("@Vl_Izl", bVl_Izl))
            .Parameters.Add(New SqlParameter("@TipDok", bTipDok))
            .Parameters.Add(New SqlParameter("@Sifra_Za", bSifra_Za))
            .Parameters.Add(New SqlParameter("@Anal_Prof", bAnal_Prof))
            .Parameters.Add(New SqlParameter("@DaliFin", bDaliFin))
            .Parameters.Add(New SqlParameter("@DaliMarza", bDaliMarza))
            .Parameters.Add(New SqlParameter("@ProTar", bProTar))
            .Parameters.Add(New SqlParameter("@VoDDV_Knig", bVoDDV_Knig))
            .Parameters.Add(New SqlParameter("@VoTrg_Knig", bVoTrg_Knig))
            .Parameters.Add(New SqlParameter("@KoeKto", bKoeKto))
            .Parameters.Add(New SqlParameter("@AnalKupDob", bAnKupDob))
            .Parameters.Add(New SqlParameter("@Sif_GrDok", bSif_GrDok))
            .Parameters.Add(New SqlParameter("@DaliFisc", bDaliFisc))
            ' An empty text is sent as DBNull.Value rather than "", so the column is stored as
            ' NULL; the same rule holds for the two Raskn codes and Sifra_Kup_Tipd below.
            .Parameters.Add(New SqlParameter("@KoiFixText", IIf(bKoiFixText = "", DBNull.Value, bKoiFixText)))
            .Parameters.Add(New SqlParameter("@AmbDali", bAmbDali))
            .Parameters.Add(New SqlParameter("@MozeRasknKaf", bMozeRasknKaf))
            .Parameters.Add(New SqlParameter("@ImaDanok", bImaDanok))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_Raskn", IIf(bSifra_Dok_Raskn = "", DBNull.Value, bSifra_Dok_Raskn)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_RasknNeg", IIf(bSifra_Dok_RasknNeg = "", DBNull.Value, bSifra_Dok_RasknNeg)))
            .Parameters.Add(New SqlParameter("@Prov_Limit", bProvLimit))
            .Parameters.Add(New SqlParameter("@DaliStorno", bDaliStorno))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Tipd", IIf(bSifraKup = "", DBNull.Value, bSifraKup)))
            .Parameters.Add(New SqlParameter("@Oznaka_Obrazec", bOznObrazec))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Dok))
            .Parameters.Add(New SqlParameter("@Tabela", "TipDok"))
        End With
    End Sub
    ''' <summary>
    ''' Returns False with a message in NasaGreska when the object is undefined, when a required
    ''' field is empty, or when a locked field changed after documents were posted; otherwise it
    ''' returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim DaliImaNevneseno As Boolean = True
        Dim CeloPole As String
        Dim Nevneseno As String
        ' Resource texts from resTek are joined into the missing-field message, so the wording
        ' comes from resources and not from code.
        Nevneseno = resTek.GetStrRob("nevneseno")
        CeloPole = resTek.GetStrRob("pole")
        Dim PraznoPole As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Only the first empty field in this order is reported. For example, if both Dev and
        ' TipDok are empty, the message names Dev. Anal_Prof and the other fields are not
        ' required.
        If bImeDok = "" Then
            PraznoPole = resTek.GetStrRob("m-ImeDok")
        ElseIf bSifra_Nal = 0 Then
            PraznoPole = resTek.GetStrRob("m-SifNal")
        ElseIf bDaliMater = "" Then
            PraznoPole = resTek.GetStrRob("m-DMat")
        ElseIf bDev = "" Then
            PraznoPole = resTek.GetStrRob("m-DDev")
        ElseIf bPlus_Minus = "" Then
            PraznoPole = resTek.GetStrRob("m-Pl_Min")
        ElseIf bVl_Izl = "" Then
            PraznoPole = resTek.GetStrRob("m-Vl_Izl")
        ElseIf bTipDok = "" Then
            PraznoPole = resTek.GetStrRob("m-TipDok")
        ElseIf bSifra_Za = "" Then
            PraznoPole = resTek.GetStrRob("m-SifZa")
        ElseIf bDaliFin = "" Then
            PraznoPole = resTek.GetStrRob("m-DFin")
        ElseIf bDaliMarza = "" Then
            PraznoPole = resTek.GetStrRob("m-DMarza")
        ElseIf bProTar = "" Then
            PraznoPole = resTek.GetStrRob("m-PTar")
        ElseIf bVoDDV_Knig = "" Then
            PraznoPole = resTek.GetStrRob("m-DDVKn")
        ElseIf bVoTrg_Knig = "" Then
            PraznoPole = resTek.GetStrRob("m-TRGKn")
        ElseIf bKoeKto = "" Then
            PraznoPole = resTek.GetStrRob("m-KoeKto")
        ElseIf bAnKupDob = "" Then
            PraznoPole = resTek.GetStrRob("m-ankupdob")
        Else
            DaliImaNevneseno = False
        End If
        ' Message = "not entered" text + "field" text + the field's own label.
        If DaliImaNevneseno Then
            NasaGreska.Poraka = Nevneseno + CeloPole + PraznoPole
            Return False
        End If
        ' Runs two queries on the shared connection on every check. ProvImaDokum answers True on a
        ' database error as well, so a failed check also blocks changes to the locked fields.
        If ProvImaDokum(bSifra_Dok.ToString) Then
            ' Plain Or evaluates every comparison. A change in any one of the seven fields
            ' compared with the Smesti snapshot is enough to refuse. After DrugoReset the snapshot
            ' is "", so any filled field counts as changed if documents exist for the current key.
            If (bDaliMater <> stDaliMater) Or _
               (bDev <> stDev) Or _
               (bPlus_Minus <> stPlus_Minus) Or _
               (bVl_Izl <> stVl_Izl) Or _
               (bTipDok <> stTipDok) Or _
               (bSifra_Za <> stSifra_Za) Or _
               (bAnal_Prof <> stAnal_Prof) Then
                NasaGreska.Poraka = resTek.GetStrRob("nemozeizm")
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' DaliSifra decides whether the key is taken from the row or left as already placed, for
    ''' example by SmestiKluc. Fields read with Convert.ToString are trimmed; most ObjVoStr fields
    ''' are kept as returned.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Dok = Convert.ToInt32(sqlRead("Sifra_dok"))
            End If
            bImeDok = Convert.ToString(sqlRead("ImeDok")).Trim
            bSifra_Nal = Convert.ToInt32(sqlRead("Sifra_Nal"))
            bNaslovDok = Convert.ToString(sqlRead("NaslovDok")).Trim
            bNaslovIspr = Convert.ToString(sqlRead("NaslovIspr")).Trim
            bNaslovPrIme = Convert.ToString(sqlRead("NaslovPrIme")).Trim
            bNaslovObicPr = Convert.ToString(sqlRead("NaslovObicPr")).Trim
            bNaslovKList = Convert.ToString(sqlRead("NaslovKlist")).Trim
            bDaliMater = Convert.ToString(sqlRead("DaliMater")).Trim
            bDev = Convert.ToString(sqlRead("Dev")).Trim
            bPlus_Minus = Convert.ToString(sqlRead("Plus_Minus")).Trim
            bVl_Izl = Convert.ToString(sqlRead("Vl_Izl")).Trim
            bTipDok = Convert.ToString(sqlRead("TipDok")).Trim
            bSifra_Za = Convert.ToString(sqlRead("Sifra_Za")).Trim
            bAnal_Prof = Convert.ToString(sqlRead("Anal_Prof")).Trim
            bDaliFin = Convert.ToString(sqlRead("DaliFin")).Trim
            bDaliMarza = Convert.ToString(sqlRead("DaliMarza")).Trim
            bDaliFisc = Convert.ToString(sqlRead("DaliFisc")).Trim
            bKoiFixText = ObjVoStr(sqlRead("Koi_FixText")).Trim
            bProTar = Convert.ToString(sqlRead("ProTar")).Trim

            bVoDDV_Knig = Convert.ToString(sqlRead("VoDDV_Knig")).Trim
            bVoTrg_Knig = Convert.ToString(sqlRead("VoTrg_Knig")).Trim
            bKoeKto = Convert.ToString(sqlRead("KoeKto")).Trim

            ' A NULL AnalKupDob leaves bAnKupDob as it was before the call, instead of overwriting
            ' it.
            If (sqlRead("AnalKupDob") Is DBNull.Value) = False Then
                bAnKupDob = Convert.ToString(sqlRead("AnalKupDob")).Trim
            End If
            bObrazec = ObjVoStr(sqlRead("Obrazec"))
            bTipObr = ObjVoStr(sqlRead("TipObr"))
            bNorrelorTekCeni = ObjVoStr(sqlRead("Norrelor_Tek_Ceni"))
            bUpl_Dok = ObjVoInt(sqlRead("Upl_Dok"))
            bOdma_KP = ObjVoInt(sqlRead("Odma_KP"))
            bOdma_Az = ObjVoStr(sqlRead("Odma_Az"))
            bPecBrDok = ObjVoStr(sqlRead("pec_BrDok"))
            bPecImeKup = ObjVoStr(sqlRead("pec_Imekup"))
            bPecImeNase = ObjVoStr(sqlRead("pec_ImeNase"))
            bTekstDolu1 = ObjVoStr(sqlRead("TekstDolu1"))
            bTekstDolu2 = ObjVoStr(sqlRead("TekstDolu2"))
            bTekstDolu3 = ObjVoStr(sqlRead("TekstDolu3"))
            bTekstDolu4 = ObjVoStr(sqlRead("TekstDolu4"))
            bTekstDolu5 = ObjVoStr(sqlRead("TekstDolu5"))
            bTekstDolu6 = ObjVoStr(sqlRead("TekstDolu6"))

            bSif_GrDok = ObjVoStr(sqlRead("Sif_GrDok"))
            bAmbDali = ObjVoStr(sqlRead("AmbDali"))
            bMozeRasknKaf = ObjVoStr(sqlRead("MozeRasknKaf"))
            bImaDanok = ObjVoStr(sqlRead("ImaDanok"))
            bSifra_Dok_Raskn = ObjVoStr(sqlRead("Sifra_Dok_Raskn"))
            bSifra_Dok_RasknNeg = ObjVoStr(sqlRead("Sifra_Dok_RasknNeg"))
            bKolkuDokPec = ObjVoStr(sqlRead("kolku_dok_pec"))
            bPredlIspr = ObjVoStr(sqlRead("predl_ispr"))
            bProvLimit = ObjVoStr(sqlRead("Prov_Limit"))
            bDiskOe = ObjVoStr(sqlRead("Disk_OE"))

            ' Stored raw; the ZaokrSumaDok property applies the offset of 10.
            bZaokrSumaDok = ObjVoInt(sqlRead("Zaokr_Suma_Dok"))
            bDali_Accru = ObjVoStr(sqlRead("Dali_Accru"))
            bDaliStorno = ObjVoStr(sqlRead("DaliStorno")).Trim
            bSifraDokStorno = ObjVoStr(sqlRead("Sifra_Dok_Storno")).Trim
            bFixOrgPrima = ObjVoStr(sqlRead("Fix_Org_Prima2")).Trim
            bForsNetoC = ObjVoStr(sqlRead("ForsNetoC"))
            bDokCenaDev = ObjVoStr(sqlRead("DokCena_Dev"))
            bKom_i_Prim = ObjVoStr(sqlRead("Kom_i_Prim"))
            bOstaviNabc = ObjVoStr(sqlRead("Ostavi_Nabc"))
            bSifraKup = ObjVoStr(sqlRead("Sifra_Kup_Tipd"))
            bOznObrazec = ObjVoStr(sqlRead("Oznaka_Obrazec"))

            bDali_CRR = ObjVoStr(sqlRead("Dali_CRR"))
            bSamoNivel = ObjVoStr(sqlRead("SamoNivel"))
            ' Each of these three reads has its own Try. If the reader lacks the column, the
            ' SqlDataReader name indexer throws, and the field keeps its previous value while
            ' loading continues.
            Try
                bLokacija = ObjVoStr(sqlRead("Lokacija"))
            Catch ex As Exception

            End Try
            Try
                bFix_Rabat = ObjVoDec(sqlRead("Fix_Rabat"))
            Catch ex As Exception
            End Try
            Try
                bPrevzOdSifDok = ObjVoStr(sqlRead("PrevzOdSifDok"))
            Catch ex As Exception
            End Try
            ' The snapshot is taken only after every field has loaded, so VoRed compares against
            ' what the database held.
            stDaliMater = bDaliMater
            stDev = bDev
            stPlus_Minus = bPlus_Minus
            stVl_Izl = bVl_Izl
            stTipDok = bTipDok
            stSifra_Za = bSifra_Za
            stAnal_Prof = bAnal_Prof

        Catch e As Exception
            MsgBox(e.Message + e.Source + e.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether any document already uses this type code, first in Dokr and then, only if
    ''' none is found there, in AnFinDok. It uses the shared connection cn and needs it open.
    ''' </summary>
    Public Shared Function ProvImaDokum(ByVal SifraDok As String) As Boolean
        Dim sqlRead As SqlDataReader
        Dim ImaDokum As Boolean = False
        Dim CmdProv As New SqlCommand
        ' True while a reader is open, so the Catch closes only a reader that is still open.
        Dim bZatv As Boolean = False
        Try
            With CmdProv
                .Connection = cn
                .CommandText = "SELECT top 1 DokrID FROM Dokr WHERE Sifra_dok = @SifraDok"
                .CommandType = CommandType.Text
                .Parameters.Clear()
                ' AddWithValue passes the code as a string parameter, and the server compares it
                ' with Sifra_dok.
                .Parameters.AddWithValue("@SifraDok", SifraDok)
                sqlRead = .ExecuteReader
                bZatv = True
            End With
            If sqlRead.Read Then
                ImaDokum = True
            Else
                ImaDokum = False
            End If
            ' The first reader must be closed before the same connection can run the second query.
            sqlRead.Close()
            bZatv = False
            If ImaDokum = False Then
                With CmdProv
                    .Connection = cn
                    .CommandText = "SELECT top 1 ANID FROM AnFinDok WHERE Sifra_dok = @SifraDok"
                    .CommandType = CommandType.Text
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@SifraDok", SifraDok)
                    sqlRead = .ExecuteReader

                    bZatv = True
                End With
                If sqlRead.Read Then
                    ImaDokum = True
                Else
                    ImaDokum = False
                End If
                sqlRead.Close()
                bZatv = False
            End If
            Return ImaDokum
        Catch e As Exception
            If bZatv Then
                sqlRead.Close()
            End If
            MsgBox(e.Message + e.Source + e.GetBaseException.ToString)
            ' On any error the answer is True, "documents exist", which makes VoRed refuse changes
            ' to the locked fields.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the part of KoeKto up to the first space, or "" for an empty code or when the record
    ''' cannot be loaded. Each call loads a fresh instance from the database.
    ''' </summary>
    Public Shared Function PrvoKonto(ByVal Sifra_Dok As String) As String
        If Sifra_Dok.Trim = "" Then
            Return ""
        End If
        Dim PomTipD As New BazaTipDok
        Dim NasaGreska As Greski
        Dim KeoKto As String
        Dim Dekodir As String
        If PomTipD.Podigni(Sifra_Dok, PodigniOpcii.Postoecki, NasaGreska) = False Then
            Return ""
        End If
        KeoKto = PomTipD.KoeKto.Trim
        ' After Trim the string cannot start with a space, so index1 is either -1 or greater than
        ' 0. For example, "2200 2300" gives "2200", while "2200" has no space and is returned
        ' whole.
        Dim index1 As Integer = KeoKto.IndexOf(" ")
        If index1 > 0 Then
            Dekodir = KeoKto.Substring(0, index1)
            Return Dekodir
        ElseIf KeoKto.Length > 0 Then
            Return KeoKto
        Else
            Return ""
        End If
    End Function
    Public ReadOnly Property Sifra_Dok() As Integer
        Get
            Sifra_Dok = bSifra_Dok
        End Get
    End Property
    ''' <summary>
    ''' Stores the trimmed value and calls ObrabCepnat(True) only when that trimmed value differs
    ''' from the stored one, so setting the same text again does nothing.
    ''' </summary>
    Public Property ImeDok() As String
        Get
            ImeDok = bImeDok
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimVred As String = Trim(NovaVred)
            If TrimVred <> bImeDok Then
                bImeDok = TrimVred
                ObrabCepnat(True)
            End If

        End Set
    End Property
    ''' <summary>
    ''' Unlike ImeDok, the value is stored without trimming.
    ''' </summary>
    Public Property NaslovDok() As String
        Get
            NaslovDok = bNaslovDok
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bNaslovDok Then
                bNaslovDok = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Assigns directly: no change check and no ObrabCepnat call. KoiFixText, Vl_Izl, TipDok,
    ''' Sifra_Za, Anal_Prof, DaliFin, ProTar, VoDDV_Knig, VoTRG_Knig and KoeKto follow the same
    ''' pattern.
    ''' </summary>
    Public Property NaslovIspr() As String
        Get
            NaslovIspr = bNaslovIspr

        End Get
        Set(ByVal Value As String)
            bNaslovIspr = Value
        End Set
    End Property
    Public Property NaslovPrIme() As String
        Get
            NaslovPrIme = bNaslovPrIme
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimVred As String = Trim(NovaVred)
            If TrimVred <> bNaslovPrIme Then
                bNaslovPrIme = TrimVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NaslovObicPr() As String
        Get
            NaslovObicPr = bNaslovObicPr
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimVred As String = Trim(NovaVred)
            If TrimVred <> bNaslovObicPr Then
                bNaslovObicPr = TrimVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NaslovKlist() As String
        Get
            NaslovKlist = bNaslovKList
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimVred As String = Trim(NovaVred)
            If TrimVred <> bNaslovKList Then
                bNaslovKList = TrimVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' One of the seven locked fields; a new value is accepted here, but VoRed refuses to save it
    ''' if documents exist.
    ''' </summary>
    Public Property DaliMater() As String
        Get
            DaliMater = bDaliMater
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimVred As String = Trim(NovaVred)
            If TrimVred <> bDaliMater Then
                bDaliMater = TrimVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dev() As String
        Get
            Dev = bDev
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimVred As String = Trim(NovaVred)
            If TrimVred <> bDev Then
                bDev = TrimVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Plus_Minus() As String
        Get
            Plus_Minus = bPlus_Minus
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimVred As String = Trim(NovaVred)
            If TrimVred <> bPlus_Minus Then
                bPlus_Minus = TrimVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliStorno() As String
        Get
            DaliStorno = bDaliStorno
        End Get
        Set(ByVal NovaVred As String)
            Dim TrimStorno As String = Trim(NovaVred)
            If TrimStorno <> bDaliStorno Then
                bDaliStorno = TrimStorno
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SifraDokStorno() As String
        Get
            SifraDokStorno = bSifraDokStorno
        End Get
        Set(ByVal NovaVred As String)
            ' Uses the String.Trim method rather than the Trim function.
            Dim TrimStorno As String = NovaVred.Trim
            If TrimStorno <> bSifraDokStorno Then
                bSifraDokStorno = TrimStorno
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliMarza() As String
        Get
            DaliMarza = bDaliMarza
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bDaliMarza Then
                bDaliMarza = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliFisc() As String
        Get
            DaliFisc = bDaliFisc
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bDaliFisc Then
                bDaliFisc = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property AmbDali() As String
        Get
            AmbDali = bAmbDali
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bAmbDali Then
                bAmbDali = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property MozeRasknKaf() As String
        Get
            MozeRasknKaf = bMozeRasknKaf
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bMozeRasknKaf Then
                bMozeRasknKaf = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ImaDanok() As String
        Get
            ImaDanok = bImaDanok
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bImaDanok Then
                bImaDanok = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ForsNetoC() As String
        Get
            ForsNetoC = bForsNetoC
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bForsNetoC Then
                bForsNetoC = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DokCenaDev() As String
        Get
            DokCenaDev = bDokCenaDev
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bDokCenaDev Then
                bDokCenaDev = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property KolkuDokPec() As String
        Get
            KolkuDokPec = bKolkuDokPec
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bKolkuDokPec Then
                bKolkuDokPec = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' The comparison uses the raw value but the stored value is trimmed. For example, " A" against
    ''' a stored "A" counts as a change, stores "A" and calls ObrabCepnat.
    ''' </summary>
    Public Property FixOrgPrima() As String
        Get
            FixOrgPrima = bFixOrgPrima
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bFixOrgPrima Then
                bFixOrgPrima = NovaVred.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PredlIspr() As String
        Get
            PredlIspr = bPredlIspr
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bPredlIspr Then
                bPredlIspr = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DiskOE() As String
        Get
            DiskOE = bDiskOe
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bDiskOe Then
                bDiskOe = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property KoiFixText() As String
        Get
            KoiFixText = bKoiFixText
        End Get
        Set(ByVal NovaVred As String)
            bKoiFixText = NovaVred
        End Set
    End Property

    Public Property Vl_Izl() As String
        Get
            Vl_Izl = bVl_Izl
        End Get
        Set(ByVal Value As String)
            bVl_Izl = Value
        End Set
    End Property
    ''' <summary>
    ''' One of the locked fields, yet it is set directly without the change check used by DaliMater
    ''' or Dev.
    ''' </summary>
    Public Property TipDok() As String
        Get
            TipDok = bTipDok
        End Get
        Set(ByVal Value As String)
            bTipDok = Value
        End Set
    End Property
    Public Property Sifra_Za() As String
        Get
            Sifra_Za = bSifra_Za
        End Get
        Set(ByVal Value As String)
            bSifra_Za = Value
        End Set
    End Property
    Public Property Anal_Prof() As String
        Get
            Anal_Prof = bAnal_Prof
        End Get
        Set(ByVal Value As String)
            bAnal_Prof = Value
        End Set
    End Property
    Public Property DaliFin() As String
        Get
            DaliFin = bDaliFin
        End Get
        Set(ByVal Value As String)
            bDaliFin = Value
        End Set
    End Property
    Public Property ProTar() As String
        Get
            ProTar = bProTar
        End Get
        Set(ByVal Value As String)
            bProTar = Value
        End Set
    End Property
    Public Property VoDDV_Knig() As String
        Get
            VoDDV_Knig = bVoDDV_Knig
        End Get
        Set(ByVal Value As String)
            bVoDDV_Knig = Value
        End Set
    End Property
    Public Property VoTRG_Knig() As String
        Get
            VoTRG_Knig = bVoTrg_Knig
        End Get
        Set(ByVal Value As String)
            bVoTrg_Knig = Value
        End Set
    End Property
    ''' <summary>
    ''' PrvoKonto reads this value and takes its first space-separated part.
    ''' </summary>
    Public Property KoeKto() As String
        Get
            KoeKto = bKoeKto
        End Get
        Set(ByVal Value As String)
            bKoeKto = Value
        End Set
    End Property

    Public Property Sifra_Nal() As Integer
        Get
            Sifra_Nal = bSifra_Nal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bSifra_Nal Then
                bSifra_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Codes below 10, including the 0 set by DrugoReset, fall back to the global
    ''' TekParam.ZaokrFra; codes of 10 and above have 10 subtracted. For example, 12 gives 2 and 10
    ''' gives 0.
    ''' </summary>
    ReadOnly Property ZaokrSumaDok() As Integer
        Get
            If bZaokrSumaDok < 10 Then
                Return TekParam.ZaokrFra
            Else
                Return bZaokrSumaDok - 10
            End If
        End Get
    End Property
    ''' <summary>
    ''' Smesti fills it only from a non-NULL column, and VoRed requires it to be non-empty.
    ''' </summary>
    Public Property AnalKupDob() As String
        Get
            AnalKupDob = bAnKupDob
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bAnKupDob Then
                bAnKupDob = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' These values are filled only by Smesti and cleared by DrugoReset; there is no setter and
    ''' ParamOpst does not send them.
    ''' </summary>
    ReadOnly Property Obrazec() As String
        Get
            Obrazec = bObrazec
        End Get
    End Property

    ReadOnly Property TipObr() As String
        Get
            TipObr = bTipObr
        End Get
    End Property
    ReadOnly Property Norrelor_Tek_Ceni() As String
        Get
            Norrelor_Tek_Ceni = bNorrelorTekCeni
        End Get
    End Property
    ReadOnly Property OdmaAz() As String
        Get
            OdmaAz = bOdma_Az
        End Get
    End Property
    ReadOnly Property UplDok() As Integer
        Get
            UplDok = bUpl_Dok
        End Get
    End Property

    ReadOnly Property Odma_KP() As Integer
        Get
            Odma_KP = bOdma_KP
        End Get

    End Property
    ReadOnly Property PecBrDok() As String
        Get
            PecBrDok = bPecBrDok
        End Get
    End Property
    ReadOnly Property PecImeKup() As String
        Get
            PecImeKup = bPecImeKup
        End Get
    End Property
    ReadOnly Property PecImeNase() As String
        Get
            PecImeNase = bPecImeNase
        End Get
    End Property
    ReadOnly Property TekstDolu1() As String
        Get
            TekstDolu1 = bTekstDolu1
        End Get
    End Property
    ReadOnly Property TekstDolu2() As String
        Get
            TekstDolu2 = bTekstDolu2
        End Get
    End Property
    ReadOnly Property TekstDolu3() As String
        Get
            TekstDolu3 = bTekstDolu3
        End Get
    End Property
    ReadOnly Property TekstDolu4() As String
        Get
            TekstDolu4 = bTekstDolu4
        End Get
    End Property
    ReadOnly Property TekstDolu5() As String
        Get
            TekstDolu5 = bTekstDolu5
        End Get
    End Property
    ReadOnly Property TekstDolu6() As String
        Get
            TekstDolu6 = bTekstDolu6
        End Get
    End Property

    ReadOnly Property Kom_i_Prim() As String
        Get
            Kom_i_Prim = bKom_i_Prim
        End Get
    End Property
    ReadOnly Property Ostavi_Nabc() As String
        Get
            Ostavi_Nabc = bOstaviNabc
        End Get
    End Property
    Public Property Sif_GrDok() As String
        Get
            Sif_GrDok = bSif_GrDok
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bSif_GrDok Then
                bSif_GrDok = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifraKup
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bSifraKup Then
                bSifraKup = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Oznaka_Obrazec() As String
        Get
            Oznaka_Obrazec = bOznObrazec
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bOznObrazec Then
                bOznObrazec = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' As with FixOrgPrima, the raw value is compared and the trimmed value is stored; ParamOpst
    ''' sends an empty result as NULL.
    ''' </summary>
    Public Property Sifra_Dok_Raskn() As String
        Get
            Sifra_Dok_Raskn = bSifra_Dok_Raskn
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bSifra_Dok_Raskn Then
                bSifra_Dok_Raskn = NovaVred.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Dok_RasknNeg() As String
        Get
            Sifra_Dok_RasknNeg = bSifra_Dok_RasknNeg

        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bSifra_Dok_RasknNeg Then
                bSifra_Dok_RasknNeg = NovaVred.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ProvLimit() As String
        Get
            ProvLimit = bProvLimit
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bProvLimit Then
                bProvLimit = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dali_Accru() As String
        Get
            Dali_Accru = bDali_Accru
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bDali_Accru Then
                bDali_Accru = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dali_CRR() As String
        Get
            Dali_CRR = bDali_CRR
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bDali_CRR Then
                bDali_CRR = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SamoNivel() As String
        Get
            SamoNivel = bSamoNivel
        End Get
        Set(ByVal NovaVred As String)
            If NovaVred <> bSamoNivel Then
                bSamoNivel = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Assigns and calls ObrabCepnat(True) even when the value is unchanged. PrevzOdSifDok does the
    ''' same.
    ''' </summary>
    Public Property Lokacija() As String
        Get
            Lokacija = bLokacija
        End Get
        Set(ByVal NovaVred As String)
            bLokacija = NovaVred
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrevzOdSifDok() As String
        Get
            PrevzOdSifDok = bPrevzOdSifDok
        End Get
        Set(ByVal NovaVred As String)
            bPrevzOdSifDok = NovaVred
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Stays 0 after DrugoReset when the Fix_Rabat column is missing from the loaded row, because
    ''' of the guarded read in Smesti.
    ''' </summary>
    ReadOnly Property Fix_Rabat() As Decimal
        Get
            Fix_Rabat = bFix_Rabat
        End Get
    End Property

    ''' <summary>
    ''' Returns the document name for a type code, or "" when the code is blank or no record loads.
    ''' Like PrvoKonto, it runs a full database load for each call.
    ''' </summary>
    Public Shared Function DajIme(ByVal SifDok As String) As String
        If SifDok.Trim = "" Then
            Return ""
        End If
        Dim PomTipDok As New BazaTipDok
        Dim NasaGreska As Greski
        If PomTipDok.Podigni(SifDok, PodigniOpcii.Postoecki, NasaGreska) Then
            Return PomTipDok.ImeDok
        Else
            Return ""
        End If
    End Function
End Class
