''' <summary>
''' Represents one worker record, identified by a string code, with a name, phones, workplace,
''' address, e-mail and a unit code, and maps it to stored procedures. Insert and update share
''' ParamOpst. Delete and load use the shared sp_BrisiMatic and sp_PodigniMatic procedures, with the
''' table name passed as a parameter. VoRed checks the required fields before saving, Smesti fills
''' the fields from a result row, and the editable properties trim input and call ObrabCepnat(True)
''' only on a real change. DajImeTel wraps a one-off load that returns a worker's name and phone.
''' </summary>
Public Class BazaRabotnik
    Inherits WTrgP.BazaOpstObj

#Region "VnatresenaKlasa"


#Region "BPodatoci"

    'Promenlivi
    Private bSifra_Rab As String
    Private bImeRab, bTelefon, bRabMesto, bTelefon_Mob As String
    ''' <summary>
    ''' bSifra_Oe is read by Smesti and exposed read-only, but no save parameter carries it, so this
    ''' object cannot change it.
    ''' </summary>
    Private bAdresa, bemail_adr, bSifra_Oe As String

#End Region

#Region "BInterno"

    Public Overrides Function InternoIme() As String

        Return "Rabotnik"

    End Function

    ''' <summary>
    ''' Apart from Smesti, only this and SmestiKluc assign the key.
    ''' </summary>
    Protected Overrides Sub KlucReset()

        bSifra_Rab = ""

    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        bSifra_Rab = Sifra

    End Sub
    ''' <summary>
    ''' Clears every non-key field, the unit code included, then raises DodeliOdObj; clearing the
    ''' key is left to KlucReset.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        bImeRab = ""
        bTelefon = ""
        bRabMesto = ""
        bTelefon_Mob = ""
        bAdresa = ""
        bemail_adr = ""
        bSifra_Oe = ""
        RaiseEvent DodeliOdObj()

    End Sub
    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()

    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_ZacuvajRabotnik"
            ParamOpst(MojCmd)

        End With


    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_IzmeniRabotnik"
            ParamOpst(MojCmd)

        End With

    End Sub
    ''' <summary>
    ''' Sends seven parameters: the key and the six editable fields.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Clear()

            'Nema broj parametar, samo sifra
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Rab", bSifra_Rab))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImeRab", bImeRab))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Telefon", bTelefon))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@RabMesto", bRabMesto))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Adresa", bAdresa))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Telefon_Mob", bTelefon_Mob))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@email_adr", bemail_adr))

        End With

    End Sub
    ''' <summary>
    ''' Delete sends the key and the literal table name to the generic procedure.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_BrisiMatic"

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSifra_Rab))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "Rabotnik"))

        End With

    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

        Dim VoRedGreska As Boolean = False
        Dim Poraka As String
        Dim BaznaPoraka As String = resTek.GetString("nevneseno")
        Dim ImePole As String = resTek.GetString("pole")

        Poraka = ""

        ' An undefined object fails before any field check, with a fixed text instead of a
        ' resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only one missing field is reported: the name is checked first, so when both name and
        ' code are empty the message names only the name.
        If bImeRab = "" Then

            Poraka = resTek.GetString("m-imerab")

            VoRedGreska = True

        ElseIf bSifra_Rab = "" Then

            Poraka = resTek.GetString("m-sifrab")
            VoRedGreska = True

        End If

        If Poraka <> "" Or VoRedGreska Then

            ' The message is the resource texts for "nevneseno", "pole" and the field-specific
            ' key, joined in that order with no separator.
            NasaGreska.Poraka = BaznaPoraka & ImePole & Poraka
            Return False

        End If

        Return True

    End Function
    ''' <summary>
    ''' Every string column is trimmed, and the key is read only when DaliSifra is True. An
    ''' exception is shown and swallowed, so fields read before the failure keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            With sqlRead

                If DaliSifra Then bSifra_Rab = Konv.ObjVoStr(.Item("Sifra_rab")).Trim
                bImeRab = Konv.ObjVoStr(.Item("ImeRab")).Trim
                bTelefon = Konv.ObjVoStr(.Item("Telefon")).Trim
                bTelefon_Mob = Konv.ObjVoStr(.Item("Telefon_Mob")).Trim
                bAdresa = Konv.ObjVoStr(.Item("Adresa")).Trim
                bemail_adr = Konv.ObjVoStr(.Item("email_adr")).Trim
                bRabMesto = Konv.ObjVoStr(.Item("RabMesto")).Trim
                bSifra_Oe = Konv.ObjVoStr(.Item("Sifra_Oe")).Trim

            End With

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Loads by the code passed in, not by bSifra_Rab, through the shared load procedure with the
    ''' literal table name.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Rab As String)

        With MojCmd

            pSifra_Rab = pSifra_Rab

            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", pSifra_Rab))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "Rabotnik"))

        End With

    End Sub

