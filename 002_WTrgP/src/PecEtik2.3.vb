Imports System.Data.SqlClient

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    'P E C A T E N J E   N A A R T I K L I    KODOVI   ***********************************************
    'Etiketata treba da bide formatirana vo 4mm pa tuka formiraj 1mm = 3.40 sto + margina
    'napred

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal KoiArtikli As KojaZaliha, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal LMarg As Integer, ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal dKojaCena As KojaCena, ByVal SlTxt As String, ByVal BrEtikPoZaliha As DaNe, ByVal SifArtKakoBarKod As DaNe)
        MyBase.New()
        ' Read before any early exit, so it is set even when no business unit is given.
        SifArt_Barkod = TekParam.ZemiStr("MagStEtik_SifArt_Barkod")

        ' Cleared on every construction, so a printer choice does not carry over from an earlier
        ' run.
        bStampacCombo = ""

        Dim SoCena As String
        Dim sp As String = "sp_lanvenex_zaliha_oe"
        Dim Druga As String = "S"
        Dim CelaCena2 As String = TekParam.Cena2SoDanok.ToString.Trim
        Dim CelaCena1 As String = TekParam.Cena1SoDanok.ToString.Trim

        ' Without a business unit no query runs. The message is shown and the form is left built
        ' but with no labels and no printing.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd") : Exit Sub
        End If

        ' A blank upper code means a single code. For example, Od "100" with Do "" selects 100 to
        ' 100. If Od is also blank, both bounds go as DBNull.
        If ArtikalDo.Trim = "" Then
            ArtikalDo = ArtikalOd
        End If
        bVoForm = VoForma

        Druga = "S" 'od lokacija da odi po grupi pa po podgrupa
        Dim sKoiArtikli As String
        ' Any other KojaZaliha value leaves sKoiArtikli as Nothing. Nothing = "" is True in VB, so
        ' the procedure then gets DBNull for @Koi_Artikli.
        If KoiArtikli = KojaZaliha.NeNula Then
            sKoiArtikli = "S"
        ElseIf KoiArtikli = KojaZaliha.Negativni Then
            sKoiArtikli = "N"
        ElseIf KoiArtikli = KojaZaliha.Pozitivni Then
            sKoiArtikli = "P"
        End If

        ' Stays "N" for Osnovna and for any unlisted choice. For Osnovna the row's own DanCena
        ' flag decides whether the price already includes VAT.
        Dim KoiCena1 As String = "N"
        If dKojaCena = KojaCena.DogCena Then
            KoiCena1 = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            KoiCena1 = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            KoiCena1 = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            KoiCena1 = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        Dim cmB As New SqlClient.SqlCommand
        With cmB
            ' cn must already be open, or ExecuteReader throws. The reader holds this connection
            ' until it is closed below.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            ' An empty filter is sent as DBNull rather than "", so the procedure can tell "no
            ' filter" from an empty value. The same rule holds for every optional parameter below.
            If sKoiArtikli = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", sKoiArtikli))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", Druga))
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", ArtikalDo))
            End If
            'narackave za komintent
            If Komintent = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            ' These three parameters are added only when PocnuvaSo is Da. Otherwise they are left
            ' out of the call entirely.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
        End With
        Dim cmdR As SqlClient.SqlDataReader = cmB.ExecuteReader

        ' dw2 is the index of the last filled label, so -1 means none yet. With 3 rows and brEtik
        ' = 2, indices 0 to 5 are filled and dw2 ends at 5.
        Dim dw2 As Integer = -1
        Dim del1 As Integer
        Dim Vlez As Integer
        Dim Izlez As Integer
        While cmdR.Read = True
            If BrEtikPoZaliha = DaNe.Da Then
                Vlez = Konv.ObjVoInt(cmdR.Item("Vlez"))
                Izlez = Konv.ObjVoInt(cmdR.Item("Izlez"))
                del1 = Vlez - Izlez
                If del1 <= 0 Then GoTo 111
                If del1 >= 32000 Then GoTo 111
            End If
