' Keeps a record keyed by two codes, bSifOE and bSifNar, together with a number text, and moves it
' between these fields and the database. Loading uses sp_PodigniBrNar with both codes converted to
' Int16. The codes come either from the live key fields or from pSifOE and pSifNar, which the
' public Podigni overload stages. Smesti then copies the returned columns back. KompletenKluc and
' VoRed decide whether the key and the record are usable, and DodatnoRaise surfaces the inherited
' notification as DodeliOdObj.
Option Strict On
Imports System.Data.SqlClient
Public Class BazaBrNar
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifOE, bSifNar, bBrNar As String
    Private pSifOE, pSifNar, pBrNar As String

    Public Overrides Function InternoIme() As String
        Return "Brnar"
    End Function

    Protected Overrides Sub KlucReset()
        bSifOE = ""
        bSifNar = ""
    End Sub

    ''' <summary>
    ''' Sifra_Nar reads bSifNar, so the second line leaves the second code unchanged; only bSifOE
    ''' takes the given value.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifOE = Sifra
        bSifNar = Sifra_Nar
    End Sub

    Public Overrides Sub DrugoReset()
        bBrNar = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_NE_SE_KORISTI"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_NE_SE_KORISTI"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", bSifOE))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifNar))
            .Parameters.Add(New SqlParameter("@Broj_Nar", bBrNar))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra", bSifOE))
            .Parameters.Add(New SqlParameter("@NE_SE_KORISTI", ""))
        End With
    End Sub


    ''' <summary>
    ''' The checks run in order and stop at the first hit. With bSifOE = "" and bSifNar = "", only
    ''' the m-SifOE text is reported. With bSifOE = "4" and bSifNar = "", the m-SifNar text is
    ''' reported. The message joins the nevneseno, pole and chosen texts without separators.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Nevnes As String = resTek.GetStrRob("nevneseno")
        Dim PorPole As String = resTek.GetStrRob("pole")
        Dim SoGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifOE = "" Then
            SoGreska = resTek.GetStrRob("m-SifOE")
        ElseIf bSifNar = "" Then
            SoGreska = resTek.GetStrRob("m-SifNar")
        End If

        If SoGreska <> "" Then
            NasaGreska.Poraka = Nevnes & PorPole & SoGreska
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the two key columns are also read; Broj_nar is read on every call.
    ''' DBNull yields "" through Convert.ToString. An error is shown in a message box and swallowed,
    ''' so fields assigned before the failure keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifOE = Convert.ToString(sqlRead.Item("Sifra_OE"))
                bSifNar = Convert.ToString(sqlRead.Item("Sifra_Nar"))
            End If
            bBrNar = Convert.ToString(sqlRead.Item("Broj_nar"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' The parameters are cleared, then True sends the live key and False sends the codes staged in
    ''' pSifOE and pSifNar.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniBrNar"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Convert.ToInt16 throws FormatException for empty or non-numeric text and OverflowException
    ''' outside -32768 to 32767. KompletenKluc only tests for empty strings, so a key it accepts,
    ''' such as bSifOE = "40000", still throws here.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifOE)))
            .Parameters.Add(New SqlParameter("@Sifra_nar", Convert.ToInt16(bSifNar)))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifOE)))
            .Parameters.Add(New SqlParameter("@Sifra_nar", Convert.ToInt16(pSifNar)))
        End With
    End Sub

    ''' <summary>
    ''' The first code is required on every call; the second is required only when GledajBroj is
    ''' True. Example: with bSifOE = "3" and bSifNar = "", the result is False for True and True for
    ''' False.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" Then Return False
        If GledajBroj AndAlso bSifNar = "" Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Stages both codes in the p-fields and calls the inherited Podigni with False. Given False,
    ''' ParamPodigni builds its parameters from the staged codes, so bSifOE and bSifNar are not
    ''' touched before the load.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_nar As String, _
                            ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifOE = Sifra_oe
        pSifNar = Sifra_nar

        Podigni = Podigni(False, OpcPostoi, NasaGreska)

    End Function

    ''' <summary>
    ''' Reloads by the current key, using PostoiNepostoi and no error holder.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function

    Public Property Sifra_OE() As String
        Get
            Sifra_OE = bSifOE
        End Get

        Set(ByVal Sifra As String)
            ' Assigning Nothing to any of these setters throws NullReferenceException from Trim.
            bSifOE = Sifra.Trim
        End Set
    End Property
    Public Property Sifra_Nar() As String
        Get
            Sifra_Nar = bSifNar
        End Get

        Set(ByVal Sifra As String)
            bSifNar = Sifra.Trim
        End Set
    End Property
    Public Property Broj_Nar() As String
        Get
            Broj_Nar = bBrNar
        End Get

        Set(ByVal Broj As String)
            bBrNar = Broj.Trim
        End Set
    End Property
End Class