#End Region

#Region "DefEventovi"

    Public Event DodeliOdObj()

#End Region

#Region "BProperty"

    ''' <summary>
    ''' Read-only: the key changes only through SmestiKluc, KlucReset or a row read with DaliSifra
    ''' True.
    ''' </summary>
    Public ReadOnly Property Sifra_Rab() As String
        Get

            Return bSifra_Rab

        End Get
    End Property
    Public Property ImeRab() As String
        Get

            Return bImeRab

        End Get
        Set(ByVal Value As String)

            Dim wVr As String

            ' Input is trimmed before the comparison, so assigning " abc " over a stored "abc"
            ' changes nothing and ObrabCepnat is not called.
            wVr = Trim(Value)

            If wVr <> bImeRab Then

                bImeRab = wVr
                ObrabCepnat(True)

            End If

        End Set
    End Property
    Public Property Telefon() As String
        Get

            Return bTelefon

        End Get
        Set(ByVal Value As String)

            Dim wVr As String

            wVr = Value.Trim

            If wVr <> bTelefon Then

                bTelefon = wVr
                ObrabCepnat(True)

            End If

        End Set
    End Property
    Public Property RabMesto() As String
        Get

            Return bRabMesto

        End Get
        Set(ByVal Value As String)

            Dim wVr As String

            wVr = Trim(Value)

            If wVr <> bRabMesto Then

                bRabMesto = wVr
                ObrabCepnat(True)

            End If

        End Set
    End Property
    Public Property Telefon_Mob() As String
        Get

            Return bTelefon_Mob

        End Get
        Set(ByVal Value As String)

            Dim wVr As String

            wVr = Trim(Value)

            If wVr <> bTelefon_Mob Then

                bTelefon_Mob = wVr
                ObrabCepnat(True)

            End If

        End Set
    End Property
    Public Property email_Adr() As String
        Get

            Return bemail_adr

        End Get
        Set(ByVal Value As String)

            Dim wVr As String

            wVr = Trim(Value)

            If wVr <> bemail_adr Then

                bemail_adr = wVr
                ObrabCepnat(True)

            End If

        End Set
    End Property
    Public Property Adresa() As String
        Get

            Return bAdresa

        End Get
        Set(ByVal Value As String)

            Dim wVr As String

            wVr = Trim(Value)

            If wVr <> bAdresa Then

                bAdresa = wVr
                ObrabCepnat(True)

            End If

        End Set
    End Property
    ''' <summary>
    ''' Read-only; only Smesti fills it and DrugoReset clears it.
    ''' </summary>
    Public ReadOnly Property Sifra_Oe() As String
        Get

            Return bSifra_Oe

        End Get
    End Property

#End Region

    Public Shared Function DajImeTel(ByVal SifRab As String, ByRef wTelefon As String) As String

        ' wTelefon is cleared first, so every path that returns "" also leaves it empty; a blank
        ' code returns before any load is tried.
        wTelefon = ""

        If SifRab.Trim = "" Then
            Return ""
        End If

        Dim Greska As Greski
        Dim baz As New BazaRabotnik

        ' On a successful load the phone goes out through wTelefon and the name is returned;
        ' otherwise the result is "".
        If baz.Podigni(SifRab, PodigniOpcii.Postoecki, Greska) Then
            wTelefon = baz.Telefon
            Return baz.ImeRab
        End If

        Return ""

    End Function

#End Region

End Class
