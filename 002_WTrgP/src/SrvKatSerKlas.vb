''' <summary>
''' Builds the list of serial numbers a stock document needs, lets the user edit it in a dialog, and
''' stores it, with one entry per unit of each article whose RokKontrDali is "S".
''' ProveriPoSeriskiBroevi collects entries for every document line into acStaSer, where
''' wKolkuDosega is the index of the last filled slot (-1 when empty) and wTekMax is the current
''' upper bound, which doubles when exceeded. The helpers take both ByRef, so growth reaches the
''' caller. New documents other than outgoing ("I") get freshly generated serials, while outgoing
''' ones get serials proposed from stock, and documents loaded from the database first reuse the
''' serials already recorded for them. The trimmed list goes through the NorrelorKatSerBrKlas
''' dialog, and ZacuvajSeriskiBroevi then saves the dialog's result and turns it into the document's
''' stock lines, each public path doing nothing and succeeding unless TekParam.MatDokSoSerBr is "D".
''' </summary>
Public Class SrvKatSerKlas
    ''' <summary>
    ''' Production year given to generated entries and to entries cleared for free entry; being
    ''' Public Shared, a change applies to every later call.
    ''' </summary>
    Public Shared DefGodProiz As Integer = 2010

    ''' <summary>
    ''' Outgoing-document variant of ProveriPoSeriskiBroevi: proposes serials from stock unit
    ''' wZemiZalOdOe, and returns False when a line fails or the user goes back to the document.
    ''' </summary>
    Private Shared Function PredloziSerBrIzlez(ByVal wMojDokr As BazaDokr, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByVal wZemiZalOdOe As String) As Boolean
        If TekParam.MatDokSoSerBr <> "D" Then Return True
        Dim acStaSerBackup() As BazaKatSerKlas.KatSerKlasStru
        Dim i, wKolkuDosega, wTekMax As Integer
        Dim wSifOvr As String
        Dim KrZapis As NorrelorKatSerBrKlas
        Dim wNewOldMode As String

        ' Start empty with room for indices 0 to 1000; appending helpers double the bound when
        ' needed.
        wKolkuDosega = -1
        wTekMax = 1000
        ReDim acStaSer(wTekMax)
        wSifOvr = ""

        ' A document with Sifra_Za "3", negative Znak and a Sifra_prim takes stock from Sifra_prim
        ' with no second unit; otherwise units "1" and "91" are paired, so asking for "1" also
        ' passes "91" as wDodOe, and the other way round.
        If (wMojDokr.Sifra_Za = "3" AndAlso wMojDokr.Znak < 0) And wMojDokr.Sifra_prim <> "" Then
            wZemiZalOdOe = wMojDokr.Sifra_prim
        ElseIf wZemiZalOdOe = "1" Then
            wSifOvr = "91"
        ElseIf wZemiZalOdOe = "91" Then
            wSifOvr = "1"
        End If
        If Not (wMojDokr.Stavki Is Nothing) Then
            If wMojDokr.SostObj = SostDataObj.DefiniranNov Then
                For i = 0 To wMojDokr.Stavki.Length - 1
                    If Not PredloziSerEdenArt(wZemiZalOdOe, wSifOvr, wMojDokr.Stavki(i).STSifra_Art, wMojDokr.Stavki(i).STKolic, acStaSer, wKolkuDosega, wTekMax) Then Return False
                Next i
            ElseIf wMojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                For i = 0 To wMojDokr.Stavki.Length - 1
                    If Not DodajIzmSerEdenArt(wMojDokr.VlIzl, wMojDokr.DokrID, wZemiZalOdOe, wSifOvr, wMojDokr.Stavki(i).STSifra_Art, wMojDokr.Stavki(i).STKolic, acStaSer, wKolkuDosega, wTekMax) Then Return False
                Next i
            End If
        End If

        ' Trims to the filled part; when nothing was added, wKolkuDosega is -1 and this gives a
        ' zero-length array, so no dialog is shown and True is returned.
        ReDim Preserve acStaSer(wKolkuDosega)

        ' Kept as the list as it was before any dialog, so either entry mode can restart from it.
        acStaSerBackup = KopirajRez(acStaSer)

        If wKolkuDosega >= 0 Then
            wNewOldMode = "V"
