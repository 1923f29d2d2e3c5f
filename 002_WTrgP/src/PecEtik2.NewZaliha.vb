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
        bImeFajl = sKojaEtiketa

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
                brEtik = del1
            End If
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
111:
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
    ''' Ten patterns each, indexed by digit 0 to 9 and seven characters of 0 and 1; LeftHand_Odd,
    ''' LeftHand_Even and Right_Hand must keep the same count and width.
    ''' These are EAN-13 digit patterns, indexed by digit 0 to 9 and seven modules each. Right_Hand
    ''' is the bit complement of LeftHand_Odd, and LeftHand_Even is Right_Hand reversed.
    ''' EAN-13 digit patterns, indexed by digit 0 to 9, with 7 modules each. LeftHand_Odd and
    ''' LeftHand_Even are the two left-half sets, and Right_Hand is the right-half set.
    ''' Each of these tables has ten 7-character entries, one per index 0 to 9.
    ''' Each set has ten seven-module patterns indexed by digit 0 to 9. The left odd, left even and
    ''' right-hand sets are the three EAN-13 digit encodings.
    ''' LeftHand_Odd, LeftHand_Even and Right_Hand each hold ten seven-character patterns. Parity
    ''' holds ten six-letter strings, so all four must keep ten entries.
    ''' Seven modules per digit, indexed by the digit value. Digit 3 in the odd set is "0111101".
    ''' EAN-13 digit patterns, indexed by digit 0 to 9, seven modules each (1 = bar, 0 = space). The
    ''' odd-parity left-hand set is the EAN "L" code.
    ''' EAN-13 digit patterns, seven modules per digit, indexed by the digit. Right_Hand is the
    ''' bitwise inverse of LeftHand_Odd, and LeftHand_Even is Right_Hand reversed. For 0, "0001101"
    ''' inverts to "1110010", which reversed is "0100111".
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    ''' <summary>
    ''' Each even left-hand pattern is the right-hand pattern for the same digit read backwards. For
    ''' 0, "1110010" reversed is "0100111".
    ''' The even-parity left-hand set (the EAN "G" code) is the mirror image of Right_Hand for the
    ''' same digit.
    ''' </summary>
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    ''' <summary>
    ''' Each right-hand pattern is the bit-inverse of the odd left-hand pattern for the same digit,
    ''' "0001101" against "1110010" for 0. Both tables must be changed together.
    ''' Right-hand patterns (the EAN "R" code) are the bitwise complement of LeftHand_Odd for the
    ''' same digit.
    ''' </summary>
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' One six-letter string of O and E per digit 0 to 9.
    ''' Under EAN-13, the row picked by the first digit tells which of the six left-hand digits use
    ''' the odd (O) or even (E) table.
    ''' Indexed by the leading EAN-13 digit. Each letter says whether the matching one of the next
    ''' six digits uses the odd (O) or even (E) left set. For example, leading digit 1 gives
    ''' "OOEOEE".
    ''' Indexed by the first of the thirteen EAN-13 digits, which gets no bars of its own. Each letter
    ''' says whether the matching one of the six left-hand digits uses LeftHand_Odd (O) or
    ''' LeftHand_Even (E). For example, first digit 1 gives OOEOEE, so the third, fifth and sixth left
    ''' digits use the even set.
    ''' EAN-13 encodes the first digit only through which of the six left-hand digits use the odd
    ''' (O) or even (E) table. First digit 5 gives "OEEOOE", so the second digit uses the odd table
    ''' and the third the even table. First digit 0 uses the odd table for all six, which matches
    ''' EAN-8 and UPC-A style left halves.
    ''' Parity pattern for the six left-hand digits, indexed by the first EAN-13 digit, which has no
    ''' bars of its own. For example, a leading 0 uses "OOOOOO", so all six are odd.
    ''' Indexed by the first EAN-13 digit, which has no bars of its own but selects odd (O) or even
    ''' (E) patterns for the next six digits. Digit 0 gives all odd, the same layout as UPC-A.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}


    'Selektovana printer na makinata Ova se sostoi od
    'Ime_na_Printer$enter$Printer_fizik_port$ Kada ke se snimi etiketata toa treba ne samo ime na printer tuku do toj port
#End Region

    Public bStampac As String

#Region " Variables "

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
