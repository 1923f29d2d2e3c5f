' Holds one carrier record, with its key bSifra_Prev and fourteen text fields, and maps it to
' stored procedures. Loading and deleting go through sp_PodigniMatic and sp_BrisiMatic, with the
' key and the table name "Prevoznik". Inserting and updating use sp_ZacuvajPrevoznik and
' sp_IzmeniPrevoznik with the full parameter set built by ParamOpst. Smesti copies a reader row
' into the fields. The property setters trim input and call ObrabCepnat(True) only when a value
' really changes.
Option Strict Off
Option Explicit On 
Public Class BazaPrevoznik
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Record key. It can be read through SifPrev but has no setter here, so it changes only
    ''' through KlucReset, SmestiKluc or Smesti with DaliSifra True.
    ''' </summary>
    Private bSifra_Prev As String
    Private bImePrev As String
    Private bAdresa As String
    Private bSMesto As String
    Private bPosta As String
    Private bTelefon As String
    Private bSifra_Kup As String
    Private bKto As String
    Private bSifra_Nal As String
    Private bSifra_OE As String
    Private bVozilo As String
    Private bRegistracija As String
    Private bOpis As String
    Private bVidVozilo As String
    Private bIdentif_Br As String

    Public Overrides Function InternoIme() As String
        Return "Prevoznik"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Prev = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Prev = Sifra
    End Sub

    ''' <summary>
    ''' Clears every field except the key, which is left to KlucReset.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImePrev = ""
        bAdresa = ""
        bSMesto = ""
        bPosta = ""
        bTelefon = ""
        bSifra_Kup = ""
        bKto = ""
        bSifra_Nal = ""
        bSifra_OE = ""
        bVozilo = ""
        bRegistracija = ""
        bOpis = ""
        bVidVozilo = ""
        bIdentif_Br = ""

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The key is replaced by what TekProm.SrediSifra returns for it and 6. Because the parameter
    ''' is ByRef, the caller's variable changes as well.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Prev As String)
        With MojCmd
            pSifra_Prev = Convert.ToString(TekProm.SrediSifra(pSifra_Prev, 6))
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", pSifra_Prev))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "Prevoznik"))
        End With
    End Sub

    ''' <summary>
    ''' Insert and update send the same parameters from ParamOpst and differ only in the procedure
    ''' name.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajPrevoznik"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniPrevoznik"
            ParamOpst(MojCmd)
        End With
    End Sub


    ''' <summary>
    ''' Clears existing parameters first. The first six fields are sent as they are, even when
    ''' empty, and the rest turn an empty string into DBNull.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Prev", bSifra_Prev))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImePrev", bImePrev))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Adresa", bAdresa))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SMesto", bSMesto))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Posta", bPosta))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Telefon", bTelefon))
            ' IIf evaluates both branches but returns one. For example, bKto = "" is sent as NULL,
            ' while bImePrev = "" is sent as an empty string.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", System.DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto", IIf(bKto = "", System.DBNull.Value, bKto)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", IIf(bSifra_Nal = "", System.DBNull.Value, bSifra_Nal)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", IIf(bSifra_OE = "", System.DBNull.Value, bSifra_OE)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Vozilo", IIf(bVozilo = "", System.DBNull.Value, bVozilo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Registracija", IIf(bRegistracija = "", System.DBNull.Value, bRegistracija)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Opis", IIf(bOpis = "", System.DBNull.Value, bOpis)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@VidVozilo", IIf(bVidVozilo = "", System.DBNull.Value, bVidVozilo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Identif_Br", IIf(bIdentif_Br = "", System.DBNull.Value, bIdentif_Br)))
        End With

    End Sub

    ''' <summary>
    ''' Uses the same generic procedure pair as loading: a key together with the table name
    ''' "Prevoznik".
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMatic"
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSifra_Prev))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "Prevoznik"))
        End With
    End Sub

    Public Overloads Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim NedostPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim ImePole As String = modPrv.resTek.GetStrRob("pole")
        Dim Poraka As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' The carrier name is the only required field. A blank name fails with the resource texts
        ' "nevneseno", "pole" and "m-imeprev" joined into one message.
        If bImePrev = "" Then
            Poraka = modPrv.resTek.GetStrRob("m-imeprev")
        End If
        If Poraka <> "" Then
            NasaGreska.Poraka = NedostPole & ImePole & Poraka
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Copies one row into the fields and trims all of them except Kto. An exception shows a
    ''' message box, and fields assigned before the failing column keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key is overwritten only when DaliSifra is True. Otherwise the key already set is
            ' kept.
            If DaliSifra Then bSifra_Prev = Konv.ObjVoStr(sqlRead.Item("Sifra_Prev")).Trim

            bImePrev = Konv.ObjVoStr(sqlRead.Item("ImePrev")).Trim
            bAdresa = Konv.ObjVoStr(sqlRead.Item("Adresa")).Trim
            bSMesto = Konv.ObjVoStr(sqlRead.Item("SMesto")).Trim
            bPosta = Konv.ObjVoStr(sqlRead.Item("Posta")).Trim
            bTelefon = Konv.ObjVoStr(sqlRead.Item("Telefon")).Trim
            bSifra_Kup = Konv.ObjVoStr(sqlRead.Item("Sifra_Kup")).Trim
            ' Kto is stored untrimmed on load, while its setter trims. A loaded value with padding
            ' therefore differs from the same value set through Kto.
            bKto = Konv.ObjVoStr(sqlRead.Item("Kto"))
            bSifra_Nal = Konv.ObjVoStr(sqlRead.Item("Sifra_Nal")).Trim
            bSifra_OE = Konv.ObjVoStr(sqlRead.Item("Sifra_OE")).Trim
            bVozilo = Konv.ObjVoStr(sqlRead.Item("Vozilo")).Trim
            bRegistracija = Konv.ObjVoStr(sqlRead.Item("Registracija")).Trim
            bOpis = Konv.ObjVoStr(sqlRead.Item("Opis")).Trim
            bVidVozilo = Konv.ObjVoStr(sqlRead.Item("VidVozilo")).Trim
            bIdentif_Br = Konv.ObjVoStr(sqlRead.Item("Identif_Br")).Trim


        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString, MsgBoxStyle.OKOnly)
        End Try
    End Sub


    Private Sub SmestiBarKodovi(ByVal sqlReadbark As System.Data.SqlClient.SqlDataReader)


    End Sub


    Public ReadOnly Property SifPrev() As String
        Get
            Return bSifra_Prev
        End Get
    End Property


    ''' <summary>
    ''' Every setter below follows the same rule: trim, compare with the stored value, and only on a
    ''' difference store the value and call ObrabCepnat(True).
    ''' </summary>
    Public Property ImePrev() As String
        Get
            Return bImePrev
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            ' Assigning "  ABC " when "ABC" is stored trims to "ABC", finds no change and calls
            ' nothing.
            If Lok <> bImePrev Then
                bImePrev = Lok
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Adresa() As String
        Get
            Return bAdresa
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bAdresa Then
                bAdresa = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property SMesto() As String
        Get
            Return bSMesto
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bSMesto Then
                bSMesto = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Posta() As String
        Get
            Return bPosta
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bPosta Then
                bPosta = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Telefon() As String
        Get
            Return bTelefon
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bTelefon Then
                bTelefon = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    ''' <summary>
    ''' An empty value stored here is saved as NULL by ParamOpst, not as an empty string.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bSifra_Kup Then
                bSifra_Kup = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Comparison uses the trimmed input, so padding in a value loaded by Smesti can make an
    ''' equal-looking assignment count as a change.
    ''' </summary>
    Public Property Kto() As String
        Get
            Return bKto
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bKto Then
                bKto = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Sifra_Nal() As String
        Get
            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bSifra_Nal Then
                bSifra_Nal = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Sifra_OE() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bSifra_OE Then
                bSifra_OE = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Vozilo() As String
        Get
            Return bVozilo
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bVozilo Then
                bVozilo = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Registracija() As String
        Get
            Return bRegistracija
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bRegistracija Then
                bRegistracija = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bOpis Then
                bOpis = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public Property VidVozilo() As String
        Get
            Return bVidVozilo
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bVidVozilo Then
                bVidVozilo = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Exposed as IdentifBr, while the field, column and parameter are named Identif_Br.
    ''' </summary>
    Public Property IdentifBr() As String
        Get
            Return bIdentif_Br
        End Get
        Set(ByVal Value As String)
            Dim Lok As String = Trim(Value)
            If Lok <> bIdentif_Br Then
                bIdentif_Br = Lok
                ObrabCepnat(True)
            End If
        End Set

    End Property
End Class