Zapocni:
            KrZapis = New NorrelorKatSerBrKlas(acStaSer, wNewOldMode, wMojDokr.VlIzl, wMojDokr.Sifra_oe)
            Using KrZapis
                KrZapis.ShowDialog()
                ' The dialog's list is taken before checking how it was closed, so even going back
                ' leaves the edited list in the ByRef argument.
                acStaSer = KrZapis.acStaSerDaj
                If KrZapis.KakoPotvrda = NorrelorKatSerBrKlas.KakoPopolniPotvrda.PotvrdaNazadNaDok Then
                    Return False
                ElseIf KrZapis.KakoPotvrda = NorrelorKatSerBrKlas.KakoPopolniPotvrda.BaraSlobodenVnes Then
                    ' Free entry restarts from the backup with all serial-specific data blanked,
                    ' keeping only article code and name. Leaving the Using block by GoTo disposes
                    ' this dialog before a new one is built.
                    wNewOldMode = "S"
                    acStaSer = KopirajRez(acStaSerBackup)
                    Call IscistiVrzaniPodatoci(acStaSer)
                    GoTo Zapocni
                ElseIf KrZapis.KakoPotvrda = NorrelorKatSerBrKlas.KakoPopolniPotvrda.BaraVrzanVnes Then
                    wNewOldMode = "V"
                    acStaSer = KopirajRez(acStaSerBackup)
                    GoTo Zapocni
                End If
            End Using
        End If

        ' Any other way of closing accepts the list from the dialog.
        Return True
    End Function

    ''' <summary>
    ''' Entry point: outgoing documents go to PredloziSerBrIzlez; others collect entries, show the
    ''' dialog in bound mode "V" and return False only on a failed line or when the user goes back
    ''' to the document.
    ''' </summary>
    Public Shared Function ProveriPoSeriskiBroevi(ByVal wMojDokr As BazaDokr, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByVal wZemiZalOdOe As String) As Boolean
        If TekParam.MatDokSoSerBr <> "D" Then Return True
        If wMojDokr.VlIzl = "I" Then Return PredloziSerBrIzlez(wMojDokr, acStaSer, wZemiZalOdOe)
        Dim i, wKolkuDosega, wTekMax As Integer
        Dim KrZapis As NorrelorKatSerBrKlas

        wKolkuDosega = -1
        wTekMax = 1000
        ReDim acStaSer(wTekMax)

        If Not (wMojDokr.Stavki Is Nothing) Then
            If wMojDokr.SostObj = SostDataObj.DefiniranNov Then
                For i = 0 To wMojDokr.Stavki.Length - 1
                    If Not DodajSerEdenArt(wMojDokr.Stavki(i).STSifra_Art, wMojDokr.Stavki(i).STKolic, acStaSer, wKolkuDosega, wTekMax) Then Return False
                Next i
            ElseIf wMojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                For i = 0 To wMojDokr.Stavki.Length - 1
                    ' Sifra_oe is the stock unit for any proposal and no second unit is given; for
                    ' VlIzl "V" the units not already recorded are generated instead.
                    If Not DodajIzmSerEdenArt(wMojDokr.VlIzl, wMojDokr.DokrID, wMojDokr.Sifra_oe, "", wMojDokr.Stavki(i).STSifra_Art, wMojDokr.Stavki(i).STKolic, acStaSer, wKolkuDosega, wTekMax) Then Return False
                Next i
            End If
        End If

        ReDim Preserve acStaSer(wKolkuDosega)
        If wKolkuDosega >= 0 Then
            KrZapis = New NorrelorKatSerBrKlas(acStaSer, "V", wMojDokr.VlIzl, wMojDokr.Sifra_oe)
            Using KrZapis
                KrZapis.ShowDialog()
                acStaSer = KrZapis.acStaSerDaj
                If KrZapis.KakoPotvrda = NorrelorKatSerBrKlas.KakoPopolniPotvrda.PotvrdaNazadNaDok Then Return False
            End Using
        End If
        Return True
    End Function

    ''' <summary>
    ''' For a document loaded from the database: reuses the serials already recorded on its stock
    ''' lines for this article, then fills the rest of the quantity by generating (incoming "V") or
    ''' proposing from stock unit wSifOe plus wDodOe. Articles not tracked by serial add nothing and
    ''' succeed.
    ''' </summary>
    Private Shared Function DodajIzmSerEdenArt(ByVal wVlIzl As String, ByVal wDokrId As Integer, ByVal wSifOe As String, ByVal wDodOe As String, ByVal wSifra_Art As String, ByVal wKolic As Decimal, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByRef wKolkuDosega As Integer, ByRef wTekMax As Integer) As Boolean
        Dim Gr As Greski
        Dim MyArt As New BazaArtikl
        Dim wElem() As BazaMagStavr.MagStavrStav

        If MyArt.Podigni(wSifra_Art, PodigniOpcii.Postoecki, Gr) Then
            If MyArt.RokKontrDali = "S" Then
                If Not BazaMagStavr.UnvPodigniMagStavr_Art(cn, wDokrId, wSifra_Art, wElem) Then
                    MsgBox("Greska pri podignanje na seriski broevi " & wSifra_Art)
                    Return False
                End If
                ' Each recorded stock line not already taken uses up one unit. Quantity 5 with 3 recorded lines
                ' takes the 3 and leaves 2 to generate or propose. Quantity 2.5 takes 3 lines. A
                ' zero or negative quantity takes none and adds none.
                Dim wNePrev As Decimal = wKolic
                If Not wElem Is Nothing Then
                    Dim u As Integer
                    For u = 0 To wElem.Length - 1
                        If wNePrev <= 0 Then Exit For
                        ' The same article can sit on several document lines; skipping serials
                        ' already in the list stops one recorded serial from being taken twice.
                        If VekjePrevzemen(wSifra_Art, wElem(u).SpecOzn, acStaSer, wKolkuDosega) Then Continue For
                        wNePrev -= 1
                        If Not CistoPrevzemiSerArt(wSifra_Art, MyArt.ImeArt, wElem(u).SpecOzn, acStaSer, wKolkuDosega, wTekMax) Then
                            MsgBox("Greska vo prevzemanje seriski broevi " & wSifra_Art)
                            Return False
                        End If
                    Next u
                End If
                If wNePrev > 0 Then
                    If wVlIzl = "V" Then
                        If Not CistoDodajSerArt(wSifra_Art, MyArt.ImeArt, wNePrev, acStaSer, wKolkuDosega, wTekMax, "D") Then
                            MsgBox("Greska vo formiranje seriski broevi " & wSifra_Art)
                            Return False
                        End If
                    Else
                        If Not PredloziSerEdenArt(wSifOe, wDodOe, wSifra_Art, wNePrev, acStaSer, wKolkuDosega, wTekMax) Then Return False
                    End If
                End If
            End If
        Else
            MsgBox("Nepoznat artikl")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Appends CInt(Abs(wKolic)) new entries, numbering from the counter returned by
    ''' NajdiInicBrojac plus one; with a start of 7 and quantity 3, serials are built from counters
    ''' 8, 9 and 10 by KontrSer_Za_Art.
    ''' </summary>
    Private Shared Function CistoDodajSerArt(ByVal wSifra_Art As String, ByVal wImeArt As String, ByVal wKolic As Decimal, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByRef wKolkuDosega As Integer, ByRef wTekMax As Integer, ByVal wDaliNov As String) As Boolean
        Dim KoiElem As Integer
        Dim wVlBrojacKontr As Integer = 0
        If Not BazaKatSerKlas.NajdiInicBrojac(wSifra_Art, wVlBrojacKontr) Then
            MsgBox("Ne mozam da kreiram KatSerKlas (InicBrojac)")
            Return False
        End If
        Dim wVlBrojac As Integer = wVlBrojacKontr
        ' CInt rounds half to even and Abs drops the sign: 2.5 gives 2, 3.5 gives 4 and -3 gives 3
        ' entries.
        Dim Kolku As Integer = CInt(Math.Abs(wKolic))
        For KoiElem = 0 To Kolku - 1
            wKolkuDosega += 1
            ' Bound 1000 is exceeded at index 1001, so it becomes 2000 and the array is resized
            ' keeping its contents.
            If wKolkuDosega > wTekMax Then
                wTekMax = wTekMax * 2
                ReDim Preserve acStaSer(wTekMax)
            End If
            With acStaSer(wKolkuDosega)
                .Sifra_Art = wSifra_Art
                .ImeArt = wImeArt
                wVlBrojac = wVlBrojac + 1
                .KontrSer = BazaKatSerKlas.KontrSer_Za_Art(wSifra_Art, wVlBrojac)
                ' The extended serial starts equal to the generated one.
                .KontrSerExt = acStaSer(wKolkuDosega).KontrSer
                .AltKontrSer = ""
                .Opis = ""
                .GodProiz = DefGodProiz
                .DaliNov = wDaliNov
                .Sifra_Boja = ""
                .ImeBoja = ""
                .Masa_Kgr = 0
                .Sila_KW = 0
            End With
        Next KoiElem
        Return True
    End Function

    ''' <summary>
    ''' Asks stock units wSifOe and wDodOe for CInt(Abs(wKolic)) serials, appends whatever comes
    ''' back, then generates the shortfall: needing 5 with 3 in stock appends those 3 and generates
    ''' 2. If the stock call fails, nothing is appended and False is returned.
    ''' </summary>
    Private Shared Function CistoPredloziSerArt(ByVal wSifOe As String, ByVal wDodOe As String, ByVal wSifra_Art As String, ByVal wImeArt As String, ByVal wKolic As Decimal, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByRef wKolkuDosega As Integer, ByRef wTekMax As Integer, ByVal wDaliNov As String) As Boolean
        Dim KoiElem As Integer
        Dim MoiZat() As BazaKatSerKlas.KatSerKlasStru
        Dim Kolku As Integer = CInt(Math.Abs(wKolic))
        If Not BazaKatSerKlas.PodigniSerBrOdZaliha(wSifOe, wDodOe, wSifra_Art, Kolku, MoiZat) Then Return False
        Dim Podignato As Integer = MoiZat.Length
        For KoiElem = 0 To Podignato - 1
            wKolkuDosega += 1
            If wKolkuDosega > wTekMax Then
                wTekMax = wTekMax * 2
                ReDim Preserve acStaSer(wTekMax)
            End If
            acStaSer(wKolkuDosega) = MoiZat(KoiElem)
        Next KoiElem
        Dim OstanaSe As Integer = Kolku - Podignato
        ' A result at or above the requested count generates nothing.
        If OstanaSe > 0 Then
            Dim Gr As Greski
            Dim MyArt As New BazaArtikl
            If Not MyArt.Podigni(wSifra_Art, PodigniOpcii.Postoecki, Gr) Then Return False
            If Not CistoDodajSerArt(wSifra_Art, MyArt.ImeArt, OstanaSe, acStaSer, wKolkuDosega, wTekMax, "D") Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Appends one entry for a serial already recorded on the document, marked DaliNov "N", and
    ''' copies its remaining data from the catalog record found by article and serial.
    ''' </summary>
    Private Shared Function CistoPrevzemiSerArt(ByVal wSifra_Art As String, ByVal wImeArt As String, ByVal wSpecOzn As String, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByRef wKolkuDosega As Integer, ByRef wTekMax As Integer) As Boolean
        ' The slot is taken before the lookup, so on failure a partly filled entry stays counted;
        ' callers then return False.
        wKolkuDosega += 1
        If wKolkuDosega > wTekMax Then
            wTekMax = wTekMax * 2
            ReDim Preserve acStaSer(wTekMax)
        End If
        acStaSer(wKolkuDosega).Sifra_Art = wSifra_Art
        acStaSer(wKolkuDosega).ImeArt = wImeArt
        acStaSer(wKolkuDosega).KontrSer = wSpecOzn
        acStaSer(wKolkuDosega).DaliNov = "N"
        With New BazaKatSerKlas
            .Sifra_Art = wSifra_Art
            .KontrSer = wSpecOzn
            ' Once both key properties are set, the record must report DefiniranOdBaza, meaning it
            ' was found.
            If .SostObj <> SostDataObj.DefiniranOdBaza Then
                MsgBox("Ne mozam da podignam KatSerKlas za " & wSifra_Art & " " & wSpecOzn)
                Return False
            End If
            acStaSer(wKolkuDosega).KontrSerExt = .KontrSerExt
            acStaSer(wKolkuDosega).AltKontrSer = .AltKontrSer
            acStaSer(wKolkuDosega).Opis = .Opis
            acStaSer(wKolkuDosega).GodProiz = .GodProiz
            acStaSer(wKolkuDosega).Sifra_Boja = .Sifra_Boja
            acStaSer(wKolkuDosega).ImeBoja = .ImeBoja
            acStaSer(wKolkuDosega).Masa_Kgr = .Masa_Kgr
            acStaSer(wKolkuDosega).Sila_KW = .Sila_KW
        End With
        Return True
    End Function

    ''' <summary>
    ''' For a new document: generates new serials for the full line quantity if the article is
    ''' tracked by serial; an unknown article shows a message and fails.
    ''' </summary>
    Private Shared Function DodajSerEdenArt(ByVal wSifra_Art As String, ByVal wKolic As Decimal, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByRef wKolkuDosega As Integer, ByRef wTekMax As Integer) As Boolean
        Dim Gr As Greski
        Dim MyArt As New BazaArtikl

        If MyArt.Podigni(wSifra_Art, PodigniOpcii.Postoecki, Gr) Then
            If MyArt.RokKontrDali = "S" Then
                If Not CistoDodajSerArt(wSifra_Art, MyArt.ImeArt, wKolic, acStaSer, wKolkuDosega, wTekMax, "D") Then
                    MsgBox("Greska vo formiranje seriski broevi " & wSifra_Art)
                    Return False
                End If
            End If
        Else
            MsgBox("Nepoznat artikl")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same as DodajSerEdenArt, but proposes serials from stock first and generates only what stock
    ''' cannot supply.
    ''' </summary>
    Private Shared Function PredloziSerEdenArt(ByVal wSifOe As String, ByVal wDodOe As String, ByVal wSifra_Art As String, ByVal wKolic As Decimal, ByRef acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByRef wKolkuDosega As Integer, ByRef wTekMax As Integer) As Boolean
        Dim Gr As Greski
        Dim MyArt As New BazaArtikl

        If MyArt.Podigni(wSifra_Art, PodigniOpcii.Postoecki, Gr) Then
            If MyArt.RokKontrDali = "S" Then
                If Not CistoPredloziSerArt(wSifOe, wDodOe, wSifra_Art, MyArt.ImeArt, wKolic, acStaSer, wKolkuDosega, wTekMax, "D") Then
                    MsgBox("Greska vo podiganje/formiranje seriski broevi " & wSifra_Art)
                    Return False
                End If
            End If
        Else
            MsgBox("Nepoznat artikl")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Saves each entry to the serial catalog and replaces the document's stock lines with one line
    ''' per serial, each with quantity 1, numbered from 1, and SpecOzn and LotBr both set to the
    ''' serial. It stops at the first failed save with False, leaving earlier entries saved and the
    ''' document's lines untouched.
    ''' </summary>
    Public Shared Function ZacuvajSeriskiBroevi(ByVal wMojDokr As BazaDokr, ByVal acStaSer() As BazaKatSerKlas.KatSerKlasStru) As Boolean
        If TekParam.MatDokSoSerBr <> "D" Then Return True
        If acStaSer Is Nothing Then Return True
        Dim wDolz As Integer = acStaSer.Length
        ' An empty list gives a zero-length array, so the document ends up with no stock lines but
        ' still flagged "D".
        Dim wStavr(wDolz - 1) As BazaMagStavr.MagStavrStav
        For i As Integer = 0 To wDolz - 1
            If Not BazaKatSerKlas.ZacuvajIzmeniKatSerKlas(acStaSer(i)) Then Return False
            With wStavr(i)
                .STRbr = i + 1
                .Sifra_Art = acStaSer(i).Sifra_Art
                .STVlIzl = wMojDokr.VlIzl
                .Kolic = 1
                .Paketi = 0
                .SpecOzn = acStaSer(i).KontrSer
                .LotBr = .SpecOzn
                .Lokacija = "SerBr"
                .SifraKatPak = "1"
                .SifraKatStatus = "1"
                .RokRed = ""
            End With
        Next i
        ' Marks the document's stock lines as set, with value "D".
        wMojDokr.DokrMagStavr = wStavr
        wMojDokr.DokrAzMagStavr = "D"
        Return True
    End Function

    ''' <summary>
    ''' Linear search over the filled slots 0 to wKolkuDosega for the same article and serial; with
    ''' -1 it checks nothing and returns False.
    ''' </summary>
    Private Shared Function VekjePrevzemen(ByVal wSifra_Art As String, ByVal wSpecOzn As String, ByVal acStaSer() As BazaKatSerKlas.KatSerKlasStru, ByVal wKolkuDosega As Integer) As Boolean
        For k As Integer = 0 To wKolkuDosega
            If acStaSer(k).Sifra_Art = wSifra_Art AndAlso acStaSer(k).KontrSer = wSpecOzn Then Return True
        Next k
        Return False
    End Function

    ''' <summary>
    ''' Returns a new array of the same length, filled element by element, so the caller can
    ''' reassign acStaSer without changing the backup array itself.
    ''' </summary>
    Private Shared Function KopirajRez(ByVal acStaSer() As BazaKatSerKlas.KatSerKlasStru) As BazaKatSerKlas.KatSerKlasStru()
        Dim i As Integer
        Dim wDolz As Integer = acStaSer.Length
        Dim Rez(wDolz - 1) As BazaKatSerKlas.KatSerKlasStru
        For i = 0 To wDolz - 1
            Rez(i) = acStaSer(i)
        Next i
        Return Rez
    End Function

    ''' <summary>
    ''' Blanks serial-specific data in place, leaving article code and name, and resets the year to
    ''' DefGodProiz; the array reference is shared, so the caller sees the changes.
    ''' </summary>
    Private Shared Sub IscistiVrzaniPodatoci(ByVal acStaSer() As BazaKatSerKlas.KatSerKlasStru)
        Dim i As Integer
        Dim wDolz As Integer = acStaSer.Length
        For i = 0 To wDolz - 1
            With acStaSer(i)
                .DaliNov = ""
                .KontrSer = ""
                .KontrSerExt = ""
                .AltKontrSer = ""
                .GodProiz = DefGodProiz
                .Opis = ""
                .Sifra_Boja = ""
                .ImeBoja = ""
                .Masa_Kgr = 0
                .Sila_KW = 0
            End With
        Next i
    End Sub


End Class
