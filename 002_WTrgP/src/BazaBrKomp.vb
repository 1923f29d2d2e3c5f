' Looks up a single number value through the stored procedure sp_LkpBrKomp. ParamPodigni builds
' the call from the trimmed Broj_Komp text, and Smesti copies the Broj_komp column back into that
' same field. The key, validation, insert, update and delete hooks either do nothing or return
' True, so lookup is the only path that reaches the database. DodatnoRaise turns the inherited
' notification into the DodeliOdObj event.
Option Explicit On 

Imports System.Data.SqlClient
Public Class BazaBrKomp
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Dim bBrKomp As String

    Public Overrides Function InternoIme() As String
        Return "BrKomp"
    End Function
    Protected Overrides Sub KlucReset()
    End Sub
    Public Overrides Sub DrugoReset()
        bBrKomp = ""
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Return True
    End Function

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Broj_Komp", bBrKomp))
        End With
    End Sub
    ''' <summary>
    ''' A DBNull in Broj_komp becomes an empty string through Convert.ToString. Any other failure is
    ''' shown in a message box and swallowed, leaving bBrKomp as it was.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            bBrKomp = Convert.ToString(sqlRead.Item("Broj_komp"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, _
           ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_LkpBrKomp"
            .Parameters.Clear()
            ParamOpst(MojCmd)
        End With
    End Sub


    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return True
    End Function
    Private Function SebePodigni() As Boolean
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function


    Public Property Broj_Komp() As String
        Get
            Broj_Komp = bBrKomp
        End Get

        Set(ByVal Val As String)
            ' Assigning Nothing throws NullReferenceException from Trim.
            bBrKomp = Val.Trim
        End Set
    End Property
End Class
