' Three shared report launchers on IzvFin build caption texts from lookups of the selected
' document type, organisational unit or account. Each prepares a stored-procedure SqlCommand on
' the shared connection cn and hands it to a new IzvPreglFin form. ZbKasovPregl and AnalKasoviDok
' first run their procedure themselves to read one output value, a document number or a prior
' balance, and pass that value to the form together with the same command. PrAvtKont takes no
' filters and instead registers two subreport commands. Every method then calls Startuvaj and
' shows the form only when EkranPrinter is "E" or "G".
Imports System.Data.SqlClient

Partial Public Class IzvFin

    ''' <summary>
    ''' Builds the cash summary report. Blank string filters are sent to sp_Blagajnicki_Izvestaj as
    ''' DBNull, except DatNal, which is always converted and so must hold a parseable date.
    ''' </summary>
    Public Shared Sub ZbKasovPregl(ByVal EkranPrinter As String, ByVal SifNal As String, ByVal DatNal As String, ByVal PrikKomint As DaNe, ByVal BrNalog As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal Kto As String)
        Dim cm As New SqlCommand
        Dim cmKomint As New SqlCommand
        Dim frmIzv As IzvPreglFin
        Dim Rastojanie As String
        Dim TekstOE, BrojN As String
        Dim BTN As BazaTipNal
        Dim strNaslov As String
        Dim br As Greski
        Dim rpt As String = "crZbKasPregl"
        Dim sp1 As String = "sp_Blagajnicki_Izvestaj"

        strNaslov = "ZBIREN KASOV PREGLED"
        Rastojanie = ""
        TekstOE = ""
        BrojN = ""

        ' PrikKom is not declared in this method. It is changed only when display of parties is
        ' off; otherwise it keeps whatever value it already holds when it is later passed to
        ' BlagIzv.
        If PrikKomint = DaNe.Ne Then
            PrikKom = "N"
        End If

        BTN = New BazaTipNal
        ' Podigni returning True means the document type was found, and only then does its code
        ' and name start the first caption. For example, SifNal "3" with no date gives "3 <name>"
        ' plus a line break, and the trailing break is removed by Trim when the form is built.
        If BTN.Podigni(SifNal, PodigniOpcii.Postoecki, br) = True Then
            Rastojanie = SifNal + " " + BTN.ImeNal + vbNewLine
        End If
        If DatNal <> "" Then
            Rastojanie = Rastojanie + Konv.DateTimeVoDat(DatNal)
        End If

        If OrgEd <> "" Then
            Dim boe As BazaOrgEd
            boe = New BazaOrgEd()
            If boe.Podigni(OrgEd, PodigniOpcii.Postoecki, br) = True Then
                TekstOE = "Org. ed.: " + OrgEd + " " + boe.ImeOE
            End If
        End If

        ' This assigns rather than appends, so when both an organisational unit and a group are
        ' given, only the group text remains in the caption.
        If GOrgEd <> "" Then
            Dim bgoe As BazaGrOrg
            bgoe = New BazaGrOrg()
            If bgoe.Podigni(GOrgEd, PodigniOpcii.Postoecki, br) = True Then
                TekstOE = "Grupa na org. ed.: " + GOrgEd + " " + bgoe.ImeGrOrg
            End If
        End If

        ' The account line always starts with a line break. When no unit text came before it, the
        ' leading break is removed by the later TekstOE.Trim.
        If Kto <> "" Then
            Dim kt As BazaAnal = New BazaAnal()
            If kt.Podigni(Kto, PodigniOpcii.Postoecki, br) = True Then
                TekstOE = TekstOE + vbNewLine + Kto + " " + kt.ImeAnal
            End If
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp1

            ' Clearing first ensures each parameter name appears exactly once on the command.
            .Parameters.Clear()
            If SifNal <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(SifNal)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            End If
            If BrNalog <> "" Then
                .Parameters.Add(New SqlParameter("@Br_Nal_Prik", Konv.ObjVoInt(BrNalog)))
            Else
                .Parameters.Add(New SqlParameter("@Br_Nal_Prik", DBNull.Value))
            End If
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            End If
            If GOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_Oe", GOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Oe", DBNull.Value))
            End If
            ' Unlike the other filters there is no blank check here. Convert.ToDateTime throws
            ' FormatException for an empty string, so this call fails before the procedure runs.
            .Parameters.Add(New SqlParameter("@Datum_Nal", Convert.ToDateTime(DatNal)))
            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto_Anal", Kto))
            End If

            ' This output parameter carries back the document number that the procedure
            ' determines. Its value is read only after ExecuteNonQuery.
            .Parameters.Add(New SqlParameter("@Broj_Nalog", SqlDbType.Int))
            .Parameters.Item("@Broj_Nalog").Value = 0
            .Parameters.Item("@Broj_Nalog").Scale = 0
            .Parameters.Item("@Broj_Nalog").Direction = ParameterDirection.Output

            ' Runs the procedure once, on the already opened cn, solely to obtain the output
            ' number before the form is created.
            .ExecuteNonQuery()

            ' A NULL result becomes an empty string, so BlagIzv then receives "" instead of a
            ' number.
            If .Parameters.Item("@Broj_Nalog").Value Is System.DBNull.Value Then
                BrojN = ""
            Else
                BrojN = Konv.ObjVoStr(.Parameters.Item("@Broj_Nalog").Value)
            End If
        End With

        frmIzv = New IzvPreglFin(rpt, sp1, strNaslov, Rastojanie.Trim, TekstOE.Trim)
        frmIzv.Text = strNaslov
        frmIzv.OutPutNa = EkranPrinter
        ' The same command object, with all parameters still attached, is given to the form as its
        ' report source.
        frmIzv.PostTekRep(cm)
        ' BlagIzv receives a zero amount, the caller's raw SifNal and DatNal strings, the number
        ' returned by the procedure and the current PrikKom flag.
        frmIzv.BlagIzv(0D, SifNal, BrojN, DatNal, PrikKom, "")
        frmIzv.Startuvaj()
        ' For any other EkranPrinter value the form is started but not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If

    End Sub

    ''' <summary>
    ''' Builds the cash document analysis. Every filter is optional: each blank string is sent to
    ''' sp_AnalKasoviDok as DBNull, and two text captions describe the chosen filters.
    ''' </summary>
    Public Shared Sub AnalKasoviDok(ByVal EkranPrinter As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal SifNal As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Kto As String, ByVal Kasa As String, ByVal Podr As Podreduvanje, ByVal Grup As DaNe, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal OrgEd As String)
        Dim cm As New SqlCommand
        Dim grupa, Podred As String
        Dim frmIzv As IzvPreglFin
        Dim Rastojanie As String
        Dim BTN As BazaTipNal
        Dim strNaslov As String
        Dim br As Greski
        Dim PS As Decimal
        Dim sp1, AnTekst, rpt As String
        rpt = "crAnalKasovi"
        sp1 = "sp_AnalKasoviDok"

        strNaslov = "ZBIREN KASOV PREGLED"
        Rastojanie = ""
        AnTekst = ""

        ' The procedure and AnalKas both take single-letter flags: grupa is "D" when grouping is
        ' requested, otherwise "N".
        grupa = "N"
        Podred = "D"
        PS = 0
        If Grup = DaNe.Da Then
            grupa = "D"
        End If

        ' The ordering mode maps to "A" for account, "K" for party and "G" for cash desk. Any
        ' other Podreduvanje value leaves the default "D".
        If Podr = Podreduvanje.PoKonto Then
            Podred = "A"
        ElseIf Podr = Podreduvanje.PoKomintent Then
            Podred = "K"
        ElseIf Podr = Podreduvanje.PoKasa Then
            Podred = "G"
        End If

        BTN = New BazaTipNal
        If BTN.Podigni(SifNal, PodigniOpcii.Postoecki, br) = True Then
            Rastojanie = SifNal + " " + BTN.ImeNal + vbNewLine
        End If

        ' Each date range adds its own line. Only the start date is checked, so the end date is
        ' formatted whenever a start date is given.
        If DatNalOd <> "" Then
            Rastojanie = Rastojanie + "nalozi od " + Konv.DateTimeVoDat(DatNalOd) + " do " + Konv.DateTimeVoDat(DatNalDo) + vbNewLine
        End If

        If DatDokOd <> "" Then
            Rastojanie = Rastojanie + "dokumenti od " + Konv.DateTimeVoDat(DatDokOd) + " do " + Konv.DateTimeVoDat(DatDokDo) + vbNewLine
        End If

        ' A range line appears if either bound is set, and the missing side stays blank. For
        ' example, BrNalOd "5" with BrNalDo "" gives "od 5 do ".
        If BrNalOd <> "" Or BrNalDo <> "" Then
            Rastojanie = Rastojanie + "od " + BrNalOd + " do " + BrNalDo
        End If

        If Kasa <> "" Then
            AnTekst = "Grupa: " + Kasa + vbNewLine
        End If

        If KupOd <> "" Or KupDo <> "" Then
            AnTekst = AnTekst + "od " + KupOd + " do " + KupDo + vbNewLine
        End If


        ' This lookup has no blank check, unlike the others. The account code and name are
        ' appended only when Podigni reports success.
        Dim ce As BazaAnal = New BazaAnal()
        If ce.Podigni(Kto, PodigniOpcii.Postoecki, br) = True Then
            AnTekst = AnTekst + Kto + " " + ce.ImeAnal
        End If

        ' The organisational unit goes on its own line after the account text.
        If OrgEd <> "" Then
            Dim boe As BazaOrgEd
            boe = New BazaOrgEd()
            If boe.Podigni(OrgEd, PodigniOpcii.Postoecki, br) = True Then
                AnTekst = AnTekst + vbNewLine + OrgEd + " " + boe.ImeOE
            End If
        End If

        ' Dates go through Konv.ObjVoDate, numeric codes through Konv.ObjVoInt, and party, account
        ' and cash-desk codes are passed as plain strings.
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp1

            If SifNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(SifNal)))
            End If

            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@DatumNalOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@DatumNalOd", Konv.ObjVoDate(DatNalOd)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@DatumNalDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@DatumNalDo", Konv.ObjVoDate(DatNalDo)))
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_DokOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_DokOd", Konv.ObjVoDate(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_DokDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_DokDo", Konv.ObjVoDate(DatDokDo)))
            End If

            If BrNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_NalOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_NalOd", Konv.ObjVoInt(BrNalOd)))
            End If

            If BrNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_NalDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_NalDo", Konv.ObjVoInt(BrNalDo)))
            End If

            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_KupOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_KupOd", KupOd))
            End If

            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_KupDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_KupDo", KupDo))
            End If

            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto_Anal", Kto))
            End If

            If Kasa = "" Then
                .Parameters.Add(New SqlParameter("@KasaGrupa", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KasaGrupa", Kasa))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            .Parameters.Add(New SqlParameter("@Group", grupa))
            .Parameters.Add(New SqlParameter("@Podred", Podred))


            ' The output parameter returns the prior balance as a decimal with four digits after
            ' the point. It starts as DBNull.
            .Parameters.Add(New SqlParameter("@Preth_Sost", SqlDbType.Decimal))
            .Parameters.Item("@Preth_Sost").Value = System.DBNull.Value
            .Parameters.Item("@Preth_Sost").Scale = 4
            .Parameters.Item("@Preth_Sost").Direction = ParameterDirection.Output

            .ExecuteNonQuery()

            ' A NULL balance is treated as zero, so AnalKas always receives a number.
            If .Parameters.Item("@Preth_Sost").Value Is System.DBNull.Value Then
                PS = 0
            Else
                PS = Convert.ToDecimal(.Parameters.Item("@Preth_Sost").Value)
            End If

        End With


        frmIzv = New IzvPreglFin(rpt, sp1, strNaslov, Rastojanie.Trim, AnTekst.Trim)
        frmIzv.Text = strNaslov
        frmIzv.OutPutNa = EkranPrinter
        frmIzv.PostTekRep(cm)
        ' AnalKas gets the same grupa and Podred flags that were sent to the procedure, so the
        ' form and the data use one grouping and one ordering.
        frmIzv.AnalKas(grupa, PS, Podred)
        frmIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Opens the automatic posting overview. It uses one main procedure and two subreport
    ''' procedures, none of which takes parameters.
    ''' </summary>
    Public Shared Sub PrAvtKont(ByVal EkranPrinter As String)
        ' With As New, each of the three names gets its own new SqlCommand, so the main command
        ' and the two subreport commands are separate objects.
        Dim cm, cmSub1, cmSub2 As New SqlCommand
        Dim rpt, sp1, strNaslov, Rastojanie As String

        Dim frmIzv As IzvPreglFin

        rpt = "crPrAvtKont"
        sp1 = "sp_PregledAvtKont"
        strNaslov = "PREGLED NA AVTOMATSKO KONTIRAWE"
        Rastojanie = ""

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp1
        End With

        ' Rastojanie is empty here and is passed untrimmed, and there is no second caption.
        frmIzv = New IzvPreglFin(rpt, sp1, strNaslov, Rastojanie, "")

        frmIzv.Text = strNaslov
        frmIzv.OutPutNa = EkranPrinter
        ' The main command is registered before the subreport commands, following the same
        ' sequence as the other two methods.
        frmIzv.PostTekRep(cm)

        With cmSub1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PregledAvtKont_TipDok"
            .Parameters.Clear()
        End With
        ' Each subreport command is registered under the name of its own procedure.
        frmIzv.PostSubReport(cmSub1, "sp_PregledAvtKont_TipDok")

        With cmSub2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Pregled_GrOrg"
            .Parameters.Clear()
        End With
        frmIzv.PostSubReport(cmSub2, "sp_Pregled_GrOrg")

        ' Startuvaj comes only after all commands are registered. Showing the form again depends
        ' on EkranPrinter being "E" or "G".
        frmIzv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmIzv.Show()
        End If

    End Sub

End Class