111:
            ' Each row is repeated brEtik times. If brEtik is 0 or less, no row adds a label, dw2
            ' stays -1 and nothing is printed.
            For dw1 = 1 To brEtik
                dw2 += 1
                ' The array grows by one slot per copy, and Preserve keeps the labels already
                ' filled.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(dw2)
                Else
                    ReDim Preserve KojTekstEtiketa(dw2)
                End If
                With KojTekstEtiketa(dw2)
                    ' A label copy always takes its code from the current row, so all brEtik
                    ' copies of a row are identical.
                    .bSif_art = (Konv.ObjVoStr(cmdR.Item("Sifra_Art"))).Trim
                    ' With SifArtKakoBarKod the stock code itself is encoded; otherwise the Nomen
                    ' column is used.
                    If SifArtKakoBarKod = DaNe.Da Then
                        .bSif_bar = .bSif_art
                    Else
                        .bSif_bar = (Konv.ObjVoStr(cmdR.Item("Nomen"))).Trim
                    End If
                    ' Names are upper-cased before they are stored on the label.
                    .bImeart = UCase(Konv.ObjVoStr(cmdR.Item("ImeArt"))).Trim
                    .bImeArt2 = UCase(Konv.ObjVoStr(cmdR.Item("ImeArt2"))).Trim
                    .bImaKomerc = Konv.ObjVoDouble(cmdR.Item("ImaKomerc"))
                    .bImaBroevi = Konv.ObjVoDouble(cmdR.Item("ImaBroevi"))
                    .bDDVProc = Konv.ObjVoDouble(cmdR.Item("ProcOsn"))
                    If PecCeni = DaNe.Da Then
                        If dKojaCena = KojaCena.Osnovna Then
                            .bCena = Konv.ObjVoDouble(cmdR.Item("Cena"))
                            If Konv.ObjVoStr(cmdR.Item("DanCena")) = "D" Then
                                ' A gross price is split back out. Cena 118.00 with ProcOsn 18
                                ' gives 118 / 1.18 = 100.00 without VAT and 118.00 with VAT.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("Cena")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("Cena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("Cena")), 2)
                                ' A net price is grossed up. Cena 100.00 with ProcOsn 18 gives
                                ' 100.00 without VAT and 118.00 with VAT.
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("Cena")) * (1 + .bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.DogCena Then
                            .bCena = Konv.ObjVoDouble(cmdR.Item("DogCena"))
                            ' KoiCena1 is "D" when the chosen price list is stored with VAT
                            ' included. The same rule repeats for each price column below.
                            If KoiCena1 = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("DogCena")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("DogCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("DogCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("DogCena")) * (1 + .bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.MalCena Then
                            .bCena = Konv.ObjVoDouble(cmdR.Item("MalCena"))
                            If KoiCena1 = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("MalCena")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("MalCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("MalCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("MalCena")) * (1 + .bDDVProc / 100), 2)
                            End If

                        ElseIf dKojaCena = KojaCena.GotCena Then
                            .bCena = Konv.ObjVoDouble(cmdR.Item("GotCena"))
                            If KoiCena1 = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("GotCena")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("GotCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("GotCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("GotCena")) * (1 + .bDDVProc / 100), 2)
                            End If
                        ElseIf dKojaCena = KojaCena.SpeCena Then
                            .bCena = Konv.ObjVoDouble(cmdR.Item("SpeCena"))
                            If KoiCena1 = "D" Then
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("SpeCena")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("SpeCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("SpeCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(cmdR.Item("SpeCena")) * (1 + .bDDVProc / 100), 2)
                            End If
                        End If
                        ' The package price is the gross unit price times ImaKomerc, for example
                        ' 2.50 * 12 = 30.00. It is rounded after multiplying, not per unit.
                        .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)
                        ' MalCena and DogCena are always shown gross, whatever price was chosen.
                        ' CelaCena2 tells whether MalCena is stored with VAT, and CelaCena1 does
                        ' the same for DogCena.
                        If CelaCena2 = "D" Then
                            .bMalCena = Math.Round(Konv.ObjVoDouble(cmdR.Item("MalCena")), 2)
                        Else
                            .bMalCena = Math.Round(Konv.ObjVoDouble(cmdR.Item("MalCena")) * (1 + .bDDVProc / 100), 2)
                        End If
                        If CelaCena1 = "D" Then
                            .bDogCena = Math.Round(Konv.ObjVoDouble(cmdR.Item("DogCena")), 2)
                        Else
                            .bDogCena = Math.Round(Konv.ObjVoDouble(cmdR.Item("DogCena")) * (1 + .bDDVProc / 100), 2)
                        End If

                    Else
                        ' When prices are not printed, only bCena is set here; the VAT-split
                        ' fields are not filled for this label.
                        .bCena = 0
                    End If
                    ' Cancelling jumps out of both loops at once, but the reader is still closed
                    ' and the labels built so far are still printed, because dw2 is already 0 or
                    ' more.
                    If bVoForm.SakaPrekin = True Then GoTo 100
                End With
            Next
        End While
