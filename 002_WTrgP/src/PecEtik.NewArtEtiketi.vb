' Builds the label data for the form from an array of caller-supplied entries and hands it on
' straight from the constructor. The constructor stores its options in fields and copies each
' entry into the KojTekstEtiketa array. While copying, it upper-cases and trims names and picks a
' barcode value according to the KojaFirma value. Copying can stop early when the calling screen's
' SakaPrekin returns true. PecatiOpst(1) is called afterwards only if at least one entry was
' copied.
Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    '------- Celosen pecat na FIRMA + ADRESA + MESTO --- 02 05 2008 --------
    '----------------------------------------------------------------------------

    '----- Pecatenje na bar kod i tekst na etiketite pomesten 02 05 2008 --------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje na cena dinari i pari 04 09 2008 ---------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje na Deklaracija 30 03 2008 ----------------------------------
    '----------------------------------------------------------------------------

    '----- visinski pecatenje na deklaracija EAN13 ----------
    '----------------------------------------------------------------------------

    '----- pecati moze i alternativen naziv na artikal ------

    '----- pecatenje na vtora cena --------------------------------------------
    '----------------------------------------------------------------------------

    '----- prosirenost na etikete-denovi ----------------------------------
    '----------------------------------------------------------------------------

    '-------- Second print --------

    '----------------------------------------------------------------------------
    '----- Pecati slobodno mesto za slobodna polinja ----------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------
    '----- Standard za podesuvanje na etiketite ---------------------------------
    '----------------------------------------------------------------------------

    '----- Etiketi za kozmetika 27 04 2008 --------------------------------------
    '----------------------------------------------------------------------------

    '----- Deklaracii suva roba 30 03 2008 --------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje na naslovuvanje 03 07 2008 ---------------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje na slobodni teksti 12 04 2008 ------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po 04 02 2008 -----------------------------------
    '----------------------------------------------------------------------------

    '----- Font i golemina za site tipovi na etiketi ----------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje za brkod 128B 7 4 2008 -------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po barkodovi 7 4 2008 ---------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po 12 04 2008 -----------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po 12 04 2008 -----------------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta LANRAVAN 24 11 2008 ----------------------------------
    '----------------------------------------------------------------------------

    '----- standard za etiketi Kozmetika 28 04 2008 -----------------------------
    '----------------------------------------------------------------------------

    Public Sub New(ByVal VoForma As EkranOpst, ByVal sKojaEtiketa As String, ByVal LMarg As String, ByVal ArtEtiketi() As PodgPecLabeli.TxtEtik, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal SlTxt As String)
        ' iPoz counts copied entries and always equals iArt, so it also indexes ArtEtiketi. It
        ' starts at -1, so an input with no entries leaves it negative.
        Dim iPoz, iArt As Integer

        bVoForm = VoForma
        bKojaEtiketa = sKojaEtiketa
        bPecIme = PecIme
        bPecBarKod = PecBarKod
        bSpecOpis = SlTxt
        ' This constructor takes no declaration option, so bPecDekl is set to DaNe.Ne for every
        ' call made through it.
        bPecDekl = DaNe.Ne
        ' The left margin arrives as a string and is turned into an integer by Konv.ObjVoInt
        ' before it is stored.
        bLMarg = Konv.ObjVoInt(LMarg)

        iPoz = -1
        ' When UBound returns -1 the body never runs, iPoz stays -1 and PecatiOpst is not called.
        For iArt = 0 To UBound(ArtEtiketi)
            iPoz = iPoz + 1
            ' The target array grows by one slot per entry, and ReDim Preserve keeps earlier
            ' entries. If the loop stops after the third entry, indexes 0 to 2 exist and all three
            ' are filled.
            ReDim Preserve KojTekstEtiketa(iPoz)
            With KojTekstEtiketa(iPoz)
                .bSif_art = ArtEtiketi(iPoz).bSif_art
                ' For TAC the barcode field is always the article code, and the entry's own
                ' barcode is ignored.
                If KojaFirma = "TAC" Then
                    .bSif_bar = .bSif_art
                ElseIf KojaFirma = "BIL" Then
                    .bSif_bar = ArtEtiketi(iPoz).bSif_bar
                    If .bSif_bar = "" Then
                        .bSif_bar = .bSif_art
                    End If
                Else
                    .bSif_bar = ArtEtiketi(iPoz).bSif_bar
                End If
                ' Both names are upper-cased and trimmed, while the VAT percentage, prices and
                ' flags below are copied unchanged.
                .bImeart = UCase(ArtEtiketi(iPoz).bImeart).Trim
                .bImeArt2 = UCase(ArtEtiketi(iPoz).bImeart2).Trim
                .bImaKomerc = ArtEtiketi(iPoz).bImaKomerc
                .bDDVProc = ArtEtiketi(iPoz).bDDVProc
                .bCena = ArtEtiketi(iPoz).bCena
                .bCenaBezDDV = ArtEtiketi(iPoz).bCenaBezDDV
                .bCenaSoDDV = ArtEtiketi(iPoz).bCenaSoDDV
                .bCenaPak = ArtEtiketi(iPoz).bCenaPak
                .bMalCena = ArtEtiketi(iPoz).bMalCena
                .bDogCena = ArtEtiketi(iPoz).bDogCena
            End With
            ' The check comes after the current entry is fully copied, so an interruption keeps
            ' that entry and the call below still goes ahead with what was gathered.
            If bVoForm.SakaPrekin() Then
                Exit For
            End If
        Next

        ' iPoz is -1 only when nothing was copied. Otherwise it is the last filled index, for
        ' example 0 when a single entry was copied.
        If iPoz >= 0 Then
            PecatiOpst(1)
        End If
    End Sub
End Class
