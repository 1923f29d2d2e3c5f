''' <summary>
''' Turns the filter values of a report into at most four lines of text, which the caller receives
''' through the ByRef Opisi array. KolkuGiIma first counts how many filter items will be written.
''' PopolniOpisi divides that count by four to get the number of items per line, then goes through
''' the filters in a fixed order and calls DodajCrEnter before each item to add a separator and move
''' to the next line when the current one is full. Single codes become code-plus-name text by
''' loading the matching record, and code lists become name lists through VratiIminja. Each item is
''' a single-quoted literal, and items on one line are joined by the text +Chr(13)+, so the blocks
''' in KolkuGiIma and PopolniOpisi must stay in step.
''' </summary>
Public Class IzvPreglOpisi
    ''' <summary>
    ''' Every filter parameter is optional and means "not set" when left empty. Many filters come as
    ''' a group: a single code, a KF_ flag of type DaNe, and a Koi list of codes. When the single
    ''' code is present it is used and the list is ignored. Opisi is the output and is replaced by
    ''' the method's own array of lines.
    ''' </summary>
    Public Shared Function PopolniOpisi(Optional ByVal SifOrgEd As String = "", Optional ByVal KoiOrgEd As String = "", Optional ByVal KojaGOrgEd As String = "", _
     Optional ByVal DatDokOd As String = "", Optional ByVal DatDokDo As String = "", Optional ByVal BrDokOd As String = "", Optional ByVal BrDokDo As String = "", _
     Optional ByVal DatNalOd As String = "", Optional ByVal DatNalDo As String = "", Optional ByVal BrNalOd As String = "", Optional ByVal BrNalDo As String = "", _
     Optional ByVal ArtOd As String = "", Optional ByVal ArtDo As String = "", Optional ByVal Komint As String = "", Optional ByVal KF_Komint As DaNe = DaNe.Ne, _
     Optional ByVal KupOd As String = "", Optional ByVal KF_KupOd As DaNe = DaNe.Ne, Optional ByVal KupDo As String = "", Optional ByVal KF_KupDo As DaNe = DaNe.Ne, _
     Optional ByVal Konto As String = "", Optional ByVal KF_Konto As DaNe = DaNe.Ne, Optional ByVal KoiKonta As String = "", _
     Optional ByVal Grupa As String = "", Optional ByVal KF_Grupa As DaNe = DaNe.Ne, Optional ByVal KoiGrupi As String = "", _
     Optional ByVal Podgr As String = "", Optional ByVal KF_Podgr As DaNe = DaNe.Ne, Optional ByVal KoiPodgrupi As String = "", _
     Optional ByVal TipKup As String = "", Optional ByVal KF_TipKup As DaNe = DaNe.Ne, Optional ByVal KoiTipKup As String = "", _
     Optional ByVal TipDok As String = "", Optional ByVal KoiTipDok As String = "", _
     Optional ByVal TipDokProd As String = "", Optional ByVal TipDokNab As String = "", _
     Optional ByVal TipNal As String = "", Optional ByVal KoiTipNal As String = "", _
     Optional ByVal Brand As String = "", Optional ByVal KF_Brand As DaNe = DaNe.Ne, Optional ByVal KoiBrandovi As String = "", _
     Optional ByVal KDrugo1 As String = "", Optional ByVal KF_KDrugo1 As DaNe = DaNe.Ne, Optional ByVal KoiKDrugo1 As String = "", _
     Optional ByVal KDrugo2 As String = "", Optional ByVal KF_KDrugo2 As DaNe = DaNe.Ne, Optional ByVal KoiKDrugo2 As String = "", _
     Optional ByVal KDrugo3 As String = "", Optional ByVal KF_KDrugo3 As DaNe = DaNe.Ne, Optional ByVal KoiKDrugo3 As String = "", _
     Optional ByVal KDrugo4 As String = "", Optional ByVal KF_KDrugo4 As DaNe = DaNe.Ne, Optional ByVal KoiKDrugo4 As String = "", _
     Optional ByVal KDrugo5 As String = "", Optional ByVal KF_KDrugo5 As DaNe = DaNe.Ne, Optional ByVal KoiKDrugo5 As String = "", _
     Optional ByVal ZBrand As String = "", Optional ByVal KF_ZBrand As DaNe = DaNe.Ne, Optional ByVal KoiZBrand As String = "", _
     Optional ByVal Pat As String = "", Optional ByVal KF_Pat As DaNe = DaNe.Ne, Optional ByVal KoiPat As String = "", _
     Optional ByVal Lok As String = "", Optional ByVal KF_Lok As DaNe = DaNe.Ne, _
     Optional ByVal Nivo As String = "", Optional ByVal KF_Nivo As DaNe = DaNe.Ne, _
     Optional ByVal Grad As String = "", Optional ByVal KF_Grad As DaNe = DaNe.Ne, Optional ByVal KoiGradovi As String = "", _
     Optional ByVal Region As String = "", Optional ByVal KF_Region As DaNe = DaNe.Ne, Optional ByVal KoiRegioni As String = "", _
     Optional ByVal Drugo1 As String = "", Optional ByVal KF_Drugo1 As DaNe = DaNe.Ne, Optional ByVal KoiDrugo1 As String = "", _
     Optional ByVal Drugo2 As String = "", Optional ByVal KF_Drugo2 As DaNe = DaNe.Ne, Optional ByVal KoiDrugo2 As String = "", _
     Optional ByVal Drugo3 As String = "", Optional ByVal KF_Drugo3 As DaNe = DaNe.Ne, Optional ByVal KoiDrugo3 As String = "", _
     Optional ByVal Drugo4 As String = "", Optional ByVal KF_Drugo4 As DaNe = DaNe.Ne, Optional ByVal KoiDrugo4 As String = "", _
     Optional ByVal Drugo5 As String = "", Optional ByVal KF_Drugo5 As DaNe = DaNe.Ne, Optional ByVal KoiDrugo5 As String = "", _
     Optional ByVal Nar As String = "", Optional ByVal KF_Nar As DaNe = DaNe.Ne, Optional ByVal KoiNar As String = "", _
     Optional ByVal GrNar As String = "", Optional ByVal KF_GrNar As DaNe = DaNe.Ne, Optional ByVal KoiGrNar As String = "", _
     Optional ByVal Valuta As String = "", Optional ByVal KoiValuti As String = "", _
     Optional ByVal KomObj As String = "", Optional ByVal RSostav As String = "", _
     Optional ByVal PoKojDatum As String = "", Optional ByVal KomercKako As String = "", _
     Optional ByVal ProdMest As String = "", Optional ByVal Posrednik As String = "", Optional ByVal KojaCena As String = "", _
     Optional ByVal Obj As String = "", Optional ByVal SoDanok As String = "", Optional ByVal Tarifa As String = "", Optional ByVal KF_Tarifa As DaNe = DaNe.Ne, Optional ByVal KoiTarifi As String = "", _
     Optional ByRef Opisi() As String = Nothing, _
     Optional ByVal DatIsporOd As String = "", Optional ByVal DatIsporDo As String = "") As Boolean

        Dim n As Integer, komb As IzvIfcKom = New IzvIfcKom
        Dim ivoopisi As Boolean, iBrojac As Integer, iNi As Integer
        Dim kolkugiima As Integer, pomocno As String, i As Integer
        ' Declared with upper bound 4, so the array has five elements, 0 to 4. Only elements 0 to
        ' 3 are filled; the item count keeps iNi from ever reaching 4.
        Dim opisi1(4) As String
        Dim greska As Greski
        Dim red1, red2, red3, red4 As String
        ' Read once here and used only by the KoiOrgEd branch. When it is "D", the org-unit list
        ' is written as the raw codes instead of being resolved to names.
        Dim resp As String = TekParam.ZemiStr("OpisiSamoSifri")

        ' The arguments are positional and must line up with KolkuGiIma's parameter order. Valuta,
        ' for instance, lands in the parameter named Valuti. Adding a filter means adding it to
        ' both this call and the signature.
        kolkugiima = IzvPreglOpisi.KolkuGiIma(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatDokOd, DatDokDo, BrDokOd, BrDokDo, _
                       DatNalOd, DatNalDo, BrNalOd, BrNalDo, ArtOd, ArtDo, Komint, _
                       KupOd, KupDo, Konto, KoiKonta, Grupa, KoiGrupi, Podgr, KoiPodgrupi, TipKup, KoiTipKup, _
            TipDok, KoiTipDok, TipDokProd, TipDokNab, TipNal, KoiTipNal, Brand, KoiBrandovi, _
            KDrugo1, KoiKDrugo1, KDrugo2, KoiKDrugo2, KDrugo3, KoiKDrugo3, KDrugo4, KoiKDrugo4, _
            KDrugo5, KoiKDrugo5, ZBrand, KoiZBrand, Pat, KoiPat, Lok, Nivo, Grad, KoiGradovi, _
            Region, KoiRegioni, Drugo1, KoiDrugo1, Drugo2, KoiDrugo2, Drugo3, KoiDrugo3, _
            Drugo4, KoiDrugo4, Drugo5, KoiDrugo5, Nar, KoiNar, GrNar, KoiGrNar, _
            KomObj, RSostav, PoKojDatum, KomercKako, ProdMest, Posrednik, KojaCena, Obj, _
            SoDanok, Valuta, KoiValuti, Tarifa, KoiTarifi, DatIsporOd, DatIsporDo)

        ' Items per line, rounded up. The / operator gives a Double, so 9 items give 9 / 4 = 2.25,
        ' which rounds up to 3, and the lines hold 3, 3 and 3 items. Five items give 2, so the
        ' lines hold 2, 2 and 1. Because n * 4 is never below the count, at most four lines are
        ' needed. With no filters n is 0, but then DodajCrEnter is never called.
        n = Konv.ObjVoInt(Math.Ceiling(kolkugiima / 4))
        ' Starting at -1 lets the first DodajCrEnter call bring the counter to 0, so the first
        ' line also gets n items rather than n - 1.
        iBrojac = -1
        pomocno = ""
        iNi = 0

        For i = 0 To 3
            opisi1(i) = ""
        Next
        ' The three org-unit inputs are checked in order of precedence: single code, then code
        ' list, then group. KolkuGiIma counts all three as one item.
        If SifOrgEd <> "" Then
            Dim sifoe As New BazaOrgEd
            ' When the record does not load, nothing is written. Unlike most blocks below,
            ' DodajCrEnter is only called on success here, so a failed lookup uses no slot on the
            ' line.
            If sifoe.Podigni(SifOrgEd.Trim, PodigniOpcii.Postoecki, greska) Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-orged") & sifoe.Sifra_OE & " " & sifoe.ImeOE & "'"
            End If
        Else
            If KoiOrgEd <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                ' With the OpisiSamoSifri setting "D", the list text goes in as given and no
                ' database call is made.
                If resp = "D" Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-orgedi") & KoiOrgEd & "'"
                Else
                    ' VratiIminja appends the quoted name list straight into the current line
                    ' through its ByRef argument.
                    VratiIminja(KoiOrgEd, resOpisi.GetStrRob("p-orgedi"), "Orged", opisi1(iNi))
                End If
            Else
                If KojaGOrgEd <> "" Then
                    Dim OrgOd As New BazaGrOrg
                    ' The group code is passed without Trim, unlike SifOrgEd above. As with the
                    ' single code, the slot is taken only when the load succeeds.
                    If OrgOd.Podigni(KojaGOrgEd, PodigniOpcii.Postoecki, greska) Then
                        DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                        opisi1(iNi) += "'" & resOpisi.GetStrRob("p-orgedi") & OrgOd.Sif_GrOrg & " " & OrgOd.ImeGrOrg & "'"
                    End If
                End If
            End If
        End If

        ' Both bounds are written as soon as either one is set, each bound as its own quoted
        ' literal sharing one slot. Konv.DateTimeVoDat formats each bound for display.
        If DatDokOd <> "" OrElse DatDokDo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & "'"
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & "'"
        End If

        ' Or evaluates both sides, but since both are plain string comparisons the result is the
        ' same as OrElse.
        If DatNalOd <> "" Or DatNalDo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & "'"
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo) & "'"
        End If

        ' Delivery dates are counted by the last block of KolkuGiIma, so their slot is already
        ' included in n.
        If DatIsporOd <> "" OrElse DatIsporDo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-dat-ispor") & Konv.DateTimeVoDat(DatIsporOd) & "'"
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatIsporDo) & "'"
        End If

        ' The slot is taken once for the whole range and before either lookup runs. This keeps the
        ' line counter in step with KolkuGiIma even when neither code resolves. Each bound is then
        ' written only if its own article record loads.
        If ArtOd <> "" OrElse ArtDo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim ArtOdInst As New BazaArtikl
            If ArtOdInst.Podigni(ArtOd, PodigniOpcii.Postoecki, greska) Then
                ' Single quotes in the name are doubled so the name cannot end the surrounding
                ' literal early. A name A'B is written as A''B.
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-art_od") & ArtOd & "  " & Replace(ArtOdInst.ImeArt, "'", "''") & "'"
            End If

            Dim ArtDoInst As New BazaArtikl
            If ArtDoInst.Podigni(ArtDo, PodigniOpcii.Postoecki, greska) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-do") & ArtDo & "  " & Replace(ArtDoInst.ImeArt, "'", "''") & "'"
            End If

        End If

        ' Customer range. Each bound has its own KF_ flag: any value other than DaNe.Ne replaces
        ' the bound's label with the "p-bez" resource text. The slot is used even if neither
        ' customer loads.
        If KupOd <> "" OrElse KupDo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KomintOdInst As New BazaKomint
            If KomintOdInst.Podigni(KupOd, PodigniOpcii.Postoecki, greska) Then
                If (KF_KupOd = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-komint_od") & KupOd & "  " & Replace(KomintOdInst.ImeKup, "'", "''") & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & KupOd & "  " & Replace(KomintOdInst.ImeKup, "'", "''") & "'"
                End If
            End If

            Dim KomintDoInst As New BazaKomint
            If KomintDoInst.Podigni(KupDo, PodigniOpcii.Postoecki, greska) Then
                If (KF_KupDo = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-do") & KupDo & "  " & Replace(KomintDoInst.ImeKup, "'", "''") & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & KupDo & "  " & Replace(KomintDoInst.ImeKup, "'", "''") & "'"
                End If
            End If

        End If

        ' Single customer filter, written independently of the KupOd/KupDo range above. The same
        ' KF_ rule selects between the "p-komint" and "p-bez" texts.
        If Komint <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KupInst As New BazaKomint
            If KupInst.Podigni(Komint, PodigniOpcii.Postoecki, greska) Then
                If (KF_Komint = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-komint") & Komint & "  " & Replace(KupInst.ImeKup, "'", "''") & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Komint & "  " & Replace(KupInst.ImeKup, "'", "''") & "'"
                End If
            End If
        End If

        ' The object is looked up by the pair KupOd plus Obj. An Obj without KupOd writes nothing,
        ' and KolkuGiIma does not count it either.
        If Obj <> "" AndAlso KupOd <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KObjInst As New BazaKObj
            If KObjInst.Podigni(KupOd, Obj, PodigniOpcii.Postoecki, greska) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-objekt") & Obj & "  " & KObjInst.ImeObj & "'"
            End If
        End If

        ' KDrugo1 to KDrugo5 follow one pattern: a single code loaded from its own class,
        ' otherwise a code list resolved by VratiIminja against the matching table name.
        If KDrugo1 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KDrugo1Inst As New BazaKDrugo1
            If KDrugo1Inst.Podigni(KDrugo1, PodigniOpcii.Postoecki, greska) Then
                If (KF_KDrugo1 = DaNe.Ne) Then
                    ' No label is put before the code for these classifications, so the item
                    ' starts with the code itself. Only the excluded form (any KF_ value other
                    ' than DaNe.Ne) gets the "p-bez" prefix.
                    opisi1(iNi) += "'" & "" & KDrugo1 & "  " & KDrugo1Inst.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & KDrugo1 & "  " & KDrugo1Inst.Ime & "'"
                End If
            End If

        Else
            If KoiKDrugo1 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                ' The empty prefix means the resolved list starts directly with the first name.
                VratiIminja(KoiKDrugo1, "", "KDrugo1", opisi1(iNi))
            End If

        End If

        ' Same single-or-list handling as KDrugo1, using BazaKDrugo2 and the table name "KDrugo2".
        If KDrugo2 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KDrugo2Inst As New BazaKDrugo2
            If KDrugo2Inst.Podigni(KDrugo2, PodigniOpcii.Postoecki, greska) Then
                If (KF_KDrugo2 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & KDrugo2 & "  " & KDrugo2Inst.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & KDrugo2 & "  " & KDrugo2Inst.Ime & "'"
                End If
            End If

        Else
            If KoiKDrugo2 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiKDrugo2, "", "KDrugo2", opisi1(iNi))
            End If
        End If

        ' Same single-or-list handling, using BazaKDrugo3 and the table name "KDrugo3".
        If KDrugo3 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KDrugo3Inst As New BazaKDrugo3
            If KDrugo3Inst.Podigni(KDrugo3, PodigniOpcii.Postoecki, greska) Then
                If (KF_KDrugo3 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & KDrugo3 & "  " & KDrugo3Inst.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & KDrugo3 & "  " & KDrugo3Inst.Ime & "'"
                End If
            End If

        Else
            If KoiKDrugo3 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiKDrugo3, "", "KDrugo3", opisi1(iNi))
            End If
        End If

        ' Same single-or-list handling, using BazaKDrugo4 and the table name "KDrugo4".
        If KDrugo4 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KDrugo4Inst As New BazaKDrugo4
            If KDrugo4Inst.Podigni(KDrugo4, PodigniOpcii.Postoecki, greska) Then
                If (KF_KDrugo4 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & KDrugo4 & "  " & KDrugo4Inst.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & KDrugo4 & "  " & KDrugo4Inst.Ime & "'"
                End If
            End If

        Else
            If KoiKDrugo4 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiKDrugo4, "", "KDrugo4", opisi1(iNi))
            End If

        End If

        ' Same single-or-list handling, using BazaKDrugo5 and the table name "KDrugo5".
        If KDrugo5 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KDrugo5Inst As New BazaKDrugo5
            If KDrugo5Inst.Podigni(KDrugo5, PodigniOpcii.Postoecki, greska) Then
                If (KF_KDrugo5 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & KDrugo5 & "  " & KDrugo5Inst.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & KDrugo5 & "  " & KDrugo5Inst.Ime & "'"
                End If
            End If

        Else
            If KoiKDrugo5 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiKDrugo5, "", "KDrugo5", opisi1(iNi))
            End If

        End If

        ' Drugo1 to Drugo5 share the one class BazaDrugoX. Each block creates a fresh instance and
        ' tells it which of the five classifications to load.
        If Drugo1 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim BazaDrugo1 As New BazaDrugoX
            ' KoeDrugo must be set before Podigni, since it is the only thing that distinguishes
            ' the five Drugo lookups made through BazaDrugoX.
            BazaDrugo1.KoeDrugo = "1"
            If BazaDrugo1.Podigni(Drugo1, PodigniOpcii.Postoecki, greska) Then
                If (KF_Drugo1 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & Drugo1 & "  " & BazaDrugo1.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Drugo1 & "  " & BazaDrugo1.Ime & "'"
                End If
            End If

        Else
            If KoiDrugo1 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiDrugo1, "", "Drugo1", opisi1(iNi))
            End If
        End If

        ' Same as Drugo1 with KoeDrugo "2" and the list table "Drugo2".
        If Drugo2 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim BazaDrugo2 As New BazaDrugoX
            BazaDrugo2.KoeDrugo = "2"
            If BazaDrugo2.Podigni(Drugo2, PodigniOpcii.Postoecki, greska) Then
                If (KF_Drugo2 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & Drugo2 & "  " & BazaDrugo2.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Drugo2 & "  " & BazaDrugo2.Ime & "'"
                End If
            End If

        Else
            If KoiDrugo2 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiDrugo2, "", "Drugo2", opisi1(iNi))
            End If
        End If

        ' Same as Drugo1 with KoeDrugo "3" and the list table "Drugo3".
        If Drugo3 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim BazaDrugo3 As New BazaDrugoX
            BazaDrugo3.KoeDrugo = "3"
            If BazaDrugo3.Podigni(Drugo3, PodigniOpcii.Postoecki, greska) Then
                If (KF_Drugo3 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & Drugo3 & "  " & BazaDrugo3.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Drugo3 & "  " & BazaDrugo3.Ime & "'"
                End If
            End If

        Else
            If KoiDrugo3 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiDrugo3, "", "Drugo3", opisi1(iNi))
            End If
        End If

        ' Same as Drugo1 with KoeDrugo "4" and the list table "Drugo4".
        If Drugo4 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim BazaDrugo4 As New BazaDrugoX
            BazaDrugo4.KoeDrugo = "4"
            If BazaDrugo4.Podigni(Drugo4, PodigniOpcii.Postoecki, greska) Then
                If (KF_Drugo4 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & Drugo4 & "  " & BazaDrugo4.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Drugo4 & "  " & BazaDrugo4.Ime & "'"
                End If
            End If

        Else
            If KoiDrugo4 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiDrugo4, "", "Drugo4", opisi1(iNi))
            End If

        End If

        ' Same as Drugo1 with KoeDrugo "5" and the list table "Drugo5".
        If Drugo5 <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim BazaDrugo5 As New BazaDrugoX
            BazaDrugo5.KoeDrugo = "5"
            If BazaDrugo5.Podigni(Drugo5, PodigniOpcii.Postoecki, greska) Then
                If (KF_Drugo5 = DaNe.Ne) Then
                    opisi1(iNi) += "'" & "" & Drugo5 & "  " & BazaDrugo5.Ime & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Drugo5 & "  " & BazaDrugo5.Ime & "'"
                End If
            End If

        Else
            If KoiDrugo5 <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiDrugo5, "", "Drugo5", opisi1(iNi))
            End If
        End If

        ' From here on, most single-code items start with their own resource label. The list form
        ' passes that same label to VratiIminja as the prefix.
        If TipKup <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim TipKupIst As New BazaGTipKup
            If TipKupIst.Podigni(TipKup, PodigniOpcii.Postoecki, greska) Then
                If (KF_TipKup = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-tipkup") & TipKup & "  " & TipKupIst.ImeTipKup & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & TipKup & "  " & TipKupIst.ImeTipKup & "'"
                End If
            End If

        Else
            If KoiTipKup <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiTipKup, resOpisi.GetStrRob("p-tipkup"), "GTipKup", opisi1(iNi))
            End If

        End If

        If Brand <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim BrandInst As New BazaBrand
            If BrandInst.Podigni(Brand, PodigniOpcii.Postoecki, greska) Then
                If (KF_Brand = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-brand") & Brand & "  " & BrandInst.ImeBrend & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Brand & "  " & BrandInst.ImeBrend & "'"
                End If
            End If

        Else
            If KoiBrandovi <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                ' The brand list is resolved against the table name "DrgPodel", the same name the
                ' stored procedure receives.
                VratiIminja(KoiBrandovi, resOpisi.GetStrRob("p-brand"), "DrgPodel", opisi1(iNi))
            End If

        End If

        If ZBrand <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim ZBrandInst As New BazaZbBrand
            If ZBrandInst.Podigni(ZBrand, PodigniOpcii.Postoecki, greska) Then
                If (KF_ZBrand = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-zbbrand") & ZBrand & "  " & ZBrandInst.ImeBrend & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & ZBrand & "  " & ZBrandInst.ImeBrend & "'"
                End If
            End If
        Else
            If KoiZBrand <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                ' Sub-brands use the table name "DrgPodel1" for their list.
                VratiIminja(KoiZBrand, resOpisi.GetStrRob("p-zbbrand"), "DrgPodel1", opisi1(iNi))
            End If

        End If

        If Konto <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim KontoInst As New BazaAnal
            If KontoInst.Podigni(Konto, PodigniOpcii.Postoecki, greska) Then
                If (KF_Konto = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-konto") & Konto & "  " & KontoInst.ImeAnal & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Konto & "  " & KontoInst.ImeAnal & "'"
                End If
            End If

        Else
            If KoiKonta <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                ' The table name "Anal" makes VratiIminja wrap the code list in single quotes
                ' before calling the stored procedure.
                VratiIminja(KoiKonta, resOpisi.GetStrRob("p-konta"), "Anal", opisi1(iNi))
            End If

        End If

        ' The group name comes from the shared BazaGrupi.ImeDaj rather than from a Podigni load.
        ' The item is therefore written whenever Grupa is set, with whatever name ImeDaj returns.
        If Grupa <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            If (KF_Grupa = DaNe.Ne) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-grupa") & Grupa & "  " & BazaGrupi.ImeDaj(Grupa) & "'"
            Else
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Grupa & "  " & BazaGrupi.ImeDaj(Grupa) & "'"
            End If

        Else
            If KoiGrupi <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiGrupi, resOpisi.GetStrRob("p-grupi"), "Grupi", opisi1(iNi))
            End If

        End If

        ' Subgroups work like groups, using BazaPodgrupi.ImeDaj. Both the single and the list form
        ' use the "p-podg" label.
        If Podgr <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            If (KF_Podgr = DaNe.Ne) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-podg") & Podgr & "  " & BazaPodgrupi.ImeDaj(Podgr) & "'"
            Else
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Podgr & "  " & BazaPodgrupi.ImeDaj(Podgr) & "'"
            End If
        Else
            If KoiPodgrupi <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiPodgrupi, resOpisi.GetStrRob("p-podg"), "Podgrupi", opisi1(iNi))
            End If
        End If

        If Pat <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim PatInst As New BazaPatnici
            If PatInst.Podigni(Pat, PodigniOpcii.Postoecki, greska) Then
                Dim ZborKom As String = ""
                ' KomercKako selects the suffix. Only "I" gives " (I)"; any other value, including
                ' an empty string, gives " (T)".
                If KomercKako = "I" Then
                    ZborKom = " (I)"
                Else
                    ZborKom = " (T)"
                End If
                If (KF_Pat = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-pat") & Pat & "  " & PatInst.Ime & ZborKom & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Pat & "  " & PatInst.Ime & ZborKom & "'"
                End If
            End If

        Else
            If KoiPat <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiPat, resOpisi.GetStrRob("p-pati"), "Patnici", opisi1(iNi))
            End If

        End If

        ' Lok has no lookup and no list form: the raw code is written, either after the "p-lok"
        ' label or after "p-bez".
        If Lok <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            If (KF_Lok = DaNe.Ne) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-lok") & Lok & "'"
            Else
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Lok & "'"
            End If
        End If

        ' City and region follow the single-or-list pattern, with the list tables "Grad" and
        ' "GRegion" and the plural labels "p-gradi" and "p-regi".
        If Grad <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim GradInst As New BazaGrad
            If GradInst.Podigni(Grad, PodigniOpcii.Postoecki, greska) Then
                If (KF_Grad = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-grad") & Grad & "  " & GradInst.ImeGrad & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Grad & "  " & GradInst.ImeGrad & "'"
                End If
            End If

        Else
            If KoiGradovi <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiGradovi, resOpisi.GetStrRob("p-gradi"), "Grad", opisi1(iNi))
            End If

        End If

        If Region <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim RegionInst As New BazaGRegion
            If RegionInst.Podigni(Region, PodigniOpcii.Postoecki, greska) Then
                If (KF_Region = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-reg") & Region & "  " & RegionInst.ImeRegion & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Region & "  " & RegionInst.ImeRegion & "'"
                End If
            End If

        Else
            If KoiRegioni <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiRegioni, resOpisi.GetStrRob("p-regi"), "GRegion", opisi1(iNi))
            End If

        End If

        ' The intermediary is loaded through BazaKomint like a customer, so its name gets the same
        ' quote doubling. It has no KF_ flag.
        If Posrednik <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim PosrednikInst As New BazaKomint
            If PosrednikInst.Podigni(Posrednik, PodigniOpcii.Postoecki, greska) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-posred") & Posrednik & "  " & Replace(PosrednikInst.ImeKup, "'", "''") & "'"
            End If
        End If

        If ProdMest <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim ProdMestInst As New BazaProdMest
            If ProdMestInst.Podigni(ProdMest, PodigniOpcii.Postoecki, greska) Then
                ' The point-of-sale description is trimmed before it is written.
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-prod_mest") & ProdMest & "  " & ProdMestInst.Opis.Trim & "'"
            End If
        End If

        ' The document-type list uses the table name "TipDok" and the "p-tipdoki" label.
        If TipDok <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim TipDokInst As New BazaTipDok
            If TipDokInst.Podigni(TipDok, PodigniOpcii.Postoecki, greska) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-tipdok") & TipDok & "  " & TipDokInst.ImeDok & "'"
            End If
        Else
            If KoiTipDok <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiTipDok, resOpisi.GetStrRob("p-tipdoki"), "TipDok", opisi1(iNi))
            End If

        End If

        ' The sales and purchase document-type filters are written as given, without any lookup.
        If TipDokProd <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-tipdok_prod") & TipDokProd & "'"
        End If

        If TipDokNab <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-tipdok_nab") & TipDokNab & "'"
        End If

        If TipNal <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim TipNalInst As New BazaTipNal
            If TipNalInst.Podigni(TipNal, PodigniOpcii.Postoecki, greska) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-tipnal") & TipNal & "  " & TipNalInst.ImeNal & "'"
            End If
        Else
            If KoiTipNal <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                ' The order-type list is not resolved through VratiIminja; the code list text is
                ' written as it was passed.
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-tipnali") & KoiTipNal & "'"
            End If
        End If

        ' Order and order-group filters use the table names "TipNarac" and "GrNar" for their
        ' lists. The order-group list reuses the single-code label "p-narg".
        If Nar <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim TipNarInst As New BazaTipNar
            If TipNarInst.Podigni(Nar, PodigniOpcii.Postoecki, greska) Then
                If (KF_Nar = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-nar") & Nar & "  " & TipNarInst.ImeNar & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Nar & "  " & TipNarInst.ImeNar & "'"
                End If
            End If

        Else
            If KoiNar <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiNar, resOpisi.GetStrRob("p-nari"), "TipNarac", opisi1(iNi))
            End If

        End If

        If GrNar <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim GrNarInst As New BazaGrNar
            If GrNarInst.Podigni(GrNar, PodigniOpcii.Postoecki, greska) Then
                If (KF_GrNar = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-narg") & GrNar & "  " & GrNarInst.ImeGrNar & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & GrNar & "  " & GrNarInst.ImeGrNar & "'"
                End If
            End If

        Else
            If KoiGrNar <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                VratiIminja(KoiGrNar, resOpisi.GetStrRob("p-narg"), "GrNar", opisi1(iNi))
            End If

        End If

        ' Nivo has only a single-code form and no list.
        If Nivo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim NivoInst As New BazaNivo
            If NivoInst.Podigni(Nivo, PodigniOpcii.Postoecki, greska) Then
                If (KF_Nivo = DaNe.Ne) Then
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-nivo") & Nivo & "  " & NivoInst.ImeNivo & "'"
                Else
                    opisi1(iNi) += "'" & resOpisi.GetStrRob("p-bez") & Nivo & "  " & NivoInst.ImeNivo & "'"
                End If
            End If
        End If

        If Valuta <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)

            Dim ValInst As New BazaValuti
            If ValInst.Podigni(Valuta, PodigniOpcii.Postoecki, greska) Then
                opisi1(iNi) += "'" & resOpisi.GetStrRob("p-val") & Valuta & "  " & ValInst.ImeVal & "'"
            End If
        Else
            If KoiValuti <> "" Then
                DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
                ' The currency list is resolved against the table name "KrsLista" and prefixed
                ' with the single-currency label "p-val".
                VratiIminja(KoiValuti, resOpisi.GetStrRob("p-val"), "KrsLista", opisi1(iNi))
            End If
        End If

        ' Each of the values "1" to "4" writes one fixed resource text, with no code. Any other
        ' KojaCena, including an empty one, writes nothing and takes no slot.
        If KojaCena = "1" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-cena_sodan") & "'"

        ElseIf KojaCena = "3" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-cena_bezddv_predrab") & "'"
        ElseIf KojaCena = "2" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-cena_neto_bezddv") & "'"
        ElseIf KojaCena = "4" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-cena_dev") & "'"
        End If

        ' Only "D" and "N" write an item; other values are ignored.
        If SoDanok = "D" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-ceni_soddv") & "'"
        ElseIf SoDanok = "N" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-ceni_bezddv") & "'"
        End If

        ' The three flags below each write a fixed text for exactly one value: KomObj "O", RSostav
        ' "D" and PoKojDatum "V".
        If KomObj = "O" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-poobj") & "'"
        End If

        If RSostav = "D" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-razbsostav") & "'"
        End If

        If PoKojDatum = "V" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-podat_vnes") & "'"
        End If

        ' Unlike the date ranges, the number range is one literal holding both bounds. An empty
        ' bound leaves just its label in the text.
        If BrDokOd <> "" OrElse BrDokDo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-brdok_od") & BrDokOd & resOpisi.GetStrRob("p-do") & BrDokDo & "'"
        End If

        If BrNalOd <> "" OrElse BrNalDo <> "" Then
            DodajCrEnter(opisi1(iNi), n, iBrojac, iNi)
            opisi1(iNi) += "'" & resOpisi.GetStrRob("p-brnal_od") & BrNalOd & resOpisi.GetStrRob("p-do") & BrNalDo & "'"
        End If

        ReDim Opisi(4)
        ' The caller receives this five-element array. Elements 0 to 3 hold the lines, and element
        ' 4 stays Nothing.
        Opisi = opisi1
        red1 = Opisi(0)
        red2 = Opisi(1)
        red3 = Opisi(2)
        red4 = Opisi(3)
        Return ivoopisi

    End Function

    ''' <summary>
    ''' Resolves a list of codes to their names through the stored procedure sp_VratiIminja. It
    ''' appends the result, as one single-quoted literal made of TekstPred followed by the
    ''' comma-separated names, to the ByRef Iminja. The updated string is also returned, but the
    ''' callers here rely only on the ByRef change.
    ''' </summary>
    Private Shared Function VratiIminja(ByVal Sifri As String, ByVal TekstPred As String, ByVal ImeTabela As String, ByRef Iminja As String) As String
        Dim Rez As System.Data.SqlClient.SqlDataReader
        Dim Com As New System.Data.SqlClient.SqlCommand
        Dim SoTeksto As String = "", must As Integer

        ' Only the "anal" table, compared without regard to case, gets quoting. A list of two or
        ' more characters that does not already start with a quote is wrapped, so 120 becomes
        ' '120', while a one-character list or an already quoted list is left unchanged. And
        ' evaluates both sides, so Substring also runs on one-character input; Sifri must not be
        ' empty, which the callers ensure by checking for "" first.
        If LCase(ImeTabela) = "anal" Then
            must = Sifri.Length
            If Sifri.Substring(0, 1) <> "'" And must > 1 Then
                Sifri = "'" & Sifri & "'"
            End If
        End If

        ' The command runs on the shared connection cn, which must already be open, because
        ' ExecuteReader does not open it. The list and the table name are sent as parameters.
        With Com
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_VratiIminja"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifri", Sifri))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTabela", ImeTabela))
            Rez = .ExecuteReader
        End With

        ' Starts from the prefix and adds each row's Ime column followed by ", ". With prefix P
        ' and rows A and B, this gives "PA, B, " before the trim below. With no rows, only the
        ' prefix remains.
        With Rez
            SoTeksto = TekstPred
            Do While .Read
                SoTeksto += Konv.ObjVoStr(.Item("Ime")) & ", "
            Loop
            .Close()
        End With
        ' Removes the final separator, so "PA, B, " becomes "PA, B".
        If SoTeksto.EndsWith(", ") Then
            SoTeksto = Mid(SoTeksto, 1, Len(SoTeksto) - 2)
        End If
        Iminja += "'" & SoTeksto & "'"
        Return Iminja
    End Function

    ''' <summary>
    ''' Must be called once per item, before the item is written. It puts the separator on the line
    ''' passed in and advances the item counter. When the counter reaches MaxBrStavki, it resets the
    ''' counter and moves iNi to the next line.
    ''' </summary>
    Private Shared Function DodajCrEnter(ByRef Iminja As String, ByVal MaxBrStavki As Integer, _
        ByRef iiBrojac As Integer, ByRef iNi As Integer) As String
        ' A separator is added only when the line already has non-blank text, so the first item on
        ' each line has nothing before it. The separator goes on the line the caller passed in,
        ' which is evaluated before iNi changes.
        If Iminja.Trim <> "" Then
            Iminja += "+Chr(13)+"
        End If
        iiBrojac += 1
        If iiBrojac = MaxBrStavki Then
            iiBrojac = 0
            iNi += 1
        End If
        Return Iminja
    End Function

    ''' <summary>
    ''' Counts the filter items PopolniOpisi will produce, one per group, however many codes a group
    ''' holds. The result sets the number of items per line. The count must never be lower than the
    ''' number of DodajCrEnter calls, or the line index would run past 3.
    ''' </summary>
    Private Shared Function KolkuGiIma(ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal KojaGOrgEd As String, _
         ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, _
         ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal BrNalOd As String, ByVal BrNalDo As String, _
         ByVal ArtOd As String, ByVal ArtDo As String, ByVal Komint As String, _
         ByVal KupOd As String, ByVal KupDo As String, ByVal Konto As String, ByVal KoiKonta As String, _
         ByVal Grupa As String, ByVal KoiGrupi As String, ByVal Podgr As String, ByVal KoiPodgrupi As String, _
         ByVal TipKup As String, ByVal KoiTipKup As String, ByVal TipDok As String, ByVal KoiTipDok As String, _
         ByVal TipDokProd As String, ByVal TipDokNab As String, ByVal TipNal As String, ByVal KoiTipNal As String, _
         ByVal Brand As String, ByVal KoiBrandovi As String, _
         ByVal KDrugo1 As String, ByVal KoiKDrugo1 As String, ByVal KDrugo2 As String, ByVal KoiKDrugo2 As String, _
         ByVal KDrugo3 As String, ByVal KoiKDrugo3 As String, ByVal KDrugo4 As String, ByVal KoiKDrugo4 As String, _
         ByVal KDrugo5 As String, ByVal KoiKDrugo5 As String, ByVal ZBrand As String, ByVal KoiZBrand As String, _
         ByVal Pat As String, ByVal KoiPat As String, ByVal Lok As String, ByVal Nivo As String, _
         ByVal Grad As String, ByVal KoiGradovi As String, ByVal Region As String, ByVal KoiRegioni As String, _
         ByVal Drugo1 As String, ByVal KoiDrugo1 As String, ByVal Drugo2 As String, ByVal KoiDrugo2 As String, _
         ByVal Drugo3 As String, ByVal KoiDrugo3 As String, ByVal Drugo4 As String, ByVal KoiDrugo4 As String, _
         ByVal Drugo5 As String, ByVal KoiDrugo5 As String, ByVal Nar As String, ByVal KoiNar As String, _
         ByVal GrNar As String, ByVal KoiGrNar As String, _
         ByVal KomObj As String, ByVal RSostav As String, _
         ByVal PoKojDatum As String, ByVal KomercKako As String, _
         ByVal ProdMest As String, ByVal Posrednik As String, ByVal KojaCena As String, _
         ByVal Obj As String, ByVal SoDanok As String, ByVal Valuti As String, ByVal KoiValuti As String, _
         ByVal Tarifa As String, ByVal KoiTarifi As String, ByVal DatIsporOd As String, ByVal DatIsporDo As String) As Integer
        ' Gi starts at the Integer default of 0.
        Dim Gi As Integer

        ' Counted once for any of the three org-unit inputs, matching the precedence chain that
        ' writes a single item.
        If SifOrgEd <> "" OrElse KoiOrgEd <> "" OrElse KojaGOrgEd <> "" Then
            Gi += 1
        End If

        If DatDokOd <> "" OrElse DatDokDo <> "" Then
            Gi += 1
        End If

        If BrDokOd <> "" OrElse BrDokDo <> "" Then
            Gi += 1
        End If

        If DatNalOd <> "" OrElse DatNalDo <> "" Then
            Gi += 1
        End If

        If BrNalOd <> "" OrElse BrNalDo <> "" Then
            Gi += 1
        End If

        If ArtOd <> "" OrElse ArtDo <> "" Then
            Gi += 1
        End If

        If Komint <> "" Then
            Gi += 1
        End If

        If KupOd <> "" OrElse KupDo <> "" Then
            Gi += 1
        End If

        If Konto <> "" OrElse KoiKonta <> "" Then
            Gi += 1
        End If

        If Grupa <> "" OrElse KoiGrupi <> "" Then
            Gi += 1
        End If

        If Podgr <> "" OrElse KoiPodgrupi <> "" Then
            Gi += 1
        End If

        If TipKup <> "" OrElse KoiTipKup <> "" Then
            Gi += 1
        End If

        If TipDok <> "" OrElse KoiTipDok <> "" Then
            Gi += 1
        End If

        ' The sales and purchase document types are separate items, so each adds one.
        If TipDokProd <> "" Then
            Gi += 1
        End If

        If TipDokNab <> "" Then
            Gi += 1
        End If

        If TipNal <> "" OrElse KoiTipNal <> "" Then
            Gi += 1
        End If

        If Brand <> "" OrElse KoiBrandovi <> "" Then
            Gi += 1
        End If

        ' Mirrors the condition PopolniOpisi uses: an object counts only together with KupOd.
        If Obj <> "" AndAlso KupOd <> "" Then
            Gi += 1
        End If

        If KDrugo1 <> "" OrElse KoiKDrugo1 <> "" Then
            Gi += 1
        End If

        If KDrugo2 <> "" OrElse KoiKDrugo2 <> "" Then
            Gi += 1
        End If

        If KDrugo3 <> "" OrElse KoiKDrugo3 <> "" Then
            Gi += 1
        End If

        If KDrugo4 <> "" OrElse KoiKDrugo4 <> "" Then
            Gi += 1
        End If

        If KDrugo5 <> "" OrElse KoiKDrugo5 <> "" Then
            Gi += 1
        End If

        If ZBrand <> "" OrElse KoiZBrand <> "" Then
            Gi += 1
        End If

        If Pat <> "" OrElse KoiPat <> "" Then
            Gi += 1
        End If

        ' Lok and Nivo have no list form, so only the single code is checked.
        If Lok <> "" Then
            Gi += 1
        End If

        If Nivo <> "" Then
            Gi += 1
        End If

        If Grad <> "" OrElse KoiGradovi <> "" Then
            Gi += 1
        End If

        If Region <> "" OrElse KoiRegioni <> "" Then
            Gi += 1
        End If

        If Drugo1 <> "" OrElse KoiDrugo1 <> "" Then
            Gi += 1
        End If

        If Drugo2 <> "" OrElse KoiDrugo2 <> "" Then
            Gi += 1
        End If

        If Drugo3 <> "" OrElse KoiDrugo3 <> "" Then
            Gi += 1
        End If

        If Drugo4 <> "" OrElse KoiDrugo4 <> "" Then
            Gi += 1
        End If

        If Drugo5 <> "" OrElse KoiDrugo5 <> "" Then
            Gi += 1
        End If

        ' PopolniOpisi writes no item for Tarifa or KoiTarifi, so this can only raise the count.
        ' That may widen n, but it never lets the line index go past 3.
        If Tarifa <> "" OrElse KoiTarifi <> "" Then
            Gi += 1
        End If

        If Nar <> "" OrElse KoiNar <> "" Then
            Gi += 1
        End If

        If GrNar <> "" OrElse KoiGrNar <> "" Then
            Gi += 1
        End If

        ' Valuti receives the Valuta argument from the caller by position.
        If Valuti <> "" OrElse KoiValuti <> "" Then
            Gi += 1
        End If

        ' Each flag counts only for the single value that makes PopolniOpisi write its text.
        If KomObj = "O" Then
            Gi += 1
        End If

        If RSostav = "D" Then
            Gi += 1
        End If

        If PoKojDatum = "V" Then
            Gi += 1
        End If

        ' KojaCena and SoDanok count only for the values that write an item.
        If KojaCena = "1" OrElse KojaCena = "2" OrElse KojaCena = "3" OrElse KojaCena = "4" Then
            Gi += 1
        End If

        If SoDanok = "D" OrElse SoDanok = "N" Then
            Gi += 1
        End If

        ' The point of sale, the intermediary and the delivery dates have no list form; they are
        ' counted whenever they are set.
        If ProdMest <> "" Then
            Gi += 1
        End If

        If Posrednik <> "" Then
            Gi += 1
        End If

        If DatIsporOd <> "" OrElse DatIsporDo <> "" Then
            Gi += 1
        End If

        ' Zero when no filter is set. In that case n is 0 and all four lines stay empty.
        Return Gi
    End Function
End Class
