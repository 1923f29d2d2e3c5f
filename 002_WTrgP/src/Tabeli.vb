''' <summary>
''' Turns a short listing code into the upper-case title shown over that listing, by exact match
''' against a fixed set of codes. Most titles are literal text, while two are read from a resource
''' lookup each time they are asked for.
''' </summary>
Module Tabeli

    ''' <summary>
    ''' A code with no matching Case leaves the Select without a Return, so the function yields
    ''' Nothing and callers must allow for an unknown code.
    ''' </summary>
    Function KodVoImeTabela(ByVal kod As String) As String
        Select Case kod
            Case "Grupi" : Return "PREGLED NA GRUPI"
            Case "Podgrupi" : Return "PREGLED NA PODGRUPI"
            Case "OrgEd" : Return "PREGLED NA ORGANIZACIONI EDINICI"
            ' The resource text is upper-cased here so it matches the style of the literal titles
            ' around it.
            Case "Tarifi" : Return modPrv.resOpisi.GetStrRob("rt-pregl-tarifi").ToUpper()
            Case "TipDok" : Return "PREGLED NA TIPOVI NA DOKUMENTI"
            Case "TipNal" : Return "PREGLED NA TIPOVI NA NALOZI"
            Case "Patnici" : Return "PREGLED NA KOMERCIJALISTI"
            Case "Kobjekti" : Return "PREGLED NA OBJEKTI"
            Case "Gtipkup" : Return "PREGLED NA TIPOVI KOMINENTI"
            Case "Gregion" : Return "PREGLED NA REGIONI"
            Case "Komint" : Return "PREGLED NA KOMINTENTI"
            Case "Anal" : Return "PREGLED NA ANALITI^KI KONTA"
            Case "Marketi" : Return "PREGLED NA MARKETI"
            Case "KDrugo1" : Return "PODELBA 1 NA KOMINTENTI"
            Case "KDrugo2" : Return "PODELBA 2 NA KOMINTENTI"
            ' "DrgPodel" and "DrgPodel1" return different titles, so the trailing digit is
            ' significant when passing a code.
            Case "DrgPodel" : Return "PREGLED NA BRENDOVI"
            Case "DrgPodel1" : Return "PREGLED NA ZBIRNI BRENDOVI"
            Case "KnigaTrg" : Return "PREGLED NA TRGOVSKA KNIGA"
            Case "CBroevi" : Return modPrv.resOpisi.GetStrRob("rt-pregl-carbr").ToUpper()
            Case "KrsLista" : Return "PREGLED NA KURSNA LISTA"
            Case "Grad" : Return "PREGLED NA GRADOVI"
            Case "Klas" : Return "PREGLED NA KLASI NA KONTA"
            Case "GrAnal" : Return "PREGLED NA GRUPI NA KONTA"
            Case "Sint" : Return "PREGLED NA SINTETI^KI KONTA"
            Case "Nivo" : Return "PREGLED NA NIVO NA KOMINTENTI"
            Case "TipKomint" : Return "KANALI NA PRODA@BA"
            Case "Rabotnik" : Return "PREGLED NA RABOTNICI"
            Case "NarPodNar" : Return "NARA^KI"
        End Select
    End Function

End Module
