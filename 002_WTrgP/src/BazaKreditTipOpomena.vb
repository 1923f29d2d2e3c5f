' Maps one row of the KreditTipOpomena table, a string code plus a name, onto the shared base
' object BazaOpstObj. The overrides fill a SqlCommand with a stored procedure name and its
' parameters for insert, update, delete and load. Smesti copies a read row back into the two
' fields, and VoRed checks both fields before a save. Only the ImeTipOpomena setter calls
' ObrabCepnat, and only when the trimmed value differs.
Imports System.Data.SqlClient

Public Class BazaKreditTipOpomena
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return ("Tip na opomeni")
    End Function

    ' *** Sekoj objekt treba da go ima
    Protected Overrides Sub KlucReset()
        bTip_Opomena = ""
    End Sub

    ' *** Sekoj objekt treba da go ima
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Stores the code exactly as given, with no trimming, unlike the name setter.
        bTip_Opomena = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeTipOpomena = ""

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "SP_ZacuvajKreditTipOpomena"
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "SP_IzmeniKreditTipOpomena"
        ParamOpst(MojCmd)
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Clearing first stops parameters piling up when one command is reused. Insert and
            ' update send the same two parameters.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Tip_Opomena", bTip_Opomena))
            .Parameters.Add(New SqlParameter("@ImeTipOpomena", bImeTipOpomena))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Deletion goes through a generic procedure that receives the code and the table name
            ' instead of a table-specific one.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bTip_Opomena))
            .Parameters.Add(New SqlParameter("@Tabela", "KreditTipOpomena"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Porack As String
        Dim PorackaMala As String = resTek.GetStrRob("nevneseno")
        Dim Raporka As String = resTek.GetStrRob("pole")
        Porack = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The name is checked before the code, so when both are empty only the missing-name
        ' message is reported. The message is three resource strings joined together.
        If bImeTipOpomena = "" Then
            Porack = resTek.GetStrRob("m-ImeGr")
        ElseIf bTip_Opomena = "" Then
            Porack = resTek.GetStrRob("m-SifGr")
        End If

        If Porack <> "" Then
            NasaGreska.Poraka = PorackaMala & Raporka & Porack
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bTip_Opomena = Convert.ToString(sqlRead("Tip_Opomena"))
            End If
            ' The name is trimmed on load so it compares equal to values stored by the trimming
            ' setter. The code is not trimmed.
            bImeTipOpomena = Convert.ToString(sqlRead("ImeTipOpomena")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            ' After showing the message the exception is rethrown, so the caller still sees the
            ' load fail.
            Throw
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_tar As String)
        ' SifraAdj runs on the code before it is sent to the procedure. Because pSifra_tar is
        ' ByRef, the caller receives the same value that was sent.
        Sifrovnici.SifraAdj("KreditTipOpomena", pSifra_tar)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New SqlParameter("@Tabela", "KreditTipOpomena"))
        End With
    End Sub

    Public ReadOnly Property Tip_Opomena() As String
        Get
            Return bTip_Opomena
        End Get
    End Property

    Public Property ImeTipOpomena() As String
        Get
            Return bImeTipOpomena
        End Get
        Set(ByVal Value As String)
            Dim TrimVal As String = Trim(Value)
            ' Comparing after trimming means an edit that only adds surrounding spaces does not
            ' mark the object changed.
            If TrimVal <> bImeTipOpomena Then
                bImeTipOpomena = TrimVal
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Private bTip_Opomena As String
    Private bImeTipOpomena As String
End Class
