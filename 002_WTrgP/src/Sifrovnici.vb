''' <summary>
''' Maps a code-list name to a KarakteristikiSifrovnici record (length plus flags) and uses that
''' record to normalize a code string. CistoNajdiKarakteristiki is the single place where names
''' become settings. OdrKarakteristiki, OdrDolzSifra and SifraAdj each call it anew, so their
''' results follow the current TekParam values. UnicodePrebarDali and CistaNulaSifraDaliE stand
''' apart from that lookup.
''' </summary>
Public Class Sifrovnici
    Public Enum KakviVodeckiNuli
        VodeckiNuli = 0
        VodeckiNuliAkoPocnuvaSoNum = 1
        NemaVodeckiNuli = 2
        VodeckiNuliDo6Mesta = 3
        VodeckiNuliDo5ili8Mesta = 4
    End Enum
    ''' <summary>
    ''' Filled only by CistoNajdiKarakteristiki. SifraAdj reads just CistoNumericki, VodeckiNuli and
    ''' Dolzina; the other fields are returned to callers of OdrKarakteristiki.
    ''' </summary>
    Public Structure KarakteristikiSifrovnici
        Public Dolzina As Integer
        Public CistoNumericki As Boolean
        Public ZapocnuvaSoNum As Boolean
        Public VodeckiNuli As KakviVodeckiNuli
        Public PrebarPocCifri As Boolean
        Public SlednoIme2 As Boolean
    End Structure
    Public Shared Function OdrKarakteristiki(ByVal KojSifrovnik As String) As KarakteristikiSifrovnici
        OdrKarakteristiki = CistoNajdiKarakteristiki(KojSifrovnik)
    End Function
    ''' <summary>
    ''' Builds the whole record and returns only its Dolzina, so the result matches
    ''' OdrKarakteristiki(...).Dolzina for the same name and settings.
    ''' </summary>
    Public Shared Function OdrDolzSifra(ByVal KojSifrovnik As String) As Integer
        OdrDolzSifra = CistoNajdiKarakteristiki(KojSifrovnik).Dolzina
    End Function
    Private Shared Function CistoNajdiKarakteristiki(ByVal KojSifrovnik As String) As KarakteristikiSifrovnici
        With CistoNajdiKarakteristiki
            ' These defaults stand wherever a branch below does not override them; for example,
            ' "Masini" keeps NemaVodeckiNuli and PrebarPocCifri False. Dolzina has no default, so
            ' every branch sets it.
            .CistoNumericki = True : .ZapocnuvaSoNum = True : .VodeckiNuli = KakviVodeckiNuli.NemaVodeckiNuli : .PrebarPocCifri = False : .SlednoIme2 = False
            If KojSifrovnik = "Grupi" Then
                '    '001-999; 000=grupa nema
                .Dolzina = 3 : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuli
            ElseIf KojSifrovnik = "Podgrupi" Then
                '    '000001-999999; 000000=podgrupa nema 
                .Dolzina = 6
                ' Any AlfaPodgrupa other than "D", an empty value included, gives a purely numeric
                ' code with VodeckiNuli.
                If TekParam.AlfaPodgrupa = "D" Then .CistoNumericki = False : .VodeckiNuli = KakviVodeckiNuli.NemaVodeckiNuli Else .CistoNumericki = True : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuli
            ElseIf KojSifrovnik = "Anal" Then '   'efektivna 7-ce
                ' Only branch that sets PrebarPocCifri to True.
                .Dolzina = 10 : .CistoNumericki = False : .PrebarPocCifri = True
            ElseIf KojSifrovnik = "KatArt" Or KojSifrovnik = "Vozila" Then
                ' "KatArt" and "Vozila" share all rules, and their length comes from the current
                ' TekParam.ArtSir.
                .Dolzina = TekParam.ArtSir
                If TekParam.AlfaKatart = "D" Then
                    .CistoNumericki = False
                    ' "D" and "C" both clear ZapocnuvaSoNum; only "C" selects
                    ' VodeckiNuliAkoPocnuvaSoNum.
                    If TekParam.AlfaKatartPoc = "D" Then
                        .ZapocnuvaSoNum = False : .VodeckiNuli = KakviVodeckiNuli.NemaVodeckiNuli
                    ElseIf TekParam.AlfaKatartPoc = "C" Then
                        .ZapocnuvaSoNum = False : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuliAkoPocnuvaSoNum
                    Else
                        .ZapocnuvaSoNum = True : .VodeckiNuli = KakviVodeckiNuli.NemaVodeckiNuli
                    End If
                Else
                    ' The continuations join these lines into one If/Else If/Else statement. All
                    ' three outcomes set numeric and ZapocnuvaSoNum True, and only VodeckiNuli
                    ' differs: "6", then "68", then anything else.
                    If TekParam.AlfaKatartPoc = "6" Then .CistoNumericki = True : .ZapocnuvaSoNum = True : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuliDo6Mesta _
                    Else If TekParam.AlfaKatartPoc = "68" Then .CistoNumericki = True : .ZapocnuvaSoNum = True : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuliDo5ili8Mesta _
                    Else .CistoNumericki = True : .ZapocnuvaSoNum = True : .VodeckiNuli = KakviVodeckiNuli.NemaVodeckiNuli
                End If
                ' Set for these two names only, whatever the alpha settings.
                .SlednoIme2 = True
            ElseIf KojSifrovnik = "OrgEd" Then
                .Dolzina = TekParam.DolzOrg : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuli
            ElseIf KojSifrovnik = "TipNarac" Then
                '    '001-999; 000 tipnarac ne vazi
                .Dolzina = 3 : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuli
            ElseIf KojSifrovnik = "TipDok" Then
                .Dolzina = 3 : .VodeckiNuli = KakviVodeckiNuli.VodeckiNuli
            ElseIf KojSifrovnik = "KatHier" Then
                .Dolzina = 8 : .VodeckiNuli = KakviVodeckiNuli.NemaVodeckiNuli : .CistoNumericki = False
            ElseIf KojSifrovnik = "Spremac" Then
                .Dolzina = 5 : .VodeckiNuli = KakviVodeckiNuli.NemaVodeckiNuli : .CistoNumericki = False : .ZapocnuvaSoNum = False
            ElseIf KojSifrovnik = "EdMeriList" Then
                .Dolzina = 5 : .CistoNumericki = False : .ZapocnuvaSoNum = False
            ElseIf KojSifrovnik = "Masini" Then  'naprava
                .Dolzina = 15 : .CistoNumericki = False : .ZapocnuvaSoNum = False
            ElseIf KojSifrovnik = "OperaciiNaMasini" Then
                .Dolzina = 20 : .CistoNumericki = False : .ZapocnuvaSoNum = False
            ElseIf KojSifrovnik = "PriciniZaZastoj" Then
                .Dolzina = 20 : .CistoNumericki = False : .ZapocnuvaSoNum = False
            ElseIf KojSifrovnik = "GrOrg" Then
                .Dolzina = 6 : .CistoNumericki = False
            Else
                ' Any name not listed above, such as "Asortiman", lands here with length 4 and the
                ' defaults: numeric, NemaVodeckiNuli.
                .Dolzina = 4
                '    '0001-9999; 0000=grupa nema
            End If
        End With
    End Function
    Public Shared Function UnicodePrebarDali(ByVal KojSifrovnik As String) As Boolean
        ' Without DM5 = "D" the answer is False for every name; with it, only the eight listed
        ' names return True.
        If TekParam.DM5 = "D" Then
            If KojSifrovnik = "Asortiman" OrElse KojSifrovnik = "Oblast" OrElse KojSifrovnik = "PodOblast" _
            OrElse KojSifrovnik = "Grupi" OrElse KojSifrovnik = "Podgrupi" _
            OrElse KojSifrovnik = "LayOutUnit" OrElse KojSifrovnik = "LayOut" OrElse KojSifrovnik = "EdMeriList" Then Return True
        End If
        Return False
    End Function
    Public Shared Sub SifraAdj(ByVal KojSifrovnik As String, ByRef Sifrata As String)
        With CistoNajdiKarakteristiki(KojSifrovnik)
            ' Three outcomes. "Grupi" (numeric, VodeckiNuli) goes to SrediSifra with length 3. A
            ' KatArt code under AlfaKatartPoc "C" goes there only if SamoNumVoStr accepts it.
            ' Everything else, VodeckiNuliDo6Mesta and VodeckiNuliDo5ili8Mesta included, is just
            ' trimmed.
            If .CistoNumericki AndAlso .VodeckiNuli = KakviVodeckiNuli.VodeckiNuli Then Sifrata = TekProm.SrediSifra(Sifrata, .Dolzina) Else _
            If .VodeckiNuli = KakviVodeckiNuli.VodeckiNuliAkoPocnuvaSoNum AndAlso TekProm.SamoNumVoStr(Sifrata) Then Sifrata = TekProm.SrediSifra(Sifrata, .Dolzina) Else _
            Sifrata = Sifrata.Trim
        End With
    End Sub
    ''' <summary>
    ''' An empty or all-blank code returns True because the loop never runs. Any other code
    ''' made only of zeros returns True. A Nothing argument fails at Trim.
    ''' </summary>
    Public Shared Function CistaNulaSifraDaliE(ByVal wSifra As String) As Boolean
        wSifra = wSifra.Trim
        Dim lw As String
        ' Inner characters survive the trim. "0 0" returns False at index 1, while " 000 " returns
        ' True.
        For i As Integer = 0 To wSifra.Length - 1
            lw = wSifra.Substring(i, 1)
            If lw <> "0" Then Return False
        Next
        Return True
    End Function
End Class
