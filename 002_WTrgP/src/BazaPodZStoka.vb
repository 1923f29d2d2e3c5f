' Holds one record keyed by bSifra, with dates, customer and object codes, place fields and an
' importer, and moves it to and from SQL stored procedures through the BazaOpstObj overrides. The
' base class calls ParamNov, ParamIzm, ParamBrisi or ParamPodigni to fill a SqlCommand, and Smesti
' to copy a data reader row into the fields. Empty strings and DefDatum dates are sent as DBNull
' when saving. DrugoReset fills default values and raises DodeliOdObj so listeners can refresh.
' Property setters here only store values; none of them reloads the record or marks it changed.
Option Strict Off
Option Explicit On 

Imports System


Public Class BazaPodZStoka
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised from DrugoReset and DodatnoRaise, so subscribers are told whenever the fields are
    ''' reset or the base class asks for an extra notification.
    ''' </summary>
    Public Event DodeliOdObj()

    Private bSifra As String
    Private bDatIzd As Date
    Private bDatRagj As Date
    Private bPol As String
    Private bRasa As String
    Private bBrMarkicaMajka As String
    Private bSifKupOdg As String
    Private bSifObjOdg As String
    Private bBrSertifZdrav As String
    Private bSifKupSert As String
    ''' <summary>
    ''' bDatSertif, bDatKolenje and bDat_Rasekuv use DefDatum as the not-set marker, which ParamOpst
    ''' turns into DBNull.
    ''' </summary>
    Private bDatSertif As Date
    Private bDatKolenje As Date
    Private bRodenoVo As String
    Private bOdgledanoVo As String
    Private bZaklanoVo As String
    Private bRasecenoVo As String
    Private bDat_Rasekuv As Date
    Private bUvoznik As String


    Public Overrides Function InternoIme() As String
        InternoIme = "PodZStoka"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Sifra
    End Sub

    ''' <summary>
    ''' Issue and birth dates start at PrvDatumGod(Today), Pol starts as "2", optional strings start
    ''' empty and optional dates start at DefDatum, so a fresh record saves NULL for every optional
    ''' column.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDatIzd = PrvDatumGod(Today)
        bDatRagj = PrvDatumGod(Today)
        bPol = "2"
        bRasa = ""
        bBrMarkicaMajka = ""
        bSifKupOdg = ""
        bSifObjOdg = ""
        bBrSertifZdrav = ""
        bSifKupSert = ""
        bDatSertif = DefDatum
        bDatKolenje = DefDatum
        bRodenoVo = ""
        bOdgledanoVo = ""
        bZaklanoVo = ""
        bRasecenoVo = ""
        bDat_Rasekuv = DefDatum
        bUvoznik = ""

        ' Raised after all fields are set, so a handler reading the properties sees only the reset
        ' values.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' ParamOpst clears the parameters first, so a command reused from an earlier call does not
    ''' carry duplicate parameters.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajPodZStoka"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPodZStoka"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Fills all 18 parameters for both insert and update. Issue date, birth date, Pol and the key
    ''' are always sent as they are. Every other field becomes DBNull when empty, e.g. bRasa = ""
    ''' sends DBNull.Value while bRasa = "A1" sends "A1".
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@BrMarkica", bSifra))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dat_Izdavanje", bDatIzd))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dat_Ragjanje", bDatRagj))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Pol", bPol))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Rasa", IIf(bRasa = "", DBNull.Value, bRasa)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@BrMarkicaMajka", IIf(bBrMarkicaMajka = "", DBNull.Value, bBrMarkicaMajka)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_KupOdgoj", IIf(bSifKupOdg = "", DBNull.Value, bSifKupOdg)))
            ' IIf evaluates both branches, so ObjVoInt(bSifObjOdg) runs even when the field is
            ' empty; only its result is discarded in that case.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Obj", IIf(bSifObjOdg = "", DBNull.Value, ObjVoInt(bSifObjOdg))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@BrSertifZdrav", IIf(bBrSertifZdrav = "", DBNull.Value, bBrSertifZdrav)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_KupSertif", IIf(bSifKupSert = "", DBNull.Value, bSifKupSert)))
            ' Dates are compared against DefDatum rather than an empty string, so a date left at
            ' its reset value is stored as NULL.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dat_Sertif", IIf(bDatSertif = DefDatum, DBNull.Value, ObjVoDate(bDatSertif))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dat_Kolenje", IIf(bDatKolenje = DefDatum, DBNull.Value, ObjVoDate(bDatKolenje))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@RodenoVo", IIf(bRodenoVo = "", DBNull.Value, bRodenoVo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@OdgledanoVo", IIf(bOdgledanoVo = "", DBNull.Value, bOdgledanoVo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ZaklanoVo", IIf(bZaklanoVo = "", DBNull.Value, bZaklanoVo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@RasecenoVo", IIf(bRasecenoVo = "", DBNull.Value, bRasecenoVo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dat_Rasekuv", IIf(bDat_Rasekuv = DefDatum, DBNull.Value, ObjVoDate(bDat_Rasekuv))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Uvoznik", IIf(bUvoznik = "", DBNull.Value, bUvoznik)))

        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisPodZStoka"
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSifra))
        End With
    End Sub

    ''' <summary>
    ''' Rejects only a Nedefiniran object. Polinja is never filled with a field name, so any other
    ''' state passes and the combined nevneseno + pole + Polinja message is never produced.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        ' Za sekoe pole vneseno vo objektot posebno se javuvaat razlicni poraki za greska (vo slucaj za greska )
        ' Vo ovaa rutina treba da se navede posebna poraka za sekoe pole i brojka za greska (vo slucaj da ima greska)
        ' Prvin se zema poraka za deloven objekt, zatoa sto ke se vazi za sekoe pole od slogot posebno
        ' i potoa se dodava porakata na konkretnoto pole
        Dim nevneseno As String = resTek.GetStrRob("nevneseno")
        Dim pole As String = resTek.GetStrRob("pole")
        Dim Polinja As String = ""
        ' The literal "Nedefiniran" goes into NasaGreska.Poraka, and the resource strings read
        ' above are not used in this case.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Polinja <> "" Then
            NasaGreska.Poraka = nevneseno + pole + Polinja
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' DaliSifra decides whether the key is overwritten from the BrMarkica column; the other 17
    ''' columns are always read. Values are stored untrimmed.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' If a column read throws, the error is shown in a message box and swallowed. Fields
        ' assigned before the failure keep their new values, while later fields keep their old
        ' ones.
        Try
            If DaliSifra Then
                bSifra = ObjVoStr(sqlRead.Item("BrMarkica"))
            End If
            bDatIzd = ObjVoDate(sqlRead.Item("Dat_Izdavanje"))
            bDatRagj = ObjVoDate(sqlRead.Item("Dat_Ragjanje"))
            bPol = ObjVoStr(sqlRead.Item("Pol"))
            bRasa = ObjVoStr(sqlRead.Item("Rasa"))
            bBrMarkicaMajka = ObjVoStr(sqlRead.Item("BrMarkicaMajka"))
            bSifKupOdg = ObjVoStr(sqlRead.Item("Sifra_KupOdgoj"))
            bSifObjOdg = ObjVoStr(sqlRead.Item("Sifra_Obj"))
            bBrSertifZdrav = ObjVoStr(sqlRead.Item("BrSertifZdrav"))
            bSifKupSert = ObjVoStr(sqlRead.Item("Sifra_KupSertif"))
            bDatSertif = ObjVoDate(sqlRead.Item("Dat_Sertif"))
            bDatKolenje = ObjVoDate(sqlRead.Item("Dat_Kolenje"))
            bRodenoVo = ObjVoStr(sqlRead.Item("RodenoVo"))
            bOdgledanoVo = ObjVoStr(sqlRead.Item("OdgledanoVo"))
            bZaklanoVo = ObjVoStr(sqlRead.Item("ZaklanoVo"))
            bRasecenoVo = ObjVoStr(sqlRead.Item("RasecenoVo"))
            bDat_Rasekuv = ObjVoDate(sqlRead.Item("Dat_Rasekuv"))
            bUvoznik = ObjVoStr(sqlRead.Item("Uvoznik"))

        Catch err As Exception
            MsgBox(err.Message + err.Source + err.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The key is taken from the pSifra argument, not from bSifra, so the record requested can
    ''' differ from the one currently held until Smesti fills the fields.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniPodZStoka"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", pSifra))
        End With
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Read-only: the key changes only through SmestiKluc, KlucReset or Smesti with DaliSifra True.
    ''' </summary>
    ReadOnly Property Sifra() As String
        Get
            Sifra = bSifra
        End Get
    End Property

    Property DatumIzd() As Date
        Get
            DatumIzd = bDatIzd
        End Get
        Set(ByVal NovaVrednost As Date)
            ' An equal value exits early. A different value is simply stored, with no reload or
            ' change notification.
            If NovaVrednost = bDatIzd Then
                Exit Property
            End If
            bDatIzd = NovaVrednost
        End Set
    End Property

    Property DatumRagj() As Date
        Get
            DatumRagj = bDatRagj
        End Get
        Set(ByVal NovaVrednost As Date)
            If NovaVrednost = bDatRagj Then
                Exit Property
            End If
            bDatRagj = NovaVrednost
        End Set
    End Property
    Property DatumSert() As Date
        Get
            DatumSert = bDatSertif
        End Get
        Set(ByVal NovaVrednost As Date)
            If NovaVrednost = bDatSertif Then
                Exit Property
            End If
            bDatSertif = NovaVrednost
        End Set
    End Property
    Property DatumKol() As Date
        Get
            DatumKol = bDatKolenje
        End Get
        Set(ByVal NovaVrednost As Date)
            If NovaVrednost = bDatKolenje Then
                Exit Property
            End If
            bDatKolenje = NovaVrednost
        End Set
    End Property
    ''' <summary>
    ''' String setters store the value exactly as given, without trimming, so a value of spaces only
    ''' is not empty and is saved as-is rather than as NULL.
    ''' </summary>
    Public Property Pol() As String
        Get
            Pol = bPol
        End Get
        Set(ByVal Value As String)
            bPol = Value
        End Set
    End Property
    Public Property Rasa() As String
        Get
            Rasa = bRasa
        End Get
        Set(ByVal Value As String)
            bRasa = Value
        End Set
    End Property
    Public Property BrMarkMajka() As String
        Get
            BrMarkMajka = bBrMarkicaMajka
        End Get
        Set(ByVal Value As String)
            bBrMarkicaMajka = Value
        End Set
    End Property
    Public Property SifKupOdg() As String
        Get
            SifKupOdg = bSifKupOdg
        End Get
        Set(ByVal Value As String)
            bSifKupOdg = Value
        End Set
    End Property
    Public Property SifObjOdg() As String
        Get
            SifObjOdg = bSifObjOdg
        End Get
        Set(ByVal Value As String)
            bSifObjOdg = Value
        End Set
    End Property
    Public Property BrSertifZdr() As String
        Get
            BrSertifZdr = bBrSertifZdrav
        End Get
        Set(ByVal Value As String)
            bBrSertifZdrav = Value
        End Set
    End Property
    Public Property SifKupSert() As String
        Get
            SifKupSert = bSifKupSert
        End Get
        Set(ByVal Value As String)
            bSifKupSert = Value
        End Set
    End Property
    Public Property RodenoVo() As String
        Get
            RodenoVo = bRodenoVo
        End Get
        Set(ByVal Value As String)
            bRodenoVo = Value
        End Set
    End Property
    Public Property OdgledanoVo() As String
        Get
            OdgledanoVo = bOdgledanoVo
        End Get
        Set(ByVal Value As String)
            bOdgledanoVo = Value
        End Set
    End Property
    Public Property ZaklanoVo() As String
        Get
            ZaklanoVo = bZaklanoVo
        End Get
        Set(ByVal Value As String)
            bZaklanoVo = Value
        End Set
    End Property

    Public Property RasecenoVo() As String
        Get
            RasecenoVo = bRasecenoVo
        End Get
        Set(ByVal Value As String)
            bRasecenoVo = Value
        End Set
    End Property
    Public Property Dat_Rasekuv() As Date
        Get
            Dat_Rasekuv = bDat_Rasekuv
        End Get
        Set(ByVal NovaVrednost As Date)
            If NovaVrednost = bDat_Rasekuv Then
                Exit Property
            End If
            bDat_Rasekuv = NovaVrednost
        End Set
    End Property
    Public Property Uvoznik() As String
        Get
            Uvoznik = bUvoznik
        End Get
        Set(ByVal Value As String)
            bUvoznik = Value
        End Set
    End Property


#End Region

End Class
