' Provides stateless string helpers for removing a character, forcing a fixed width, and
' formatting a date as day/month/year.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient

Public Class UnvStr

  ''' <summary>
  ''' For example, "12-34-5" with "-" gives "12345", and Nothing gives "". A wOdChar longer than one
  ''' character never matches, so nothing is removed.
  ''' </summary>
  Public Shared Function IscistiOdChar(ByVal wPole As String, ByVal wOdChar As String) As String
    Dim wVrati As String = ""
    If Not wPole Is Nothing Then
      Dim wPoz As Integer
      Dim wChar As String
      For wPoz = 0 To wPole.Length - 1

        wChar = wPole.Substring(wPoz, 1)
        If wChar <> wOdChar Then
          wVrati = wVrati & wChar
        End If
      Next
    End If
    Return wVrati
  End Function

  ''' <summary>
  ''' Forces exactly PotrebnaDolz characters: "7" with 3 and "0"c gives "007", and "12345" is cut to
  ''' its leftmost "123".
  ''' </summary>
  Public Shared Function LevoPopolni(ByVal OrigPole As String, ByVal PotrebnaDolz As Integer, ByVal PopolniSo As Char) As String
    Dim wActDolz As Integer = OrigPole.Length
    If wActDolz = PotrebnaDolz Then
      Return OrigPole
    ElseIf wActDolz > PotrebnaDolz Then
      Return OrigPole.Substring(0, PotrebnaDolz)
    Else
      Return OrigPole.PadLeft(PotrebnaDolz, PopolniSo)
    End If
  End Function
  Public Shared Function DesnoPopolni(ByVal OrigPole As String, ByVal PotrebnaDolz As Integer, ByVal PopolniSo As Char) As String
    Dim wActDolz As Integer = OrigPole.Length
    If wActDolz = PotrebnaDolz Then
      Return OrigPole
    ElseIf wActDolz > PotrebnaDolz Then
      Return OrigPole.Substring(0, PotrebnaDolz)
    Else
      Return OrigPole.PadRight(PotrebnaDolz, PopolniSo)
    End If
  End Function

  ''' <summary>
  ''' Day, month and year go through TekProm.SrediSifra with widths 2, 2 and 4.
  ''' </summary>
  Public Shared Function DatumVoStrDMY(ByVal Datum As Date) As String
    Return TekProm.SrediSifra(Datum.Day.ToString, 2) & "/" & TekProm.SrediSifra(Datum.Month.ToString, 2) & "/" & TekProm.SrediSifra(Datum.Year.ToString, 4)
  End Function
End Class
