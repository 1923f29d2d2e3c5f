' Maps a division group record, a code and a name, onto the generic data-object base: overrides
' supply and reset the key, build stored-procedure parameters, read a row and validate before
' saving. Insert and update use their own procedures but share ParamZaednicki for the two fields,
' which appends parameters without clearing, so both callers clear first. Delete and load use the
' generic procedures that take the table name.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

Public Class BazaGrDiviz
	Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bGr_Div, bImeGrDiv As String


    Private pGr_Div As String

    Public Overrides Function InternoIme() As String

        Return "GrDiviz"

    End Function

    Protected Overrides Sub KlucReset()

        bGr_Div = ""

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        ' The key is trimmed on entry, so saves and deletes use the code without surrounding
        ' spaces.
        bGr_Div = Sifra.Trim

    End Sub

    Public Overrides Sub DrugoReset()

        bImeGrDiv = ""
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The code to load comes from the ByRef argument, which shadows the field of the same name;
    ''' the field itself is not read here.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pGr_Div As String)


        With MojCmd

            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", pGr_Div))
            .Parameters.Add(New SqlParameter("@Tabela", "GrDiviz"))

        End With

    End Sub


    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Add(New SqlParameter("@Gr_Div", bGr_Div))
            .Parameters.Add(New SqlParameter("@ImeGrDiv", bImeGrDiv))

        End With

    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_ZacuvajGrDiviz"
            ' Cleared here because ParamZaednicki only appends.
            .Parameters.Clear()
            ParamZaednicki(MojCmd)

        End With

    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_IzmeniGrDiviz"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)

        End With

    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bGr_Div))
            .Parameters.Add(New SqlParameter("@Tabela", "GrDiviz"))


        End With

    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPraznoPole As String
        Dim sPole As String
        Dim sPraznoIme As String


        sPraznoPole = modPrv.resTek.GetStrRob("nevneseno")
        sPole = modPrv.resTek.GetStrRob("pole")
        sPraznoIme = ""


        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        ' An empty code gets its own message, two resource strings joined by a space, and returns
        ' at once, so the name is checked only when a code is present.
        If bGr_Div = "" Then
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("neokpole") & " " & modPrv.resTek.GetStrRob("p-gr_orged")
            Return False
        End If


        If bImeGrDiv = "" Then
            sPraznoIme = modPrv.resTek.GetStrRob("Ime")
        End If

        If sPraznoIme <> "" Then
            ' Message shape: the not-entered text, then the field text, then the field name,
            ' joined without separators.
            NasaGreska.Poraka = sPraznoPole & sPole & sPraznoIme
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try

            ' Reads the code only when DaliSifra is set; DBNull converts to an empty string and
            ' both values are trimmed.
            If DaliSifra = True Then bGr_Div = Convert.ToString(sqlRead("Gr_Div")).Trim

            bImeGrDiv = Convert.ToString(sqlRead("ImeGrDiv")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    Public ReadOnly Property Gr_Div() As String
        Get
            Return bGr_Div
        End Get
    End Property

    Public Property ImeGrDiv() As String
        Get
            Return bImeGrDiv
        End Get
        Set(ByVal Value As String)
            Dim pkImeGrDiv As String

            ' Trimmed before comparing, so whitespace-only edits do not call ObrabCepnat.
            pkImeGrDiv = Trim(Value)
            If pkImeGrDiv <> bImeGrDiv Then
                bImeGrDiv = pkImeGrDiv
                ObrabCepnat(True)
            End If

        End Set
    End Property

End Class
