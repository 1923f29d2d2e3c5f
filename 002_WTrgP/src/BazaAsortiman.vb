''' <summary>
''' Holds one assortment record, a code and a name, and supplies the BazaOpstObj overrides for it:
''' commands for the save, update, delete and load stored procedures, validation, and copying a
''' data-reader row into the fields. Values enter through Smesti, SmestiKluc or the Ime_Asort
''' setter. The parameter methods send those stored fields. The shared ImeDaj builds a throwaway
''' instance to look up a name by code.
''' </summary>
Public Class BazaAsortiman
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised by both DrugoReset and DodatnoRaise, so handlers hear of a name reset as well as of
    ''' the base class's extra raise.
    ''' </summary>
    Public Event DodeliOdObj()

    Private bSifra_Asort As String
    Private bIme_Asort As String

    Public Overrides Function InternoIme() As String
        Return "Asortiman"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Asort = ""
    End Sub

    Protected Overrides Sub SmestiKluc(Sifra As String)
        bSifra_Asort = Sifra
    End Sub


    ''' <summary>
    ''' The name is cleared before the event is raised, so handlers already see an empty name.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_Asort = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub


    ''' <summary>
    ''' ParamNov and ParamIzm differ only in the procedure name; both build the same parameter list
    ''' through ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajAsortiman"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniAsortiman"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first lets a reused command be filled again without duplicate parameters.
            .Parameters.Clear()

            ' Unlike ATCKodovi, the key is sent untrimmed.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Asort", bSifra_Asort))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Asort", bIme_Asort))

        End With
    End Sub

    ''' <summary>
    ''' Deleting needs only the key, so the name is not sent.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiAsortiman"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Asort", bSifra_Asort))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim stPraznP, stPraznV, stGreska As String
        stPraznP = modPrv.resTek.GetStrRob("nevneseno")
        stPraznV = modPrv.resTek.GetStrRob("pole")

        stGreska = ""
        ' An undefined state is rejected before any field check, with a fixed message instead of a
        ' resource text.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' No Trim is needed here because both the setter and Smesti store trimmed text.
        If bIme_Asort = "" Then
            stGreska = modPrv.resTek.GetStrRob("Ime")
        End If

        If stGreska <> "" Then
            ' The three resource texts are joined with no separator, so an empty name gives the
            ' "nevneseno" text, then the "pole" text, then the "Ime" text.
            NasaGreska.Poraka = stPraznP & stPraznV & stGreska
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' With DaliSifra False the current code is kept and only the name is refreshed from
            ' the row.
            If DaliSifra Then
                bSifra_Asort = Konv.ObjVoStr(sqlRead("Sifra_Asort")).Trim
            End If

            bIme_Asort = Konv.ObjVoStr(sqlRead("Ime_Asort")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(MojCmd As SqlClient.SqlCommand, ByRef pSifra_Asort As String)
        ' The ByRef code is normalized through an integer, so "007" becomes "7" and the caller's
        ' variable changes too.
        pSifra_Asort = Konv.ObjVoInt(pSifra_Asort).ToString()
        ' A code that converts to zero or less is replaced by 99999 before the lookup.
        If (Konv.TxtVoInt(pSifra_Asort) <= 0) Then
            pSifra_Asort = "99999"
        End If
        With MojCmd
            .CommandText = "sp_PodigniAsortiman"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Asort", pSifra_Asort))
        End With
    End Sub


    ''' <summary>
    ''' There is no setter; the code changes only through SmestiKluc, KlucReset or Smesti.
    ''' </summary>
    Public ReadOnly Property Sifra_Asort() As String
        Get
            Return bSifra_Asort
        End Get
    End Property
    Public Property Ime_Asort() As String
        Get
            Return bIme_Asort
        End Get
        Set(value As String)
            ' Trimming before the compare keeps a change in outer spaces alone from marking the
            ' record changed.
            Dim st2 As String = Trim(value)
            If st2 <> bIme_Asort Then
                bIme_Asort = st2
                ' Setting " Abc " when the stored name is "Abc" makes no call here.
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns "" when no record with this code is found.
    ''' </summary>
    Public Shared Function ImeDaj(wSifAsort As String) As String
        Dim Grska As Greski
        ' A new instance is made on each call, so no state is shared between lookups.
        Dim objAsort As New BazaAsortiman
        If objAsort.Podigni(wSifAsort, PodigniOpcii.Postoecki, Grska) Then
            ' Trimming again also covers a name set without the setter.
            Return objAsort.Ime_Asort.Trim
        End If
        Return ""
    End Function

End Class
