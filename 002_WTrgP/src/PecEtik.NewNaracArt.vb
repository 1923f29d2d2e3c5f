Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    Dim bOffYPredCovecki As Integer = 2

    ''' <summary>
    ''' These fonts are created once per form and held for its whole lifetime.
    ''' These four fonts have fixed faces and sizes and do not come from configuration, unlike every
    ''' other font on the label. Changing their look means editing these lines.
    ''' Fonts are created once per form and shared by every label the form prints.
    ''' System.Drawing silently substitutes a default family when a named font such as "Arial
    ''' Narrow" is not installed, so labels still print but with different metrics.
    ''' These fonts are built once when the form is created and are shared by every label drawn by
    ''' this instance.
    ''' These fonts have fixed sizes and are not taken from the configuration. If Arial Narrow is
    ''' not installed, GDI+ substitutes a default family instead of failing, so text metrics change
    ''' without any error.
    ''' These four fonts are built with fixed sizes, and the last two also with a fixed family. The
    ''' label configuration does not reach them.
    ''' </summary>
    Dim fKirGol As New Font(TekProm.fontTek, 16.0F, FontStyle.Regular)
    ''' <summary>
    ''' Uses the same numeric font family as bImeFont, but at size 8.
    ''' </summary>
    Dim fLatMal As New Font(TekProm.fontTekNum, 8.0F, FontStyle.Regular)
    Dim fLatGol As New Font("Arial Narrow", 42.0F, FontStyle.Bold)
    Dim fLatMid As New Font("Arial Narrow", 21.0F, FontStyle.Bold)


    ''' <summary>
    ''' The whole job happens during construction. It checks the document key, reads the document's
    ''' articles, builds one KojTekstEtiketa entry per label and then prints. brEtik multiplies the
    ''' label count for each article, and PecCeni decides whether prices are filled in at all.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst,
                   ByVal OrgEd As String, ByVal SifraNar As String, ByVal BrojNar As String, ByVal LMarg As Integer,
                   ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, ByVal PecIme As DaNe,
                   ByVal PecBarKod As DaNe, ByVal KolicPoDok As DaNe, ByVal KojaCena As KojaCena)
        ' Field initializers, including every configuration read above, run right after this call
        ' and before the checks below.
        MyBase.New()

        bVoForm = VoForma
        ' The checks run in this order, so only the first missing value is reported. On any of
        ' them the constructor returns before the query and nothing is printed. The form object
        ' still exists, with all of its configuration already loaded.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        ElseIf SifraNar = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        ElseIf BrojNar = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        bKojaEtiketa = sKojaEtiketa
        bPecIme = PecIme
        bPecBarKod = PecBarKod

        iiiBrEtik = brEtik

        ' This local hides the field iBrojac declared with the other counters. It starts at -1 so
        ' the first label lands at index 0 after the increment. It stays -1 when the reader
        ' returns no rows, and the final check depends on that.
        Dim iBrojac As Integer = -1
        Dim cmK As New SqlCommand
        Dim Q As String = "sp_Pregled_Narac_Art"
        With cmK
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = Q
            .Parameters.Clear()

            ' The codes arrive as text and are converted here. The empty checks above keep blank
            ' values from reaching this point.
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Konv.ObjVoInt(SifraNar)))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            ' DBNull is passed for the remaining filters so they do not narrow the result.
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            ' The from and to numbers are the same, so the query covers exactly one document of
            ' the given type and unit.
            .Parameters.Add(New SqlParameter("@Broj_Nar_Od", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlParameter("@Broj_Nar_Do", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podred", "R"))

            ' @DajTekCena is sent only for final prices, and only that branch below reads
            ' CenaTekovna and DanCenatek. Other calls leave this parameter to the procedure's
            ' default.
            If KojaCena = KojaCena.Krajna Then
                .Parameters.Add(New SqlParameter("@DajTekCena", "D"))
            End If
        End With

        Dim BrKol As Decimal
        Dim vuln As Decimal
        Dim q_dr As SqlDataReader = Nothing
        ' cn must already be open, because ExecuteReader does not open the connection itself.
        q_dr = cmK.ExecuteReader

        bLMarg = LMarg
        Do While q_dr.Read
            ' Abs makes a negative quantity print as many labels as the same positive one. Any
            ' amount under 1, including 0, still yields one label before the multiplier is
            ' applied. When KolicPoDok is Ne the document quantity is ignored and each article
            ' gets exactly brEtik labels.
            BrKol = Math.Abs(Konv.ObjVoDec(q_dr("Kolic")))
            If BrKol < 1 OrElse KolicPoDok = DaNe.Ne Then BrKol = 1 'broj na etiketi
            'Za slucaj da se pecati razlicen broj na etiketi
            BrKol = BrKol * brEtik
            ' A Decimal loop from 1 stops once vuln passes BrKol, so a fractional count is cut
            ' down. For example, 3.7 units with brEtik = 1 give 3 labels, and 2.5 units with
            ' brEtik = 2 give 5. A brEtik of 0 makes BrKol 0, and that article gets no label.
            For vuln = 1 To BrKol
                iBrojac = iBrojac + 1                'broj etiketi
                ' The array grows by one element per label, so its upper bound always equals
                ' iBrojac. Entries filled on earlier passes keep their contents.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(iBrojac)
                Else
                    ReDim Preserve KojTekstEtiketa(iBrojac)
                End If
                ' Each entry describes one physical label. An article printed five times therefore
                ' appears five times with identical values.
                With KojTekstEtiketa(iBrojac)
                    .bSif_art = Konv.ObjVoStr(q_dr("Sifra_Art")).Trim
                    ' KojaFirma picks the barcode source. TAC always uses the article code. BIL
                    ' uses Nomen and falls back to the article code when Nomen is blank. Any other
                    ' value uses Nomen even when it is blank.
                    If KojaFirma = "TAC" Then
                        .bSif_bar = .bSif_art
                    ElseIf KojaFirma = "BIL" Then
                        .bSif_bar = Konv.ObjVoStr(q_dr("Nomen")).Trim
                        If .bSif_bar = "" Then .bSif_bar = .bSif_art
                    Else
                        .bSif_bar = Konv.ObjVoStr(q_dr("Nomen")).Trim
                    End If
                    .bImeart = UCase(Konv.ObjVoStr(q_dr("ImeArt"))).Trim
                    .bImeArt2 = UCase(Konv.ObjVoStr(q_dr("ImeArt2"))).Trim
                    .bImaKomerc = Konv.ObjVoDouble(q_dr("ImaKomerc"))
                    ' POsn is read as the VAT percentage and used in both directions below. A rate
                    ' of 0 leaves the prices with and without VAT equal.
                    .bDDVProc = Konv.ObjVoDouble(q_dr("POsn"))
                    If PecCeni = DaNe.Da Then
                        If KojaCena = KojaCena.Krajna Then
                            .bCena = Konv.ObjVoDouble(q_dr("CenaTekovna"))
                            If Konv.ObjVoStr(q_dr!DanCenatek) = "D" Then 'podredi se spored toa dali e vneseno ddv
                                ' DanCenatek "D" means the stored price already includes VAT, so
                                ' VAT is taken out. For example, 118 at 18% gives 118 / 1.18 =
                                ' 100.00 without VAT and 118.00 with it. Math.Round without a mode
                                ' rounds a midpoint to the even digit, so 0.125 becomes 0.12.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")), 2)
                            Else
                                ' Otherwise the price is taken as without VAT and VAT is added, so
                                ' 100 at 18% gives 118.00. The two figures are rounded separately,
                                ' so the price without VAT times (1 + rate) need not equal the
                                ' price with VAT to the cent.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")) * (1 + .bDDVProc / 100), 2)
                            End If
                        Else
                            .bCena = Konv.ObjVoDouble(q_dr("DokCena"))
                            If Konv.ObjVoStr(q_dr!DanDokCena) = "D" Then 'podredi se spored toa dali e vneseno ddv
                                ' Same rule as for the current price, applied to the document
                                ' price DokCena when a price kind other than the final one is
                                ' chosen.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")) * (1 + .bDDVProc / 100), 2)
                            End If
                        End If
                        ' This is computed from the VAT-inclusive price after that price has been
                        ' rounded, so it must stay after both branches. For example, 118.00 × 12 =
                        ' 1416.00.
                        .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)
                    Else
                        ' With prices switched off, only bCena is written here, as 0.
                        .bCena = 0
                    End If
                    ' This is checked once per label, so a cancel takes effect in the middle of an
                    ' article. The jump leaves both loops but still reaches the reader close.
                    ' Labels already collected are still printed, because iBrojac is then 0 or
                    ' more.
                    If bVoForm.SakaPrekin Then GoTo pecIzlokanje
                End With
            Next
        Loop

pecIzlokanje:
        ' The reader is closed before printing so the connection has no open reader while
        ' PecatiOpst runs. ADO.NET allows only one open reader per connection unless multiple
        ' active result sets are enabled.
        q_dr.Close()
        ' An empty document, or a cancel before the first label, prints nothing.
        If iBrojac >= 0 Then PecatiOpst(1)
    End Sub
End Class
