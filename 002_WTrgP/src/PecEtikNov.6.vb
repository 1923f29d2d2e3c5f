Imports System.Math
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.GC

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    Dim pd As New System.Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Each row starts with its own position, 0 to 102, so aSiteCode(n)(0) = n. Keep the rows in
    ''' order; a lookup by value relies on this.
    ''' </summary>
    Dim aSiteCode As Integer()() = {
        New Integer() {0, 1, 2, 4, 2, 8, 2},
        New Integer() {1, 1, 2, 5, 2, 8, 2},
        New Integer() {2, 1, 2, 5, 2, 9, 2},
        New Integer() {3, 1, 1, 4, 1, 7, 2},
        New Integer() {4, 1, 1, 4, 1, 8, 2},
        New Integer() {5, 1, 1, 5, 1, 8, 2},
        New Integer() {6, 1, 1, 4, 2, 8, 1},
        New Integer() {7, 1, 1, 4, 2, 9, 1},
        New Integer() {8, 1, 1, 5, 2, 9, 1},
        New Integer() {9, 1, 2, 5, 1, 8, 1},
        New Integer() {10, 1, 2, 5, 1, 9, 1},
        New Integer() {11, 1, 2, 6, 1, 9, 1},
        New Integer() {12, 1, 1, 3, 2, 7, 3},
        New Integer() {13, 1, 1, 4, 2, 7, 3},
        New Integer() {14, 1, 1, 4, 2, 8, 3},
        New Integer() {15, 1, 1, 3, 3, 8, 2},
        New Integer() {16, 1, 1, 4, 3, 8, 2},
        New Integer() {17, 1, 1, 4, 3, 9, 2},
        New Integer() {18, 1, 2, 5, 3, 10, 1},
        New Integer() {19, 1, 2, 5, 1, 7, 3},
        New Integer() {20, 1, 2, 5, 1, 8, 3},
        New Integer() {21, 1, 2, 4, 3, 9, 1},
        New Integer() {22, 1, 2, 5, 3, 9, 1},
        New Integer() {23, 1, 3, 5, 2, 8, 3},
        New Integer() {24, 1, 3, 5, 1, 8, 2},
        New Integer() {25, 1, 3, 6, 1, 8, 2},
        New Integer() {26, 1, 3, 6, 1, 9, 2},
        New Integer() {27, 1, 3, 5, 2, 9, 1},
        New Integer() {28, 1, 3, 6, 2, 9, 1},
        New Integer() {29, 1, 3, 6, 2, 10, 1},
        New Integer() {30, 1, 2, 4, 2, 7, 2},
        New Integer() {31, 1, 2, 4, 2, 9, 2},
        New Integer() {32, 1, 2, 6, 2, 9, 2},
        New Integer() {33, 1, 1, 3, 1, 7, 2},
        New Integer() {34, 1, 1, 5, 1, 7, 2},
        New Integer() {35, 1, 1, 5, 1, 9, 2},
        New Integer() {36, 1, 1, 3, 2, 8, 1},
        New Integer() {37, 1, 1, 5, 2, 8, 1},
        New Integer() {38, 1, 1, 5, 2, 10, 1},
        New Integer() {39, 1, 2, 4, 1, 8, 1},
        New Integer() {40, 1, 2, 6, 1, 8, 1},
        New Integer() {41, 1, 2, 6, 1, 10, 1},
        New Integer() {42, 1, 1, 3, 2, 6, 3},
        New Integer() {43, 1, 1, 3, 2, 8, 3},
        New Integer() {44, 1, 1, 5, 2, 8, 3},
        New Integer() {45, 1, 1, 3, 3, 7, 2},
        New Integer() {46, 1, 1, 3, 3, 9, 2},
        New Integer() {47, 1, 1, 5, 3, 9, 2},
        New Integer() {48, 1, 3, 5, 3, 9, 2},
        New Integer() {49, 1, 2, 4, 1, 8, 3},
        New Integer() {50, 1, 2, 6, 1, 8, 3},
        New Integer() {51, 1, 2, 4, 3, 8, 1},
        New Integer() {52, 1, 2, 4, 3, 10, 1},
        New Integer() {53, 1, 2, 4, 3, 8, 3},
        New Integer() {54, 1, 3, 5, 1, 7, 2},
        New Integer() {55, 1, 3, 5, 1, 9, 2},
        New Integer() {56, 1, 3, 7, 1, 9, 2},
        New Integer() {57, 1, 3, 5, 2, 8, 1},
        New Integer() {58, 1, 3, 5, 2, 10, 1},
        New Integer() {59, 1, 3, 7, 2, 10, 1},
        New Integer() {60, 1, 3, 5, 4, 10, 1},
        New Integer() {61, 1, 2, 5, 1, 10, 1},
        New Integer() {62, 1, 4, 8, 1, 10, 1},
        New Integer() {63, 1, 1, 3, 1, 6, 2},
        New Integer() {64, 1, 1, 3, 1, 8, 2},
        New Integer() {65, 1, 1, 4, 1, 6, 2},
        New Integer() {66, 1, 1, 4, 1, 9, 2},
        New Integer() {67, 1, 1, 6, 1, 8, 2},
        New Integer() {68, 1, 1, 6, 1, 9, 2},
        New Integer() {69, 1, 1, 3, 2, 7, 1},
        New Integer() {70, 1, 1, 3, 2, 9, 1},
        New Integer() {71, 1, 1, 4, 2, 7, 1},
        New Integer() {72, 1, 1, 4, 2, 10, 1},
        New Integer() {73, 1, 1, 6, 2, 9, 1},
        New Integer() {74, 1, 1, 6, 2, 10, 1},
        New Integer() {75, 1, 2, 7, 1, 10, 1},
        New Integer() {76, 1, 2, 5, 1, 7, 1},
        New Integer() {77, 1, 4, 6, 3, 10, 1},
        New Integer() {78, 1, 2, 7, 1, 9, 1},
        New Integer() {79, 1, 1, 5, 4, 10, 1},
        New Integer() {80, 1, 1, 3, 1, 6, 4},
        New Integer() {81, 1, 1, 4, 1, 6, 4},
        New Integer() {82, 1, 1, 4, 1, 7, 4},
        New Integer() {83, 1, 1, 3, 4, 9, 1},
        New Integer() {84, 1, 1, 4, 4, 9, 1},
        New Integer() {85, 1, 1, 4, 4, 10, 1},
        New Integer() {86, 1, 4, 6, 1, 9, 1},
        New Integer() {87, 1, 4, 7, 1, 9, 1},
        New Integer() {88, 1, 4, 7, 1, 10, 1},
        New Integer() {89, 1, 2, 4, 2, 7, 4},
        New Integer() {90, 1, 2, 4, 4, 9, 2},
        New Integer() {91, 1, 4, 6, 2, 9, 2},
        New Integer() {92, 1, 1, 3, 1, 5, 4},
        New Integer() {93, 1, 1, 3, 1, 7, 4},
        New Integer() {94, 1, 1, 5, 1, 7, 4},
        New Integer() {95, 1, 1, 3, 4, 8, 1},
        New Integer() {96, 1, 1, 3, 4, 10, 1},
        New Integer() {97, 1, 4, 6, 1, 8, 1},
        New Integer() {98, 1, 4, 6, 1, 10, 1},
        New Integer() {99, 1, 1, 3, 3, 7, 4},
        New Integer() {100, 1, 1, 3, 4, 8, 3},
        New Integer() {101, 1, 3, 5, 1, 7, 4},
        New Integer() {102, 1, 4, 6, 1, 8, 3}
    }

    ''' <summary>
    ''' This is every printable ASCII character from space to tilde, in code order. The doubled
    ''' quote is a single character in a VB literal, so the string has 95 characters. A character's
    ''' position equals its ASCII code minus 32; for example, "A" (65) sits at 33.
    ''' </summary>
    Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' There are 106 patterns, at positions 0 to 105, each exactly 11 characters long. This matches
    ''' the index range covered by aSiteCode together with aStartA, aStartB and aStartC.
    ''' </summary>
    Dim Code_B As String() = {
        "11011001100", "11001101100", "11001100110", "10010011000", "10010001100",
        "10001001100", "10011001000", "10011000100", "10001100100", "11001001000",
        "11001000100", "11000100100", "10110011100", "10011011100", "10011001110",
        "10111001100", "10011101100", "10011100110", "11001110010", "11001011100",
        "11001001110", "11011100100", "11001110100", "11101101110", "11101001100",
        "11100101100", "11100100110", "11101100100", "11100110100", "11100110010",
        "11011011000", "11011000110", "11000110110", "10100011000", "10001011000",
        "10001000110", "10110001000", "10001101000", "10001100010", "11010001000",
        "11000101000", "11000100010", "10110111000", "10110001110", "10001101110",
        "10111011000", "10111000110", "10001110110", "11101110110", "11010001110",
        "11000101110", "11011101000", "11011100010", "11011101110", "11101011000",
        "11101000110", "11100010110", "11101101000", "11101100010", "11100011010",
        "11101111010", "11001000010", "11110001010", "10100110000", "10100001100",
        "10010110000", "10010000110", "10000101100", "10000100110", "10110010000",
        "10110000100", "10011010000", "10011000010", "10000110100", "10000110010",
        "11000010010", "11001010000", "11110111010", "11000010100", "10001111010",
        "10100111100", "10010111100", "10010011110", "10111100100", "10011110100",
        "10011110010", "11110100100", "11110010100", "11110010010", "11011011110",
        "11011110110", "11110110110", "10101111000", "10100011110", "10001011110",
        "10111101000", "10111100010", "11110101000", "11110100010", "10111011110",
        "10111101110", "11101011110", "11110101110", "11010000100", "11010010000",
        "11010011100"
    }

    Dim sPrinter As String = "ETISYS EP-725"
    Dim TopMarg As Single = 0
    Dim BrEtikHor As Integer = 1
    Dim EtikHorOff As Single = 0
    Dim EtikRamka As String = "N"

    Dim LogoX As Single = 0

    Dim ImeX As Single = 5
    Dim ImeAlligneH As String = "L"

    Dim DenariX As Single = 5
    Dim DenariAlligneH As String = "R"
    Dim PariPrikDali As String = ""
    Dim PariX As Single = 200
    Dim PariAlligneH As String = "L"
    Dim ValutaX As Single = 200
    Dim ValutaAlligneH As String = "L"
    Dim CenaValuta As String = "den."

    Dim DeklX As Single = 5
    Dim DeklAlligneH As String = "L"

    Dim SifArtX As Single = 210

    Dim BarKodX As Single = 10
    Dim SirinaBar As Single = 1

    Dim StCenaX As Single = 2
    Dim StCenaAlligneH As String = "R"

    Dim FirmaX As Single = 5

    Dim TekstX As Single = 2
    Dim TekstAlligneH As String = "R"

    Dim PodgX As Single = 2
    Dim PodgAlligneH As String = "R"

    Dim Logo2X As Single = 0

    Dim Podelba3X As Single = 2
    Dim Podelba3AlligneH As String = "R"

    Dim Podelba4X As Single = 2
    Dim Podelba4AlligneH As String = "R"

    Dim RokSpecX As Single = 2
    Dim RokSpecAlligneH As String = "R"
    Dim RokSpecTekstPred As String = ""

    Dim SifKupX As Single = 2
    Dim SifKupAlligneH As String = "R"

    Dim BrDokPecX As Single = 10

    Dim LinKup1X As Single = 2
    Dim LinKup1AlligneH As String = "R"

    Dim LinKup2X As Single = 2
    Dim LinKup2AlligneH As String = "R"

    Dim LinKup3X As Single = 2
    Dim LinKup3AlligneH As String = "R"

    Dim LinKup4X As Single = 2
    Dim LinKup4AlligneH As String = "R"

    Dim LinKup5X As Single = 2
    Dim LinKup5AlligneH As String = "R"

    Dim LinFir1X As Single = 2
    Dim LinFir1AlligneH As String = "R"

    Dim LinFir2X As Single = 2
    Dim LinFir2AlligneH As String = "R"

    Dim LinFir3X As Single = 2
    Dim LinFir3AlligneH As String = "R"

    Dim LinFir4X As Single = 2
    Dim LinFir4AlligneH As String = "R"

    Dim LinFir5X As Single = 2
    Dim LinFir5AlligneH As String = "R"

    Dim NetoX As Single = 2
    Dim NetoAlligneH As String = "R"

    Dim BrutoX As Single = 2
    Dim BrutoAlligneH As String = "R"

    Dim BrKutijaX As Single = 2
    Dim BrKutijaAlligneH As String = "R"

    Dim EDenariX As Single = 5
    Dim EDenariAlligneH As String = "R"
    Dim EPariPrikDali As String = ""
    Dim EPariX As Single = 200
    Dim EPariAlligneH As String = "L"
    Dim EValutaX As Single = 200
    Dim EValutaAlligneH As String = "L"
    Dim ECenaValuta As String = "eur"

    Dim TezinaX As Single = 2
    Dim TezinaAlligneH As String = "R"


    ''' <summary>
    ''' Reads every line of one order and builds one entry in KojTekstEtiketa per physical label. It
    ''' then prints them, but only when at least one label was produced.
    ''' </summary>
    Public Sub New(ByVal VoForma As WTrgP.EkranOpst, ByVal OrgEd As String, ByVal SifraNar As String, _
    ByVal BrojNar As String, ByVal brEtik As Integer, ByVal KolicPoDok As WTrgP.DaNe, _
    ByVal KojaCena As WTrgP.KojaCena, ByVal ImeFajl As String, ByVal ImePrinter As String, _
    ByVal AltIme2 As String, ByVal wKurs As Decimal)
        MyBase.New()

        Dim wCommand As SqlClient.SqlCommand
        Dim Sql As String
        Dim citac As SqlClient.SqlDataReader
        Dim i As Integer
        Dim tr, KolUStek As Decimal
        Dim ZemiStr As String

        bImePret = TekParam.ImePret.Trim
        Sql = "sp_Pregled_Narac_Art"
        ZemiStr = TekParam.ZemiStr("PecAltIme")

        ' The document number is built before the inputs are checked, so it is set even when the
        ' constructor exits early. For example, OrgEd "1", SifraNar "20" and BrojNar "345" give
        ' "1-20/345".
        BrDokPecVrednost = ObjVoStr(OrgEd) + "-" + ObjVoStr(SifraNar) + "/" + ObjVoStr(BrojNar)

        bVoForm = VoForma
        Kurs = wKurs


        ' These early exits leave a constructed form with no query run and nothing printed. The
        ' caller still receives the instance.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If SifraNar = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojNar = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        bImeFajl = ImeFajl
        bImePrinter = ImePrinter
        bVoForm = VoForma

        wCommand = New SqlClient.SqlCommand

        ' ExecuteReader does not open the connection, so cn must already be open when this runs.
        With wCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = Sql
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", ObjVoInt(SifraNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            ' The from and to numbers are the same value, so the call asks for a single order.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", "R"))
            ' This parameter is added only for Krajna. For any other price choice it is left out,
            ' and the call then depends on the procedure treating it as optional.
            If KojaCena = WTrgP.KojaCena.Krajna Then
                .Parameters.Add(New SqlClient.SqlParameter("@DajTekCena", "D"))
            End If
            ' An empty alternate name is sent as DBNull rather than as an empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Alt_Ime2", IIf(AltIme2 = "", DBNull.Value, AltIme2)))
        End With

        citac = wCommand.ExecuteReader
        ' i holds the index of the last label filled. It stays -1 when the reader returns no rows
        ' or every row yields zero copies, and that value blocks printing below.
        i = -1
        While citac.Read
            ' Abs turns a negative quantity into a positive count, so a quantity of -3 still gives
            ' 3 labels.
            KolUStek = Abs(ObjVoDec(citac("Kolic")))
            ' Quantities below 1, including 0 and fractions such as 0.5, fall back to one label.
            ' Every row also gets just one label when quantity is not taken from the document.
            If KolUStek < 1 OrElse KolicPoDok = WTrgP.DaNe.Ne Then
                KolUStek = 1
            End If
            ' The copy count multiplies after the fallback. For example, a quantity of 3 with
            ' brEtik 2 gives 6 labels. A brEtik of 0 or less gives none for the row.
            KolUStek = KolUStek * brEtik
            ' The bounds are Decimal, so a fractional total is cut down: 2.5 runs tr = 1 and 2,
            ' giving 2 labels. The product is fractional only when the quantity is at least 1 and
            ' fractional.
            For tr = 1 To KolUStek
                i = i + 1
                ' The first allocation has nothing to keep. After that, Preserve grows the array
                ' by one slot per label and keeps the labels already filled.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(i)
                Else
                    ReDim Preserve KojTekstEtiketa(i)
                End If
                ' Every copy of the same order line re-reads the same reader row, so all copies of
                ' a line hold identical data.
                With KojTekstEtiketa(i)
                    .bSif_art = ObjVoStr(citac("Sifra_Art")).Trim
                    ' The barcode source depends on the company code. "TAC" always uses the
                    ' article code. "BIL" uses Nomen but falls back to the article code when Nomen
                    ' is blank. Any other company uses Nomen, even when it is blank.
                    If TekParam.KojaFirma = "TAC" Then
                        .bSif_bar = .bSif_art
                    ElseIf TekParam.KojaFirma = "BIL" Then
                        .bSif_bar = ObjVoStr(citac("Nomen")).Trim
                        If .bSif_bar = "" Then
                            .bSif_bar = .bSif_art
                        End If
                    Else
                        .bSif_bar = ObjVoStr(citac("Nomen")).Trim
                    End If

                    ' Both names are upper-cased before trimming, and the alternate names below
                    ' keep their original case.
                    .bImeart = UCase(ObjVoStr(citac("ImeArt"))).Trim
                    .bImeArt2 = UCase(ObjVoStr(citac("ImeArt2"))).Trim
                    .bDDVProc = ObjVoDouble(citac("POsn"))
                    .bDeklArt = ObjVoStr(citac("DeklArt")).Trim
                    .bImePodg = ObjVoStr(citac("Ime_Podg")).Trim
                    .bAltIme2 = ObjVoStr(citac("Alt_ime2")).Trim
                    .bIme_3 = ObjVoStr(citac("Ime_3")).Trim
                    .bIme_4 = ObjVoStr(citac("Ime_4")).Trim

                    ' For "3" and "4", one name is upper-cased into bTekst. "3/4" upper-cases both
                    ' names in place and leaves bTekst empty. "34" and "43" join the names in the
                    ' given order with two spaces. Any other setting leaves bTekst empty.
                    .bTekst = ""
                    If ZemiStr = "3" Then
                        .bTekst = UCase(.bIme_3)
                    ElseIf ZemiStr = "4" Then
                        .bTekst = UCase(.bIme_4)
                    ElseIf ZemiStr = "3/4" Then
                        .bIme_3 = UCase(.bIme_3)
                        .bIme_4 = UCase(.bIme_4)
                    ElseIf ZemiStr = "34" Then
                        .bTekst = UCase(.bIme_3 & Chr(32) & Chr(32) & .bIme_4)
                    ElseIf ZemiStr = "43" Then
                        .bTekst = UCase(.bIme_4 & Chr(32) & Chr(32) & .bIme_3)
                    End If

                    ' Krajna takes the current price, and otherwise the document price is used.
                    ' The "D" flag marks a price that already includes VAT, so VAT is removed from
                    ' it; otherwise VAT is added. With 18% VAT, a gross 118 gives 100.00 net, and
                    ' a net 100 gives 118.00 gross.
                    If KojaCena = WTrgP.KojaCena.Krajna Then
                        ' bCena keeps the raw price, unrounded and in whichever form the flag
                        ' says. The two derived prices are rounded separately to 2 decimals.
                        .bCena = ObjVoDouble(citac("CenaTekovna"))
                        If ObjVoStr(citac("DanCenatek")) = "D" Then
                            ' Because each price is rounded on its own, they may not convert back
                            ' exactly. At 18%, a gross 10 gives 10 / 1.18 = 8.4746, rounded to
                            ' 8.47, but 8.47 * 1.18 = 9.9946, which rounds to 9.99, not 10.00.
                            ' Math.Round on a Double rounds exact halves to even.
                            .bCenaBezDDV = Round(ObjVoDouble(citac("CenaTekovna")) / (1 + .bDDVProc / 100), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("CenaTekovna")), 2)
                        Else
                            .bCenaBezDDV = Round(ObjVoDouble(citac("CenaTekovna")), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("CenaTekovna")) * (1 + .bDDVProc / 100), 2)
                        End If
                    Else
                        .bCena = ObjVoDouble(citac("DokCena"))
                        If ObjVoStr(citac("DanDokCena")) = "D" Then
                            .bCenaBezDDV = Round(ObjVoDouble(citac("DokCena")) / (1 + .bDDVProc / 100), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("DokCena")), 2)
                        Else
                            .bCenaBezDDV = Round(ObjVoDouble(citac("DokCena")), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("DokCena")) * (1 + .bDDVProc / 100), 2)
                        End If
                    End If

                End With
                ' The stop request is checked after every single label, not after every order
                ' line. Jumping out leaves the labels already filled in place, and they are still
                ' printed below.
                If bVoForm.SakaPrekin Then
                    GoTo IzlezOdFunkcija
                End If
            Next
        End While
' Both the cancel path and the normal end of the rows arrive here, so the reader is closed on
' either route.
IzlezOdFunkcija:
        citac.Close()
        ' PecatiOpst runs only when at least one label exists. An order with no lines, or with no
        ' copies, ends here without printing and without a message.
        If i >= 0 Then
            PecatiOpst(1)
        End If
    End Sub

End Class
