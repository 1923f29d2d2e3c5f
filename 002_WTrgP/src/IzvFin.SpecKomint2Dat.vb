' Builds and runs a report of outstanding balances for partners over two document dates, taking
' every filter as text from the caller. The single method first turns the filters into caption
' texts, looking up display names through the various Baza lookup classes. It then fills a
' stored-procedure command whose parameters mirror the same filters, with empty strings sent as
' NULL. Finally it hands the command and captions to an IzvPreglFin viewer in a fixed call order
' and shows the window only for some output modes.
Imports System.Data.SqlClient
Imports WTrgP.modPrv
Imports WTrgP.Konv
Imports WTrgP.TekOpc

Partial Public Class IzvFin

    ''' <summary>
    ''' Every filter arrives as a string where empty means "not set"; each Kontra flag marks its
    ''' matching filter as excluded rather than included. Values that are converted further down
    ''' (dates, SifOrgEd, SaldoOd, SaldoDo, Pat, Pod1 to Pod7) must parse when non-empty, or the
    ''' conversion throws before anything is shown.
    ''' </summary>
    Public Shared Sub SpecKomint2Dat(ByVal EkranPrinter As String, ByVal KomintOd As String, ByVal KomintDo As String, ByVal SifOrgEd As String, ByVal Konta As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal SaldoOd As String, ByVal SaldoDo As String, ByVal TipKup As String, ByVal KontraTipKup As DaNe, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal KontraPod2 As DaNe, ByVal GSifOrgEd As String, ByVal Pat As String, ByVal GPat As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal KomercKako As String, ByVal KoiGradovi As String, ByVal KoiRegioni As String, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal Pod6 As String, ByVal KontraPod6 As DaNe, ByVal Pod7 As String, ByVal KontraPod7 As DaNe)
        Dim cm As New System.Data.SqlClient.SqlCommand
        Dim rpp As IzvPreglFin

        Dim Podnaslov As String = "SPECIFIKACIJA NA NENAPLATENI POBARUVAWA"
        Const KomOd As String = "[ifra od: "
        Const TipK As String = "Tip na kupuav~: "
        Const Bez As String = "bez "
        Dim KofPat As String
        Dim Dat2 As String
        Dim KofFP11 As String
        Dim KofFP22 As String
        Dim KofFP33 As String
        Dim KofFP44 As String
        Dim KofFP55 As String
        Dim KofFP66 As String
        Dim KofFP77 As String
        Dim KofTipKup As String
        Dim Pod1Tt As String = ""
        Dim Pod2Tt As String = ""
        Dim Pod3Tt As String = ""
        Dim Pod4Tt As String = ""
        Dim KomercKakoT As String
        Dim grGreska As Greski

        ' The report layout name and the procedure name are passed together to IzvPreglFin, so the
        ' layout must match the columns this procedure returns.
        Dim ImeRepZap As String = "crPrSpecKom2Dat"
        Dim ImeSP As String = "sp_Specif_Komint_DvaDatDosp"

        ' All label and flag texts start empty, so a filter that is not set adds nothing to the
        ' captions and turns into NULL when the parameters are built.
        KofPat = ""
        Dat2 = ""
        KofTipKup = ""
        KofFP11 = ""
        KofFP22 = ""
        KofFP33 = ""
        KofFP44 = ""
        KofFP55 = ""
        KofFP66 = ""
        KofFP77 = ""

        ' An exclusion flag becomes "D" only when set to Da; otherwise it stays empty and is later
        ' sent as NULL, so the procedure receives "D" or NULL for each flag, never "N".
        If KontraPod1 = DaNe.Da Then KofFP11 = "D"
        If KontraPod2 = DaNe.Da Then KofFP22 = "D"
        If KontraPod3 = DaNe.Da Then KofFP33 = "D"
        If KontraPod4 = DaNe.Da Then KofFP44 = "D"
        If KontraPod5 = DaNe.Da Then KofFP55 = "D"
        If KontraPod6 = DaNe.Da Then KofFP66 = "D"
        If KontraPod7 = DaNe.Da Then KofFP77 = "D"
        If KontraTipKup = DaNe.Da Then KofTipKup = "D"

        ' Only "I" gives the " (I)" suffix; any other value, including empty, gives " (T)".
        ' KomercKako itself goes to the procedure unchanged further down.
        If KomercKako = "I" Then
            KomercKakoT = " (I)"
        Else
            KomercKakoT = " (T)"
        End If
        ' Pat takes priority over GPat for the caption, but both are still sent as parameters when
        ' both are set. A Pat of spaces only counts as empty here, yet it is not "" at the
        ' parameter step. If the lookup fails, the caption simply leaves the salesperson out.
        If Pat.Trim <> "" Then
            Dim Pa As New BazaPatnici
            If Pa.Podigni(Pat, PodigniOpcii.Postoecki, grGreska) Then KofPat = Pat & " " & Pa.Ime & KomercKakoT
        ElseIf GPat <> "" Then
            Dim Grup As New BazaGrPat
            If Grup.Podigni(GPat, PodigniOpcii.Postoecki, grGreska) Then
                KofPat = KofPat & GPat & " " & Grup.ImeGrPat & KomercKakoT
            End If
        End If

        ' Example: Pat "12" named X, KomercKako "I", Konta "2200" gives "12 X (I)", a line break,
        ' then "Konta: 2200". If only Konta is set, KofPat starts with vbCrLf, which the Trim at
        ' the viewer call removes.
        If Konta <> "" Then KofPat = KofPat & vbCrLf & "Konta: " & Konta

        ' As with salespeople, a single org unit wins over a group for the caption, while both
        ' values are passed to the procedure.
        If SifOrgEd <> "" Then
            Dim Org As New BazaOrgEd
            If Org.Podigni(SifOrgEd, PodigniOpcii.Postoecki, grGreska) Then
                KofPat = KofPat & vbCrLf & SifOrgEd & " " & Org.ImeOE
            End If
        ElseIf GSifOrgEd <> "" Then
            Dim GOrg As New BazaGrOrg
            If GOrg.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, grGreska) Then
                KofPat = KofPat & vbCrLf & GSifOrgEd & " " & GOrg.ImeGrOrg
            End If
        End If


        ' The date caption shows only the end date, formatted by Konv.ObjVoDate. The start date
        ' reaches the viewer separately through SpecKom2Dat.
        Dat2 = "dokumenti zaklu~no so " & Konv.ObjVoDate(DatDokDo)
        ' This line shows the raw partner codes; the partner names are added to Pod3Tt further
        ' down. One side may be empty, giving an open range in the text.
        If KomintOd <> "" Or KomintDo <> "" Then
            Dat2 = Dat2 & vbCrLf & KomOd & KomintOd & " do " & KomintDo
        End If

        If SaldoOd <> "" Or SaldoDo <> "" Then
            Dat2 = Dat2 & vbCrLf & "Saldo od: " & SaldoOd & " do " & SaldoDo
        End If
        ' The same TipKup value is shown with one of two prefixes depending on KontraTipKup, so
        ' the caption states whether that type is included or excluded.
        If TipKup <> "" Then
            If KontraTipKup = DaNe.Ne Then
                Dat2 = Dat2 & vbCrLf & TipK & TipKup
            Else
                Dat2 = Dat2 & vbCrLf & Bez & TipKup
            End If
        End If

        ' Pod1 to Pod3 build the first extra caption block and Pod4 to Pod7 the second. Each found
        ' code adds one line of code and name, prefixed by the exclusion word when its Kontra flag
        ' is Da. A code that fails to load is left out of the caption but still sent to the
        ' procedure.
        If Pod1 <> "" Then
            Dim Pod1B As New BazaKDrugo1
            If Pod1B.Podigni(Pod1, PodigniOpcii.Postoecki, grGreska) Then
                If KontraPod1 = DaNe.Ne Then
                    Pod1Tt = Pod1 & " " & Pod1B.Ime & vbCrLf
                Else
                    Pod1Tt = Pod1Tt & "bez " & Pod1 & " " & Pod1B.Ime & vbCrLf
                End If
            End If
        End If
        If Pod2 <> "" Then
            Dim Pod2B As New BazaKDrugo2
            If Pod2B.Podigni(Pod2, PodigniOpcii.Postoecki, grGreska) Then
                If KontraPod2 = DaNe.Ne Then
                    Pod1Tt = Pod1Tt & Pod2 & " " & Pod2B.Ime & vbCrLf
                Else
                    Pod1Tt = Pod1Tt & "bez " & Pod2 & " " & Pod2B.Ime & vbCrLf
                End If
            End If
        End If
        If Pod3 <> "" Then
            Dim Pod3B As New BazaKDrugo3
            If Pod3B.Podigni(Pod3, PodigniOpcii.Postoecki, grGreska) Then
                If KontraPod3 = DaNe.Ne Then
                    Pod1Tt = Pod1Tt & Pod3 & " " & Pod3B.Ime & vbCrLf
                Else
                    Pod1Tt = Pod1Tt & "bez " & Pod3 & " " & Pod3B.Ime & vbCrLf
                End If
            End If
        End If
        ' The second caption block starts here. It goes to Opis3456 as the second text, separate
        ' from the Pod1 to Pod3 block.
        If Pod4 <> "" Then
            Dim Pod4B As New BazaKDrugo4
            If Pod4B.Podigni(Pod4, PodigniOpcii.Postoecki, grGreska) Then
                If KontraPod4 = DaNe.Ne Then
                    Pod2Tt = Pod2Tt & Pod4 & " " & Pod4B.Ime & vbCrLf
                Else
                    Pod2Tt = Pod2Tt & "bez " & Pod4 & " " & Pod4B.Ime & vbCrLf
                End If
            End If
        End If
        If Pod5 <> "" Then
            Dim Pod5B As New BazaKDrugo5
            If Pod5B.Podigni(Pod5, PodigniOpcii.Postoecki, grGreska) Then
                If KontraPod5 = DaNe.Ne Then
                    Pod2Tt = Pod2Tt & Pod5 & " " & Pod5B.Ime & vbCrLf
                Else
                    Pod2Tt = Pod2Tt & "bez " & Pod5 & " " & Pod5B.Ime & vbCrLf
                End If
            End If
        End If
        If Pod6 <> "" Then
            Dim Pod6B As New BazaKDrugo6
            If Pod6B.Podigni(Pod6, PodigniOpcii.Postoecki, grGreska) Then
                If KontraPod6 = DaNe.Ne Then
                    Pod2Tt = Pod2Tt & Pod6 & " " & Pod6B.Ime & vbCrLf
                Else
                    Pod2Tt = Pod2Tt & "bez " & Pod6 & " " & Pod6B.Ime & vbCrLf
                End If
            End If
        End If
        If Pod7 <> "" Then
            Dim Pod7B As New BazaKDrugo7
            If Pod7B.Podigni(Pod7, PodigniOpcii.Postoecki, grGreska) Then
                If KontraPod7 = DaNe.Ne Then
                    Pod2Tt = Pod2Tt & Pod7 & " " & Pod7B.Ime & vbCrLf
                Else
                    Pod2Tt = Pod2Tt & "bez " & Pod7 & " " & Pod7B.Ime & vbCrLf
                End If
            End If
        End If

        ' Partner names go into a third caption block. With both ends found, it reads the from
        ' code and name, then the "do" part with the to code and name.
        If KomintOd <> "" Then
            Dim KomOdB As New BazaKomint
            If KomOdB.Podigni(KomintOd, PodigniOpcii.Postoecki, grGreska) Then
                Pod3Tt = Pod3Tt & KomintOd & " " & KomOdB.ImeKup
            End If
        End If

        If KomintDo <> "" Then
            Dim KomDoB As New BazaKomint
            If KomDoB.Podigni(KomintDo, PodigniOpcii.Postoecki, grGreska) Then
                Pod3Tt = Pod3Tt & " do" & KomintDo & " " & KomDoB.ImeKup
            End If
        End If

        ' Regions and cities are appended as free text exactly as given; no lookup is made for
        ' them.
        If KoiRegioni <> "" Then Pod3Tt = Pod3Tt & vbCrLf & "Regioni: " & KoiRegioni

        If KoiGradovi <> "" Then Pod3Tt = Pod3Tt & vbCrLf & "Gradovi: " & KoiGradovi

        ' The command uses the connection cn and a timeout from TimeOutGolem. Clearing the
        ' parameters first makes the list below the complete set the procedure receives.
        With cm
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSP

            ' Both dates are converted with Convert.ToDateTime, which throws a FormatException on
            ' an empty or unparsable string. This is why DatDokOd and DatDokDo are required,
            ' unlike every other filter.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Prv", Convert.ToDateTime(DatDokOd)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Vtor", Convert.ToDateTime(DatDokDo)))
            ' Each optional filter follows the same rule: an empty string becomes DBNull.Value so
            ' the procedure sees NULL and does not filter on it.
            If KomintOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomintOd))
            End If
            If KomintDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' A single org unit is sent as an integer, while the group code in Koi_OE and the
                ' lists in KoiKta, Koi_Gradovi and Koi_Regioni pass through as text for the
                ' procedure to interpret.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            End If
            If Konta = "" Then
                .Parameters.Add(New SqlParameter("@KoiKta", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiKta", Konta))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            If KoiRegioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", KoiRegioni))
            End If
            If SaldoOd = "" Then
                .Parameters.Add(New SqlParameter("@Saldo_Od", DBNull.Value))
            Else
                ' Convert.ToDecimal parses with the current culture, so the decimal separator in
                ' SaldoOd and SaldoDo must match the machine's settings.
                .Parameters.Add(New SqlParameter("@Saldo_Od", Convert.ToDecimal(SaldoOd)))
            End If
            If SaldoDo = "" Then
                .Parameters.Add(New SqlParameter("@Saldo_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Saldo_Do", Convert.ToDecimal(SaldoDo)))
            End If
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                ' Pod codes are converted with TxtVoInt16 before sending, although the caption
                ' lookups above used the original text.
                .Parameters.Add(New SqlParameter("@Pod1", TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", TxtVoInt16(Pod5)))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", TxtVoInt16(Pod7)))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If
            ' The exclusion flags computed at the start are sent here, one per Pod filter plus one
            ' for TipKup, as "D" or NULL.
            If KofFP11 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", KofFP11))
            End If
            If KofFP22 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", KofFP22))
            End If
            If KofFP33 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod3", KofFP33))
            End If
            If KofFP44 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod4", KofFP44))
            End If
            If KofFP55 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod5", KofFP55))
            End If

            If KofFP66 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod6", KofFP66))
            End If

            If KofFP77 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod7", KofFP77))
            End If

            If KofTipKup = "" Then
                .Parameters.Add(New SqlParameter("@KFTipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFTipkup", KofTipKup))
            End If
            ' Pat is tested against "" here without trimming, so a value of spaces still reaches
            ' ObjVoInt even though the caption treated it as empty.
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", ObjVoInt(Pat)))
            End If
            If GPat = "" Then
                .Parameters.Add(New SqlParameter("@KoiPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiPat", GPat))
            End If
            ' KomercKako is the only parameter with no NULL case; an empty string is passed as it
            ' is.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
        End With

        ' Trim removes leading or trailing line breaks left by skipped caption parts before the
        ' texts reach the viewer.
        rpp = New IzvPreglFin(ImeRepZap, ImeSP, Podnaslov, Dat2.Trim, KofPat.Trim)
        rpp.Text = Podnaslov
        rpp.OutPutNa = EkranPrinter
        ' The command is handed to the viewer before the caption blocks and date range are set and
        ' before Startuvaj runs. Only three caption blocks are filled here, so the fourth argument
        ' is passed as an empty string.
        rpp.PostTekRep(cm)
        rpp.Opis3456(Pod1Tt.Trim, Pod2Tt.Trim, Pod3Tt.Trim, Pod4Tt.Trim)
        rpp.SpecKom2Dat(DatDokOd, DatDokDo)
        rpp.Startuvaj()
        ' The window is shown only for "E" or "G"; for any other EkranPrinter value, this method
        ' does not show it.
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            rpp.Show()
        End If

    End Sub

End Class