100:
        ' Closed before printing so the shared connection is free again. This also runs on the
        ' cancel path.
        cmdR.Close()
        ' No matching rows, or brEtik of 0 or less, means nothing is printed.
        If dw2 < 0 Then Exit Sub

        PecatiOpst(1)

    End Sub

#End Region

#Region " Typedefs "

#End Region

#Region " Constants "
    ''' <summary>
    ''' 103 rows, indexed 0 to 102, and the first value of each row equals its own index, so keep a
    ''' row's position and its first value in step when editing. aStartA, aStartB and aStartC carry
    ''' on the same numbering with 103, 104 and 105.
    ''' </summary>
    Dim aSiteCode As Integer()() = New Integer(102)() _
    {New Integer(6) {0, 1, 2, 4, 2, 8, 2}, _
     New Integer(6) {1, 1, 2, 5, 2, 8, 2}, _
     New Integer(6) {2, 1, 2, 5, 2, 9, 2}, _
     New Integer(6) {3, 1, 1, 4, 1, 7, 2}, _
     New Integer(6) {4, 1, 1, 4, 1, 8, 2}, _
     New Integer(6) {5, 1, 1, 5, 1, 8, 2}, _
     New Integer(6) {6, 1, 1, 4, 2, 8, 1}, _
     New Integer(6) {7, 1, 1, 4, 2, 9, 1}, _
     New Integer(6) {8, 1, 1, 5, 2, 9, 1}, _
     New Integer(6) {9, 1, 2, 5, 1, 8, 1}, _
     New Integer(6) {10, 1, 2, 5, 1, 9, 1}, _
     New Integer(6) {11, 1, 2, 6, 1, 9, 1}, _
     New Integer(6) {12, 1, 1, 3, 2, 7, 3}, _
     New Integer(6) {13, 1, 1, 4, 2, 7, 3}, _
     New Integer(6) {14, 1, 1, 4, 2, 8, 3}, _
     New Integer(6) {15, 1, 1, 3, 3, 8, 2}, _
     New Integer(6) {16, 1, 1, 4, 3, 8, 2}, _
     New Integer(6) {17, 1, 1, 4, 3, 9, 2}, _
     New Integer(6) {18, 1, 2, 5, 3, 10, 1}, _
     New Integer(6) {19, 1, 2, 5, 1, 7, 3}, _
     New Integer(6) {20, 1, 2, 5, 1, 8, 3}, _
     New Integer(6) {21, 1, 2, 4, 3, 9, 1}, _
     New Integer(6) {22, 1, 2, 5, 3, 9, 1}, _
     New Integer(6) {23, 1, 3, 5, 2, 8, 3}, _
     New Integer(6) {24, 1, 3, 5, 1, 8, 2}, _
     New Integer(6) {25, 1, 3, 6, 1, 8, 2}, _
     New Integer(6) {26, 1, 3, 6, 1, 9, 2}, _
     New Integer(6) {27, 1, 3, 5, 2, 9, 1}, _
     New Integer(6) {28, 1, 3, 6, 2, 9, 1}, _
     New Integer(6) {29, 1, 3, 6, 2, 10, 1}, _
     New Integer(6) {30, 1, 2, 4, 2, 7, 2}, _
     New Integer(6) {31, 1, 2, 4, 2, 9, 2}, _
     New Integer(6) {32, 1, 2, 6, 2, 9, 2}, _
     New Integer(6) {33, 1, 1, 3, 1, 7, 2}, _
     New Integer(6) {34, 1, 1, 5, 1, 7, 2}, _
     New Integer(6) {35, 1, 1, 5, 1, 9, 2}, _
     New Integer(6) {36, 1, 1, 3, 2, 8, 1}, _
     New Integer(6) {37, 1, 1, 5, 2, 8, 1}, _
     New Integer(6) {38, 1, 1, 5, 2, 10, 1}, _
     New Integer(6) {39, 1, 2, 4, 1, 8, 1}, _
     New Integer(6) {40, 1, 2, 6, 1, 8, 1}, _
     New Integer(6) {41, 1, 2, 6, 1, 10, 1}, _
     New Integer(6) {42, 1, 1, 3, 2, 6, 3}, _
     New Integer(6) {43, 1, 1, 3, 2, 8, 3}, _
     New Integer(6) {44, 1, 1, 5, 2, 8, 3}, _
     New Integer(6) {45, 1, 1, 3, 3, 7, 2}, _
     New Integer(6) {46, 1, 1, 3, 3, 9, 2}, _
     New Integer(6) {47, 1, 1, 5, 3, 9, 2}, _
     New Integer(6) {48, 1, 3, 5, 3, 9, 2}, _
     New Integer(6) {49, 1, 2, 4, 1, 8, 3}, _
     New Integer(6) {50, 1, 2, 6, 1, 8, 3}, _
     New Integer(6) {51, 1, 2, 4, 3, 8, 1}, _
     New Integer(6) {52, 1, 2, 4, 3, 10, 1}, _
     New Integer(6) {53, 1, 2, 4, 3, 8, 3}, _
     New Integer(6) {54, 1, 3, 5, 1, 7, 2}, _
     New Integer(6) {55, 1, 3, 5, 1, 9, 2}, _
     New Integer(6) {56, 1, 3, 7, 1, 9, 2}, _
     New Integer(6) {57, 1, 3, 5, 2, 8, 1}, _
     New Integer(6) {58, 1, 3, 5, 2, 10, 1}, _
     New Integer(6) {59, 1, 3, 7, 2, 10, 1}, _
     New Integer(6) {60, 1, 3, 5, 4, 10, 1}, _
     New Integer(6) {61, 1, 2, 5, 1, 10, 1}, _
     New Integer(6) {62, 1, 4, 8, 1, 10, 1}, _
     New Integer(6) {63, 1, 1, 3, 1, 6, 2}, _
     New Integer(6) {64, 1, 1, 3, 1, 8, 2}, _
     New Integer(6) {65, 1, 1, 4, 1, 6, 2}, _
     New Integer(6) {66, 1, 1, 4, 1, 9, 2}, _
     New Integer(6) {67, 1, 1, 6, 1, 8, 2}, _
     New Integer(6) {68, 1, 1, 6, 1, 9, 2}, _
     New Integer(6) {69, 1, 1, 3, 2, 7, 1}, _
     New Integer(6) {70, 1, 1, 3, 2, 9, 1}, _
     New Integer(6) {71, 1, 1, 4, 2, 7, 1}, _
     New Integer(6) {72, 1, 1, 4, 2, 10, 1}, _
     New Integer(6) {73, 1, 1, 6, 2, 9, 1}, _
     New Integer(6) {74, 1, 1, 6, 2, 10, 1}, _
     New Integer(6) {75, 1, 2, 7, 1, 10, 1}, _
     New Integer(6) {76, 1, 2, 5, 1, 7, 1}, _
     New Integer(6) {77, 1, 4, 6, 3, 10, 1}, _
     New Integer(6) {78, 1, 2, 7, 1, 9, 1}, _
     New Integer(6) {79, 1, 1, 5, 4, 10, 1}, _
     New Integer(6) {80, 1, 1, 3, 1, 6, 4}, _
     New Integer(6) {81, 1, 1, 4, 1, 6, 4}, _
     New Integer(6) {82, 1, 1, 4, 1, 7, 4}, _
     New Integer(6) {83, 1, 1, 3, 4, 9, 1}, _
     New Integer(6) {84, 1, 1, 4, 4, 9, 1}, _
     New Integer(6) {85, 1, 1, 4, 4, 10, 1}, _
     New Integer(6) {86, 1, 4, 6, 1, 9, 1}, _
     New Integer(6) {87, 1, 4, 7, 1, 9, 1}, _
     New Integer(6) {88, 1, 4, 7, 1, 10, 1}, _
     New Integer(6) {89, 1, 2, 4, 2, 7, 4}, _
     New Integer(6) {90, 1, 2, 4, 4, 9, 2}, _
     New Integer(6) {91, 1, 4, 6, 2, 9, 2}, _
     New Integer(6) {92, 1, 1, 3, 1, 5, 4}, _
     New Integer(6) {93, 1, 1, 3, 1, 7, 4}, _
     New Integer(6) {94, 1, 1, 5, 1, 7, 4}, _
     New Integer(6) {95, 1, 1, 3, 4, 8, 1}, _
     New Integer(6) {96, 1, 1, 3, 4, 10, 1}, _
     New Integer(6) {97, 1, 4, 6, 1, 8, 1}, _
     New Integer(6) {98, 1, 4, 6, 1, 10, 1}, _
     New Integer(6) {99, 1, 1, 3, 3, 7, 4}, _
     New Integer(6) {100, 1, 1, 3, 4, 8, 3}, _
     New Integer(6) {101, 1, 3, 5, 1, 7, 4}, _
     New Integer(6) {102, 1, 4, 6, 1, 8, 3}}
    ''' <summary>
    ''' Ten patterns each, indexed by digit 0 to 9 and seven characters of 0 and 1; LeftHand_Odd,
    ''' LeftHand_Even and Right_Hand must keep the same count and width.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' One six-letter string of O and E per digit 0 to 9.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' Holds every character from code 32 (space) to 126 (~) in order, so a character's position
    ''' here is its code minus 32. Any character outside that range is not found.
    ''' </summary>
    Dim sKarakteri As String = " !" + Chr(34) + "#$%&" + Chr(39) + "()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
    ''' <summary>
    ''' 106 patterns, each exactly 11 characters of 0 and 1; the printing code relies on that fixed
    ''' width.
    ''' </summary>
    Dim Code_B() As String = {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", _
                              "10001001100", "10011001000", "10011000100", "10001100100", "11001001000", _
                              "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", _
                              "10111001100", "10011101100", "10011100110", "11001110010", "11001011100", _
                              "11001001110", "11011100100", "11001110100", "11101101110", "11101001100", _
                              "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", _
                              "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", _
                              "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", _
                              "11000101000", "11000100010", "10110111000", "10110001110", "10001101110", _
                              "10111011000", "10111000110", "10001110110", "11101110110", "11010001110", _
                              "11000101110", "11011101000", "11011100010", "11011101110", "11101011000", _
                              "11101000110", "11100010110", "11101101000", "11101100010", "11100011010", _
                              "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", _
                              "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", _
                              "10110000100", "10011010000", "10011000010", "10000110100", "10000110010", _
                              "11000010010", "11001010000", "11110111010", "11000010100", "10001111010", _
                              "10100111100", "10010111100", "10010011110", "10111100100", "10011110100", _
                              "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", _
                              "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", _
                              "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", _
                              "10111101110", "11101011110", "11110101110", "11010000100", "11010010000", _
                              "11010011100"}


    'Selektovana printer na makinata Ova se sostoi od
    'Ime_na_Printer$enter$Printer_fizik_port$ Kada ke se snimi etiketata toa treba ne samo ime na printer tuku do toj port
    Dim sPrinter As String = ""
