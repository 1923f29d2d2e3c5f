' Data object for rows of the TipAktivnosti table, keyed by the string bTip_Akt and holding a name
' in bIme_Akt. It supplies BazaOpstObj overrides that fill SqlCommands for insert, update, delete
' and load, copy a reader row into the fields, and validate before writing. The b fields are the
' object's current values. Every Podigni overload and each reset raises DodeliOdObj afterwards so
' listeners can refresh. Setting Ime_Akt to a different trimmed value calls ObrabCepnat(True).
Option Strict On
Option Explicit On 

Public Class BazaTipAktivnost
    Inherits BazaOpstObj
    '-------------------------------------------------------------------------------------
    Public Event DodeliOdObj() 'Sopt nastan za dodeluvanje podatoci na link na objekot
    '-------------------------------------------------------------------------------------

    'Agregacija
    '-------------------------------------------------------------------------------------
    Private bTip_Akt As String
    Private bIme_Akt As String

    ''' <summary>
    ''' Set by the four-argument Podigni overload. ParamPodigni has a ByRef parameter with the same
    ''' name, which hides this field inside that method.
    ''' </summary>
    Private pTip_Akt As String
    Private pIme_Akt As String
    '-------------------------------------------------------------------------------------

    'PODDRSKA
    '--------------------------------------------------------
    Public Overrides Function InternoIme() As String
        Return ("TipAktivnosti")
    End Function

    ''' <summary>
    ''' Clears only the key; the name is cleared separately by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bTip_Akt = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bTip_Akt = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bIme_Akt = ""
        ' Raised after the name is cleared so listeners see the empty value.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    '------------------------------------------------------------------------
    'SmestiVoParametri
    '-------------------------------
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajTipAktivnosti"
            ' Insert and update send the same two parameters; only the procedure name differs.
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniTipAktivnosti"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            ' Clearing first keeps a reused command from accumulating duplicate parameters.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Akt", bTip_Akt))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Akt", bIme_Akt))
        End With

    End Sub
    '-----------------------------------------------------------------------

    '------------------------------------------------
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Uses a generic delete procedure that receives the key plus the table name
            ' TipAktivnosti.
            .CommandText = "sp_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bTip_Akt))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipAktivnosti"))
        End With
    End Sub
    '------------------------------------------------
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pTip_Akt As String)
        With MojCmd

            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' pTip_Akt here is the method's argument, not the class field of the same name.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pTip_Akt))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipAktivnosti"))

        End With
    End Sub
    '------------------------------------------------

    Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

        Dim vratiFalse As Boolean
        Dim poraka As String
        Dim vleznoPole As String
        Dim pole As String

        vratiFalse = False
        'PRV NIZ KOJ GI KORISTI RESURSNAT DATOTEKA
        vleznoPole = resTek.GetString("nevneseno")
        pole = resTek.GetString("pole")
        poraka = ""

        ' An undefined object is rejected first, with the literal text "Nedefiniran".
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return (False)
        End If

        ' Only one missing field is reported. If both are empty, the name check wins because it
        ' comes first.
        If bIme_Akt = "" Then
            poraka = resTek.GetString("m-tipakt")
            vratiFalse = True
        ElseIf bTip_Akt = "" Then
            poraka = resTek.GetString("m-imeakt")
            vratiFalse = True
        End If

        If poraka <> "" Or vratiFalse = True Then
            ' Built as three resource strings joined together; for an empty name it is
            ' GetString("nevneseno") & GetString("pole") & GetString("m-tipakt").
            NasaGreska.Poraka = vleznoPole & pole & poraka
            Return (False)
        End If

        Return (True)
    End Function

    '------------------------------------------------
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' With DaliSifra False the current key is kept and only the name is refreshed from the
            ' row.
            If DaliSifra = True Then
                bTip_Akt = Convert.ToString(sqlRead("Tip_Akt")).Trim
            End If

            bIme_Akt = Convert.ToString(sqlRead("Ime_Akt")).Trim
        Catch ex As Exception
            ' Errors such as a missing column are shown but not rethrown, so the caller carries on
            ' with whatever fields were already filled.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    '------------------------------------------------
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' Delegates to the base Podigni with False as the first argument. The event is raised
        ' whatever the result.
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj() 'Sopt nastan za dodeluvanje podatoci na link na objekot
    End Function
    '----------------------------------------------------------------------------------------
    Public Overloads Function Podigni(ByVal Tip_Akt As String, ByVal Ime_Akt As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' Stores the given values before loading; the load call itself is the same as in the
        ' two-argument overload.
        pTip_Akt = Tip_Akt
        pIme_Akt = Ime_Akt
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()  'Sopt nastan za dodeluvanje podatoci na link na objekot
    End Function
    '------------------------------------------------
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' Loads with True and PostoiNepostoi; the error detail is discarded and only the Boolean
        ' is returned.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()  'Sopt nastan za dodeluvanje podatoci na link na objekot
    End Function
    '------------------------------------------------

    'Ekstenzija na baza-Properties
    '-----------------------------------------------------------------------------
    Public ReadOnly Property Tip_Akt() As String
        Get
            ' The key has no setter; it changes only through SmestiKluc, KlucReset or Smesti.
            Return (bTip_Akt)
        End Get
    End Property

    Public Property Ime_Akt() As String
        Get
            Return (bIme_Akt)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            ' Trimming before the comparison means that "  X " over "X" counts as no change and
            ' does not call ObrabCepnat.
            s = Trim(Value)
            If s <> bIme_Akt Then
                bIme_Akt = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------
End Class
