' Builds three financial reports. Each one runs a stored procedure through a SqlCommand on the
' shared connection cn and hands that command to an IzvPreglFin form. Each method turns its string
' filters into parameters, sending DBNull.Value when a filter is empty. It also builds header text
' from the filters, adding looked-up names only when a Podigni call returns True. Each form then
' gets, in the same order, its title, output target, command, an optional report-specific call and
' Startuvaj, and it is shown only when the target is "E" or "G".
Imports System.Data.SqlClient

Partial Public Class IzvFin

    ''' <summary>
    ''' Cash report over a date range for the document type TipDok, optionally narrowed to the
    ''' single code TipDok3; SoStavki decides the flag passed to the form.
    ''' </summary>
    Public Shared Sub Gotovina(ByVal EkranPrinter As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
                               ByVal TipDok As String, ByVal TipDok3 As String, ByVal SoStavki As DaNe)
        Dim Cmd As New SqlCommand
        Dim Pom As String
        Dim repForma As IzvPreglFin

        Dim Tabela As String = "crGotovina"
        Dim SP As String = "sp_DnevenIzvestaj"
        Dim PP As String
        Dim Naslov As String = "IZVE[TAJ ZA GOTOVINA"
        Dim STav As String = "N"

        ' An empty TipDok ends the method before any command or form is created, after Msg.Por is
        ' called with the key "VnTipDok".
        If TipDok = "" Then
            Call Msg.Por("VnTipDok") : Exit Sub
        End If

        If SoStavki = DaNe.Da Then
            STav = "D"
        End If

        ' A date line is written when either bound is given, so both values go through
        ' Konv.DateTimeVoDat even if one of them is empty.
        If (DatDokOd <> "") Or (DatDokDo <> "") Then
            Pom = "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        End If

        If TipDok <> "" Then
            ' Only the header is cut to 120 characters: a 300-character TipDok shows its first 120
            ' here, while @Koi_MatDok still receives all 300.
            Pom += "Tip dok.: " & Left(TipDok, 120) + " " & vbCrLf
        End If

        If TipDok3 <> "" Then
            Dim BT As New BazaTipDok
            Dim Greska As Greski
            ' The code and its name are added to the header only if the lookup succeeds; the code
            ' is still sent as @Sifra_FinDok either way.
            If BT.Podigni(TipDok3, PodigniOpcii.Postoecki, Greska) = True Then
                Pom += "Tip dok.: " & TipDok3 + " " & BT.ImeDok
            End If
        End If

        With Cmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP

            .Parameters.Add(New SqlParameter("@Koi_MatDok", TipDok))
            If TipDok3 = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_FinDok", DBNull.Value))
            Else
                ' The conversion goes to Int16, so a code such as "40000" throws OverflowException
                ' and non-numeric text throws FormatException before any form is built.
                .Parameters.Add(New SqlParameter("@Sifra_FinDok", Convert.ToInt16(TipDok3)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' A non-empty date that cannot be parsed throws here, and the same holds for
                ' DatDokDo below.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If

        End With
        repForma = New IzvPreglFin(Tabela, SP, Naslov, Pom, PP)
        repForma.Text = Naslov
        repForma.OutPutNa = EkranPrinter
        repForma.PostTekRep(Cmd)
        ' STav is "D" only when SoStavki is DaNe.Da, and "N" otherwise.
        repForma.Gotovina(STav)
        repForma.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then repForma.Show()
    End Sub

    ''' <summary>
    ''' Sales-point card report. Of its filters, Obj, VIP and SifServ only become parameters and
    ''' never appear in the header text.
    ''' </summary>
    Public Shared Sub AnalProdMest(ByVal EkranPrinter As String, ByVal SifMest As String, ByVal Kom As String, ByVal Obj As String, _
                                   ByVal DatOd As String, ByVal DatDo As String, ByVal VIP As String, ByVal SifServ As String, _
                                   ByVal Tip As String, ByVal Pat As String, ByVal PrikBarKod As DaNe, ByVal PatOdDokPat As DaNe)
        Dim Cmd As New SqlCommand
        Dim Pom As String = ""
        Dim Pom1 As String = ""
        Dim repForma As IzvPreglFin
        Dim Greska As Greski

        Dim Tabela As String = "crAnalProdMest"
        Dim SP As String = "sp_AnalProdMest"
        Dim Naslov As String = "KARTICA NA PRODA@NI MESTA"
        Dim BK1 As String = "N"
        Dim BK2 As String = "N"

        ' BK2 is sent to the procedure as @PatOdDok, while BK1 further down goes only to the form.
        If PatOdDokPat = DaNe.Da Then
            BK2 = "D"
        End If

        If (DatOd <> "") Or (DatDo <> "") Then
            Pom = Pom & "dokumenti od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & vbCrLf
        End If

        If SifMest <> "" Then
            Dim BM As New BazaProdMest
            ' Only the code is added to the header, and only when the record is found; no name is
            ' read from BM.
            If BM.Podigni(SifMest, PodigniOpcii.Postoecki, Greska) = True Then
                Pom = Pom + SifMest + vbCrLf
            End If
        End If

        If Kom <> "" Then
            Dim BK As New BazaKomint
            If BK.Podigni(Kom, PodigniOpcii.Postoecki, Greska) = True Then
                Pom = Pom + Kom + " " + BK.ImeKup + vbCrLf
            End If
        End If

        If Tip <> "" Then
            Dim BT As New BazaTipProdMesto
            If BT.Podigni(Tip, PodigniOpcii.Postoecki, Greska) = True Then
                Pom = Pom + " " + BT.ImeTipProdM + vbCrLf
            End If
        End If

        ' Pom1 is the second header text passed to the form. It is assigned rather than appended,
        ' so it holds at most one traveller line.
        If Pat <> "" Then
            Dim BT As New BazaPatnici
            If BT.Podigni(Pat, PodigniOpcii.Postoecki, Greska) = True Then
                Pom1 = Pat + "  " + BT.Ime
            End If
        End If

        If PrikBarKod = DaNe.Da Then
            BK1 = "D"
        End If

        With Cmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP

            If SifMest = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Mest", DBNull.Value))
            Else
                ' Konv.ObjVoInt converts the numeric filters, whereas Kom, VIP and SifServ are
                ' sent as raw strings.
                .Parameters.Add(New SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMest)))
            End If
            If Kom = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
            End If
            If Obj = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(Obj)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            If VIP = "" Then
                .Parameters.Add(New SqlParameter("@VlIzlPros", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@VlIzlPros", VIP))
            End If
            If SifServ = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Ser", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Ser", SifServ))
            End If
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even for an empty Tip or Pat. Its
            ' result is discarded in favour of DBNull.Value in that case.
            .Parameters.Add(New SqlParameter("@Sif_TipProdM", IIf(Tip = "", DBNull.Value, Konv.ObjVoInt(Tip))))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@PatOdDok", BK2))
        End With

        ' Trim strips the leading space and the trailing vbCrLf. For example, if only the type
        ' lookup matched, the header " Name" plus vbCrLf becomes "Name".
        repForma = New IzvPreglFin(Tabela, SP, Naslov, Pom.Trim, Pom1.Trim)
        repForma.Text = Naslov
        repForma.OutPutNa = EkranPrinter
        repForma.PostTekRep(Cmd)
        ' BK1 is "D" when PrikBarKod is DaNe.Da; this flag reaches the form but not the stored
        ' procedure.
        repForma.PrProdMesta(BK1)
        repForma.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then repForma.Show()

    End Sub

    ''' <summary>
    ''' Prints one sales-point document, choosing among three report tables by reading the document
    ''' first when the firm setting asks for it.
    ''' </summary>
    Public Shared Sub PecDokProdMest(ByVal EkranPrinter As String, ByVal BrDok As String)
        Dim Cmd As New SqlCommand
        Dim Pom As String
        Dim repForma As IzvPreglFin

        Dim Tabela As String = "crPecDokProdMest"
        Dim SP As String = "sp_PodigniStaProdMest"
        Dim PP As String
        Dim Naslov As String = ""

        With Cmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            If BrDok = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrDok)))
            End If

            ' For GARMERO only, the procedure is run once here to read VlIzlPros. The form then
            ' receives the same command with the same parameters.
            If TekParam.FirmaRPT = "GARMERO" Then
                Dim VlIzlPros As String
                Dim dr As SqlDataReader
                dr = .ExecuteReader

                ' Every row is read and the last "V" or "I" value wins; any other value keeps the
                ' default table crPecDokProdMest.
                While dr.Read
                    VlIzlPros = Konv.ObjVoStr(dr("VlIzlPros"))

                    If VlIzlPros = "V" Then
                        Tabela = "crPecDokProdMestV"
                    ElseIf VlIzlPros = "I" Then
                        Tabela = "crPecDokProdMestI"
                    End If
                End While

                ' The reader is closed before the command goes to the form. An open reader would
                ' otherwise keep the same connection busy.
                dr.Close()
                dr = Nothing
            End If

        End With

        repForma = New IzvPreglFin(Tabela, SP, Naslov, Pom, PP)
        repForma.Text = Naslov
        repForma.OutPutNa = EkranPrinter
        repForma.PostTekRep(Cmd)
        repForma.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then repForma.Show()
    End Sub

End Class
