' Keeps a record made of a key code (bSifNal) and a number text (bBrNal) and moves it between
' these fields and the database. Loading goes through sp_PodigniBrNal. The public Podigni overload
' stages a requested code in pSifNal, and ParamPodigni then sends either the live bSifNal or the
' staged pSifNal, depending on its flag. Smesti writes the returned row back into the fields.
' VoRed allows a write only for a defined object with a non-empty code.
Imports System.Data.SqlClient
Public Class BazaBrNal
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifNal As String
    Private bBrNal As String
    Private pSifNal As String
    Private pBrNal As String

    Public Overrides Function InternoIme() As String
        Return "Brnal"
    End Function

    Protected Overrides Sub KlucReset()
        bSifNal = ""
        bSifNal = ""
    End Sub

    ''' <summary>
    ''' Only the key code is stored here; bBrNal keeps its current value.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifNal = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bBrNal = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_Zacuvajbnnnn"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniBnnn"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", bSifNal))
            .Parameters.Add(New SqlParameter("@Broj_dok", bBrNal))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra", bSifNal))
            .Parameters.Add(New SqlParameter("@Tabela", ""))
        End With
    End Sub


    ''' <summary>
    ''' Returns False with a message in NasaGreska.Poraka when the object is undefined or the code
    ''' is empty, and True otherwise. The message is the nevneseno, pole and m-SifOE resource texts
    ''' joined in that order with no separator.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Nevnes As String = resTek.GetStrRob("nevneseno")
        Dim PorPole As String = resTek.GetStrRob("pole")
        Dim SoGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifNal = "" Then
            SoGreska = resTek.GetStrRob("m-SifOE")
        End If

        If SoGreska <> "" Then
            NasaGreska.Poraka = Nevnes & PorPole & SoGreska
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' When DaliSifra is True, the Sifra_Nal column also replaces the key; Broj_nal is read on
    ''' every call. DBNull becomes "" through Convert.ToString. A failure is shown and swallowed, so
    ''' a key already assigned before the error keeps its new value.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifNal = Convert.ToString(sqlRead.Item("Sifra_Nal"))
            End If
            bBrNal = Convert.ToString(sqlRead.Item("Broj_nal"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniBrNal"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' The text key passes through Konv.TxtVoInt before being sent, so the procedure
            ' receives the converted value rather than the raw string.
            .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.TxtVoInt(bSifNal)))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.TxtVoInt(pSifNal)))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Stages the requested code in pSifNal, then calls the inherited Podigni with False. Given
    ''' False, ParamPodigni reads pSifNal, so bSifNal is not altered before the load. The result and
    ''' NasaGreska come from that inherited call.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Nal As String, ByVal DrNepotrebno As String, _
                            ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifNal = Sifra_Nal

        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Reloads by the current key, using PostoiNepostoi and no error holder.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function

    Public Property Sifra_Nal() As String
        Get
            Sifra_Nal = bSifNal
        End Get

        Set(ByVal Sifra As String)
            ' Assigning Nothing throws NullReferenceException from Trim.
            bSifNal = Sifra.Trim
        End Set
    End Property
    Public Property Broj_nal() As String
        Get
            Broj_nal = bBrNal
        End Get

        Set(ByVal Broj As String)
            bBrNal = Broj.Trim
        End Set
    End Property
End Class
