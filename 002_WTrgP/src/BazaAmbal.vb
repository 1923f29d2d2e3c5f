''' <summary>
''' Represents one packaging record keyed by bSifra_Amb. The key and its other columns are loaded
''' through the shared sp_PodigniMatic procedure with table name KatAmb and mapped in Smesti. New
''' and changed records are saved by SP_ZacuvajKatAmb and SP_IzmeniKatAmb, which share one parameter
''' list built in ParamOpst, and deletion goes through SP_BrisiMatic. Each setter trims text,
''' compares the result with the stored value and calls ObrabCepnat(True) only when the value
''' differs. DrugoReset puts the non-key fields back to their defaults and raises DodeliOdObj.
''' </summary>
Public Class BazaAmbal
    Inherits BazaOpstObj


    Public Event DodeliOdObj()

    ''' <summary>
    ''' Key field; outside code cannot assign it, because Sifra_Amb is read-only, so it changes only
    ''' through SmestiKluc, KlucReset and Smesti.
    ''' </summary>
    Private bSifra_Amb As String
    Private bImeAmb As String
    Private bSodrziArt As Decimal
    Private bSifra_GAmb As String
    Private bVoGAmb As Decimal
    Private bPovratna As String
    Private bPlastika As String
    Private bPlastTez As Decimal
    '-------------------------------------------------------
    'Methods and properties

    'Da se vrati ime
    Public Overrides Function InternoIme() As String
        Return "KatAmb"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Amb = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Amb = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeAmb = ""
        bSodrziArt = 0
        bVoGAmb = 0
        bSifra_GAmb = ""
        ' A reset record starts with Povratna "D" and Plastika "N" rather than empty flags.
        bPovratna = "D"
        bPlastika = "N"
        bPlastTez = 0
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub


    'Sekoj BazaOpstObj izveduen klas MORA da gi realizira slednive procedury):
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        '* stored procedure-ata * Za nov zapis
        With MojCmd
            .CommandText = "SP_ZacuvajKatAmb"
            ParamOpst(MojCmd)
        End With
    End Sub

    'Za postoetk zapis
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        '* stored procedure-ata 2 za Postoeen zapis
        With MojCmd
            .CommandText = "SP_IzmeniKatAmb"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        '* stored procedure-ata nov/postoe
        With MojCmd
            ' The command object may still carry parameters from an earlier call, so they are
            ' cleared before the full list is added.
            .Parameters.Clear()
            '* Vnes na parametrite
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", bSifra_Amb))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeAmb", bImeAmb))
            .Parameters.Add(New SqlClient.SqlParameter("@SodrziArt", bSodrziArt))
            .Parameters.Add(New SqlClient.SqlParameter("@VoGAmb", bVoGAmb))
            ' An empty Sifra_GAmb is sent as DBNull, so the column receives NULL rather than an
            ' empty string.
            If bSifra_GAmb = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GAmb", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GAmb", bSifra_GAmb))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Povratna", bPovratna))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliPlastika", bPlastika))
            .Parameters.Add(New SqlClient.SqlParameter("@Tezina_Amb", bPlastTez))
        End With
    End Sub

    'Za brishenje
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        '* stored procedure-ata 4 za brishenje, parametar e primary kluc
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            ' The generic procedure is told which table to use by name; "KatAmb" is the same
            ' string InternoIme returns.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Amb))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KatAmb"))
        End With
    End Sub

    'Dali objektot e validen, polno definiran.
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
                        ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sPole As String = modPrv.resTek.GetStrRob("pole")
        Dim sMoraBideVnesen As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' The name is checked before the key, so when both are empty the message names only
        ' ImeAmb.
        If bImeAmb = "" Then
            sMoraBideVnesen = modPrv.resTek.GetStrRob("m-ImeAmb")
        ElseIf bSifra_Amb = "" Then
            sMoraBideVnesen = modPrv.resTek.GetStrRob("m-SifAmb")
        End If
        If sMoraBideVnesen <> "" Then
            NasaGreska.Poraka = sNevneseno & sPole & sMoraBideVnesen
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' With DaliSifra False the current key is kept and only the other columns are
            ' overwritten.
            If DaliSifra Then
                bSifra_Amb = Convert.ToString(sqlRead("Sifra_Amb")).Trim
            End If
            bImeAmb = Convert.ToString(sqlRead("ImeAmb")).Trim
            ' Like the other numeric columns, this one goes through ObjVoDec.
            bSodrziArt = ObjVoDec(sqlRead("SodrziArt"))
            bVoGAmb = ObjVoDec(sqlRead("VoGAmb"))
            bSifra_GAmb = ObjVoStr(sqlRead("Sifra_GAmb")).Trim
            bPovratna = ObjVoStr(sqlRead("Povratna")).Trim
            bPlastika = ObjVoStr(sqlRead("DaliPlastika")).Trim
            bPlastTez = ObjVoDec(sqlRead("Tezina_Amb"))
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    'Za zemanje
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, _
                ByRef pSifra_Amb As String)

        '* stored procedure-ata 3
        With MojCmd
            ' pSifra_Amb is ByRef, so the value returned by SrediSifra(…, 6) flows back to the
            ' caller as well as into @Sifra.
            pSifra_Amb = SrediSifra(pSifra_Amb, 6)
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Amb))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KatAmb"))
        End With
    End Sub

    'realizacija na propertynja

    Public ReadOnly Property Sifra_Amb() As String
        Get
            Return bSifra_Amb
        End Get
    End Property

    Public Property ImeAmb() As String
        Get
            Return bImeAmb
        End Get
        Set(ByVal Value As String)
            Dim vValue As String = Trim(Value)
            ' Comparing after trimming means " ABC " assigned over a stored "ABC" counts as no
            ' change, and ObrabCepnat is not called.
            If vValue <> bImeAmb Then
                bImeAmb = vValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SodrziArt() As Decimal
        Get
            Return bSodrziArt
        End Get
        Set(ByVal Value As Decimal)
            Dim vValue As Decimal = Value
            ' Decimal equality ignores scale, so assigning 2.50 over a stored 2.5 counts as no
            ' change.
            If vValue <> bSodrziArt Then
                bSodrziArt = vValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VoGAmb() As Decimal
        Get
            Return bVoGAmb
        End Get
        Set(ByVal Value As Decimal)
            Dim vValue As Decimal = Value
            If vValue <> bVoGAmb Then
                bVoGAmb = vValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_GAmb() As String
        Get
            Return bSifra_GAmb
        End Get
        Set(ByVal Value As String)
            Dim vValue As String = Trim(Value)
            If vValue <> bSifra_GAmb Then
                bSifra_GAmb = vValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Povratna() As String
        Get
            Return bPovratna
        End Get
        Set(ByVal Value As String)
            ' Unlike ImeAmb and Sifra_GAmb, which use Trim(Value), this setter calls the instance
            ' Trim on Value.
            Dim vValue As String = Value.Trim
            If vValue <> bPovratna Then
                bPovratna = vValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PlastTez() As Decimal
        Get
            Return bPlastTez
        End Get
        Set(ByVal Value As Decimal)
            Dim vValue As Decimal = Value
            If vValue <> bPlastTez Then
                ' Handled like the other decimal setters: only a different value is stored and
                ' flagged through ObrabCepnat.
                bPlastTez = vValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Plastika() As String
        Get
            Return bPlastika
        End Get
        Set(ByVal Value As String)
            Dim vValue As String = Value.Trim
            If vValue <> bPlastika Then
                ' Stored as text; ParamOpst sends it as @DaliPlastika, and DrugoReset resets it to
                ' "N".
                bPlastika = vValue
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
