''' <summary>
''' Validates EAN-13, EAN-8 and 12-digit UPC codes by length, digit content and check digit, and
''' reports why a code fails. ValidenEAN dispatches on length. It checks 13 characters itself and
''' hands 8 and 12 characters to ValidenEAN_8 and ValidenUPC, which repeat the same weighted-sum
''' check for their lengths. Each validator returns its failure reason through a ByRef
''' PriciniNevalidenEAN. ProveriKaziValidenEAN turns that reason into a resource text and a message
''' for the user.
''' </summary>
Public Class UnvBarKod


    ''' <summary>
    ''' Returns True for a valid code. Otherwise it shows a message and returns False, except that
    ''' an empty code shows the message but still returns True through denrega.
    ''' </summary>
    Public Shared Function ProveriKaziValidenEAN(ByVal wNom As String) As Boolean
        ' Cel: Proveruva EAN/UPC kod i ja pokazuva pricinata ako ne e validen
        Dim Pricin As UnvBarKod.PriciniNevalidenEAN
        Dim SoPrefWTRGP As String
        Dim denrega As Boolean
        If ValidenEAN(wNom, Pricin) Then Return True
        denrega = False
        If Pricin = PriciniNevalidenEAN.Dolzina Then
            SoPrefWTRGP = resTek.GetStrRob("m-dolz")
        ElseIf Pricin = PriciniNevalidenEAN.ImeNeNumerici Then
            SoPrefWTRGP = resTek.GetStrRob("nedozv-znaci")
        ElseIf Pricin = PriciniNevalidenEAN.CheckSum Then
            SoPrefWTRGP = resTek.GetStrRob("kontrolna-suma")
        ElseIf Pricin = PriciniNevalidenEAN.PrazenString Then
            SoPrefWTRGP = resTek.GetStrRob("prazen-barkod")
            denrega = True
        Else
            SoPrefWTRGP = ""
        End If

        Msg.Kazi(EkranOpst.PrefixNeKod & "Nevaliden EAN/UPC kod " & wNom, "." & SoPrefWTRGP)
        Return denrega

    End Function
    ''' <summary>
    ''' Length is measured on the untrimmed input, while ValidenEAN_8 and ValidenUPC trim before
    ''' their own length check. For example, " 1234567" is sent to ValidenEAN_8 because it has 8
    ''' characters, and then fails there on length after trimming to 7.
    ''' </summary>
    Public Shared Function ValidenEAN(ByVal wNom As String, _
    ByRef wPricinaNevaliden As PriciniNevalidenEAN) As Boolean
        ' Proveruva validnosta na brojot
        Dim Suma As Integer
        Dim c, KvoOstat As Integer
        Dim KontrZbir As Integer
        Dim JaIsecem As String
        Dim DolzNom As Integer
        Dim wNomPk As String

        Suma = 0
        KontrZbir = 0
        JaIsecem = ""
        wNomPk = wNom
        ' A Nothing string also equals "" in VB, so it is reported as PrazenString too. A string
        ' of spaces counts as empty only when it is 8 or 12 long, since only ValidenEAN_8 and
        ' ValidenUPC trim.
        If wNomPk = "" Then wPricinaNevaliden = PriciniNevalidenEAN.PrazenString : Return False 'vrakja Na ispraznet String 
        DolzNom = wNomPk.Length

        If DolzNom = 13 Then
            ' The 13th character is kept as text and compared later with the computed check digit,
            ' so SamoCifri never tests it. A non-digit there ends as CheckSum rather than
            ' ImeNeNumerici.
            JaIsecem = Mid(wNomPk, 13, 1)   'JaIsecem=Zadnata cifra
            wNomPk = Mid(wNomPk, 1, 12)  'bez zadnata cifra
        ElseIf DolzNom = 8 Then
            Return ValidenEAN_8(wNomPk, wPricinaNevaliden)
        ElseIf DolzNom = 12 Then 'UPC 
            Return ValidenUPC(wNomPk, wPricinaNevaliden)
        Else
            wPricinaNevaliden = PriciniNevalidenEAN.Dolzina  'Nevalidna Dolzina 
            Return False
        End If
        ' Proverka Dali vo wNomPk ima samo broevi 
        If Not SamoCifri(wNomPk) Then
            wPricinaNevaliden = PriciniNevalidenEAN.ImeNeNumerici
            Return False
        End If

        ' Weights count from the right end of the data digits: the rightmost data digit gets 3,
        ' the next 1, and so on alternately. Example 4006381333931: the data 400638133393 gives
        ' 4+0+0+18+3+24+1+9+3+9+9+9 = 89.
        For c = 1 To Len(wNomPk)
            If (Len(wNomPk) + 1 - c) Mod 2 = 0 Then 'PAren
                Suma = Suma + Convert.ToInt32(Mid(wNomPk, c, 1))
                'tezina = 1  
            Else
                'NEparen
                Suma = Suma + Convert.ToInt32(Mid(wNomPk, c, 1)) * 3
                ' tezina = 3 
            End If
        Next
        ' The check digit is the amount needed to reach the next multiple of 10. For 89, 89 mod 10
        ' = 9, so KontrZbir = 1, which matches the last character 1. A sum ending in 0 leaves
        ' KontrZbir at 0.
        KvoOstat = Suma Mod 10
        If KvoOstat <> 0 Then KontrZbir = 10 - KvoOstat

        ' The comparison is between strings, so the last character must be exactly the one-digit
        ' text of KontrZbir.
        If JaIsecem <> "" AndAlso JaIsecem <> Convert.ToString(KontrZbir) Then
            wPricinaNevaliden = PriciniNevalidenEAN.CheckSum
            Return False
        End If

        wPricinaNevaliden = PriciniNevalidenEAN.VoRedE
        Return True

    End Function
    ''' <summary>
    ''' Same algorithm for exactly 8 characters after trimming, with 7 data digits.
    ''' </summary>
    Public Shared Function ValidenEAN_8(ByVal wNom As String, _
      ByRef wPricinaNevaliden As PriciniNevalidenEAN) As Boolean
        Dim Suma As Integer
        Dim c, KvoOstat As Integer
        Dim KontrZbir As Integer
        Dim JaIsecem As String
        Dim DolzNom As Integer
        Dim wNomPk As String

        Suma = 0
        KontrZbir = 0
        JaIsecem = ""
        wNomPk = wNom.Trim
        If wNomPk = "" Then wPricinaNevaliden = PriciniNevalidenEAN.PrazenString : Return False 'vrakja Na ispraznet String 
        DolzNom = wNomPk.Length

        If DolzNom = 8 Then
            JaIsecem = Mid(wNomPk, 8, 1)   'JaIsecem=Zadnata cifra
            wNomPk = Mid(wNomPk, 1, 7)  'bez zadnata cifra
        Else
            wPricinaNevaliden = PriciniNevalidenEAN.Dolzina  'Nevalidna Dolzina 
            Return False
        End If
        ' Proverka Dali vo wNomPk ima samo broevi 
        If Not SamoCifri(wNomPk) Then
            wPricinaNevaliden = PriciniNevalidenEAN.ImeNeNumerici
            Return False
        End If

        ' Example 96385074: the data 9638507 gives 27+6+9+8+15+0+21 = 86. Then 86 mod 10 = 6, so
        ' KontrZbir = 4, which matches the last digit 4.
        For c = 1 To Len(wNomPk)
            If (Len(wNomPk) + 1 - c) Mod 2 = 0 Then 'PAren
                Suma = Suma + Convert.ToInt32(Mid(wNomPk, c, 1))
                'tezina = 1  
            Else
                'NEparen
                Suma = Suma + Convert.ToInt32(Mid(wNomPk, c, 1)) * 3
                ' tezina = 3 
            End If
        Next
        KvoOstat = Suma Mod 10
        If KvoOstat <> 0 Then KontrZbir = 10 - KvoOstat

        If JaIsecem <> "" AndAlso JaIsecem <> Convert.ToString(KontrZbir) Then

            wPricinaNevaliden = PriciniNevalidenEAN.CheckSum
            Return False
        End If
        wPricinaNevaliden = PriciniNevalidenEAN.VoRedE
        Return True

    End Function
    ''' <summary>
    ''' Same check for exactly 12 characters after trimming, with 11 data digits. ValidenEAN also
    ''' calls it for 12-character input.
    ''' </summary>
    Public Shared Function ValidenUPC(ByVal wNom As String, _
     ByRef wPricinaNevaliden As PriciniNevalidenEAN) As Boolean
        ' Sinonim za EAN-12
        Dim Suma As Integer
        Dim c, KvoOstat As Integer
        Dim KontrZbir As Integer
        Dim JaIsecem As String
        Dim DolzNom As Integer
        Dim wNomPk As String

        Suma = 0
        KontrZbir = 0
        JaIsecem = ""
        wNomPk = wNom.Trim
        If wNomPk = "" Then wPricinaNevaliden = PriciniNevalidenEAN.PrazenString : Return False 'vrakja Na ispraznet String 
        DolzNom = wNomPk.Length

        If DolzNom = 12 Then
            JaIsecem = Mid(wNomPk, 12, 1)   'JaIsecem=Zadnata cifra
            wNomPk = Mid(wNomPk, 1, 11)  'bez zadnata cifra
        Else
            wPricinaNevaliden = PriciniNevalidenEAN.Dolzina  'Nevalidna Dolzina 
            Return False
        End If
        ' Proverka Dali vo wNomPk ima samo broevi 
        If Not SamoCifri(wNomPk) Then
            wPricinaNevaliden = PriciniNevalidenEAN.ImeNeNumerici
            Return False
        End If

        For c = 1 To Len(wNomPk)
            If (Len(wNomPk) + 1 - c) Mod 2 = 0 Then 'PAren
                Suma = Suma + Convert.ToInt32(Mid(wNomPk, c, 1))
                'tezina = 1  
            Else
                'NEparen
                Suma = Suma + Convert.ToInt32(Mid(wNomPk, c, 1)) * 3
                ' tezina = 3 
            End If
        Next
        KvoOstat = Suma Mod 10
        If KvoOstat <> 0 Then KontrZbir = 10 - KvoOstat

        If JaIsecem <> "" AndAlso JaIsecem <> Convert.ToString(KontrZbir) Then

            wPricinaNevaliden = PriciniNevalidenEAN.CheckSum
            Return False
        End If
        wPricinaNevaliden = PriciniNevalidenEAN.VoRedE
        Return True

    End Function

    ''' <summary>
    ''' Returns False for Nothing and True for an empty string, since the loop then does not run.
    ''' </summary>
    Private Shared Function SamoCifri(ByVal wStr As String) As Boolean
        ' Cel: Dali wStr ima samo broevi 
        Dim i As Integer
        Dim wStrNow As String
        If wStr Is Nothing Then Return False

        For i = 0 To wStr.Length - 1
            wStrNow = wStr.Substring(i, 1)
            If wStrNow < "0" OrElse wStrNow > "9" Then Return False 'Nevaliden string
        Next
        Return True
    End Function

    ''' <summary>
    ''' VoRedE is written on success. ProveriKaziValidenEAN maps the other values to message texts.
    ''' </summary>
    Public Enum PriciniNevalidenEAN
        VoRedE = 0
        PrazenString = 1
        Dolzina = 2
        ImeNeNumerici = 3
        CheckSum = 4
    End Enum
End Class
