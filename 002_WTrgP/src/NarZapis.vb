' Looks up the name for a code, or the next or matching code and its name, through the
' SP_lkpSleden stored procedures on the shared connection cn. The three NajdiIme functions trim
' their input and call Nareden with a table name and code width. They pass their own return
' variable as the ByRef ImeRezultat, so the name Nareden writes becomes their result and the code
' Nareden returns is dropped. An empty input, no connection, a nonzero procedure status or any
' exception gives an empty string.
Imports System.Data.SqlClient
Public Class NarZapis
    Public Shared Function NajdiImeKto(ByVal wKto As String) As String
        Dim wimeKtoPrevedeno As String

        wimeKtoPrevedeno = wKto.Trim

        If wimeKtoPrevedeno = "" Then Return ""

        ' NajdiImeKto inside its own body is the function's return variable, so Nareden fills the
        ' result through ImeRezultat.
        Nareden("Anal", 10, wimeKtoPrevedeno, "Tocen", False, NajdiImeKto)
    End Function
    Public Shared Function NajdiImeOrg(ByVal wOrg As String) As String
        Dim wimeOrgPrevedeno As String

        wimeOrgPrevedeno = wOrg.Trim

        If wimeOrgPrevedeno = "" Then Return ""

        Nareden("OrgEd", 3, wimeOrgPrevedeno, "Tocen", False, NajdiImeOrg)
    End Function
    Public Shared Function NajdiImeDiv(ByVal wDiv As String) As String
        Dim wimeDivPrevedeno As String

        wimeDivPrevedeno = wDiv.Trim

        If wimeDivPrevedeno = "" Then Return ""

        Nareden("Divizii", 3, wimeDivPrevedeno, "Tocen", False, NajdiImeDiv)
    End Function
    Public Shared Function Nareden(ByVal sKojSifr As String, ByVal iDolz As Integer, ByVal sBaraj As String, ByVal KojaNasoka As String, ByVal PoIme As Boolean, ByRef ImeRezultat As String) As String
        Dim wGreska As Boolean
        Dim wKojParamIme As String
        Dim wKojaSPro As String
        Dim cmdSpNar As New SqlCommand
        Nareden = ""
        Dim AlfaMoze As String = "N"
        ImeRezultat = ""
        If Not ImaKon() Then Exit Function

        Try
            If Not PoIme Then
                ' Only the "Anal" test is case-sensitive; the other three table names match in any
                ' case. Every other table gets its code passed through TekProm.SrediSifra with
                ' width iDolz before the search.
                If (sKojSifr <> "Anal") And (UCase(sKojSifr) <> "GTIPKUP") And (UCase(sKojSifr) <> "GRORG") And (UCase(sKojSifr) <> "FORMULADEF") Then
                    sBaraj = Convert.ToString(TekProm.SrediSifra(sBaraj, iDolz))
                End If
            Else
                sBaraj = UCase(sBaraj)
            End If
            ' A search by name uses uppercase text, SP_lkpSleden_Ime and @Ime, and sends no
            ' @AlfaMoze. A search by code uses SP_lkpSleden and @Sifra.
            If PoIme Then
                wKojaSPro = "SP_lkpSleden_Ime"
                wKojParamIme = "@Ime"
            Else
                wKojaSPro = "SP_lkpSleden"
                wKojParamIme = "@Sifra"
                ' For KatArt with AlfaKatart "D", alphanumeric codes are allowed unless
                ' AlfaKatartPoc is "C" and TekProm.SamoNumVoStr accepts the search text.
                If sKojSifr = "KatArt" Then
                    If TekParam.AlfaKatart = "D" Then
                        If TekParam.AlfaKatartPoc = "C" AndAlso TekProm.SamoNumVoStr(sBaraj) Then
                            AlfaMoze = "N"
                        Else
                            AlfaMoze = "D"
                        End If
                    End If
                ElseIf sKojSifr = "Podgrupi" AndAlso TekParam.AlfaPodgrupa = "D" Then
                    AlfaMoze = "D"
                End If
            End If

            With cmdSpNar
                .CommandType = CommandType.StoredProcedure
                .CommandText = wKojaSPro
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter(wKojParamIme, sBaraj))
                .Parameters.Add(New SqlParameter("@Tabela", sKojSifr))
                .Parameters.Add(New SqlParameter("@Nacin", KojaNasoka))
                If PoIme = False Then
                    .Parameters.Add(New SqlParameter("@AlfaMoze", AlfaMoze))
                End If

                ' The output code has width iDolz, the same width used to prepare the search code.
                ' Char outputs come back space-padded, which the Trim calls below remove.
                .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, iDolz))
                .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                .Parameters("@SlednaSifra").Value = ""
                .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.Char, 40))
                .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                .Parameters("@SlednoIme").Value = ""
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                
                ' The procedure's return value is the status; only 0 copies the outputs.
                If Convert.ToInt64(.Parameters("@Greska").Value) = 0 Then
                    Nareden = Convert.ToString(.Parameters("@SlednaSifra").Value).Trim()
                    ImeRezultat = Convert.ToString(.Parameters("@SlednoIme").Value).Trim()
                    wGreska = False
                Else
                    wGreska = True
                End If
            End With

        Catch ex As Exception
        End Try
    End Function
End Class
