Option Strict Off
Option Explicit On 
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports System.Data.SqlTypes

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form


#Region "Declarations"

    ' gi dodadov falsnite potek
    Dim chafIG As Char
    Dim iKolkuKar As Integer ' kolku karakteri nosi kontrolata
    Dim iSum As Integer
    Dim iCheckSum As Integer
    Dim bFirstTime As Boolean ' na prva etiketa ja vadi firmata
    Dim bKoj As Boolean ' kontrolira dali e lager back-flush transakcija

    ' slobodni labeli
    ''' <summary>
    ''' Prefix_MK has no initializer, unlike Prefix_MKProiz and Prefix_MKZaSite, which are read from
    ''' configuration.
    ''' </summary>
    Dim Prefix_MK As String
    'slobodni etiketi
    ' konfigurabilni etiketi
    ''' <summary>
    ''' FontIznos128B and GFontIznos128B are not read from configuration; they stay Nothing and 0
    ''' until they are assigned.
    ''' </summary>
    Dim FontIznos128B As String
    Dim GFontIznos128B As Single

    Dim iKolkuCoveckiZnaci As Integer

    Dim KonfBarkod As BarkodKonfig  'celata konfiguracijata na barkodovite

    'Print data for Code 128 barcode
    'Internal variables for SetSetC attribute
    Dim SifkomponentaT As Integer       'Saved component weigth
    Dim SetSetCT As Boolean             'Toogle Set C option
    Dim SetSetBT As Boolean             'Toogle Set B option

    'Print data for Code 128 barcode
    Dim sSirinaElem As Single           'SirinaElem variable, defined as single
    Dim bBrojacElem As Integer          'How many elements this barcode has
    Dim bBrLin As Integer               'Syncronize barcode with the text lines
    Dim bPodelna As Single              'Print separation line
    Dim sQZ As String                   'Quite zone cofigured
    Dim iTMargin As Integer         'header top margin
    Dim iLMargin As Integer         'header left margin
    Dim sLPos As Single                 'Vertical left move of barcode
    Dim sTPos As Single                 'Horizontal top move of barcode
    Dim sImeArt As String               'Article name
    Dim sAltImeArt As String            'Alternative article name
    Dim sImeArt128BX As Integer         'articlename margin X point
    Dim sImeArt128BY As Integer         'articlename margin Y point
    Dim sImeAlt128BX As Integer         'alternative articlename margin X point
    Dim sImeAlt128BY As Integer         'alternative articlename margin Y point
    Dim sCena As String                 'Article price
    Dim sCena2 As String                'Article price
    Dim sCena3 As String                'Article price
    Dim sSpeCena As String                'Article price
    Dim sSifArtZnaci As String          'Article bar code numbers
    Dim sSifArtBarKod As String         'Article bar code
    Dim sPari As String                 'Pari string
    Dim sDenari As String               'Denari string
    Dim sKolic As String                'Kolic for cutting
    Dim sCombinBar As String            'Combination of barkod
    Dim sCode128_String128 As String    'Chars from the XML code table
    Dim sCode128_String As String       'String without the art.sifra
    Dim [cChar] As Char
    Dim iSifArt As Integer              'ASCII of Art.sifra
    Dim iASCI As Integer
    Dim ControlChar As String           'control code name
    Dim ControlDecimal As Integer       'control code value

    Dim sNslKomponenta As String        'Component to be printing
    Dim sBroj1 As String                'Temp. string
    Dim sBroj2 As String                'Temp. string
    Dim sBroj3 As String                'Temp. string
    Dim sBroj4 As String                'Temp. string
    Dim sBroj5 As String                'Temp. string
    Dim sBroj6 As String                'Temp. string
    Dim sBroj7 As String                'Temp. string
    Dim sSifArtForBarcode As String     'Article bar code
    Dim sCode128_TekstLinija As String  'Char translation to be printedd
    Dim iASCII_Comp_1 As Integer        'ASCII of 1st component
    Dim iASCII_Comp_2 As Integer        'ASCII of 2nd component
    Dim iASCII_Comp_3 As Integer        'ASCII of 3rd component
    Dim iASCII_Comp_4 As Integer        'ASCII of 4th component
    Dim iASCII_Comp_5 As Integer        'ASCII of 5th component
    Dim iASCII_Comp_6 As Integer        'ASCII of 6th componrnt
    Dim iASCII_Comp_7 As Integer        'ASCII of 7th component

    'Print data for Code 16k barcode
    Dim rb16R As Integer                'Number of rows that each bar has
    Dim rb16K As Integer                'Number of characters encoded in barcode
    Dim rb16RCount As Integer           'Counter
    Dim TotalCount16RB As Integer       'Total characters number
    Dim rb16P As Integer                'Number of elements in one row
    Dim rb16Q As Integer                'Number of elements in first row
    Dim ElementWidth As Integer         'Width of element
    Dim ElementHeight As Integer        'Heigth of element
    Dim SeparationHeight As Integer    'Height of separation line
    Dim SeparationLines As Integer     'Number of separation lines
    Dim sQZ16 As String                 'Quite zone
    Dim sTPos16 As Single               'Horizontal top move
    Dim sLPos16 As Single               'Vertical left move
    Dim ChRB16K() As String             'Which character goes on that position
    Dim TransformToCharB16 As String    'String without the weight of articles
    Dim CenaX() As String
    Dim ImeArtX() As String
    Dim DenX() As String
    Dim ParX() As String
    Dim SlTekst() As String
    Dim iImeKom As Integer
    Dim iSifKom As Integer
    Dim iSirImeKom2 As Integer
    '-------Printing classic bar codes on label
    'Sirina

    'Sirina

    Dim RB0V As Integer
    Dim RB0S As Integer
    Dim RB1V As Integer
    Dim RB1S As Integer
    Dim RB2V As Integer
    Dim RB2S As Integer
    Dim RB3V As Integer
    Dim RB3S As Integer
    Dim RB4V As Integer
    Dim RB4S As Integer
    Dim RB5V As Integer
    Dim RB5S As Integer
    Dim RB6V As Integer
    Dim RB6S As Integer
    Dim RB7V As Integer
    Dim RB7S As Integer
    '-----------------------------------------------------------
    ' Printing bar codes on label
    '-----------------------------------------------------------
    '----- Slobodni samolepliva
    Dim SBarKodX, bBrKodY As Integer

    Dim SRB0V As Integer
    Dim SRB0S As Integer
    Dim SRB1V As Integer
    Dim SRB1S As Integer
    Dim SRB2V As Integer
    Dim SRB2S As Integer
    Dim SRB3V As Integer
    Dim SRB3S As Integer
    Dim SRB4V As Integer
    Dim SRB4S As Integer
    Dim SRB5V As Integer
    Dim SRB5S As Integer
    Dim SRB6V As Integer
    Dim SRB6S As Integer
    Dim SRB7V As Integer
    Dim SRB7S As Integer

    Dim bBrojacEtikF As Integer

    Dim bBrojacEtikG As Integer
    Dim AImeArt As String
    Dim AImeArt2 As String
    Dim PecEtikLANRAVAN2OverLeg As String
