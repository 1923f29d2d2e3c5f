' Reads login and privilege settings for the current user from SQL Server stored procedures over
' the shared connection cn, and keeps the results in shared fields that the rest of the program
' reads. ZemiPrivKorSQL loads the global settings row, and that row decides Fors_Meni, Fors_User
' and the Meni_Ima flag. NajdiGrupaKorOdNasiTabeli fills GrupaOper and Moze_Najava for a given
' user name. ProcitajPrivFilt reads one privilege record into a PrivilSegaStru, and DajMeniSistem
' and RazresiPrivil both build on it. Meni_Ima only reflects the settings after ZemiPrivKorSQL has
' run.
Imports System
Imports System.Data.SqlClient
Imports System.Data
Imports System.Collections

Public Class PrivKor
    ''' <summary>
    ''' One privilege record: its type, its name, a content string, seven string and three decimal
    ''' parameters, and PrivilIma, which ProcitajPrivFilt sets when the record holds any data.
    ''' </summary>
    Public Structure PrivilSegaStru
        Dim TipPrivil As String
        Dim ImePrivil As String
        Dim PrivilSodrz As String
        Dim PrivilIma As Boolean

        Dim cParam1 As String
        Dim cParam2 As String
        Dim cParam3 As String
        Dim cParam4 As String
        Dim cParam5 As String
        Dim cParam6 As String
        Dim cParam7 As String

        Dim dParam1 As Decimal
        Dim dParam2 As Decimal
        Dim dParam3 As Decimal
    End Structure

    'tipovi Privil
    Enum TipoviPrivil
        Nema = 0			 'za da ne e default
        ''' <summary>
        ''' MeniSistem is the only value that Transf_TipPrivil sends under its own name; every other
        ''' value, Nema included, reaches the database as "NeDef".
        ''' </summary>
        MeniSistem = 1
    End Enum

    ''' <summary>
    ''' Per-instance store filled by DodajElem and keyed by the type string, so adding a second
    ''' record with the same type replaces the first.
    ''' </summary>
    Dim htElem As New Hashtable
    ''' <summary>
    ''' Written only by NajdiGrupaKorOdNasiTabeli; if that call throws before the assignment, the
    ''' previous value stays.
    ''' </summary>
    Public Shared Moze_Najava As Boolean
    Public Shared GrupaOper As String = ""
    Public Shared Fors_Meni As String = ""
    Public Shared Fors_User As String = ""

    ''' <summary>
    ''' Only EdenParam writes this, and only to set it True, so once a settings load sets it, it
    ''' stays True for the life of the process.
    ''' </summary>
    Public Shared bMeniIma As Boolean = False

    ''' <summary>
    ''' Reads just the first row returned by fx_daj_priv_konf and passes each non-null column to
    ''' EdenParam by its lower-cased name. If there are no rows, nothing changes, and any exception
    ''' is swallowed after the reader is closed.
    ''' </summary>
    Public Shared Sub ZemiPrivKorSQL()
        Dim rs As SqlDataReader

        Dim cmd As New SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "fx_daj_priv_konf"

                rs = .ExecuteReader()

            End With

            Dim nField As Integer
            Dim idx As Integer
            Dim sImePole As String
            With rs
                If .Read Then
                    nField = .FieldCount
                    For idx = 0 To nField - 1
                        If Not .Item(idx) Is DBNull.Value Then

                            ' Lower-casing makes the match in EdenParam case-insensitive: a column
                            ' named "FORS_MENI" arrives as "fors_meni".
                            sImePole = LCase(Convert.ToString(.GetName(idx)))

                            EdenParam(sImePole, .Item(idx))
                        End If
                    Next idx
                End If
                .Close()
            End With
        Catch exPriv As Exception
            ' rs is still Nothing if ExecuteReader itself threw, so Close can fail again; the
            ' inner Try absorbs that second error.
            Try
                rs.Close()
            Catch exZZ As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Copies a settings column into its shared field; column names other than fors_meni and
    ''' fors_user are ignored.
    ''' </summary>
    Private Shared Sub EdenParam(ByVal sImePole As String, ByVal Itemot As Object)
        Select Case sImePole
            Case "fors_meni"
                Fors_Meni = ObjVoStr(Itemot)
                ' Exact, case-sensitive match, so "a" or " A" leaves bMeniIma unchanged.
                If Fors_Meni = "A" OrElse Fors_Meni = "B" Then
                    bMeniIma = True
                End If
            Case "fors_user"
                Fors_User = ObjVoStr(Itemot)
        End Select
    End Sub

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Returns True whenever the procedure ran and its outputs were read, even if login is refused;
    ''' on any exception it returns False and leaves the shared fields as they were.
    ''' </summary>
    Public Shared Function NajdiGrupaKorOdNasiTabeli(ByVal wKojOper As String) As Boolean
        Dim cmd As New SqlCommand
        Dim bNajden As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "fx_Najdi_Grupa_Kor"
                .Parameters.Add(New SqlParameter("@NIme_User", wKojOper))

                .Parameters.Add(New SqlParameter("@Sifra_GrKor", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_GrKor").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Moze_Najava", SqlDbType.Char, 1))
                .Parameters("@Moze_Najava").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                ' Only "D" (after trimming) allows login; any other value refuses it.
                If ObjVoStr(cmd.Parameters("@Moze_Najava").Value).Trim = "D" Then
                    Moze_Najava = True
                Else
                    Moze_Najava = False
                End If

                GrupaOper = ObjVoStr(cmd.Parameters("@Sifra_GrKor").Value).Trim
                ' An empty group overrides the flag, so "D" with no group still gives Moze_Najava
                ' = False.
                If GrupaOper = "" Then Moze_Najava = False

            End With
            bNajden = True
        Catch ex As Exception
        End Try
        Return bNajden

    End Function
    ''' <summary>
    ''' Packs the arguments into a PrivilSegaStru and stores it in htElem under wTipPrivil;
    ''' PrivilIma stays at its default False.
    ''' </summary>
    Public Sub DodajElem(ByVal wTipPrivil As String, ByVal wImePrivil As String, ByVal wPrivilSodrz As String _
                    , ByVal wParam1 As String, ByVal wParam2 As String _
                    , ByVal wParam3 As String, ByVal wParam4 As String _
                    , ByVal wParam5 As String, ByVal wParam6 As String _
                    , ByVal wParam7 As String, ByVal wdParam1 As Decimal _
                    , ByVal wdParam2 As Decimal, ByVal wdParam3 As Decimal)
        Dim PrivilStru As New PrivilSegaStru
        PrivilStru.TipPrivil = wTipPrivil
        PrivilStru.ImePrivil = wImePrivil
        PrivilStru.PrivilSodrz = wPrivilSodrz
        PrivilStru.cParam1 = wParam1
        PrivilStru.cParam2 = wParam2
        PrivilStru.cParam3 = wParam3
        PrivilStru.cParam4 = wParam4
        PrivilStru.cParam5 = wParam5
        PrivilStru.cParam6 = wParam6
        PrivilStru.cParam7 = wParam7
        PrivilStru.dParam1 = wdParam1
        PrivilStru.dParam2 = wdParam2
        PrivilStru.dParam3 = wdParam3
        htElem(wTipPrivil) = PrivilStru
    End Sub
    ''' <summary>
    ''' Looks up the privilege for the user in ImeNaUserot; the record and the success flag stay
    ''' local to this method.
    ''' </summary>
    Public Sub RazresiPrivil(ByVal wTipPrivil As TipoviPrivil, ByVal wImePrivil As String)
        Dim PrivilStru As PrivilSegaStru
        ProcitajPrivFilt(ImeNaUserot, wTipPrivil, wImePrivil, PrivilStru)
    End Sub
    ''' <summary>
    ''' Returns True when fx_DajUserPrivil ran; the record comes back through wPrivilDobien.
    ''' </summary>
    Private Shared Function ProcitajPrivFilt(ByVal wKojOper As String, ByVal wTipPrivil As TipoviPrivil, ByVal wImePrivil As String _
                    , ByRef wPrivilDobien As PrivilSegaStru) As Boolean
        Dim cmd As New SqlCommand
        Dim bUspeao As Boolean = False
        Dim cTipPrivil As String = Transf_TipPrivil(wTipPrivil)

        ' Cleared first, so that an exception leaves PrivilIma False.
        wPrivilDobien.PrivilIma = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "fx_DajUserPrivil"
                .Parameters.Add(New SqlParameter("@NIme_User", wKojOper))

                .Parameters.Add(New SqlParameter("@TipPrivil", cTipPrivil))
                .Parameters.Add(New SqlParameter("@ImePrivil", wImePrivil))

                ' String outputs are capped at 50 characters; longer values from the procedure
                ' come back truncated.
                .Parameters.Add(New SqlParameter("@PrivilSodrz", SqlDbType.VarChar, 50))
                .Parameters("@PrivilSodrz").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Param1", SqlDbType.VarChar, 50))
                .Parameters("@Param1").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Param2", SqlDbType.VarChar, 50))
                .Parameters("@Param2").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Param3", SqlDbType.VarChar, 50))
                .Parameters("@Param3").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Param4", SqlDbType.VarChar, 50))
                .Parameters("@Param4").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Param5", SqlDbType.VarChar, 50))
                .Parameters("@Param5").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Param6", SqlDbType.VarChar, 50))
                .Parameters("@Param6").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Param7", SqlDbType.VarChar, 50))
                .Parameters("@Param7").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@dParam1", SqlDbType.Decimal))
                .Parameters("@dParam1").Direction = ParameterDirection.Output
                ' Scale 4 lets each decimal output keep four fractional digits.
                .Parameters("@dParam1").Scale = 4
                .Parameters.Add(New SqlParameter("@dParam2", SqlDbType.Decimal))
                .Parameters("@dParam2").Direction = ParameterDirection.Output
                .Parameters("@dParam2").Scale = 4
                .Parameters.Add(New SqlParameter("@dParam3", SqlDbType.Decimal))
                .Parameters("@dParam3").Direction = ParameterDirection.Output
                .Parameters("@dParam3").Scale = 4

                .ExecuteNonQuery()

                ' These two are input parameters, so they read back the values that were sent:
                ' "MeniSistem" or "NeDef", and the requested name.
                wPrivilDobien.TipPrivil = ObjVoStr(cmd.Parameters("@TipPrivil").Value).Trim
                wPrivilDobien.ImePrivil = ObjVoStr(cmd.Parameters("@ImePrivil").Value).Trim
                wPrivilDobien.PrivilSodrz = ObjVoStr(cmd.Parameters("@PrivilSodrz").Value).Trim

                wPrivilDobien.cParam1 = ObjVoStr(cmd.Parameters("@Param1").Value).Trim
                wPrivilDobien.cParam2 = ObjVoStr(cmd.Parameters("@Param2").Value).Trim
                wPrivilDobien.cParam3 = ObjVoStr(cmd.Parameters("@Param3").Value).Trim
                wPrivilDobien.cParam4 = ObjVoStr(cmd.Parameters("@Param4").Value).Trim
                wPrivilDobien.cParam5 = ObjVoStr(cmd.Parameters("@Param5").Value).Trim
                wPrivilDobien.cParam6 = ObjVoStr(cmd.Parameters("@Param6").Value).Trim
                wPrivilDobien.cParam7 = ObjVoStr(cmd.Parameters("@Param7").Value).Trim

                wPrivilDobien.dParam1 = ObjVoDec(cmd.Parameters("@dParam1").Value)
                wPrivilDobien.dParam2 = ObjVoDec(cmd.Parameters("@dParam2").Value)
                wPrivilDobien.dParam3 = ObjVoDec(cmd.Parameters("@dParam3").Value)
            End With

            ' Only the content, the first string and the first decimal count. For example, a
            ' content of "", a cParam1 of "" and a dParam1 of 0.5 give True, while a value in
            ' cParam2 alone gives False.
            If wPrivilDobien.PrivilSodrz <> "" _
                        OrElse wPrivilDobien.cParam1 <> "" _
                        OrElse wPrivilDobien.dParam1 <> 0 Then
                wPrivilDobien.PrivilIma = True
            End If

            bUspeao = True
        Catch ex As Exception
            ' The error is shown to the user and the function returns False; fields assigned
            ' before the failure keep their values.
            MsgBox(ex.Message)
        End Try
        Return bUspeao

    End Function

    Private Shared Function Transf_TipPrivil(ByVal wcTipPrivil As TipoviPrivil) As String
        Dim wRetVal As String = ""
        Select Case wcTipPrivil
            Case TipoviPrivil.MeniSistem
                wRetVal = "MeniSistem"
            Case Else
                wRetVal = "NeDef"
        End Select
        Return wRetVal
    End Function
    ''' <summary>
    ''' Returns the menu code for the current user, using MeniSistem with an empty privilege name.
    ''' It gives True only when the read succeeds and the content is non-blank after trimming;
    ''' otherwise wSifra_Meni stays "".
    ''' </summary>
    Public Shared Function DajMeniSistem(ByRef wSifra_Meni As String) As Boolean
        Dim PrivilKorisnik As New PrivKor
        Dim bRetVal As Boolean = False

        wSifra_Meni = ""
        Dim PrivilStru As PrivilSegaStru
        If ProcitajPrivFilt(ImeNaUserot, TipoviPrivil.MeniSistem, "", PrivilStru) _
                               AndAlso PrivilStru.PrivilSodrz.Trim <> "" Then
            wSifra_Meni = PrivilStru.PrivilSodrz.Trim
            bRetVal = True
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Reflects bMeniIma, which is set only by ZemiPrivKorSQL.
    ''' </summary>
    Public Shared ReadOnly Property Meni_Ima() As Boolean
        Get
            Return bMeniIma
        End Get
    End Property
End Class
