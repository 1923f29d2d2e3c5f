' Holds one shift record from the Smeni table, keyed by bSifra_Smena, and fills the base object's
' hooks with the SP_PodigniSmeni, SP_ZacuvajSmeni, SP_IzmeniSmeni and SP_BrisiSmeni procedures.
' Insert and update share ParamOpst, so both send the code, the name and the Aktivna text. The
' shared SledenBrojOdSmeni proposes the next code from the table's largest one. The editable
' properties trim their input and call ObrabCepnat(True) only on a real change.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaSmeni
    Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Private bSifra_Smena As String
    Private bIme_Smena As String
    Private bAktivna As String


    Public Overrides Function InternoIme() As String
        Return "Smeni"
    End Function


    Protected Overrides Sub KlucReset()
        bSifra_Smena = "" : End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Smena = Sifra
    End Sub

    ''' <summary>
    ''' Leaves the key to KlucReset.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_Smena = ""
        bAktivna = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Smena As String)
        With MojCmd
            ' Because the parameter is ByRef, this trims the caller's own variable before the code
            ' is sent.
            pSifra_Smena = pSifra_Smena.Trim
            .CommandText = "SP_PodigniSmeni"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Smena", pSifra_Smena))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajSmeni"

            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniSmeni"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Smena", bSifra_Smena))
            .Parameters.Add(New SqlParameter("@Ime_Smena", bIme_Smena))
            .Parameters.Add(New SqlParameter("@Aktivna", bAktivna))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiSmeni"
            .Parameters.Add(New SqlParameter("@Sifra_Smena", bSifra_Smena))
        End With
    End Sub


    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim MozniGreski As String = modPrv.resTek.GetStrRob("nevnespole")
        Dim Prasanje As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the name is required; the message is the 'nevnespole' resource string followed by
        ' the 'imesmena' one.
        If bIme_Smena = "" Then
            Prasanje = modPrv.resTek.GetStrRob("imesmena")
        End If
        If Prasanje <> "" Then
            NasaGreska.Poraka = MozniGreski & Prasanje
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' ToString on a DBNull value gives an empty string, so NULL columns load as empty
            ' text.
            If DaliSifra = True Then _
                bSifra_Smena = sqlRead("Sifra_Smena").ToString.Trim

            bIme_Smena = sqlRead("Ime_Smena").ToString.Trim
            bAktivna = sqlRead("Aktivna").ToString.Trim

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads MAX(Sifra_Smena) and adds one, so a largest code of 7 gives "8", and an empty table,
    ''' where MAX returns NULL, gives "1". The value must convert to Int32 or Convert throws, and
    ''' the Finally block still closes the reader.
    ''' </summary>
    Public Shared Function SledenBrojOdSmeni(ByVal cnTek As SqlConnection) As String
        Dim sdr As SqlDataReader, cmd As SqlCommand
        Dim pIDDoc As String = ""


        cmd = New SqlCommand
        With cmd
            .Connection = cnTek
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Sifra_Smena) FROM Smeni "

            sdr = .ExecuteReader
        End With
        Try
            If sdr.Read Then
                If sdr(0) IsNot System.DBNull.Value Then _
                    pIDDoc = Convert.ToString(Convert.ToInt32(sdr(0)) + 1)
            End If
        Finally
            sdr.Close()
        End Try
        If pIDDoc = "" Then pIDDoc = "1"
        Return pIDDoc
    End Function

#Region " Properties "
    Public ReadOnly Property Sifra_Smena() As String
        Get
            Return bSifra_Smena
        End Get
    End Property


    Public Property Ime_Smena() As String
        Get
            Return bIme_Smena
        End Get
        Set(ByVal Value As String)
            ' Value.Trim needs a non-Nothing value; the object is flagged only when the trimmed
            ' text differs from the stored one.
            Dim novaVred As String = Value.Trim
            If novaVred <> bIme_Smena Then
                bIme_Smena = novaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktivna() As String
        Get
            Return bAktivna
        End Get
        Set(ByVal Value As String)
            ' Aktivna is kept as free text and sent unchanged by ParamOpst.
            Dim novaVred As String = Value.Trim
            If novaVred <> bAktivna Then
                bAktivna = novaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

End Class
