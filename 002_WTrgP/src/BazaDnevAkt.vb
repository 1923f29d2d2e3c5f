''' <summary>
''' Holds one activity-log entry with a customer code, an activity date, type and description, plus
''' an optional follow-up date, type and description. Smesti loads it from a reader, and ParamOpst
''' sends it to either the save or the update procedure. The follow-up date is always kept as a Date
''' value; whether it counts as set is tracked separately in bImaSlDat. Every property setter calls
''' ObrabCepnat(True) after storing its value.
''' </summary>
Public Class BazaDnevAkt
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Private bSifra As Integer
    Private bSifKup As String
    Private bTipAkt As String
    Private bOpisAkt As String
    Private bSTipAkt As String
    Private bSOpisAkt As String
    ''' <summary>
    ''' Empty means there is no follow-up date, and "D" means there is one; this flag, not bDatSAkt,
    ''' decides what is saved.
    ''' </summary>
    Private bImaSlDat As String
    Private bDodadenOd As String
    Private bDatAkt As Date
    Private bDatSAkt As Date

    Public Overrides Function InternoIme() As String
        Return "Dnevnik"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = CInt(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub
    ''' <summary>
    ''' Both dates reset to today rather than to an empty value, and bImaSlDat is cleared, so a
    ''' fresh entry has no follow-up date even though bDatSAkt holds a value.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifKup = ""
        bDatAkt = Date.Today
        bTipAkt = ""
        bOpisAkt = ""
        bDatSAkt = Date.Today
        bSTipAkt = ""
        bSOpisAkt = ""
        bImaSlDat = ""
        bDodadenOd = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajDnevnik"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniDnevnik"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@IdDnevnik", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifKup))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Akt", bDatAkt))
            ' With bImaSlDat "" the follow-up date is sent as DBNull whatever bDatSAkt holds; with
            ' "D" the stored date is sent.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_SlAkt", IIf(bImaSlDat = "", DBNull.Value, bDatSAkt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Akt", bTipAkt))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_SlAkt", bSTipAkt))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis_Akt", bOpisAkt))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis_SlAkt", bSOpisAkt))
        End With
    End Sub
    ''' <summary>
    ''' Deletes through the shared procedure, with the table name "Dnevnik".
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Dnevnik"))
        End With
    End Sub
    ''' <summary>
    ''' Only the defined state is checked; no field is required, so Greska stays empty and any entry
    ''' with a defined state passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim StrPorake As String = resTek.GetStrRob("nevneseno")
        Dim StrPole As String = resTek.GetStrRob("pole")
        Dim Greska As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If Greska <> "" Then
            NasaGreska.Poraka = StrPorake & StrPole & Greska
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The key column is IdDnevnik and is read only when DaliSifra is True. Unlike the type and
    ''' description fields, the customer code and DodadenOd are trimmed.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra = sqlRead.Item("IdDnevnik")
            End If
            bSifKup = Konv.ObjVoStr(sqlRead!Sifra_Kup).Trim
            bDatAkt = Konv.ObjVoDate(sqlRead!Datum_Akt)
            bDatSAkt = Konv.ObjVoDate(sqlRead!Datum_SlAkt)
            ' The flag is set from the raw column, so a NULL follow-up date loads as "" and is
            ' saved back as DBNull.
            If sqlRead!Datum_SlAkt Is DBNull.Value Then
                bImaSlDat = ""
            Else
                bImaSlDat = "D"
            End If
            bTipAkt = Konv.ObjVoStr(sqlRead!Tip_Akt)
            bSTipAkt = Konv.ObjVoStr(sqlRead!Tip_SlAkt)
            bOpisAkt = Konv.ObjVoStr(sqlRead!Opis_Akt)
            bSOpisAkt = Konv.ObjVoStr(sqlRead!Opis_SlAkt)
            bDodadenOd = Konv.ObjVoStr(sqlRead!DodadenOd).Trim
        Catch errs As Exception
            MsgBox(errs.Message & errs.Source & errs.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the generic load used for divisions, this entry has its own procedure that takes only
    ''' the key.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniDnevnik"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@IdDnevnik", pSifra))
        End With
    End Sub

    Public ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property
    ''' <summary>
    ''' Each setter stores the value and then calls ObrabCepnat(True).
    ''' </summary>
    Public Property DatAkt() As Date
        Get
            Return bDatAkt
        End Get
        Set(ByVal Value As Date)
            bDatAkt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DatSAkt() As Date
        Get
            Return bDatSAkt
        End Get
        Set(ByVal Value As Date)
            bDatSAkt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property ImaSlDat() As String
        Get
            Return bImaSlDat
        End Get
        Set(ByVal Value As String)
            bImaSlDat = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TipAkt() As String
        Get
            Return bTipAkt
        End Get
        Set(ByVal Value As String)
            bTipAkt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TipSAkt() As String
        Get
            Return bSTipAkt
        End Get
        Set(ByVal Value As String)
            bSTipAkt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property OpisAkt() As String
        Get
            Return bOpisAkt
        End Get
        Set(ByVal Value As String)
            bOpisAkt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property OpisSAkt() As String
        Get
            Return bSOpisAkt
        End Get
        Set(ByVal Value As String)
            bSOpisAkt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property SifraKup() As String
        Get
            Return bSifKup
        End Get
        Set(ByVal Value As String)
            bSifKup = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DodadenOd() As String
        Get
            Return bDodadenOd
        End Get
        Set(ByVal Value As String)
            bDodadenOd = Value
            ObrabCepnat(True)
        End Set
    End Property

End Class
