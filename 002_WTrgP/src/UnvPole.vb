' Shared array helpers that shift elements, grow an array by one, and test membership or equality.
Option Strict On
Option Explicit On 

Public Class UnvPole

''' <summary>
''' Copies from the end backwards so that no source is overwritten before it is read. With
''' {a,b,c,d,e}, KadeVmetni 1 and ZaKolku 2 the result is {a,b,c,b,c}: the last two values drop off
''' and slots 1 and 2 keep their old contents.
''' </summary>
Public Shared Sub ShiftNadolu(ByVal acPole() As String, KadeVmetni As Integer, ZaKolku As Integer)

  Dim I As Integer
  For I = UBound(acPole) To KadeVmetni + ZaKolku Step -1
    acPole(I) = acPole(I - ZaKolku)
  Next

End Sub

''' <summary>
''' A Nothing or empty array becomes a one-element array, and otherwise ReDim Preserve copies the
''' array into one that is one slot longer.
''' </summary>
Public Shared Sub DodajElementBaza(ByRef Pole() As BazaOpstObj, ByVal NovElem As BazaOpstObj)

  Dim G As Integer
  If (Pole Is Nothing) Then
    G = 0
  Else
    G = UBound(Pole) + 1
  End If
  If (G = 0) Then
    ReDim Pole(G)
  Else
    ReDim Preserve Pole(G)
  End If
  Pole(G) = NovElem

End Sub

Public Shared Sub DodajElementBaza(ByRef Pole() As String, ByVal NovElem As String)

  Dim G As Integer
  If (Pole Is Nothing) Then
    G = 0
  Else
    G = UBound(Pole) + 1
  End If
  If (G = 0) Then
    ReDim Pole(G)
  Else
    ReDim Preserve Pole(G)
  End If
  Pole(G) = NovElem

End Sub

Public Shared Sub DodajElementBaza(ByRef Pole() As Decimal, ByVal NovElem As Decimal)

  Dim G As Integer
  If (Pole Is Nothing) Then
    G = 0
  Else
    G = UBound(Pole) + 1
  End If
  If (G = 0) Then
    ReDim Pole(G)
  Else
    ReDim Preserve Pole(G)
  End If
  Pole(G) = NovElem

End Sub

Public Shared Function ElementLiEVoLista(ByVal wElement As String, ByVal wLista As String) As Boolean

  Dim wNiza As String()
  ' Matching is exact with no trimming, so in the list "a, b" the element "b" is not found,
  ' because the split piece is " b".
  wNiza = wLista.Split(CType(",", Char))
  If (wNiza Is Nothing) Then Return False
  If (Array.IndexOf(wNiza, wElement) >= 0) Then Return True
  Return False

End Function

Public Shared Function IstiLiSe(ByVal acPole1 As Byte(), ByVal acPole2 As Byte()) As Boolean

  Dim wLen1 As Integer
  Dim wLen2 As Integer
  Dim I As Integer

  ' Two Nothing arrays count as equal, while one Nothing array or a length difference counts as
  ' unequal.
  If Not (acPole1 Is Nothing OrElse acPole2 Is Nothing) Then
    wLen1 = acPole1.Length
    wLen2 = acPole2.Length
    If (wLen1 = wLen2) Then

      For I = 0 To wLen1 - 1
        If (acPole1(I) <> acPole2(I)) Then Return False
      Next
      Return True
    End If
  ElseIf (acPole1 Is Nothing AndAlso acPole2 Is Nothing) Then
    Return (True)
  End If
  Return (False)

End Function

Public Shared Function DajPrvElem(ByVal cTekst As String, ByVal cDelim As Char) As String

  Dim acPole() As String
  ' The text is trimmed before the split and the first piece is trimmed again, so " ab ; c" with
  ' ';' gives "ab".
  acPole = cTekst.Trim.Split(cDelim)
  If (acPole Is Nothing) Then
    Return ""
  End If
  If (acPole.Length < 1) Then
    Return ""
  End If
  Return acPole(0).Trim

End Function

End Class
