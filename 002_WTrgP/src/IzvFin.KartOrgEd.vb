' Produces the organisational-unit card report. It first requires a unit or a unit group, then
' builds a multi-line filter caption from the customer range, dates, unit and account. Next it
' runs the stored procedure sp_Kart_Oe on the shared connection and reads three opening balances
' from its output parameters, treating NULL as zero. The executed command, the caption and the
' balances then go to an IzvPreglFin viewer, which is started and shown only for screen-type
' output.
Imports System.Data.SqlClient

Partial Public Class IzvFin

#Region "Картица на организациона единица"
    ''' <summary>
    ''' EkranPrinter selects the output target. An empty string in any filter argument means no
    ''' filter and is sent to the procedure as NULL.
    ''' </summary>
    Public Shared Sub KartOrgEd(ByVal EkranPrinter As String, ByVal SifKomint As String, ByVal SifKomintDo As String, ByVal SifOrgEd As String, ByVal Konto As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal GSifOrgEd As String, ByVal VklPren As DaNe, ByVal PrikFakt As DaNe)
        Dim com As New SqlCommand
        ' These opening balances are read back from the procedure's output parameters and stay at
        ' zero when the procedure returns NULL.
        Dim PrethDolzi, PrethPobar, PrethFakturi As Decimal
        Dim Greska As Greski
        Dim TekstNaslov2 As String
        Dim OrgEdTekst As String
        Dim REPORT_NAME As String
        Dim STORKA As String
        Dim STORALIAS As String
        Dim VkluciPren As String
        Dim PrikzFakturi As String
        '###################################################################
        REPORT_NAME = "crKartOrgEd"
        STORKA = "sp_Kart_Oe"
        STORALIAS = "KARTICA NA ORGANIZACIONI EDINICI"
        '###################################################################

        TekstNaslov2 = ""
        OrgEdTekst = ""

        'VkluciPren-ako e vo pitanje reportot Kartica na vraboten
        VkluciPren = "D"
        PrikzFakturi = "N"

        'Vo samiot SP parametrite moraat da bidat vo ist redosled kako sto se naveduvaat
        If SifOrgEd = "" AndAlso GSifOrgEd = "" Then Msg.Por("VnOrgEd") : Return
        'Vo SP isto mora da bide vo redosled @Kto, @Datum_Dok_Od, @Datum_Dok_Do, @SifraKomint, @DevZnaki, @SemeSCena, @Sifra_OE, @Koi_OE
        '###################################################################
        'Site ostanati parametri pisuvaat posebno

        If PrikFakt = DaNe.Da Then PrikzFakturi = "D"
        ' Both statements after Then belong to the Ne branch. Any other value of VklPren keeps "D"
        ' and sets the second title line to "SO PRENOSNICI".
        If VklPren = DaNe.Ne Then VkluciPren = "N" : TekstNaslov2 = "BEZ PRENOSNICI" Else TekstNaslov2 = "SO PRENOSNICI"

        '###################################################################
        'Setiranje na tekst za naslov od report za vo prasanje
        '###################################################################
        If SifKomint <> "" OrElse SifKomintDo <> "" Then
            ' Both bounds are printed once either one is given, so SifKomint "100" with an empty
            ' SifKomintDo yields "komintent od 100 do " followed by a line break.
            OrgEdTekst = "komintent od " & SifKomint & " do " & SifKomintDo & vbNewLine
        End If

        If DatDokOd <> "" OrElse DatDokDo <> "" Then
            ' This line is appended after the customer line, and both dates pass through
            ' Konv.DateTimeVoDat even when only one of them was entered.
            OrgEdTekst = OrgEdTekst & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbNewLine
        End If

        ' In the caption a single unit wins over a group, but both codes are still passed to the
        ' procedure below. A failed lookup just leaves the unit line out, and Greska is not
        ' examined.
        If SifOrgEd <> "" Then
            Dim bo As New BazaOrgEd
            If bo.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                OrgEdTekst = OrgEdTekst & "Org.ed.: " & SifOrgEd & " " & bo.ImeOE & vbNewLine
            End If
        ElseIf GSifOrgEd <> "" Then
            Dim bgo As New BazaGrOrg
            If bgo.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                OrgEdTekst = OrgEdTekst & "Org.ed.: " & GSifOrgEd & " " & bgo.ImeGrOrg & vbNewLine
            End If
        End If

        If Konto <> "" Then
            Dim ba As New BazaAnal
            If ba.Podigni(Konto, PodigniOpcii.Postoecki, Greska) = True Then
                ' This is the last caption line, so no line break is appended.
                OrgEdTekst = OrgEdTekst & "Konto: " & Konto & " " & ba.ImeAnal
            End If
        End If

        ' The command runs on the shared connection cn with the long timeout from TekOpc.
        ' Parameters.Clear has nothing to remove, because com was just created.
        With com
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = STORKA

            .Parameters.Add(New SqlParameter("@VkluciPren", VkluciPren))

            ' Empty date text becomes SQL NULL. Non-empty text that Convert.ToDateTime cannot
            ' parse throws before the procedure runs.
            If DatDokOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            End If

            If DatDokDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            End If

            If Konto <> "" Then
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            Else
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            End If

            If SifKomint <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", SifKomint))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            End If

            If SifKomintDo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", SifKomintDo))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            End If

            If SifOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", SifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            End If

            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            End If

            ' The three balance parameters are output-only decimals with scale 2, and the initial
            ' 0 only fills the value until the procedure sets it.
            .Parameters.Add(New SqlParameter("@PrethDolzi", SqlDbType.Decimal))
            .Parameters("@PrethDolzi").Value = 0
            .Parameters("@PrethDolzi").Scale = 2
            .Parameters("@PrethDolzi").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@PrethPobar", SqlDbType.Decimal))
            .Parameters("@PrethPobar").Value = 0
            .Parameters("@PrethPobar").Scale = 2
            .Parameters("@PrethPobar").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@PrethFakturi", SqlDbType.Decimal))
            .Parameters("@PrethFakturi").Value = 0
            .Parameters("@PrethFakturi").Scale = 2
            .Parameters("@PrethFakturi").Direction = ParameterDirection.Output


            ' Output parameter values are filled only after this call, and any rows the procedure
            ' returns are not read here.
            .ExecuteNonQuery()

            ' A NULL balance is turned into 0 so the viewer always receives a number, and the same
            ' rule applies to the two balances below.
            If .Parameters("@PrethDolzi").Value Is DBNull.Value Then
                PrethDolzi = 0
            Else
                PrethDolzi = Convert.ToDecimal(.Parameters("@PrethDolzi").Value)
            End If

            If .Parameters("@PrethPobar").Value Is DBNull.Value Then
                PrethPobar = 0
            Else
                PrethPobar = Convert.ToDecimal(.Parameters("@PrethPobar").Value)
            End If

            If .Parameters("@PrethFakturi").Value Is DBNull.Value Then
                PrethFakturi = 0
            Else
                PrethFakturi = Convert.ToDecimal(.Parameters("@PrethFakturi").Value)
            End If

        End With

        '###################################################################
        'Kreiranje na objekt so IzvPregldin. Pri operacija 'Add new item' ako se koristat parametri za SP, se vnesuvaat: NazivReport, StoredProcedure, AliasZaStartuvanje , NaslovZaStartuvanje, Tabela.
        '###################################################################
        Dim Pregled = New IzvPreglFin(REPORT_NAME, STORKA, STORALIAS, OrgEdTekst, TekstNaslov2)

        're-setiranje na dodeluvanje na tekst bidejkji gore se super-konstruirani bez vnesuvanje na naslovot
        Pregled.Text = STORALIAS

        'Dodeluvanje na OutPutNa
        Pregled.OutPutNa = EkranPrinter
        ' The already executed command is handed to the viewer together with all its filter
        ' parameter values.
        Pregled.PostTekRep(com)

        ' This passes the three opening balances and the "D"/"N" invoice flag worked out above.
        Pregled.KarticaOrgEd(PrethDolzi, PrethPobar, PrethFakturi, PrikzFakturi)


        '###################################################################
        'Start preglednik
        '###################################################################
        Pregled.Startuvaj()
        ' Only "E" and "G" open the viewer window. Any other EkranPrinter value skips Show after
        ' Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Pregled.Show()
        End If
    End Sub
#End Region

End Class
