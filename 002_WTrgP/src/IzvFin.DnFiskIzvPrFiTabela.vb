' Builds three financial reports: the daily fiscal report book, the financial table and daily
' turnover. Each routine turns its string arguments into parameters for a stored procedure on the
' shared connection `cn`, sending an empty string as DBNull. It composes header and filter text,
' then passes the command to a new IzvPreglFin with PostTekRep and calls Startuvaj. The form is
' shown only when the output code is "E" or "G". DnFiskIzv alone runs its procedure first, to read
' output parameters, and also attaches a date-list subreport.
Imports System.Data.SqlClient
Imports WTrgP.Konv
Imports System.Windows.Forms
Imports System.math
Imports WTrgP.TipoviPodatoci

Partial Public Class IzvFin

    ''' <summary>
    ''' Needs either OrgEd or KoiOE. The report layout depends on whether both dates are given, and
    ''' the procedure's output values (EDB and the two other outputs) are read before the viewer is
    ''' built.
    ''' </summary>
    Public Shared Sub DnFiskIzv(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, _
                                ByVal DatDo As String, ByVal TipDok As String, ByVal TipNal As String, ByVal PoDatDok As DaNe, _
                                ByVal PecKorica As DaNe, ByVal KoiOE As String, ByVal wListaDok As String)
        Dim SelFormulaTxt As String
        Dim cmdTRep As New SqlCommand
        Dim cmdSubRep As New SqlCommand
        Dim Sqlkomanda As String
        Dim EDB As String
        Dim izlez As IzvPreglFin
        Dim ImePret, naslov As String
        Dim Pom As Greski
        Dim Por As String
        Dim PoSoDatDok As String
        Dim SMesto As String
        Dim anPecKor As String
        Dim DGE, DDE, DVE As String
        ' Default layout; it is replaced by the "_GenDat" layout only when both dates are present.
        Dim Spravka As String = "crDnFiskIzv"
        Sqlkomanda = "sp_Kniga_FiskIzv"
        naslov = "KNIGA NA DNEVNI FINANSISKI IZVE[TAI"
        Dim tmpZ As New Zemi

        ' The three DDV tariff settings are read from configuration as strings and handed
        ' unchanged to DFI further down.
        DGE = Konv.ObjVoStr(tmpZ.ZemiKonfig("DDVTar0"))
        DDE = Konv.ObjVoStr(tmpZ.ZemiKonfig("DDVTar1"))
        DVE = Konv.ObjVoStr(tmpZ.ZemiKonfig("DDVTar2"))

        ' Both flags default to "D" and switch to "F" or "N" only when the matching DaNe argument
        ' is Ne.
        PoSoDatDok = "D"
        anPecKor = "D"

        ' With neither a unit nor a group of units, a message is shown by key and the routine
        ' returns before any database work.
        If OrgEd = "" And KoiOE = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        Else
            ' The "_GenDat" layout goes with the subreport further down, which gets its date
            ' parameters only under this same both-dates condition.
            If DatOd <> "" And DatDo <> "" Then
                Spravka = "crDnFiskIzv_GenDat"
            End If
            If PoDatDok = DaNe.Ne Then
                PoSoDatDok = "F"
            End If
            If PecKorica = DaNe.Ne Then
                anPecKor = "N"
            End If
            ' A single unit takes priority over a group. If the lookup fails, ImePret is left
            ' unassigned and the header gets no name.
            If OrgEd <> "" Then
                Dim troe As New BazaOrgEd
                If troe.Podigni(OrgEd, PodigniOpcii.Postoecki, Pom) Then
                    ImePret = troe.ImeOE
                End If
            Else
                If KoiOE <> "" Then
                    Dim grtr As New BazaGrOrg
                    If grtr.Podigni(KoiOE, PodigniOpcii.Postoecki, Pom) Then
                        ImePret = grtr.ImeGrOrg
                    End If
                End If
            End If
        End If
        ' When only TipNal is given, the text starts with the two spaces of the nalog part,
        ' because concatenating onto an unassigned string treats it as empty.
        If TipDok <> "" Then SelFormulaTxt = "Tip na dok.: " & TipDok
        If TipNal <> "" Then SelFormulaTxt += "  Tip na nalog: " & TipNal

        ' ExecuteNonQuery runs directly on this command, so `cn` must already be open when this is
        ' called.
        With cmdTRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = Sqlkomanda
            ' Each optional filter follows the same rule: an empty string goes as DBNull,
            ' otherwise the value is converted to int or date.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            End If
            If Not KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", ObjVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", ObjVoDate(DatDo)))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", ObjVoInt(TipDok)))
            End If
            If TipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", ObjVoInt(TipNal)))
            End If
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoSoDatDok))

            ' The three text outputs are fixed-length char parameters (40, 20 and 20 characters)
            ' whose values are read back after execution.
            .Parameters.Add(New SqlParameter("@ImePret", SqlDbType.Char, 40))
            .Parameters("@ImePret").Value = ""
            .Parameters("@ImePret").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@SMesto", SqlDbType.Char, 20))
            .Parameters("@SMesto").Value = ""
            .Parameters("@Smesto").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@EDB", SqlDbType.Char, 20))
            .Parameters("@EDB").Value = ""
            .Parameters("@EDB").Direction = ParameterDirection.Output

            ' @ListTipDok is added only when a list is given, so otherwise the procedure receives
            ' no such argument at all.
            If Not wListaDok = "" Then
                .Parameters.Add(New SqlParameter("@ListTipDok", wListaDok))
            End If

            ' This call only retrieves the output parameters. The same command object, with all
            ' its parameters, is then passed to the viewer.
            .ExecuteNonQuery()
            Por = Konv.ObjVoStr(.Parameters("@ImePret").Value)
            SMesto = Konv.ObjVoStr(.Parameters("@SMesto").Value)
            EDB = Konv.ObjVoStr(.Parameters("@EDB").Value)
        End With

        izlez = New IzvPreglFin(Spravka, Sqlkomanda, naslov, ImePret, SelFormulaTxt)
        izlez.Text = naslov
        izlez.OutPutNa = EkranPrinter

        izlez.PostTekRep(cmdTRep)
        ' DFI receives the EDB returned by the procedure, the three configured tariffs and the
        ' cover flag ("D" or "N").
        izlez.DFI(EDB, DGE, DDE, DVE, anPecKor)

        With cmdSubRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_GenerirajNizaDatumi"
            .Parameters.Clear()
            ' With fewer than two dates, sp_GenerirajNizaDatumi is attached with no parameters.
            If DatOd <> "" And DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", ObjVoDate(DatOd)))
                .Parameters.Add(New SqlParameter("@Datum_Do", ObjVoDate(DatDo)))
            End If

        End With

        izlez.PostSubReport(cmdSubRep, "sp_GenerirajNizaDatumi")
        izlez.Startuvaj()
        ' For any other output code the form is never shown after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izlez.Show()

    End Sub

    ''' <summary>
    ''' Picks a layout and procedure from sKojIzv, PoKoloni, the firm code and the DaNe switches. It
    ''' builds header text from lookups and dates, then adds only the parameters that the chosen
    ''' procedure takes.
    ''' </summary>
    Public Shared Sub PrFiTabela(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, _
                             ByVal DatOd As String, ByVal DatDo As String, ByVal Konto As String, _
                             ByVal FiID As String, ByVal Naslov As String, _
                             ByVal PoKoloni As String, ByVal Minat As DaNe, ByVal Kumul As DaNe, _
                             ByVal PoMesec As DaNe, ByVal sKojIzv As String, ByVal PrethGod As String, _
                             ByVal PoPrethTekMes As DaNe, ByVal Divizija As String, ByVal DatOd2 As String, ByVal DatDo2 As String)
        Dim Tocno As Boolean = True
        Dim cmdTRep As New SqlCommand
        Dim Naziv_Sqlkomanda As String

        Dim SelFormulaTxt As String
        Dim izlez As IzvPreglFin
        Dim imePret As String, NaslovIzv As String
        Dim Pom As Greski
        Dim BrojMeseci As Integer
        Dim Spravka As String = "crPrFiTabela"
        Naziv_Sqlkomanda = "sp_OdFiTabela"
        NaslovIzv = Naslov
        imePret = ""
        SelFormulaTxt = ""
        Dim SoMinat, SoKum As String
        SoMinat = "D"
        SoKum = "D"
        Dim PoMes As String
        PoMes = "N"
        Dim kojOrg As String
        ' Trimmed firm code, compared with "TX" to choose the special period layout.
        kojOrg = TekParam.KojaFirma.Trim
        Dim Orient As String
        Orient = "P"
        Dim DivOd As String
        DivOd = TekParam.DivizSpec
        ' A division setting of "T" is sent to the procedure as "D".
        If DivOd = "T" Then DivOd = "D"
        ' Inclusive count of calendar months: 15/01 to 20/06 gives DateDiff 5, plus 1, so 6. If
        ' either date is not a valid date, the count stays 0 and portrait is kept.
        If IsDate(DatOd) = Tocno And IsDate(DatDo) = Tocno Then BrojMeseci = Konv.ObjVoInt(DateDiff(DateInterval.Month, CDate(DatOd), CDate(DatDo))) + 1
        ' For non-period reports, "O" selects the cross table by unit and "G" by unit group. Any
        ' other value keeps crPrFiTabela and sp_OdFiTabela.
        If sKojIzv <> "PER" Then
            If PoKoloni = "O" Then
                Spravka = "crPrFiTabelaCross"
                Naziv_Sqlkomanda = "sp_OdFiTabelaPoOrgEd"
            Else
                If PoKoloni = "G" Then
                    Spravka = "crPrFiTabelaCrossGOE"
                    Naziv_Sqlkomanda = "sp_OdFiTabelaPoGrOrg"
                End If
            End If
        Else
            ' This exact condition is repeated where the flag parameters are added, and the two
            ' must stay in step because the TX procedure gets none of those flags.
            If kojOrg = "TX" And Minat = DaNe.Da And Kumul = DaNe.Da And PoMesec = DaNe.Ne Then
                Spravka = "crPrFiTabTX"
                Naziv_Sqlkomanda = "sp_OdFiTabelaPoPerTX"
                Orient = "L"
            Else
                Spravka = "crPrFiTabelaPer"
                Naziv_Sqlkomanda = "sp_OdFiTabelaPoPer"
            End If

            ' The past-period and cumulative flags apply only to period reports. PoMes is "N", "D"
            ' for by-month, or "P" when previous/current month wins.
            If Minat = DaNe.Ne Then SoMinat = "N"
            If Kumul = DaNe.Ne Then SoKum = "N"
            If PoMesec = DaNe.Da Then
                PoMes = "D"
                ' By-month with more than five months switches to landscape, for example 6 months
                ' from the trace above. A later "P" does not undo this.
                If BrojMeseci > 5 Then Orient = "L"
            End If
            If PoPrethTekMes = DaNe.Da Then
                PoMes = "P"
            End If

        End If

        ' If both a unit and a unit group are given, the group line replaces the unit line rather
        ' than being added to it.
        If OrgEd <> "" Then
            Dim pp As New BazaOrgEd
            If pp.Podigni(OrgEd, PodigniOpcii.Postoecki, Pom) Then
                imePret = "Org. ed.: " & OrgEd & " " & pp.ImeOE & vbCrLf
            End If
        End If

        If GOrgEd <> "" Then
            Dim pp As New BazaGrOrg
            If pp.Podigni(GOrgEd, PodigniOpcii.Postoecki, Pom) Then
                imePret = "Grupa na org. ed.: " & GOrgEd & " " & pp.ImeGrOrg & vbCrLf
            End If
        End If
        If Not (DatOd = "") And Not (DatDo = "") And sKojIzv = "PER" And PoKoloni = "S" Then
            imePret = imePret & "od " & Format(CDate(DatOd), "dd/MM/yyyy") & " do " & Format(CDate(DatDo), "dd/MM/yyyy")
        End If
        If Konto <> "" Then
            Dim pp As New BazaAnal
            If pp.Podigni(Konto, PodigniOpcii.Postoecki, Pom) Then
                SelFormulaTxt = "Konto: " & Konto & " " & pp.ImeAnal
            End If
        End If
        If Divizija <> "" Then
            Dim pp As New BazaDivizii
            If pp.Podigni(Divizija, PodigniOpcii.Postoecki, Pom) Then
                ' The division goes on a new line. When no account was found, SelFormulaTxt
                ' therefore starts with a line break.
                SelFormulaTxt &= vbCrLf & Divizija & " " & pp.Ime
            End If
        End If
        ' The two-period procedure replaces whatever the period branch chose, but the layout
        ' chosen there is kept. DatOd2 and DatDo2 go through CDate here, so they must be valid
        ' dates.
        If sKojIzv = "PER" And PoKoloni = "S" Then
            Naziv_Sqlkomanda = "sp_OdFiTabelaOdDvaPer"
            imePret = imePret & "Period 1:" & Format(CDate(DatOd), "dd/MM/yyyy") & " do " & Format(CDate(DatDo), "dd/MM/yyyy")
            imePret = imePret & vbCrLf & "Period 2:" & Format(CDate(DatOd2), "dd/MM/yyyy") & " do " & Format(CDate(DatDo2), "dd/MM/yyyy")
        ElseIf Not (DatOd = "") And Not (DatDo = "") Then
            ' In every other case, when both are given, DatOd and DatDo go through CDate and must be valid dates.
            imePret = imePret & "od " & Format(CDate(DatOd), "dd/MM/yyyy") & " do " & Format(CDate(DatDo), "dd/MM/yyyy")
        End If

        With cmdTRep
            .Connection = cn
            ' This command uses the large timeout, unlike the other reports, which use TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = Naziv_Sqlkomanda
            ' FiID is always converted and sent, whatever the layout.
            .Parameters.Add(New SqlParameter("@FiID", ObjVoInt(FiID)))
            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Za_GrOrgEd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Za_GrOrgEd", GOrgEd))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Konto_Raspr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Konto_Raspr", Konto))
            End If
            ' Outside period mode, @Za_OrgEd is sent only for PoKoloni "X". The cross layouts by
            ' unit or group do not receive it.
            If sKojIzv <> "PER" Then
                If PoKoloni = "X" Then
                    If OrgEd = "" Then
                        .Parameters.Add(New SqlParameter("@Za_OrgEd", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Za_OrgEd", Konv.ObjVoInt(OrgEd)))
                    End If

                End If
            Else
                If OrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Za_OrgEd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Za_OrgEd", Konv.ObjVoInt(OrgEd)))
                End If
                If Not (kojOrg = "TX" And Minat = DaNe.Da And Kumul = DaNe.Da And PoMesec = DaNe.Ne) Then
                    .Parameters.Add(New SqlParameter("@Po_Meseci", PoMes))
                    .Parameters.Add(New SqlParameter("@So_MinatPer", SoMinat))
                    .Parameters.Add(New SqlParameter("@So_Kumul", SoKum))
                End If
            End If
            .Parameters.Add(New SqlParameter("@DivizijaOd", DivOd))
            ' The division filter is sent only for sKojIzv "P" with "X", not for "PER".
            If sKojIzv = "P" And PoKoloni = "X" Then
                If Divizija = "" Then
                    .Parameters.Add(New SqlParameter("@Za_Divizija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Za_Divizija", Konv.ObjVoInt(Divizija)))
                End If
            End If
            ' The second period's dates are added only for the two-period procedure chosen above.
            If sKojIzv = "PER" And PoKoloni = "S" Then
                If DatOd2 = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Od2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Od2", Konv.ObjVoDate(DatOd2)))
                End If

                If DatDo2 = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Do2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Do2", Konv.ObjVoDate(DatDo2)))
                End If
            End If

        End With
        izlez = New IzvPreglFin(Spravka, Naziv_Sqlkomanda, NaslovIzv, imePret, SelFormulaTxt)
        izlez.Text = NaslovIzv
        izlez.OutPutNa = EkranPrinter
        ' "P" or "L", as decided by the TX layout or the month count.
        izlez.Orientacija = Orient
        izlez.PostTekRep(cmdTRep)

        ' Only period reports get PerFiTabela, which receives the month mode, the end date and the
        ' previous-year argument.
        If sKojIzv = "PER" Then izlez.PerFiTabela(PoMes, DatDo, PrethGod)
        izlez.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then izlez.Show()

    End Sub

    ''' <summary>
    ''' Lists turnover for a date range, either by entry date ("V", the default) or by document date
    ''' ("D").
    ''' </summary>
    Public Shared Sub DnevenPromet(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal PoDatVnes As DaNe)
        Dim cmdTRep As New SqlCommand
        Dim Naziv_Glavna_Spravka As String, Naziv_Sqlkomanda As String
        Dim Naslov_Na_Izvestajot As String
        Dim ImePret As String
        Dim izlez As IzvPreglFin
        Dim SelFormulaTxt As String = ""
        Naziv_Glavna_Spravka = "crDnevenPromet"
        Naziv_Sqlkomanda = "sp_DnevenPromet"
        Naslov_Na_Izvestajot = "DNEVEN PROMET"
        Dim PoKojDatum As String = "V"
        If PoDatVnes = DaNe.Ne Then
            PoKojDatum = "D"
            SelFormulaTxt = "po datum na dokument" & vbCrLf
        Else
            SelFormulaTxt = "po datum na vnes" & vbCrLf
        End If
        With cmdTRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = Naziv_Sqlkomanda
            .Parameters.Clear()
            ' IIf evaluates both of its arguments, so ObjVoDate is called even when the date is
            ' empty; only its result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
        End With
        ' The header shows a single date when both ends are equal, for example "Datum: X".
        ' Otherwise " do " and the end date are appended.
        ImePret = "Datum: " & Konv.DateTimeVoDat(DatOd)
        If DatDo <> DatOd Then
            ImePret = ImePret + " do " + Konv.DateTimeVoDat(DatDo)
        End If
        izlez = New IzvPreglFin(Naziv_Glavna_Spravka, Naziv_Sqlkomanda, Naslov_Na_Izvestajot, ImePret, SelFormulaTxt)
        izlez.Text = Naslov_Na_Izvestajot
        izlez.OutPutNa = EkranPrinter
        izlez.PostTekRep(cmdTRep)
        izlez.Startuvaj()
        ' The same rule as in the other reports applies: the form is shown only for "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izlez.Show()
    End Sub

End Class
