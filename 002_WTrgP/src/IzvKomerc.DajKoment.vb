' Turns the filter choices for a commercial report into short readable lines, then packs those
' lines into a few multi-line text blocks. DajKoment resets the Koment array to 34 slots, and each
' slot belongs to one parameter. Most slots are filled by looking up the given code with Podigni
' and writing the code with the name found. A failed lookup just leaves its slot empty, except for
' the organisational unit, which stops the method. PolniKoment then walks such an array, skips
' empty lines, shortens long ones and groups them four at a time into sInfo, so DajKoment runs
' before PolniKoment(Koment).
Imports WTrgP.Konv
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports ADODB

Partial Public Class IzvKomerc
#Region " Code "

    ''' <summary>
    ''' Each parameter owns a fixed index, so the order of lines PolniKoment later produces follows
    ''' slot order, not argument order. Most arguments count as unset when empty, while Lok, Gradovi
    ''' and Regioni are also skipped when they hold only whitespace.
    ''' </summary>
    Public Shared Sub DajKoment(ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal KojaGOrgEd As String, ByVal DatOd As String, _
       ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Konto As String, _
       ByVal Grupa As String, ByVal Podgr As String, ByVal TipKup As String, ByVal Brand As String, ByVal KDrugo1 As String, _
       ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal KojaCena As String, _
       ByVal SifZbiren As String, ByVal Pat As String, ByVal Obj As String, ByVal Lok As String, ByVal Gradovi As String, _
       ByVal Regioni As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
       ByVal Drugo5 As String, ByVal KomObj As String, ByVal TipDokProd As String, ByVal TipDokNab As String, _
       ByVal RSostav As String, ByVal PoKojDatum As String, ByVal KomercKako As String, ByVal ProdMest As String, ByVal Posrednik As String)

        Dim Val_Rez As Boolean
        Dim OrgEd As BazaOrgEd
        Dim Gr As Greski
        Dim PPole As IzvIfc.PolinjaReport
        Dim IzIfc As New IzvIfcKom
        Dim BKDrugo1 As BazaKDrugo1
        Dim BKDrugo2 As BazaKDrugo2
        Dim BKDrugo3 As BazaKDrugo3
        Dim BKDrugo4 As BazaKDrugo4
        Dim BKDrugo5 As BazaKDrugo5
        Dim BCena As BazaKomint
        Dim BCena1 As BazaKomint
        Dim BBrand As BazaBrand
        Dim Analitika As BazaAnal
        Dim BGrupa As BazaGrupi
        Dim podgrupa As BazaPodgrupi
        Dim ZbirBr As BazaZbBrand
        Dim Proizv As BazaPatnici
        Dim PatOp As String

        Dim KOb As BazaKObj
        Dim Posr As BazaKomint
        Dim Drugo1X As BazaDrugoX
        Dim Drugo2X As BazaDrugoX
        Dim Drugo3X As BazaDrugoX
        Dim Drugo4X As BazaDrugoX
        Dim Drugo5X As BazaDrugoX

        ' ReDim without Preserve discards earlier text, so every slot starts as Nothing. Nothing
        ' compares equal to an empty string, which is how PolniKoment skips unset slots.
        ReDim Koment(33)
        'OrgEd ili KoeOrgEd ili KojaGOrgEd
        If SifOrgEd <> "" Then
            OrgEd = New BazaOrgEd
            Val_Rez = OrgEd.Podigni(SifOrgEd.Trim, PodigniOpcii.Postoecki, Gr)
            ' This is the only fatal lookup: on failure a message is shown and the method returns,
            ' leaving every slot of Koment empty from the ReDim above.
            If Not Val_Rez Then
                Msg.Por("NepozOrgEd")
                Exit Sub
            End If
            Koment(0) = OrgEd.Sifra_OE & " " & OrgEd.ImeOE
        ElseIf KoiOrgEd <> "" Then
            Koment(0) = modPrv.resOpisi.GetStrRob("p-orgedi") & KoiOrgEd
        ElseIf KojaGOrgEd <> "" Then
            Koment(0) = modPrv.resOpisi.GetStrRob("p-orgedi") & KojaGOrgEd.Trim
        ElseIf IzIfc.NajdiPoleReportIma("kkOrgEd", PPole) Then
            Koment(0) = PPole.Tekst & ObjVoStr(KoiOrgEd).Trim
        Else
            Koment(0) = ""
        End If
        'DatumOd Datum Do
        If DatOd <> "" Or DatDo <> "" Then
            Koment(1) = modPrv.resOpisi.GetStrRob("p-dok_od") & DateTimeVoDat(DatOd)
            Koment(1) = Koment(1) & modPrv.resOpisi.GetStrRob("p-do") & DateTimeVoDat(DatDo)
        End If
        'ArtOd artdo
        If ArtOd <> "" Then
            Koment(2) = modPrv.resOpisi.GetStrRob("p-art_od") & ArtOd
            Koment(2) = Koment(2) & modPrv.resOpisi.GetStrRob("p-do") & ArtDo
        End If
        'KomerDrugo1
        If KDrugo1 <> "" Then
            BKDrugo1 = New BazaKDrugo1
            Val_Rez = BKDrugo1.Podigni(KDrugo1, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(3) = KDrugo1 & " " & BKDrugo1.Ime
            End If
        End If
        'KomerDrugo2
        If KDrugo2 <> "" Then
            BKDrugo2 = New BazaKDrugo2
            Val_Rez = BKDrugo2.Podigni(KDrugo2, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(4) = KDrugo2 & " " & BKDrugo2.Ime
            End If
        End If
        'KomerDrugo3
        If KDrugo3 <> "" Then
            BKDrugo3 = New BazaKDrugo3
            Val_Rez = BKDrugo3.Podigni(KDrugo3, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(5) = KDrugo3 & " " & BKDrugo3.Ime
            End If
        End If
        'KomerDrugo4
        If KDrugo4 <> "" Then
            BKDrugo4 = New BazaKDrugo4
            Val_Rez = BKDrugo4.Podigni(KDrugo4, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(6) = KDrugo4 & " " & BKDrugo4.Ime
            End If
        End If
        'KomerDrugo5
        If KDrugo5 <> "" Then
            BKDrugo5 = New BazaKDrugo5
            Val_Rez = BKDrugo5.Podigni(KDrugo5, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(7) = KDrugo5 & " " & BKDrugo5.Ime
            End If
        End If
        'RedovniDrugu
        If TipKup <> "" Then
            Koment(8) = TipKup
        End If
        'Od Kup
        If KupOd <> "" Then
            BCena = New BazaKomint
            Val_Rez = BCena.Podigni(KupOd, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(9) = KupOd & " " & BCena.ImeKup
            End If
        End If
        'Do Kup
        If KupDo <> "" Then
            BCena1 = New BazaKomint
            Val_Rez = BCena1.Podigni(KupDo, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                ' Koment(10) is still Nothing here, so the slot gets only the "to" text and the
                ' customer name, without the code. PolniKoment puts it on its own line after slot
                ' 9.
                Koment(10) = Koment(10) & modPrv.resOpisi.GetStrRob("p-do") & BCena1.ImeKup
            End If
        End If
        'Brend
        If Brand <> "" Then
            BBrand = New BazaBrand
            Val_Rez = BBrand.Podigni(Brand, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(11) = Brand & " " & BBrand.ImeBrend
            End If
        End If
        'Konto
        If Konto <> "" Then
            Analitika = New BazaAnal
            ' A comma is treated as a list of several accounts. The list is shown as given after
            ' "Dobav:", with no lookup, and a single account is resolved to its name.
            If Konto.IndexOf(",") >= 0 Then
                Koment(12) = "Dobav:" & Konto
            Else
                Val_Rez = Analitika.Podigni(Konto, PodigniOpcii.Postoecki, Gr)
                If Val_Rez Then
                    Koment(12) = Konto & " " & Analitika.ImeAnal
                End If
            End If
        End If
        'Grupa
        If Grupa <> "" Then
            BGrupa = New BazaGrupi
            Val_Rez = BGrupa.Podigni(Grupa, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(13) = Grupa & " " & BGrupa.ImeGrupa
            End If
        End If
        'Podgrupa
        If Podgr <> "" Then
            podgrupa = New BazaPodgrupi
            Val_Rez = podgrupa.Podigni(Podgr, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(14) = Podgr & " " & podgrupa.ImePodGr
            End If
        End If
        'koja Cena
        If KojaCena = "1" Then
            Koment(15) = modPrv.resOpisi.GetStrRob("p-ceni_soddv").ToUpper
        ElseIf KojaCena = "3" Then
            If IzIfc.NajdiPoleReportIma("kkCeniBezDanok", PPole) Then
                Koment(15) = Koment(15) & PPole.Tekst
            Else
                Koment(15) = "CENA BEZ DDV PRED RABAT"
            End If
        ElseIf KojaCena = "2" Then
            Koment(15) = modPrv.resOpisi.GetStrRob("p-cena_neto_bezddv").ToUpper
        ElseIf KojaCena = "4" Then
            Koment(15) = modPrv.resOpisi.GetStrRob("p-cena_dev").ToUpper
        End If
        'Zbiren Brend
        If SifZbiren <> "" Then
            ZbirBr = New BazaZbBrand
            Val_Rez = ZbirBr.Podigni(SifZbiren, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(16) = SifZbiren & " " & ZbirBr.ImeBrend
            End If
        End If
        'Patnik
        If Pat <> "" Then
            Proizv = New BazaPatnici
            Val_Rez = Proizv.Podigni(Pat, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                ' Only an exact "I" gives " (I)", and any other value, empty included, gives "
                ' (T)". For example, Pat "05" whose name is X becomes "05 X (T)".
                If KomercKako = "I" Then
                    PatOp = " (I)"
                Else
                    PatOp = " (T)"
                End If
                Koment(17) = Pat & " " & Proizv.Ime & PatOp
            End If
        End If

        'Objekt
        If Obj <> "" Then
            KOb = New BazaKObj
            ' The object code is resolved together with KupOd, the starting customer, not on its
            ' own.
            Val_Rez = KOb.Podigni(KupOd, Obj, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(18) = Obj & " " & KOb.ImeObj
            End If
        End If

        'Lokal
        If Lok.Trim <> "" Then
            Koment(19) = modPrv.resOpisi.GetStrRob("p-lok") & Lok
        End If
        'Gradovi
        If Gradovi.Trim <> "" Then
            Koment(20) = modPrv.resOpisi.GetStrRob("p-gradi") & Gradovi
        End If
        'Regioni
        If Regioni.Trim <> "" Then
            Koment(21) = modPrv.resOpisi.GetStrRob("p-regi") & Regioni
        End If
        'Drugo1
        If Drugo1 <> "" Then
            Drugo1X = New BazaDrugoX
            ' KoeDrugo must be set before Podigni. The same BazaDrugoX type serves all five Drugo
            ' slots and is told apart only by this value.
            Drugo1X.KoeDrugo = "1"
            Val_Rez = Drugo1X.Podigni(Drugo1, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(22) = Drugo1 & " " & Drugo1X.Ime
            End If
        End If
        'Drugo2
        If Drugo2 <> "" Then
            Drugo2X = New BazaDrugoX
            Drugo2X.KoeDrugo = "2"
            Val_Rez = Drugo2X.Podigni(Drugo2, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(23) = Drugo2 & " " & Drugo2X.Ime
            End If
        End If
        'Drugo3
        If Drugo3 <> "" Then
            Drugo3X = New BazaDrugoX
            Drugo3X.KoeDrugo = "3"
            Val_Rez = Drugo3X.Podigni(Drugo3, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(24) = Drugo3 & " " & Drugo3X.Ime
            End If
        End If
        'Drugo4
        If Drugo4 <> "" Then
            Drugo4X = New BazaDrugoX
            Drugo4X.KoeDrugo = "4"
            Val_Rez = Drugo4X.Podigni(Drugo4, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(25) = Drugo4 & " " & Drugo4X.Ime
            End If
        End If
        'Drugo5
        If Drugo5 <> "" Then
            Drugo5X = New BazaDrugoX
            Drugo5X.KoeDrugo = "5"
            Val_Rez = Drugo5X.Podigni(Drugo5, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                Koment(26) = Drugo5 & " " & Drugo5X.Ime
            End If
        End If
        'ProdMest
        If ProdMest <> "" Then
            Dim prod As New BazaProdMest
            Val_Rez = prod.Podigni(ProdMest, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                ' The lookup only confirms that the code exists. Unlike most slots, the found name
                ' is not used, and the line shows the label plus the code.
                Koment(27) = modPrv.resOpisi.GetStrRob("p-prod_mest") & ProdMest
            End If
        End If
        'DaliPoObjekt
        If KomObj = "O" Then
            Koment(28) = modPrv.resOpisi.GetStrRob("p-poobj")
        End If
        'TipDokProd
        If TipDokProd <> "" Then
            Koment(29) = modPrv.resOpisi.GetStrRob("p-tipdok_prod") & TipDokProd
        End If
        'TipDokNab
        If TipDokNab <> "" Then
            Koment(30) = modPrv.resOpisi.GetStrRob("p-tipdok_nab") & TipDokNab
        End If
        'RazborenSostav
        If RSostav = "D" Then
            Koment(31) = modPrv.resOpisi.GetStrRob("p-razbsostav")
        End If
        'PoDatVnes
        If PoKojDatum = "V" Then
            Koment(32) = modPrv.resOpisi.GetStrRob("p-podat_vnes")
        End If
        'Posrednik
        If Posrednik <> "" Then
            Posr = New BazaKomint
            Val_Rez = Posr.Podigni(Posrednik, PodigniOpcii.Postoecki, Gr)
            If Val_Rez Then
                ' The label here is fixed text rather than coming from resOpisi like the other
                ' labels.
                Koment(33) = "Posrednik: " & Posrednik & " " & Posr.ImeKup
            End If
        End If

    End Sub

    Public Shared Sub PolniKoment(ByVal Koment() As String)
        Dim BrKom, BrojacInfo, i As Integer
        Dim Pomoshna As String
        ' ReDim(10) gives indices 0 to 10, and the loop clears 0 to 9. The grouping below stops
        ' before it ever writes index 10.
        ReDim sInfo(10)

        For i = 0 To 9
            sInfo(i) = ""
        Next

        BrKom = 0
        BrojacInfo = 0

        For i = 0 To UBound(Koment)
            If Koment(i) <> "" Then
                ' A line longer than 31 characters keeps its first 31 and gets "**" to mark the
                ' cut, so a 40-character line becomes 33 characters.
                If Koment(i).Length > 31 Then
                    Koment(i) = Left(Koment(i), 31) & "**"
                End If

                ' BrKom counts the lines already in the current entry. The first line starts the
                ' entry instead of being appended, so no entry begins with a line break.
                If BrKom <> 0 Then
                    sInfo(BrojacInfo) = sInfo(BrojacInfo) & vbCrLf & Koment(i)
                Else
                    sInfo(BrojacInfo) = Koment(i)
                End If
                Pomoshna = sInfo(BrojacInfo)
                BrKom = BrKom + 1
                ' After the fourth line the counter resets, and the next non-empty line opens a
                ' new entry.
                If BrKom = 4 Then
                    BrKom = 0
                    BrojacInfo = BrojacInfo + 1
                End If

                ' Stops once ten entries are full. With the 34 slots from DajKoment at most nine
                ' entries can be reached, so this only matters for longer arrays.
                If BrojacInfo > 9 Then
                    Exit Sub
                End If
            End If
        Next
    End Sub
#End Region
End Class
