' Loads the header and layout settings used to print one document: a single stored procedure call
' returns company details, footer texts, element positions, font descriptions and print options,
' and these are copied into NajdiPodZaDok's many ByRef arguments. Each font arrives as separate
' name, size and style columns and is turned into a Font object only after the reader is closed,
' with DajStyle mapping the style text to a FontStyle. Last, a customer-specific text may replace
' the second and third footer lines. The shared connection cn must already be open when
' NajdiPodZaDok is called.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Fills every ByRef output from the row returned for the given form type, organisational unit
    ''' and document code; wSifKup is used only for the optional customer-specific footer text at
    ''' the end.
    ''' </summary>
    Private Shared Sub NajdiPodZaDok(ByVal TipObr As String, ByVal Sifra_OE As Int32, ByVal Sifra_Dok As Int32, ByRef ImePret As String, ByRef Adresa As String,
                                     ByRef Mesto As String, ByRef Smetka As String, ByRef Banka As String, ByRef DDV As String, ByRef Telefon As String, ByRef EMail As String,
                                     ByRef TekstDolu1 As String, ByRef TekstDolu2 As String, ByRef TekstDolu3 As String, ByRef TekstDolu4 As String, ByRef TekstDolu5 As String,
                                     ByRef TekstDolu6 As String, ByRef FontImePret As Font, ByRef FontNsl As Font, ByRef FontEMail As Font, ByRef FontSlTekst As System.Drawing.Font,
                                     ByRef FontKomint As System.Drawing.Font, ByRef FontDospeva As System.Drawing.Font, ByRef FontDolu1 As System.Drawing.Font,
                                     ByRef FontDolu2 As System.Drawing.Font, ByRef KoordLogo As Koordinati, ByRef KoordKomint As Koordinati, ByRef KoordSlTekst As Koordinati,
                                     ByRef LogoID As Int32, ByRef LeftOff As String, ByRef PrikPakuv As String,
                                     ByRef PrikKomint As String, ByRef AltSifArt As String, ByRef AltImeArt As String, ByRef KasaIme As String, ByRef DecKolic As Int32,
                                     ByRef DecCena As Int32, ByRef TekstDolu7 As String, ByRef KoordDolu4 As Koordinati, ByRef KoordDolu5 As Koordinati, ByRef KoordDolu6 As Koordinati,
                                     ByRef KoordDolu7 As Koordinati, ByRef PatnikDaNe As String, ByRef PrikBarKod As String, ByRef VisMemoGore As Int32,
                                     ByRef VisMemoDolu As Int32, ByRef PrikVremePec As String, ByRef KoordDopTekst As Koordinati, ByRef SpecFormaTekst As String, ByRef Podr As String,
                                     ByRef PrikAltImeKup As String, ByRef VratiTipObr As String, ByRef PapSize As String, ByVal wSifKup As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim rs As SqlClient.SqlDataReader
        ' These locals start as Nothing, and VB string comparison treats Nothing as "", so if the
        ' procedure returns no row every font test below sees an empty description and no Font is
        ' built.
        Dim FontI_ImePret, FontI_Nsl, FontI_EMail, FontI_Komint, FontI_SlTekst, FontI_Dospeva, FontI_Dolu1 As String
        Dim FontI_Dolu2 As String
        Dim FontSi_ImePret, FontSi_Nsl, FontSi_EMail, FontSi_Komint, FontSi_SlTekst, FontSi_Dospeva, FontSi_Dolu1 As Int32
        Dim FontSi_Dolu2 As Int32
        Dim FontSt_ImePret, FontSt_Nsl, FontSt_EMail, FontSt_Komint, FontSt_SlTekst, FontSt_Dospeva, FontSt_Dolu1 As String
        Dim FontSt_Dolu2 As String
        Dim fStyle As FontStyle
        Dim SpecTextPoKom As Boolean = False
        Dim SpecText1 As String = ""
        Dim SpecText2 As String = ""

        ' The command runs on the shared connection cn, which is not opened here; ExecuteReader
        ' throws if it is closed.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_NajdiLogo"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@TipObr", TipObr))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_Dok))
            rs = .ExecuteReader()
        End With

        'Izgled od maticnoto zaglavje
        While rs.Read()
            ' Each row read overwrites all outputs, so with several rows the last one wins; with
            ' no rows the ByRef text and number outputs keep whatever the caller passed in.
            ImePret = ObjVoStr(rs("ImePret"))
            Adresa = ObjVoStr(rs("Adresa"))
            Mesto = ObjVoStr(rs("Mesto"))
            Smetka = ObjVoStr(rs("Ziro"))
            Banka = ObjVoStr(rs("Banka"))
            DDV = ObjVoStr(rs("DDVBroj"))
            Telefon = ObjVoStr(rs("Telefon"))
            EMail = ObjVoStr(rs("EMail"))
            LeftOff = ObjVoStr(rs("LeftOff"))
            TekstDolu1 = ObjVoStr(rs("TextDolu1"))
            TekstDolu2 = ObjVoStr(rs("TextDolu2"))
            TekstDolu3 = ObjVoStr(rs("TextDolu3"))
            SpecFormaTekst = ObjVoStr(rs("SpecFormaTekst"))
            TekstDolu4 = ObjVoStr(rs("TextDolu4"))
            TekstDolu5 = ObjVoStr(rs("TextDolu5"))
            TekstDolu6 = ObjVoStr(rs("TextDolu6"))
            TekstDolu7 = ObjVoStr(rs("TextDolu7"))

            'Tip obrasec ova se vraka za reportot AnalizaObraciPosVraboti
            'za da se znae dali dokumentot ke ima tret detail ili ne
            VratiTipObr = ObjVoStr(rs("TipObr"))

            ' Each Top column goes to Gore and each Left column to Levo; the komintent block, the
            ' free text and the logo also get a width and height from the row.
            KoordKomint.Gore = ObjVoInt(rs("TopKomint"))
            KoordKomint.Levo = ObjVoInt(rs("LeftKomint"))
            KoordKomint.Sirina = ObjVoInt(rs("SirinaKomint"))
            KoordKomint.Visina = ObjVoInt(rs("VisinaKomint"))

            KoordSlTekst.Gore = ObjVoInt(rs("TopSlTekst"))
            KoordSlTekst.Levo = ObjVoInt(rs("LeftSlTekst"))
            KoordSlTekst.Sirina = ObjVoInt(rs("SirinaSlTekst"))
            KoordSlTekst.Visina = ObjVoInt(rs("VisinaSlTekst"))

            KoordLogo.Gore = ObjVoInt(rs("TopLogo"))
            KoordLogo.Levo = ObjVoInt(rs("LeftLogo"))
            KoordLogo.Sirina = ObjVoInt(rs("SirinaLogo"))
            KoordLogo.Visina = ObjVoInt(rs("VisinaLogo"))

            KoordDolu4.Levo = ObjVoInt(rs("LeftDolu4"))
            KoordDolu4.Gore = ObjVoInt(rs("TopDolu4"))
            ' For the lower text blocks and the additional text only a position is stored; width
            ' and height are forced to 0 whatever the caller passed.
            KoordDolu4.Sirina = 0
            KoordDolu4.Visina = 0
            KoordDolu5.Levo = ObjVoInt(rs("LeftDolu5"))
            KoordDolu5.Gore = ObjVoInt(rs("TopDolu5"))
            KoordDolu5.Sirina = 0
            KoordDolu5.Visina = 0
            KoordDolu6.Levo = ObjVoInt(rs("LeftDolu6"))
            KoordDolu6.Gore = ObjVoInt(rs("TopDolu6"))
            KoordDolu6.Sirina = 0
            KoordDolu6.Visina = 0
            KoordDolu7.Levo = ObjVoInt(rs("LeftDolu7"))
            KoordDolu7.Gore = ObjVoInt(rs("TopDolu7"))
            KoordDolu7.Sirina = 0
            KoordDolu7.Visina = 0

            KoordDopTekst.Levo = ObjVoInt(rs("LeftDopTxt"))
            KoordDopTekst.Gore = ObjVoInt(rs("TopDopTxt"))
            KoordDopTekst.Sirina = 0
            KoordDopTekst.Visina = 0

            'Fontovi za logo
            FontI_ImePret = ObjVoStr(rs("FontI_ImePret"))
            ' Size is read as an integer, and 0 is treated below as not set, falling back to the
            ' default size.
            FontSi_ImePret = ObjVoInt(rs("FontSi_ImePret"))
            FontSt_ImePret = ObjVoStr(rs("FontSt_ImePret"))

            FontI_Nsl = ObjVoStr(rs("FontI_Nsl"))
            FontSi_Nsl = ObjVoInt(rs("FontSi_Nsl"))
            FontSt_Nsl = ObjVoStr(rs("FontSt_Nsl"))

            FontI_EMail = ObjVoStr(rs("FontI_EMail"))
            FontSi_EMail = ObjVoInt(rs("FontSi_EMail"))
            FontSt_EMail = ObjVoStr(rs("FontSt_EMail"))

            FontI_Komint = ObjVoStr(rs("FontI_Komint"))
            FontSi_Komint = ObjVoInt(rs("FontSi_Komint"))
            FontSt_Komint = ObjVoStr(rs("FontSt_Komint"))

            FontI_SlTekst = ObjVoStr(rs("FontI_SlTekst"))
            FontSi_SlTekst = ObjVoInt(rs("FontSi_SlTekst"))
            FontSt_SlTekst = ObjVoStr(rs("FontSt_SlTekst"))

            FontI_Dospeva = ObjVoStr(rs("FontI_Dospeva"))
            FontSi_Dospeva = ObjVoInt(rs("FontSi_Dospeva"))
            FontSt_Dospeva = ObjVoStr(rs("FontSt_Dospeva"))

            FontI_Dolu1 = ObjVoStr(rs("FontI_Dolu1"))
            FontSi_Dolu1 = ObjVoInt(rs("FontSi_Dolu1"))
            FontSt_Dolu1 = ObjVoStr(rs("FontSt_Dolu1"))

            FontI_Dolu2 = ObjVoStr(rs("FontI_Dolu2"))
            FontSi_Dolu2 = ObjVoInt(rs("FontSi_Dolu2"))
            FontSt_Dolu2 = ObjVoStr(rs("FontSt_Dolu2"))

            LogoID = ObjVoInt(rs("LogoID"))

            PrikPakuv = ObjVoStr(rs("PrikPakuv"))
            PrikKomint = ObjVoStr(rs("PrikKomint"))
            PrikBarKod = ObjVoStr(rs("PrikBarKod"))
            PrikVremePec = ObjVoStr(rs("PrikVremePec"))
            AltSifArt = ObjVoStr(rs("AltSifArt"))
            AltImeArt = ObjVoStr(rs("AltImeArt"))
            KasaIme = ObjVoStr(rs("Kasa"))
            DecKolic = ObjVoInt(rs("DecKolic"))
            DecCena = ObjVoInt(rs("DecCena"))
            PatnikDaNe = ObjVoStr(rs("PatnikDaNe"))
            VisMemoGore = ObjVoInt(rs("VisMemoGore"))
            VisMemoDolu = ObjVoInt(rs("VisMemoDolu"))
            ' Only this value is trimmed, so trailing padding from the database does not reach
            ' callers.
            Podr = ObjVoStr(rs("Podr")).Trim
            PrikAltImeKup = ObjVoStr(rs("PrikAltImeKup"))

            PapSize = ObjVoStr(rs("PaperSize"))
        End While
        ' The reader is closed before any further database work, since a connection can serve only
        ' one open reader at a time unless multiple active result sets are enabled.
        rs.Close()
        rs = Nothing

        'Kreiranje Font - Logo
        FontImePret = Nothing
        FontNsl = Nothing
        FontEMail = Nothing
        FontSlTekst = Nothing
        FontKomint = Nothing
        FontDospeva = Nothing
        FontDolu1 = Nothing
        FontDolu2 = Nothing


        ' All font outputs were reset to Nothing just above, so a font stays Nothing unless at
        ' least one of its name, size or style is set; missing parts fall back to defaults.
        ' Example: name "", size 10, style "Bold" gives a Font in TekProm.fontTek, size 10, bold.
        If FontI_ImePret <> "" Or FontSi_ImePret <> 0 Or FontSt_ImePret <> "" Then
            If FontI_ImePret = "" Then FontI_ImePret = TekProm.fontTek
            ' A size of 0 is replaced by the global default size converted to an integer.
            If FontSi_ImePret = 0 Then FontSi_ImePret = Convert.ToInt32(TekProm.fontGol)
            ' Style text that DajStyle does not recognise, including an empty style, yields
            ' Regular.
            fStyle = DajStyle(FontSt_ImePret)
            ' The integer size is widened to the Single em size that the Font constructor expects.
            FontImePret = New Font(FontI_ImePret, FontSi_ImePret, fStyle)
        End If

        ' The same pattern repeats for each font below: build only when something is set, fill a
        ' missing name or size with the defaults, then map the style.
        If FontI_Nsl <> "" Or FontSi_Nsl <> 0 Or FontSt_Nsl <> "" Then
            If FontI_Nsl = "" Then FontI_Nsl = TekProm.fontTek
            If FontSi_Nsl = 0 Then FontSi_Nsl = Convert.ToInt32(TekProm.fontGol)
            fStyle = DajStyle(FontSt_Nsl)
            FontNsl = New Font(FontI_Nsl, FontSi_Nsl, fStyle)
        End If

        If FontI_EMail <> "" Or FontSi_EMail <> 0 Or FontSt_EMail <> "" Then
            If FontI_EMail = "" Then FontI_EMail = TekProm.fontTek
            If FontSi_EMail = 0 Then FontSi_EMail = Convert.ToInt32(TekProm.fontGol)
            fStyle = DajStyle(FontSt_EMail)
            FontEMail = New Font(FontI_EMail, FontSi_EMail, fStyle)
        End If

        If FontI_Komint <> "" Or FontSi_Komint <> 0 Or FontSt_Komint <> "" Then
            If FontI_Komint = "" Then FontI_Komint = TekProm.fontTek
            If FontSi_Komint = 0 Then FontSi_Komint = Convert.ToInt32(TekProm.fontGol)
            fStyle = DajStyle(FontSt_Komint)
            FontKomint = New Font(FontI_Komint, FontSi_Komint, fStyle)
        End If

        If FontI_SlTekst <> "" Or FontSi_SlTekst <> 0 Or FontSt_SlTekst <> "" Then
            If FontI_SlTekst = "" Then FontI_SlTekst = TekProm.fontTek
            If FontSi_SlTekst = 0 Then FontSi_SlTekst = Convert.ToInt32(TekProm.fontGol)
            fStyle = DajStyle(FontSt_SlTekst)
            FontSlTekst = New Font(FontI_SlTekst, FontSi_SlTekst, fStyle)
        End If

        If FontI_Dospeva <> "" Or FontSi_Dospeva <> 0 Or FontSt_Dospeva <> "" Then
            If FontI_Dospeva = "" Then FontI_Dospeva = TekProm.fontTek
            If FontSi_Dospeva = 0 Then FontSi_Dospeva = Convert.ToInt32(TekProm.fontGol)
            fStyle = DajStyle(FontSt_Dospeva)
            FontDospeva = New Font(FontI_Dospeva, FontSi_Dospeva, fStyle)
        End If

        ' The two lower-text fonts are built the same way; there are no font settings for the
        ' third to seventh lower texts in this method.
        If FontI_Dolu1 <> "" Or FontSi_Dolu1 <> 0 Or FontSt_Dolu1 <> "" Then
            If FontI_Dolu1 = "" Then FontI_Dolu1 = TekProm.fontTek
            If FontSi_Dolu1 = 0 Then FontSi_Dolu1 = Convert.ToInt32(TekProm.fontGol)
            fStyle = DajStyle(FontSt_Dolu1)
            FontDolu1 = New Font(FontI_Dolu1, FontSi_Dolu1, fStyle)
        End If

        If FontI_Dolu2 <> "" Or FontSi_Dolu2 <> 0 Or FontSt_Dolu2 <> "" Then
            If FontI_Dolu2 = "" Then FontI_Dolu2 = TekProm.fontTek
            If FontSi_Dolu2 = 0 Then FontSi_Dolu2 = Convert.ToInt32(TekProm.fontGol)
            fStyle = DajStyle(FontSt_Dolu2)
            FontDolu2 = New Font(FontI_Dolu2, FontSi_Dolu2, fStyle)
        End If

        ' The customer-specific footer applies only when the global parameter is "D", a customer
        ' code was passed and the form type is "FA"; otherwise TekstDolu2 and TekstDolu3 keep the
        ' values read from the row.
        If TekParam.SpecTextPoKom = "D" Then
            If wSifKup <> "" Then
                If TipObr = "FA" Then
                    ' The lookup must both return True and set SpecTextPoKom to True before the
                    ' two footer lines are replaced; if either is False the values read from the
                    ' row stay.
                    If UnvMater.NajdiSpecTextPoKom(wSifKup, SpecTextPoKom, SpecText1, SpecText2) Then
                        If SpecTextPoKom Then
                            ' Both lines are replaced together, so an empty SpecText2 clears the
                            ' third footer line even when SpecText1 has text.
                            TekstDolu2 = SpecText1
                            TekstDolu3 = SpecText2
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps one style word from the database to a FontStyle; only a single style is possible, so
    ''' combined styles cannot be expressed through this function.
    ''' </summary>
    Private Shared Function DajStyle(ByVal OpisSt As String) As FontStyle
        Dim wStyle As FontStyle
        ' Lower-casing makes the match case-insensitive, so "Bold", "BOLD" and "bold" all give
        ' FontStyle.Bold.
        OpisSt = LCase(OpisSt)
        If OpisSt = "bold" Then
            wStyle = FontStyle.Bold
        ElseIf OpisSt = "italic" Then
            wStyle = FontStyle.Italic
        ElseIf OpisSt = "strikeout" Then
            wStyle = FontStyle.Strikeout
        ElseIf OpisSt = "underline" Then
            wStyle = FontStyle.Underline
        Else
            ' Any other text ends here as Regular, for example "" or a combined value such as
            ' "bold italic", since each comparison expects exactly one style word.
            wStyle = FontStyle.Regular
        End If
        Return wStyle
    End Function

End Class
