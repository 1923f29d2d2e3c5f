' Maps one row of the GTipKup table, a code and a name, onto a data object built on BazaOpstObj.
' Insert and update use their own stored procedures, which share the parameter set built in
' ParamOpst. Delete and load use generic procedures that take the code plus the table name. Values
' are trimmed on load and in the name setter, and VoRed rejects a record with no name or no code.
' ImeDaj loads a throwaway instance to look up a name by its code and returns an empty string when
' the load fails.
Option Strict On
Option Explicit On 
Public Class BazaGTipKup
    Inherits BazaOpstObj
    '
    Public Event DodeliOdObj()
    '
    Private bTipKup As String
    Private bIme As String
#Region "Pristapuvanje do baza"

    Public Overrides Function InternoIme() As String
        Return "GTipKup"
    End Function

    Protected Overrides Sub KlucReset()
        bTipKup = ""
    End Sub

    ''' <summary>
    ''' The code has no public setter, so only this override and Smesti with DaliSifra set can
    ''' change it.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bTipKup = Sifra
    End Sub

    ''' <summary>
    ''' Clears the name but leaves the code to KlucReset, then notifies DodeliOdObj handlers, as
    ''' DodatnoRaise also does.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ' NE EDITIRAJ RACNO! Spravaj se so genParGen da bidat generirani vo ist vid
    ' ------------------------------------------------------------------------------------
    ' Insert, Update, Delete
    ' ------------------------------------------------------------------------------------
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGTipKup"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGTipKup"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Insert and update both call this, so their procedures get the same two parameters. Clear
    ''' runs first so a reused command keeps no parameters from an earlier call.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bTipKup))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTipKup", bIme))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bTipKup))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "GTipKup"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim LoklPorTabela As String = resTek.GetStrRob("nevneseno")
        Dim LoklPorPole As String = resTek.GetStrRob("pole")
        Dim LoklPorNedost As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' The name is checked before the code, so when both are empty only the name is reported.
        ' The message joins the 'nevneseno' and 'pole' resource strings with the label of the
        ' missing field.
        If bIme = "" Then
            LoklPorNedost = resTek.GetStrRob("Ime")
        ElseIf bTipKup = "" Then
            LoklPorNedost = resTek.GetStrRob("Sifra")
        End If

        If LoklPorNedost <> "" Then
            NasaGreska.Poraka = LoklPorTabela & LoklPorPole & LoklPorNedost
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' Values are trimmed on load. A DBNull column makes CStr throw; the message box is
            ' shown and the error is passed on so the load does not succeed.
            If DaliSifra Then bTipKup = CStr(sqlRead("TipKup")).Trim
            bIme = CStr(sqlRead("ImeTipKup")).Trim
        Catch Vc As Exception
            MsgBox(Vc.Message & Vc.Source & Vc.GetBaseException.ToString)
            Throw
        End Try
    End Sub
    '
    ' BAZNI VRSKI
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "GTipKup"))
        End With
    End Sub

#End Region
    Public ReadOnly Property TipKup() As String
        Get
            Return bTipKup
        End Get
    End Property

    Public Property ImeTipKup() As String
        Get
            Return bIme
        End Get
        Set(ByVal Vrednost As String)
            ' Example: with bIme "Retail", assigning " Retail " trims to an equal value and does
            ' not mark the object changed. Only a real difference calls ObrabCepnat.
            Dim VrednostT As String = Trim(Vrednost)
            If VrednostT <> bIme Then
                bIme = VrednostT
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Shared Function ImeDaj(ByVal wTipKup As String) As String
        Dim bBazaTipKup As New BazaGTipKup
        Dim NePrav As Greski
        ' Loads by code as an existing record. Any failure gives an empty string rather than an
        ' error.
        If bBazaTipKup.Podigni(wTipKup, PodigniOpcii.Postoecki, NePrav) Then
            Return bBazaTipKup.ImeTipKup
        Else
            Return ""
        End If
    End Function

End Class