#End Region

#Region "Barcode Arrays"
    Dim bForm As Form
    ' EAN13
    ''' <summary>
    ''' StartSegment and StopSegment have no initializer and are Nothing until they are assigned.
    ''' </summary>
    Dim StartSegment() As String
    Dim StopSegment() As String

    ' Code128
    '    A pattern consists of three bars and three spaces, a sequence of light and dark modules. Each of the 107 symbols
    '    (95 printable ASCII characters, 3 start characters, stop characters, and the quiet zone at the end) has a
    '    unique pattern. Common elements of all symbols are the quiet zone and the start/stop patterns.

    ' Code 16 K
    Dim TotalSegments As Integer
#End Region

    ''' <summary>
    ''' Loads every article that matches the filters through sp_Katart_Pregled and builds one
    ''' TekstEtiketa entry per requested copy. The first and second prices are computed with or
    ''' without VAT, and the labels are printed once at least one entry exists. sKojaEtiketa and
    ''' brEtik are stored before the query runs.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, _
                    ByVal brEtik As Integer, ByVal sKojaEtiketa As String, _
                    ByVal ArtOd As String, ByVal ArtDo As String, ByVal Komint As String, _
                    ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String, _
                    ByVal DatDodOd As String, ByVal DatDodDo As String, ByVal DatIzmOd As String, _
                    ByVal DatIzmDo As String, ByVal dKojaCena As KojaCena, ByVal dKojaCena2 As KojaCena)

        Dim sqlKomanda As String = "sp_Katart_Pregled"
        Dim RedNum As Integer
        Dim iEtik As Integer

        Dim TipCena As String
        Dim TipCena2 As String
        Dim TipCena3 As String
        Dim TipCena4 As String
        ' TipCena holds the "price includes tax" flag for MalCena (Cena2) and TipCena2 holds it
        ' for DogCena (Cena1). The same pairing is used for sKojaCena below.
        TipCena = TekParam.Cena2SoDanok.ToString.Trim
        TipCena2 = TekParam.Cena1SoDanok.ToString.Trim
        TipCena3 = TekParam.Cena2SoDanok.ToString.Trim
        TipCena4 = TekParam.Cena1SoDanok.ToString.Trim

        ' sKojaCena stays "N" when dKojaCena is none of the four known kinds. In that case the
        ' price block in the loop matches no branch, so bCena, bCenaBezDDV and bCenaSoDDV stay 0,
        ' and bCenaPak is 0 as well.
        Dim sKojaCena As String = "N"
        If dKojaCena = KojaCena.DogCena Then
            sKojaCena = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            sKojaCena = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            sKojaCena = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            sKojaCena = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        ' sKojaCena2 follows the same mapping for the second price and also defaults to "N".
        Dim sKojaCena2 As String = "N"
        If dKojaCena2 = KojaCena.DogCena Then
            sKojaCena2 = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena2 = KojaCena.MalCena Then
            sKojaCena2 = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena2 = KojaCena.GotCena Then
            sKojaCena2 = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            sKojaCena2 = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        ' The calling form is kept so that SakaPrekin can be polled inside the copy loop.
        bVoForm = VoForma
        bKojaEtiketa = sKojaEtiketa ' bice proslediveno da se koristi 1,2 ili 3 verzijata na etiketi ((ako konfigurablena ima bitri..
        iiiBrEtik = brEtik ' bice proslediveno koja konfiguracija  (ako konfiguraclna ima 3 etiketi.. za negtive...
        ' Connect

        Dim dr As SqlDataReader

        ' The command uses the shared connection modPrv.cn, which is not opened here.
        ' SqlCommand.ExecuteReader throws InvalidOperationException if that connection is not
        ' already open.
        Dim cm As New SqlCommand
        With cm
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlKomanda
            .Parameters.Clear()
            ' An empty filter string is sent as DBNull, so the procedure receives NULL for that
            ' parameter rather than an empty string. All eleven filters follow this pattern, and
            ' every parameter is always added, so the procedure always gets the full parameter
            ' list.
            If ArtOd <> "" Then
                .Parameters.Add(New SqlParameter("@Od", ArtOd))
            Else
                .Parameters.Add(New SqlParameter("@Od", DBNull.Value))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlParameter("@Do", ArtDo))
            Else
                .Parameters.Add(New SqlParameter("@Do", DBNull.Value))
            End If
            If Podg <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            End If
            If Gr <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            End If
            If Tarifa <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            End If
            ' Convert.ToDateTime parses using the current culture. Date text that does not parse
            ' throws a FormatException before the query is executed, so no rows are read and
            ' nothing is printed.
            If DatDodOd <> "" Then
                .Parameters.Add(New SqlParameter("@DatDodOd", Convert.ToDateTime(DatDodOd)))
            Else
                .Parameters.Add(New SqlParameter("@DatDodOd", DBNull.Value))
            End If
            If DatDodDo <> "" Then
                .Parameters.Add(New SqlParameter("@DatDodDo", Convert.ToDateTime(DatDodDo)))
            Else
                .Parameters.Add(New SqlParameter("@DatDodDo", DBNull.Value))
            End If
            If DatIzmOd <> "" Then
                .Parameters.Add(New SqlParameter("@DatIzmOd", Convert.ToDateTime(DatIzmOd)))
            Else
                .Parameters.Add(New SqlParameter("@DatIzmOd", DBNull.Value))
            End If
            If DatIzmDo <> "" Then
                .Parameters.Add(New SqlParameter("@DatIzmDo", Convert.ToDateTime(DatIzmDo)))
            Else
                .Parameters.Add(New SqlParameter("@DatIzmDo", DBNull.Value))
            End If
            If Komint <> "" Then
                .Parameters.Add(New SqlParameter("@Kto", Komint))
            Else
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            End If
            If Brand <> "" Then
                ' The brand code is converted to a 16-bit integer before it is sent, so it must be
                ' numeric and within the Int16 range.
                .Parameters.Add(New SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
            End If
            ' The ordering parameter is always fixed to "SIFRA"; callers cannot change it.
            .Parameters.Add(New SqlParameter("@Podred", "SIFRA"))
        End With
        ' While this reader is open, the shared connection is busy. It is closed only after every
        ' row has been read, just before printing starts.
        dr = cm.ExecuteReader
        bKojaEtiketa = sKojaEtiketa ' bice proslediveno da se koristi 1,2 ili 3 verzijata na etiketi ((ako konfiguraclna ima 3 etiketi.. za negtive...
        iiiBrEtik = brEtik ' bice proslediveno koja konfiguracija  (ako konfiguraclna ima 3 etiketi.. za negtive...
        ' -1 means no entry has been added yet. It stays -1 when the procedure returns no rows or
        ' when brEtik is below 1, and the guard before PecatiOpst relies on that.
        RedNum = -1
        ' Sifarart i 13 cifren broj
        While dr.Read  ' se otvra obvrska dodeka ima vo tabelata Katart
            ' Each article row is repeated iiiBrEtik times, one array entry per printed copy, and
            ' every copy holds identical values. For example, 3 articles with brEtik = 2 give
            ' entries 0 to 5, and RedNum ends at 5. If brEtik is 0 or negative, the loop body
            ' never runs, the array stays Nothing and RedNum stays -1.
            For iEtik = 1 To (iiiBrEtik)
                RedNum = RedNum + 1
                ' The array grows by exactly one element per copy, so its upper bound always
                ' equals RedNum. ReDim without Preserve is used only while the array is still
                ' Nothing, so entries that are already filled are never discarded.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(RedNum)
                Else
                    ReDim Preserve KojTekstEtiketa(RedNum)
                End If
                With KojTekstEtiketa(RedNum)
                    ' Codes and names are trimmed, and names are uppercased, once per copy. Every
                    ' copy of the same article therefore carries identical strings.
                    .bSif_art = Konv.ObjVoStr(dr("Sifra_Art")).Trim
                    .bSif_bar = Konv.ObjVoStr(dr("Nom")).Trim
                    .bImeart = UCase(Konv.ObjVoStr(dr("ImeArt"))).Trim
                    .bImeArt2 = UCase(Konv.ObjVoStr(dr("ImeArt2"))).Trim
                    ' bImaKomerc is the multiplier used for the pack price further down. When it
                    ' is 0, bCenaPak is 0.
                    .bImaKomerc = Konv.ObjVoDouble(dr("ImaKomerc"))
                    .bImaBroevi = Konv.ObjVoDouble(dr("ImaBroevi"))
                    .bDDVProc = Konv.ObjVoDouble(dr("ProcOsn"))
                    If dKojaCena = KojaCena.DogCena Then
                        .bCena = Konv.ObjVoDouble(dr("DogCena"))
                        If sKojaCena = "D" Then
                            ' If the stored price already includes VAT ("D"), the net price is
                            ' gross divided by (1 + rate/100). Otherwise the stored price is net
                            ' and the gross is net times the same factor. For example, at 18% a
                            ' stored 118.00 gives 100.00 net, and a stored 100.00 gives 118.00
                            ' gross. Each value is rounded to two decimals on its own, so net plus
                            ' VAT may differ from gross by 0.01.
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("DogCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("DogCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("DogCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.MalCena Then
                        .bCena = Konv.ObjVoDouble(dr("MalCena"))
                        If sKojaCena = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")), 2)

                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")) * (1 + (.bDDVProc / 100)), 2)

                        End If

                    ElseIf dKojaCena = KojaCena.GotCena Then
                        .bCena = Konv.ObjVoDouble(dr("GotCena"))
                        If sKojaCena = "D" Then
                            ' This line has no inner parentheses, but the result is the same as in
                            ' the other branches because division binds tighter than addition: 1 +
                            ' 18 / 100 is 1.18.
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("GotCena")) / (1 + .bDDVProc / 100), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("GotCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("GotCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("GotCena")) * (1 + .bDDVProc / 100), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.SpeCena Then
                        .bCena = Konv.ObjVoDouble(dr("SpeCena"))
                        If sKojaCena = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("SpeCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("SpeCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("SpeCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("SpeCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    End If
                    ' bCenaPak is the VAT-inclusive first price times bImaKomerc, rounded to two
                    ' decimals. For example, 118.00 times 6 gives 708.00. It is computed before
                    ' the second-price block below, which can overwrite bCenaBezDDV and
                    ' bCenaSoDDV. Because of that order, the pack price always comes from the
                    ' first selected price, and moving this line further down would change what it
                    ' is based on.
                    .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)
                    ' bMalCena and bDogCena always come out VAT-inclusive, whichever price was
                    ' selected for printing. The flag tested for MalCena is Cena2SoDanok, and the
                    ' one for DogCena is Cena1SoDanok. For example, a net MalCena of 100.00 at 5%
                    ' becomes 105.00.
                    If (TipCena = "D") Then
                        .bMalCena = Math.Round(Konv.ObjVoDouble(dr("MalCena")), 2)
                    Else
                        .bMalCena = Math.Round(Konv.ObjVoDouble(dr("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                    End If
                    If TipCena2 = "D" Then
                        .bDogCena = Math.Round(Konv.ObjVoDouble(dr("DogCena")), 2)
                    Else
                        .bDogCena = Math.Round(Konv.ObjVoDouble(dr("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                    End If
                    ' bCena2 is stored exactly as it is read, with no rounding and no VAT
                    ' conversion. When the second price is MalCena, this block also replaces
                    ' bCenaBezDDV and bCenaSoDDV with values taken from MalCena. The DogCena,
                    ' GotCena and SpeCena branches set only bCena2.
                    If dKojaCena2 = KojaCena.DogCena Then
                        .bCena2 = Konv.ObjVoDouble(dr("DogCena"))
                    ElseIf dKojaCena2 = KojaCena.MalCena Then
                        .bCena2 = Konv.ObjVoDouble(dr("MalCena"))
                        If sKojaCena2 = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")), 2)

                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena2 = KojaCena.GotCena Then
                        .bCena2 = Konv.ObjVoDouble(dr("GotCena"))
                    ElseIf dKojaCena2 = KojaCena.SpeCena Then
                        .bCena2 = Konv.ObjVoDouble(dr("SpeCena"))
                    End If
                End With
                ' Exit While leaves both the copy loop and the While loop, so no further rows are
                ' read once SakaPrekin turns true; the entries built so far are still printed.
                If bVoForm.SakaPrekin Then Exit While
            Next
        End While
        ' The reader is closed before PecatiOpst runs, so any use of the shared connection during
        ' printing does not collide with an open reader.
        dr.Close()

        ' Printing runs only when at least one entry exists. An empty result or a zero copy count
        ' closes the reader and prints nothing.
        If RedNum >= 0 Then PecatiOpst(1)
    End Sub

End Class
