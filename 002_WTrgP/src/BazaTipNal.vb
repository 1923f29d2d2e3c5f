' Binds the TipNal table to the BazaOpstObj framework; unlike its string-keyed fields, the row is
' keyed by an integer Sifra_Nal. The overrides build SqlCommand parameters for load, insert,
' update and delete, copy a reader row into the fields in Smesti, and check the name, Knizi and
' SvojNal in VoRed before a save. Setters call ObrabCepnat only when the value changes, and some
' of them trim the input. Several cashbook-related fields are only loaded and exposed read-only.
' The shared DaliPredlNarNal and DajIme load a row by code and return one field, or "" on failure.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaTipNal
    Inherits BazaOpstObj
    ''' <summary>
    ''' The key is an Integer; string codes reach it through Konv.TxtVoInt in SmestiKluc.
    ''' </summary>
    Dim bSifra_Nal As Integer
    Dim bImeNal As String
    Dim bKnizi As String 'да = "Y";  не = "N";
    Dim bSvojNal As String 'да = "Y";  не = "N";
    Dim bMoraSubAn As String
    Dim bNorrelorDanok As String
    Dim bNorrelorDanokDev As String
    Dim bPredlDatNaDok As String
    Dim bVoDDVKnig As String
    Dim bKojaKnigaFakt As String
    Dim bPredlNarNal As String
    Dim bKto_Blag As String
    ''' <summary>
    ''' This field, and bKtoAnalDefBlag, bDozvKursBlag, bForsKurs and bKto_Anal_Kontra_Avt, are
    ''' filled only by Smesti and exposed read-only. ParamOpst does not send any of them.
    ''' </summary>
    Dim bSimeValBlag As String
    Dim bKtoAnalDefBlag As String
    Dim bDozvKursBlag As String
    Dim bForsKurs As Decimal
    Dim bKto_Anal_Kontra_Avt As String

    Public Shadows Delegate Sub DodeliOdObjEventHandler()
    Public Shadows Event DodeliOdObj As DodeliOdObjEventHandler

    Sub New()
    End Sub

    Protected Overrides Sub KlucReset()
        bSifra_Nal = 0
    End Sub

    Public Overrides Function InternoIme() As String
        Return "TipNal"
    End Function

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' This is the overload for text codes; how non-numeric text converts is decided by
        ' Konv.TxtVoInt.
        bSifra_Nal = Konv.TxtVoInt(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Nal = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeNal = ""
        bKnizi = ""
        bSvojNal = ""
        bMoraSubAn = ""
        bNorrelorDanok = ""
        bNorrelorDanokDev = ""
        bPredlDatNaDok = ""
        bVoDDVKnig = ""
        bKojaKnigaFakt = ""
        bKto_Blag = ""
        bSimeValBlag = ""
        bKtoAnalDefBlag = ""
        bDozvKursBlag = ""
        bForsKurs = 0D
        bPredlNarNal = ""
        bKto_Anal_Kontra_Avt = ""


        ' The event is raised after every field is cleared, so listeners see the empty state.
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNalog"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniNalog"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Sends the same twelve parameters for both insert and update. Clearing first keeps parameters
    ''' from a previous use of the command from being added twice.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_Nal", bSifra_Nal))
            .Parameters.Add(New SqlParameter("@ImeNal", bImeNal))
            .Parameters.Add(New SqlParameter("@Knizi", bKnizi))
            .Parameters.Add(New SqlParameter("@SvojNal", bSvojNal))
            .Parameters.Add(New SqlParameter("@MoraSubAn", bMoraSubAn))
            .Parameters.Add(New SqlParameter("@NorrelorDanok", bNorrelorDanok))
            .Parameters.Add(New SqlParameter("@NorrelorDanokDev", bNorrelorDanokDev))
            .Parameters.Add(New SqlParameter("@PredlDatNaDok", bPredlDatNaDok))
            .Parameters.Add(New SqlParameter("@VoDDV_Knig", bVoDDVKnig))
            .Parameters.Add(New SqlParameter("@KojaKnigaFakt", bKojaKnigaFakt))
            ' An empty account is sent as a database NULL, not as "". IIf evaluates both branches,
            ' which does no harm here because both are plain values.
            .Parameters.Add(New SqlParameter("@Kto_Blag", IIf(bKto_Blag = "", DBNull.Value, bKto_Blag)))
            .Parameters.Add(New SqlParameter("@Predl_Nar_Nal", bPredlNarNal))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            ' The integer key is passed to the generic delete procedure, which also takes the
            ' table name in @Tabela.
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Nal))
            .Parameters.Add(New SqlParameter("@Tabela", "TipNal"))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim NevneseniResurs As String = resTek.GetStrRob("nevneseno")
        Dim ResPole As String = resTek.GetStrRob("pole")
        Dim NevnPole As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The checks run in order and report only the first missing field. If ImeNal and Knizi are
        ' both empty, only ImeNal is named.
        If bImeNal = "" Then
            NevnPole = resTek.GetStrRob("m-ImeNal")
        ElseIf bKnizi = "" Then
            NevnPole = resTek.GetStrRob("m-Knizi")
        ElseIf bSvojNal = "" Then
            NevnPole = resTek.GetStrRob("m-SvojNal")
        End If

        If NevnPole <> "" Then
            NasaGreska.Poraka = NevneseniResurs + ResPole + NevnPole
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key is read only when asked, so a reload can keep the current number.
            If DaliSifra Then
                bSifra_Nal = Convert.ToInt32(sqlRead("Sifra_Nal"))
            End If

            bImeNal = Convert.ToString(sqlRead("ImeNal")).Trim()
            ' Knizi and SvojNal go through Convert.ToString, which gives "" for DBNull; the rest
            ' go through Konv.ObjVoStr.
            bKnizi = Convert.ToString(sqlRead("Knizi")).Trim() 'да = "Y";  не = "N";
            bSvojNal = Convert.ToString(sqlRead("SvojNal")).Trim() 'да = "Y";  не = "N";
            bMoraSubAn = Konv.ObjVoStr(sqlRead("MoraSubAn")).Trim()
            bNorrelorDanok = Konv.ObjVoStr(sqlRead("NorrelorDanok")).Trim()
            bNorrelorDanokDev = Konv.ObjVoStr(sqlRead("NorrelorDanokDev")).Trim()
            ' From here on, the values are stored without trimming, unlike the fields above.
            bPredlDatNaDok = Konv.ObjVoStr(sqlRead("PredlDatNaDok"))
            bVoDDVKnig = Konv.ObjVoStr(sqlRead("VoDDV_KNig"))
            bKojaKnigaFakt = Konv.ObjVoStr(sqlRead("KojaKnigaFakt"))
            bKto_Blag = Konv.ObjVoStr(sqlRead("Kto_Blag"))
            bSimeValBlag = Konv.ObjVoStr(sqlRead("SimeVal_Blag"))
            bKtoAnalDefBlag = Konv.ObjVoStr(sqlRead("Kto_Anal_Def_Blag"))
            bDozvKursBlag = Konv.ObjVoStr(sqlRead("Dozv_Kurs_Blag"))
            bForsKurs = Konv.ObjVoDec(sqlRead("Fors_Kurs"))
            bPredlNarNal = Konv.ObjVoStr(sqlRead("Predl_Nar_Nal"))
            bKto_Anal_Kontra_Avt = Konv.ObjVoStr(sqlRead("Kto_Anal_Kontra_Avt"))
        Catch exExc As Exception
            MsgBox(exExc.Message & exExc.Source & exExc.GetBaseException().ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_tar As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New SqlParameter("@Tabela", "TipNal"))
        End With
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_tar As Integer)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New SqlParameter("@Tabela", "TipNal"))
        End With
    End Sub
    '--------------------------Property Let & Property Get------------------------------------------------

    Public ReadOnly Property Sifra_Nal() As Integer
        Get
            ' Read-only from outside: the key changes only through SmestiKluc, KlucReset or a load
            ' in Smesti.
            Return bSifra_Nal
        End Get
    End Property

    Public Property ImeNal() As String
        Get
            Return bImeNal
        End Get
        Set(ByVal Value As String)
            Dim pomIme As String
            ' The value is trimmed before the comparison, so the same name with extra spaces
            ' counts as no change and does not call ObrabCepnat.
            pomIme = Trim(Value)
            If pomIme <> bImeNal Then
                bImeNal = pomIme
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SvojNal() As String
        Get
            Return bSvojNal
        End Get
        Set(ByVal Value As String)
            Dim PomSvojNal As String
            PomSvojNal = Trim(Value)
            If PomSvojNal <> bSvojNal Then
                bSvojNal = PomSvojNal
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Knizi() As String 'да = "Y";  не = "N";
        Get
            Return bKnizi
        End Get
        Set(ByVal Value As String)
            Dim PomKnizi As String
            PomKnizi = Trim(Value)
            If PomKnizi <> bKnizi Then
                bKnizi = PomKnizi
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MoraSubAn() As String
        Get
            Return bMoraSubAn
        End Get
        Set(ByVal Value As String)
            Dim PomMoraSubAn As String
            PomMoraSubAn = Trim(Value)
            If PomMoraSubAn <> bMoraSubAn Then
                bMoraSubAn = PomMoraSubAn
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NorrelorDanok() As String
        Get
            Return bNorrelorDanok
        End Get
        Set(ByVal Value As String)
            Dim PomNorrelorDanok As String
            PomNorrelorDanok = Trim(Value)
            If PomNorrelorDanok <> bNorrelorDanok Then
                bNorrelorDanok = PomNorrelorDanok
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NorrelorDanokDev() As String
        Get
            Return bNorrelorDanokDev
        End Get
        Set(ByVal Value As String)
            Dim NovaVred As String
            NovaVred = Trim(Value)
            If NovaVred <> bNorrelorDanokDev Then
                bNorrelorDanokDev = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PredlDatNaDok() As String
        Get
            Return bPredlDatNaDok
        End Get
        Set(ByVal Value As String)
            ' The raw value is compared but the trimmed value is stored. So " X" against a stored
            ' "X" counts as a change and still calls ObrabCepnat.
            If Value <> bPredlDatNaDok Then
                bPredlDatNaDok = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property VoDDV_Knig() As String
        Get
            Return bVoDDVKnig
        End Get
        Set(ByVal Value As String)
            ' Stored exactly as given with no trimming, so values that differ only in spaces count
            ' as changes.
            If Value <> bVoDDVKnig Then
                bVoDDVKnig = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property KojaKnigaFakt() As String
        Get
            Return bKojaKnigaFakt
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaKnigaFakt Then
                bKojaKnigaFakt = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Kto_Blag() As String
        Get
            Return bKto_Blag
        End Get
        Set(ByVal Value As String)
            ' An empty string set here is later sent as NULL by ParamOpst.
            If Value <> bKto_Blag Then
                bKto_Blag = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public ReadOnly Property SimeVal_Blag() As String
        Get
            Return bSimeValBlag
        End Get
    End Property
    Public ReadOnly Property Kto_Anal_Def_Blag() As String
        Get
            Return bKtoAnalDefBlag
        End Get
    End Property

    Public ReadOnly Property Kto_Anal_Kontra_Avt() As String
        Get
            Return bKto_Anal_Kontra_Avt
        End Get
    End Property

    Public ReadOnly Property Dozv_Kurs_Blag() As String
        Get
            Return bDozvKursBlag
        End Get
    End Property
    Public ReadOnly Property Fors_Kurs() As Decimal
        Get
            Return bForsKurs
        End Get
    End Property

    Public Property Predl_Nar_Nal() As String
        Get
            Return bPredlNarNal
        End Get
        Set(ByVal Value As String)
            ' Stored without trimming, and sent as @Predl_Nar_Nal by ParamOpst.
            If Value <> bPredlNarNal Then
                bPredlNarNal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Shared Function DaliPredlNarNal(ByVal wSifNal As String) As String
        Dim PomNal As New BazaTipNal
        Dim NasaGreska As Greski

        ' Works on a temporary instance. A failed load and an empty stored value both return "",
        ' so callers cannot tell the two apart.
        If PomNal.Podigni(wSifNal, PodigniOpcii.Postoecki, NasaGreska) Then
            Return PomNal.Predl_Nar_Nal
        Else
            Return ""
        End If

    End Function

    Shared Function DajIme(ByVal SifNal As String) As String
        ' A blank or all-space code returns "" at once, without creating an instance or loading
        ' anything.
        If SifNal.Trim() = "" Then Return ""

        Dim wBaza As New BazaTipNal
        Dim NasaGreska As Greski

        If wBaza.Podigni(SifNal, PodigniOpcii.Postoecki, NasaGreska) Then
            Return wBaza.ImeNal
        Else
            Return ""
        End If
    End Function

End Class
