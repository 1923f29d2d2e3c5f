' Reads and writes a single KreditOpomena row through SQL Server stored procedures. The row is
' keyed by three parts: Sifra_oe, Broj_kredit and Broj_Opomena. Setting any key part through its
' property reloads the row once KompletenKluc sees all three filled, and the loaded values reach
' listeners through DodeliOdObj. Data properties write their private field and call
' ObrabCepnat(True) only when the value really changes. Insert, update, delete and load each set a
' procedure name and add the key parameters first, then any data parameters, and SledenBroj asks
' the database for the next Broj_Opomena.
Option Strict On
Option Explicit On 

Public Class BazaKreditOpomena
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    ''' <summary>
    ''' Together these three fields form the key sent by ParamKluc; KompletenKluc treats an empty
    ''' string or zero as missing.
    ''' </summary>
    Dim bSifOE As String
    Dim bBroj_kredit As Integer
    Dim bBroj_Opomena As Integer

    Dim bDatum_Opomena As Date
    Dim bTip_Opomena As String
    Dim bKratok_Opis_opomena As String
    Dim bOpisOpomena As String

    'privremeni
    Dim pSifOe As String
    ''' <summary>
    ''' These hold the key passed to the public Podigni overload and are read only by
    ''' ParamKluc_OdParam, so a lookup by explicit key does not itself overwrite the key fields
    ''' above.
    ''' </summary>
    Dim pBroj_Kredit As Integer
    Dim pBroj_Opomena As Integer

    Public Overrides Function InternoIme() As String
        Return "KreditOpomena"
    End Function

    ''' <summary>
    ''' After this reset KompletenKluc returns False until all three parts are set again.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bBroj_kredit = 0
        bSifOE = ""
        bBroj_Opomena = 0
    End Sub

    ''' <summary>
    ''' Only the credit number comes from the integer ID; Sifra_oe and Broj_Opomena keep whatever
    ''' they held.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID1 As Integer)
        bBroj_kredit = ID1
    End Sub

    Public Overrides Sub DrugoReset()
        ' The date defaults to today rather than to an empty date, so a new row starts with the
        ' current day.
        bDatum_Opomena = Date.Today
        bTip_Opomena = ""
        bKratok_Opis_opomena = ""
        bOpisOpomena = ""

        ' Raised after the fields are cleared so listeners show the reset values.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Marks the object through ObrabCepnat(True) without changing any field.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_ZacuvajKreditOpomena"
            ParamOpst(MojCmd)
        End With

    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_IzmeniKreditOpomena"
            ParamOpst(MojCmd)
        End With

    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Cleared first so a reused command does not keep parameters from an earlier call.
            .Parameters.Clear()

            ' Insert and update both send the same seven parameters: three key values, then four
            ' data values.
            ParamKluc(MojCmd)

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Opomena", bDatum_Opomena))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tip_Opomena", bTip_Opomena))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kratok_Opis_Opomena", bKratok_Opis_opomena))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@OpisOpomena", bOpisOpomena))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_BrisiKreditOpomena"
            .Parameters.Clear()

            ' Delete needs only the three key parameters.
            ParamKluc(MojCmd)
        End With

    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

        Dim Poraka As String = resTek.GetStrRob("nevneseno")
        Dim izvestuvacPole As String = resTek.GetStrRob("pole")

        Dim MomentalnaPorakaGreska As String = ""

        ' Only the Nedefiniran state makes this check fail; in every other state the method
        ' returns True.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If MomentalnaPorakaGreska <> "" Then
            NasaGreska.Poraka = Poraka & izvestuvacPole & MomentalnaPorakaGreska
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' Key columns are copied only when DaliSifra is True; otherwise the current key is
            ' kept and only the data columns are refreshed.
            If DaliSifra = True Then
                bSifOE = Convert.ToString(sqlRead("Sifra_oe"))
                ' Convert.ToInt32 throws on DBNull, which jumps to the Catch and leaves the later
                ' fields unread.
                bBroj_kredit = Convert.ToInt32(sqlRead("Broj_kredit"))

                bBroj_Opomena = Konv.ObjVoInt(sqlRead("Broj_Opomena"))
            End If

            bDatum_Opomena = Konv.ObjVoDate(sqlRead("Datum_Opomena"))
            bTip_Opomena = Konv.ObjVoStr(sqlRead("Tip_Opomena"))
            bKratok_Opis_opomena = Konv.ObjVoStr(sqlRead("Kratok_Opis_opomena"))
            bOpisOpomena = Konv.ObjVoStr(sqlRead("OpisOpomena"))

        Catch greska As Exception
            ' The error is shown to the user and swallowed, so the caller gets no sign that the
            ' row was only partly stored.
            MsgBox(greska.Message & greska.Source & greska.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKreditOpomena"
            .Parameters.Clear()

            ' True loads by the object's own key, set through the properties; False loads by the
            ' key stored in the p fields by the Podigni overload.
            If SebePodigni = True Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_oe", bSifOE))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_kredit", bBroj_kredit))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Opomena", bBroj_Opomena))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_oe", pSifOe))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_kredit", pBroj_Kredit))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Opomena", pBroj_Opomena))
        End With
    End Sub

    ''' <summary>
    ''' With GledajBroj False only Sifra_oe and Broj_kredit are required. For example, Sifra_oe
    ''' "01", Broj_kredit 5 and Broj_Opomena 0 give True with GledajBroj False but False with True,
    ''' so the setters, which pass True, do not load.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" Or bBroj_kredit = 0 Then
            Return False
        End If

        If GledajBroj = True AndAlso bBroj_Opomena = 0 Then
            Return False
        End If

        Return True
    End Function

    Public Overloads Function Podigni(ByVal wBroj_kredit As Integer, ByVal wSifOe As String, _
                            ByVal wBroj_Opomena As Integer, _
                            ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The key goes into the p fields, and the call below passes False so ParamPodigni reads
        ' these fields instead of the current key.
        pBroj_Kredit = wBroj_kredit
        pSifOe = wSifOe
        pBroj_Opomena = wBroj_Opomena

        Podigni = Me.Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim oNasaGreska As Greski
        ' Loads with PostoiNepostoi, and DodeliOdObj is raised whatever the load returned.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, oNasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Returns 0 when Sifra_oe is empty or the credit number is 0, without touching the database.
    ''' </summary>
    Public Shared Function SledenBroj(ByVal wSifOe As String, ByVal wBrojKredit As Integer, ByVal wcnTek As System.Data.SqlClient.SqlConnection) As Integer
        If wSifOe = "" OrElse wBrojKredit = 0 Then
            Return 0
        End If

        Dim mcmd As New System.Data.SqlClient.SqlCommand
        Dim lRbr As Integer = 0

        Try
            With mcmd
                .Connection = wcnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiNarednaKreditOpomena"
                .Parameters.Clear()

                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Kredit", wBrojKredit))

                ' Output parameter through which the procedure returns the current highest number
                ' for this credit.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Rbr", SqlDbType.Int))

                .Parameters("@Rbr").Value = DBNull.Value
                .Parameters("@Rbr").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' The result is one above the returned value; for example, an output of 4 gives 5.
                ' If any step throws, lRbr stays 0 and 0 is returned after the message box.
                lRbr = Konv.ObjVoInt(.Parameters("@Rbr").Value) + 1
            End With
        Catch exd As Exception
            MessageBox.Show(exd.Message)
        End Try

        Return lRbr
    End Function

    Public Property Broj_kredit() As Integer
        Get
            Return bBroj_kredit
        End Get
        Set(ByVal Value As Integer)
            bBroj_kredit = Value
            ' There is no change check, so assigning the same number again reloads the row again.
            ' Setting the key parts one by one loads only when the last missing part is filled.
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_OE() As String
        Get
            Return bSifOE
        End Get
        Set(ByVal Value As String)
            ' Trimmed before the key check, so padded codes match the stored key.
            bSifOE = Value.Trim
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Broj_Opomena() As Integer
        Get
            Return bBroj_Opomena
        End Get
        Set(ByVal Value As Integer)
            bBroj_Opomena = Value
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Datum_Opomena() As Date
        Get
            Return bDatum_Opomena
        End Get
        Set(ByVal Value As Date)
            ' The comparison skips ObrabCepnat when the same date is assigned again.
            If Value <> bDatum_Opomena Then
                bDatum_Opomena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Tip_Opomena() As String
        Get
            Return bTip_Opomena
        End Get
        Set(ByVal Value As String)
            If Value <> bTip_Opomena Then
                bTip_Opomena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Kratok_Opis_Opomena() As String
        Get
            Return bKratok_Opis_opomena
        End Get
        Set(ByVal Value As String)
            If Value <> bKratok_Opis_opomena Then
                bKratok_Opis_opomena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property OpisOpomena() As String
        Get
            Return bOpisOpomena
        End Get
        Set(ByVal Value As String)
            If Value <> bOpisOpomena Then
                bOpisOpomena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