#End Region

    Public bStampac As String

#Region " Variables "

    Dim TopMarg As Single = 0.0
    Dim LeftMarg As Single = 0.0

    Dim BrEtikHor As Int16 = 1
    Dim BrEtikVert As Int16 = 1

    Dim EtikHorOff As Single = 0.0
    Dim EtikVertOff As Single = 0.0

    Dim LogoPec As String = "N"
    Dim LogoX As Single = 0.0
    Dim LogoY As Single = 0.0
    Dim LogoSir As Single = 0.0
    Dim LogoVis As Single = 0.0

    Dim ImePec As String = "D"
    Dim ImeX As Single = 2.0
    Dim ImeY As Single = 2.0
    Dim ImeRectW As Single = 60.0
    Dim ImeRectH As Single = 10.0
    Dim ImeAlligneH As String = "L"
    Dim ImeGFont As Int16 = 12

    Dim CenaPec As String = "D"
    Dim CenaX As Single = 2.0
    Dim CenaY As Single = 10.0
    Dim CenaRectW As Single = 60.0
    Dim CenaRectH As Single = 20.0
    Dim CenaAlligneH As String = "R"
    Dim CenaGFont As Int16 = 24
    Dim CenaFormat As String = ""

    Dim DeklPec As String = "D"
    Dim DeklX As Single = 2.0
    Dim DeklY As Single = 10.0
    Dim DeklRectW As Single = 60.0
    Dim DeklRectH As Single = 15.0
    Dim DeklAlligneH As String = "L"
    Dim DeklGFont As Int16 = 7

    Dim SlTextPec As String = "N"
    Dim SlTextX As Single = 0.0
    Dim SlTextY As Single = 0.0
    Dim SlTextRectW As Single = 0.0
    Dim SlTextRectH As Single = 0.0
    Dim SlTextAlligneH As String = "L"
    Dim SlTextGFont As Int16 = 7

    Dim SifArtPec As String = "D"
    Dim SifArtX As Single = 50.0
    Dim SifArtY As Single = 22.0
    Dim SifArtFont As String = "Tahoma"
    Dim SifArtGFont As Int16 = 7

    Dim BarKodPec As String = "D"
    Dim BarKodX As Single = 5.0
    Dim BarKodY As Single = 17.0
    Dim BarKod1KarX As Single = 5.0
    Dim BarKod1KarY As Single = 17.0
    Dim GFontBarKod As Int16 = 18
    Dim SirinaBar As Single = 1.0
    Dim VisinaBar As Single = 20.0

    Dim BarKod13Pec As String = "D" ' N ne, B broj pod, V broj vrz, D dole vo desno
    Dim BarKod13X As Single = 5.0
    Dim BarKod13Y As Single = 17.0


    Dim Dekl2Pec As String = "D"
    Dim Dekl2X As Single = 2.0
    Dim Dekl2Y As Single = 10.0
    Dim Dekl2RectW As Single = 60.0
    Dim Dekl2RectH As Single = 15.0
    Dim Dekl2AlligneH As String = "L"
    Dim Dekl2GFont As Int16 = 7

    Dim PecZWOddelno As String = "N"

    Dim LokacXYX As Single = 0.0
    Dim LokacXYY As Single = 0.0

    Dim LokacZX As Single = 0.0
    Dim LokacZY As Single = 0.0

    Dim LokacWX As Single = 0.0
    Dim LokacWY As Single = 0.0

    Dim PravVisina As Single = 0.0
    Dim PravSirina As Single = 0.0

    Dim GFontLokacXY As Int16 = 40
    Dim GFontLokacZW As Int16 = 18

    Dim GoleminaPec As String = "N"
    Dim GoleminaX As Single = 2.0
    Dim GoleminaY As Single = 10.0
    Dim GoleminaRectW As Single = 60.0
    Dim GoleminaRectH As Single = 15.0
    Dim GoleminaAlligneH As String = "L"
    Dim GoleminaGFont As Int16 = 7

    Dim iBrEtikHor As Integer = 0

    Dim sSifOrgEd As String
    Dim sArtikalOd As String
    Dim sArtikalDo As String
    Dim sGrupa As String
    Dim sPodgrupa As String
    Dim sTrevozen As String
    Dim sLokacija As String
    Dim bPecIme As DaNe
    Dim sKoiArtikli As KojaZaliha
    Dim bPecBarKod As DaNe
    Dim iLMarg As Integer
    Dim sKojaEtiketa As String
    Dim dKojaCena As KojaCena
    Dim bBrEtikPoZaliha As DaNe
    Dim bPaperSizeX As Int16
    Dim bPaperSizeY As Int16
#End Region

#Region " Procedures "


#End Region


End Class
