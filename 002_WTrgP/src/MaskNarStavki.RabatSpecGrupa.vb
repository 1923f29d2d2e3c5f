' Adjusts discounts on the rows of an order-item form and checks that an order's items share one
' division. RabatSpecGrupa makes two passes over the grid MojList. The first groups rows by the
' commercial-condition key of each article's sub-group and sums a package count for each key. The
' second writes that key's UcesDef or UcesMax into the "rabat" column of every matching row.
' IstaDivizija is shared and does not touch form state; it returns the common division and the
' count of non-empty items.
Imports WTrgP.Baza.Konekcija
Imports WTrgP.Baza.podatoci
Imports WTrgP.Baza.struktura
Imports WTrgP.Izvestai
Imports System.Math
Imports WTrgP.SopstDocs
Imports WTrgP.StrukturniTipovi.SoRedici
Imports WTrgP.Predmet.VesnikJS
Imports WTrgP.UnvKupizOcena
Imports WTrgP.StrukturniTipovi
Imports WTrgP.StrukturniTipovi.SMestoTrosok
Imports WTrgP.TrosokoemPr.JS
Imports WTrgP.NasProekti

Partial Public Class MaskNarStavki
    Inherits System.Windows.Forms.Form


    Public Structure PodelArtUsl
        Dim PodelArt As String
        Dim Kolic As Decimal
        Dim UcesKol As Decimal
        Dim UcesOsn As Decimal
    End Structure


    '*****************************************************************************************
    '                   Rabat spec grupa
    '*****************************************************************************************

    Public Sub RabatSpecGrupa()
        ' The value is trimmed and upper-cased, so a lower-case or padded "podelart_kanal" also
        ' enables the discount pass.
        Dim wTipKomerc As String = TekParam.ZemiStr("Komerc_Usl_Tip").Trim.ToUpper
        If wTipKomerc.Trim <> "PODELART_KANAL" Then Exit Sub

        Dim wRabat As Decimal
        Dim wIBrojNaRedici As Integer
        Dim wIbr As Integer
        Dim wIBrojPodArt As Integer
        wRabat = 0
        wIBrojNaRedici = Me.MojList.BrojNaRedici

        Dim wPrProcUkuvar, wPrProcMaxUkuvar As Decimal
        wPrProcUkuvar = 0
        wPrProcMaxUkuvar = 0
        ' This holds the index of the last filled slot in wSoPod, and -1 means empty, so wSoPod is
        ' declared with zero elements.
        Dim wBrPodelArtSoPod As Integer = -1
        Dim wDodatNov As Boolean

        Dim wSoPod(wBrPodelArtSoPod) As BzPodelArtKomUsl.PodelArtKomUslPolinja
        Dim wGrup As New ArrayList
        Dim wBA As New BazaArtikl
        Dim wPr As New BzPodelArtKomUsl
        Dim wPol As BzPodelArtKomUsl.PodelArtKomUslPolinja
        Dim wGreska As Greski

        ' When this lookup returns True for the order's customer with the -9 argument, the routine
        ' ends before any row is read or changed.
        If BzPodelArtKomUsl.ZemiStrEdenPoKup(-9, Me.bVoForma.MojNar.Sifra_Kup, Nothing) Then Exit Sub

        Dim wSifra_art, wPodelArt, wUnv As String
        Dim wKolicSpec As Decimal
        Dim wIm As Integer

        With Me.MojList
            For wIbr = 1 To .BrojNaRedici
                wSifra_art = .Pole("sifra_art", wIbr).Trim
                If wSifra_art.Trim <> "" Then
                    wKolicSpec = Konv.TxtVoDec(Me.MojList.Pole("kolic", wIbr))
                    wPodelArt = ""
                    wBA.Podigni(wSifra_art, PodigniOpcii.Postoecki, wGreska)
                    wPodelArt = Konv.ObjVoStr(wBA.Sifra_podg)
                    wIm = wBA.Imakomerc
                    If wPodelArt.Trim <> "" AndAlso wKolicSpec <> 0 And wIm <> 0 Then
                        BzPodelArtKomUsl.ZemiStrEdenPoPodelArt(-9, wPodelArt, wPol)
                        ' Sub-groups where neither UcesDef nor UcesMax is positive are never
                        ' collected, so their rows keep whatever discount they already have.
                        If wPol.UcesDef > 0 OrElse wPol.UcesMax > 0 Then
                            wDodatNov = True
                            For wIBrojPodArt = 0 To wBrPodelArtSoPod
                                If wPol.PodelbiArtKomerc = wSoPod(wIBrojPodArt).PodelbiArtKomerc Then
                                    wDodatNov = False
                                    Exit For
                                End If
                            Next 'wIBrojPodArt = 0 To wBrPodelArtSoPod
                            If wDodatNov Then
                                wBrPodelArtSoPod = wBrPodelArtSoPod + 1
                                ReDim Preserve wSoPod(wBrPodelArtSoPod)
                                wSoPod(wBrPodelArtSoPod).PodelbiArtKomerc = wPol.PodelbiArtKomerc
                                wSoPod(wBrPodelArtSoPod).UcesDef = wPol.UcesDef
                                wSoPod(wBrPodelArtSoPod).UcesMax = wPol.UcesMax
                                wSoPod(wBrPodelArtSoPod).Pakuv = 0
                                wIBrojPodArt = wBrPodelArtSoPod
                            End If
                            ' Quantity is divided by Imakomerc and added to the key's running
                            ' total. For example, quantity 24 with Imakomerc 4 adds 6, and a
                            ' second row of 20 with Imakomerc 4 raises the total to 11.
                            wSoPod(wIBrojPodArt).Pakuv = wSoPod(wIBrojPodArt).Pakuv + wKolicSpec / wIm
                        End If 'If wPol.UcesDef > 0 OrElse wPol.UcesMax > 0
                    End If 'If wPodelArt.Trim <> "" AndAlso wKolicSpec <> 0 And wIm <> 0
                End If 'If wSifra_art.Trim <> ""

            Next 'wIbr = 1 To .BrojNaRedici
        End With
        ' The second pass runs only when at least one key was collected in the first.
        If wBrPodelArtSoPod > -1 Then
            For wIbr = 1 To Me.MojList.BrojNaRedici
                With Me.MojList
                    wSifra_art = .Pole("sifra_art", wIbr).Trim
                    If wSifra_art.Trim <> "" Then
                        wUnv = ""
                        wBA.Podigni(wSifra_art, PodigniOpcii.Postoecki, wGreska)
                        wUnv = Konv.ObjVoStr(wBA.Sifra_podg)
                        If wUnv.Trim <> "" Then
                            ' The counter is reused here as the loop index because its count is no
                            ' longer needed.
                            For wBrPodelArtSoPod = 0 To UBound(wSoPod)
                                If wSoPod(wBrPodelArtSoPod).PodelbiArtKomerc.Trim = wUnv.Trim Then
                                    ' Thresholds apply to the key's whole total, not to a single
                                    ' row. A total of 6 gives every matching row UcesDef, 11 gives
                                    ' UcesMax, and anything below 5 leaves rabat unchanged.
                                    If wSoPod(wBrPodelArtSoPod).Pakuv >= 5 AndAlso wSoPod(wBrPodelArtSoPod).Pakuv < 10 Then
                                        Me.MojList.Stavi("rabat", wIbr, Konv.ObjVoStr(wSoPod(wBrPodelArtSoPod).UcesDef))
                                    ElseIf wSoPod(wBrPodelArtSoPod).Pakuv >= 10 Then
                                        Me.MojList.Stavi("rabat", wIbr, Konv.ObjVoStr(wSoPod(wBrPodelArtSoPod).UcesMax))
                                    End If 'If Pakuv >= 10
                                End If 'If wSoPod(wBrPodelArtSoPod).PodelbiArtKomerc.Trim = wUnv.Trim Then
                            Next 'For wBrPodelArtSoPod = 0 To UBound(wSoPod)
                        End If 'If wUnv.Trim <> "" Then
                    End If 'If wSifra_art.Trim <> "" Then
                End With
            Next 'wIbr = 1 To Me.MojList.BrojNaRedici
        End If 'If wBrPodelArtSoPod > -1 Then
    End Sub

    ' proverka dali site stavki se od ista divizija
    Public Shared Function IstaDivizija(ByVal wStavki() As StaNaracki, _
                                        ByRef wDivizOut As String, ByRef wBrStav As Integer) As Boolean
        Dim I As Integer
        Dim wD As Integer
        Dim wSifra_art As String
        Dim wSifra_artPred As String


        ' A value of -1 marks that no non-empty item has been seen yet.
        Dim wDivizPred As Integer = -1
        wBrStav = 0
        For I = 0 To wStavki.Length - 1
            wSifra_art = wStavki(I).STSifra_Art
            ' Items with an empty article code are neither counted nor checked.
            If wSifra_art <> "" Then
                wBrStav = wBrStav + 1
                wD = UnvMater.DivizArt(wSifra_art)
                If wDivizPred <> -1 Then
                    ' On the first mismatch, a message names the previous and current article
                    ' codes and the function returns False. wDivizOut is left unchanged, and
                    ' wBrStav counts items only up to this one.
                    If wD <> wDivizPred Then
                        Msg.Por("artrazldiv", wSifra_artPred & ", " & wSifra_art)
                        Return False
                    End If
                End If
                wSifra_artPred = wSifra_art
                wDivizPred = wD
            End If

        Next I
        ' An empty list, or a division of 0 or below, gives an empty wDivizOut while the function
        ' still returns True.
        If wDivizPred <= 0 Then
            wDivizOut = ""
        Else
            wDivizOut = wDivizPred.ToString
        End If

        Return True
    End Function

End Class
