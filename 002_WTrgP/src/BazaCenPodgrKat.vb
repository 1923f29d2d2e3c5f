' Holds every discount row for one buyer code (bSifKup), across all division types, with each row
' carrying its own Tip_Podelba. The rows are loaded through sp_PodigniCenPoPodgr_Kup and saved by
' deleting all of the buyer's rows and reinserting them. The main record commands only name
' SP_ZacuvajNisto or sp_PodigniNisto with no parameters, so the rows go through the Dodatno*
' methods. Setting Sifra_Kup trims the code and reloads whenever it is non-empty. FlexPodelArt and
' VratiSitePodel shape that load and should be set first.
Imports System.Data.SqlClient

Public Class BazaCenPodgrKat
	Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' Ime_Podelba_Art is filled only on load and is never sent when saving; the other numeric
    ''' fields are passed to the procedure as they are.
    ''' </summary>
    Structure CenPodgrKat
		Dim Tip_Podelba As String
		Dim Podelba_Art As String
        Dim Ime_Podelba_Art As String
        Dim Uces As Decimal
        Dim Uces2 As Decimal
        Dim Uces3 As Decimal
        Dim ParamN1 As Decimal
        Dim ParamN2 As Decimal
        Dim ParamN3 As Decimal
    End Structure

    Private bSifKup As String
	Private bRabati() As CenPodgrKat
    Private bFlexPodelArt As String = ""
    Private bVratiSitePodel As String = ""

	''' <summary>
	''' Returns the same internal name as BazaCenPodgr.
	''' </summary>
	Public Overrides Function InternoIme() As String
		Return "CenPodgr"
	End Function

    Protected Overrides Sub KlucReset()
        bSifKup = ""

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifKup = Sifra

    End Sub

    Public Overrides Sub DrugoReset()
        bRabati = Nothing
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bRabati Is Nothing Then Return True
        Dim i As Integer

        With MojCmd

            .CommandType = CommandType.StoredProcedure

            For i = 0 To UBound(bRabati)
                If bRabati(i).Podelba_Art <> "" AndAlso bRabati(i).Uces >= 0 Then
                    .CommandText = "sp_ZacuvajCenPoPodgr"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podelba", bRabati(i).Tip_Podelba))
                    .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bSifKup))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_podelba", bRabati(i).Podelba_Art))
                    .Parameters.Add(New SqlClient.SqlParameter("@Uces", bRabati(i).Uces))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", 0.0))
                    .Parameters.Add(New SqlClient.SqlParameter("@Uces2", bRabati(i).Uces2))
                    .Parameters.Add(New SqlClient.SqlParameter("@Uces3", bRabati(i).Uces3))
                    .Parameters.Add(New SqlClient.SqlParameter("@ParamN1", bRabati(i).ParamN1))
                    .Parameters.Add(New SqlClient.SqlParameter("@ParamN2", bRabati(i).ParamN2))
                    .Parameters.Add(New SqlClient.SqlParameter("@ParamN3", bRabati(i).ParamN3))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' Deleting before inserting is required; in the reverse order the new rows would be removed.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True

    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiCenPoPodgr_Kup"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bSifKup))
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ''' <summary>
    ''' On any error this shows the message, tries to close the reader and rethrows the original
    ''' exception.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand()
        Dim sqlRead As SqlClient.SqlDataReader

        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniCenPoPodgr_Kup"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@TipKup", bSifKup))
                If bFlexPodelArt <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PodelArt", bFlexPodelArt))
                    If bVratiSitePodel = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@VratiSitePodel", bVratiSitePodel))
                End If
            End With
            sqlRead = MojCmd.ExecuteReader

            SmestiUslovi(sqlRead)

            sqlRead.Close()
        Catch exSql As Exception
            MsgBox(exSql.Message)
            ' The inner Try covers the case where ExecuteReader failed and sqlRead was never
            ' assigned; errors from that close are ignored.
            Try
                sqlRead.Close()
            Catch exA As Exception
            End Try
            ' The partly read rates must not be saved back, so the object is left undefined.
            eSostojba = SostDataObj.Nedefiniran
            Throw
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNisto"

            .Parameters.Clear()

        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		ParamOpst(MojCmd)
    End Sub

	Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"

            .Parameters.Clear()

		End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"

            .Parameters.Clear()

        End With
    End Sub

    ''' <summary>
    ''' Also requires a buyer code, then rejects any row with a negative Uces.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim StrPorG As String = resTek.GetStrRob("nevneseno")
        Dim StrPole As String = resTek.GetStrRob("pole")
        Dim lokGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifKup = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("m-komint")
            Return False
        End If

        If lokGreska <> "" Then
            NasaGreska.Poraka = StrPorG & StrPole & lokGreska
            Return False
        End If
        If bRabati Is Nothing = False Then
            For i As Integer = 0 To UBound(bRabati)
                If bRabati(i).Uces < 0 Then
                    NasaGreska.Poraka = resTek.GetStrRob("mp-Uces") & " " & resTek.GetStrRob("nenegat")
                    Return False
                End If
            Next
        End If

        Return True

    End Function

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifKup = "" Then Return False

        Return True
    End Function

    Private Function SebePodigni() As Boolean
        Dim lokGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, lokGreska)
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSifKup = Convert.ToString(sqlRead("TipKup")).Trim

        Catch Ex As Exception
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Starts with 201 slots and doubles the upper bound when it is passed, then trims to the rows
    ''' read. For example, 250 rows raise kmax to 400 at the 202nd row, and the final ReDim leaves
    ''' indices 0..249. Zero rows leave Nothing.
    ''' </summary>
    Private Sub SmestiUslovi(ByVal sqlReadbark As SqlClient.SqlDataReader)

        Dim k As Integer = -1
        Dim kmax As Integer = 200
        ReDim bRabati(kmax)
        Dim lImePodg As String

        While sqlReadbark.Read
            k += 1
            If k > kmax Then
                kmax = kmax * 2
                ReDim Preserve bRabati(kmax)
            End If
            bRabati(k).Tip_Podelba = Convert.ToString(sqlReadbark("Tip_Podelba"))
            bRabati(k).Podelba_Art = Konv.ObjVoStr(sqlReadbark("Sifra_Podelba"))
            bRabati(k).Uces = Konv.ObjVoDec(sqlReadbark("Uces"))
            bRabati(k).Uces2 = Konv.ObjVoDec(sqlReadbark("Uces2"))
            bRabati(k).Uces3 = Konv.ObjVoDec(sqlReadbark("Uces3"))
            bRabati(k).ParamN1 = Konv.ObjVoDec(sqlReadbark("ParamN1"))
            bRabati(k).ParamN2 = Konv.ObjVoDec(sqlReadbark("ParamN2"))
            bRabati(k).ParamN3 = Konv.ObjVoDec(sqlReadbark("ParamN3"))
            ' The name is the first of Ime_7, Ime_Podg and Ime_Gr that is non-empty after
            ' trimming.
            lImePodg = Konv.ObjVoStr(sqlReadbark("Ime_7")).Trim
            If lImePodg = "" Then lImePodg = Konv.ObjVoStr(sqlReadbark("Ime_Podg")).Trim
            If lImePodg = "" Then lImePodg = Konv.ObjVoStr(sqlReadbark("Ime_Gr")).Trim
            bRabati(k).Ime_Podelba_Art = lImePodg
        End While
        If k < 0 Then
            bRabati = Nothing
        Else
            ReDim Preserve bRabati(k)
        End If

    End Sub

    ''' <summary>
    ''' Unlike BazaCenPodgr, this setter reloads on every assignment with a non-empty code, even
    ''' when the code is unchanged.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Return bSifKup
        End Get
        Set(ByVal Value As String)
            bSifKup = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' ObrabCepnat(True) is called only for positions whose value differs after any resize;
    ''' assigning Nothing or only changing the length does not call it by itself.
    ''' </summary>
    Public Property StavkiCeni() As CenPodgrKat()
        Get
            Return bRabati

        End Get
        Set(ByVal Value As CenPodgrKat())
            If Value Is Nothing Then
                bRabati = Nothing
            Else
                Dim ugVal() As CenPodgrKat
                Dim i As Integer
                Dim ugMax As Integer = UBound(Value)

                ReDim ugVal(ugMax)
                Array.Copy(Value, ugVal, ugMax + 1)
                If bRabati Is Nothing Then
                    ReDim bRabati(ugMax)
                ElseIf ugVal.Length <> bRabati.Length Then
                    ReDim bRabati(ugMax)
                End If
                For i = 0 To ugMax
                    If Not ugVal(i).Equals(bRabati(i)) Then
                        bRabati(i) = ugVal(i)
                        ObrabCepnat(True)
                    End If
                Next

            End If

        End Set
    End Property

    ''' <summary>
    ''' Both write-only options are read by PodigniDodatno, so set them before Sifra_Kup, whose
    ''' setter triggers the load.
    ''' </summary>
    Public WriteOnly Property FlexPodelArt() As String
        Set(ByVal Value As String)
            bFlexPodelArt = Value

        End Set
    End Property

    Public WriteOnly Property VratiSitePodel() As String
        Set(ByVal Value As String)
            bVratiSitePodel = Value

        End Set
    End Property

End Class
