''' <summary>
''' Holds one ATC code record (a key code and a name) and builds the stored-procedure commands that
''' insert, update, delete and load it. ParamNov and ParamIzm share ParamOpst, which clears the
''' parameters and sends the trimmed key plus the name, while ParamBrisi sends the key alone. Smesti
''' copies a reader row into the backing fields, and VoRed checks the record before saving. Setting
''' ImeATC and calling DrugoReset or DodatnoRaise raise DodeliOdObj, and the ImeATC setter also
''' calls ObrabCepnat(True) when the name changes.
''' </summary>
Public Class BazaATCKodovi
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

    Private bSifra_ATC As String
    Private bImeATC As String
    Private pSifra_ATC As String

    Public Overrides Function InternoIme() As String
        Return "ATCKodovi"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_ATC = ""
    End Sub

    Protected Overrides Sub SmestiKluc(Sifra As String)
        bSifra_ATC = Sifra
    End Sub


    Public Overrides Sub DrugoReset()
        bImeATC = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub ParamNov(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajATCKodovi"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniATCKodovi"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@ImeATC", bImeATC))
        End With
    End Sub
    ''' <summary>
    ''' The key is trimmed here but not in ParamPodigni, so save and delete send "A01 " as "A01",
    ''' while the load passes the caller's text unchanged.
    ''' </summary>
    Private Sub ParamKluc(MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ATC", bSifra_ATC.Trim))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ATC", pSifra_ATC.Trim))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiATCKodovi"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim stPraznP, stPraznV, stGreska As String
        stPraznP = modPrv.resTek.GetStrRob("nevneseno")
        stPraznV = modPrv.resTek.GetStrRob("pole")

        stGreska = ""
        ' Checks run in a fixed order and stop at the first failure: undefined state, then an
        ' empty name, then the code format.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If ImeATC.Trim = "" Then
            stGreska = modPrv.resTek.GetStrRob("m-ImeATC")
        End If

        If stGreska <> "" Then
            ' The message is built from the "nevneseno" and "pole" resource texts followed by the
            ' field's own label.
            NasaGreska.Poraka = stPraznP & stPraznV & stGreska
            Return False
        End If

        ' The code is checked only after the name, so a record with both an empty name and a bad
        ' code reports the name.
        If Not UnvRegEx.PropisanFormat(Sifra_ATC, RegExPattern) Then
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("g-grformat") + " " + modPrv.resTek.GetStrRob("m-atckod")
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' When DaliSifra is False the current key is kept and only the name is refreshed from
            ' the row.
            If DaliSifra Then
                bSifra_ATC = Convert.ToString(sqlRead("Sifra_ATC")).Trim
            End If

            bImeATC = Konv.ObjVoStr(sqlRead("ImeATC")).Trim
        Catch ex As Exception
            ' Read errors are shown to the user and swallowed, so fields read before the failure
            ' keep their new values.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(MojCmd As SqlClient.SqlCommand, ByRef pSifra_ATC As String)
        With MojCmd
            .CommandText = "sp_PodigniATCKodovi"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ATC", pSifra_ATC))
        End With
    End Sub


    Public ReadOnly Property Sifra_ATC() As String
        Get
            Return bSifra_ATC
        End Get
    End Property
    Public Property ImeATC() As String
        Get
            Return bImeATC
        End Get
        Set(value As String)
            ' The comparison uses the raw value against the stored trimmed one, so input that
            ' differs only by surrounding spaces still passes through the trim and ObrabCepnat.
            If value <> bImeATC Then
                bImeATC = value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property RegExPattern As String
        Get
            ' Ten characters, each a capital letter or digit, ending at the end of the text, for
            ' example ABC1234567.
            Return "[A-Z0-9][A-Z0-9][A-Z0-9][A-Z0-9][A-Z0-9][A-Z0-9][A-Z0-9][A-Z0-9][A-Z0-9][A-Z0-9]$"
        End Get
    End Property

End Class
