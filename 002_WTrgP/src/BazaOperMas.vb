''' <summary>
''' Maps a machine-operation record, made of a code and a name, between the database and the
''' BazaOpstObj framework it overrides. The Param overrides give the stored procedure name and
''' parameters for insert, update, delete and load. Smesti copies a reader row into the two private
''' fields. VoRed rejects the object while it is undefined or while either field is blank.
''' </summary>
Public Class BazaOperMas
    Inherits BazaOpstObj

    Public Overrides Function InternoIme() As String
        Return "OperaciiNaMasini"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Op = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Op = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeOp = ""
    End Sub

    Public Event DodeliOdObj()

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajOperaciiNaMasini"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniOperaciiNaMasini"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Both insert and update call this, so they send the same two parameters. Clearing first stops
    ''' a reused command from keeping parameters from an earlier call.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Op", bSifra_Op))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeOp", bImeOp))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiOperaciiNaMasini"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Op", bSifra_Op))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim Greska As Boolean = False
        Dim wGreska As String
        Dim wMsgNevnesVrednost As String = resTek.GetStrRob("nevneseno")
        Dim wMsgPole As String = resTek.GetStrRob("pole")
        '*************************************************************************
        wGreska = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The name is checked before the code, so when both are blank only the name message
        ' appears, after the "nevneseno" and "pole" texts.
        If bImeOp = "" Then
            wGreska = resTek.GetStrRob("m-imeop")
            Greska = True
        ElseIf bSifra_Op = "" Then
            wGreska = resTek.GetStrRob("m-sifop")
            Greska = True
        End If


        If wGreska = "" And Not Greska Then
            Return True
        End If
        NasaGreska.Poraka = wMsgNevnesVrednost & wMsgPole & wGreska
        Return False

    End Function

    Private bSifra_Op As String
    Private bImeOp As String

    ''' <summary>
    ''' When DaliSifra is False the current key is kept and only the name is refreshed. A DBNull
    ''' column becomes an empty string. Exceptions are shown in a message box and are not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Op = Convert.ToString(sqlRead.Item("Sifra_Op")).Trim
            End If
            bImeOp = Convert.ToString(sqlRead.Item("ImeOp")).Trim
        Catch Ex As Exception
            MsgBox(Ex.Message + Ex.Source + Ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The ByRef argument hides the field of the same name, so the key that is sent is the one
    ''' passed in and not bSifra_Op.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef bSifra_Op As String)
        With MojCmd
            .CommandText = "sp_PodigniOperaciiNaMasini"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Op", bSifra_Op))
        End With
    End Sub

    ReadOnly Property Sifra_Op() As String
        Get
            Return bSifra_Op
        End Get
    End Property

    Property ImeOp() As String
        Get
            Return bImeOp
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before it is compared. Setting "  Drill " while the name is
            ' "Drill" returns early and does not call ObrabCepnat.
            Dim c As String = Trim(Value)
            If c = bImeOp Then Return
            bImeOp = c
            ObrabCepnat(True)
        End Set
    End Property

End Class
