' Adds three shared report launchers to IzvMater, and each one follows the same path. It builds
' caption text from the filters. It fills a stored-procedure SqlCommand on the shared connection
' cn with one parameter per filter. It then hands both to a new IzvPreglMater. Empty string
' filters become DBNull parameters, and non-empty ones go through Convert.ToInt32 or
' Convert.ToDateTime, so non-numeric codes or unparsable dates throw before the IzvPreglMater is
' created. Code filters are looked up through Podigni only to add their names to the captions; a
' failed lookup leaves the name out, but the filter is still sent. The command is passed with
' PostTekRep before Startuvaj, and the form is shown only when the output target is "E" or "G".
Partial Public Class IzvMater

    Public Shared Sub PreglIspecNarac(ByVal EkranPrinter As String, ByVal TipNar As String, ByVal OrgEd As String, ByVal BrNarOd As String, ByVal BrNarDo As String, ByVal DatNarOd As String, ByVal DatNarDo As String, ByVal Komint As String, ByVal VI As VlezIzlez, ByVal Lokacija As String)
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim Pregled As IzvPreglMater
        Dim cr As String = "crPreglIspecNarac"
        Dim sp As String = "sp_Pregl_IspecLok"
        Dim Opis1 As String = "PREGLED NA ISPE^ATENI NARA^KI"
        Dim Opis2 As String = ""
        Dim Opis3 As String = ""
        Dim Polariz As String
        ' Starts as "V" and stays so if VI matches none of the three tested values; Site maps to
        ' the empty string, which later becomes DBNull for @VlIzl.
        Dim KojIzv As String = "V"

        ' Passed to Orientacija below; ORCpoDok uses "L", and AnalNarackiPoPat leaves Orientacija
        ' unset.
        Polariz = "P"

        If VI = VlezIzlez.Vlez Then
            KojIzv = "V"
        ElseIf VI = VlezIzlez.Izlez Then
            KojIzv = "I"
        ElseIf VI = VlezIzlez.Site Then
            KojIzv = ""
        End If

        ' Each lookup only feeds the caption, adding a line break and then the code and name, so
        ' Opis2 begins with vbCrLf whenever at least one lookup succeeds.
        If OrgEd <> "" Then
            Dim oOE As BazaOrgEd = New BazaOrgEd
            Dim Greska As Greski
            If oOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Opis2 = Opis2 & vbCrLf & OrgEd & " " & oOE.ImeOE
            End If
        End If

        If TipNar <> "" Then
            Dim oTNar As BazaTipNar = New BazaTipNar
            Dim Greska As Greski
            If oTNar.Podigni(TipNar, PodigniOpcii.Postoecki, Greska) Then
                Opis2 = Opis2 & vbCrLf & TipNar & " " & oTNar.ImeNar
            End If
        End If

        ' Only BrNarOd decides whether this line appears, and BrNarDo is appended even when empty.
        ' Plain assignment is enough here because Opis3 is still empty at this point.
        If BrNarOd <> "" Then
            Opis3 = "br. nara~ka od " + BrNarOd + " do" + BrNarDo
        End If

        ' Only DatNarOd is checked here. An empty DatNarDo leaves the end of the period blank in
        ' the caption.
        If DatNarOd <> "" Then
            ' This piece ends with vbCrLf, and it starts Opis3 with vbCrLf when BrNarOd was empty.
            Opis3 = Opis3 & vbCrLf & "od " & Convert.ToString(Format(Convert.ToDateTime(DatNarOd), "dd/MM/yyyy")) & " do " & If(DatNarDo = "", "", Convert.ToString(Format(Convert.ToDateTime(DatNarDo), "dd/MM/yyyy"))) & vbCrLf
        End If

        If Komint <> "" Then
            Dim oKup As BazaKomint = New BazaKomint
            Dim Greska As Greski
            If oKup.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                Opis2 = Opis2 & vbCrLf & Komint & " " & oKup.ImeKup
            End If
        End If


        ' The command is configured but not opened or executed in this method; it only reaches the
        ' report through PostTekRep.
        With sqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            ' Example: TipNar "5" is sent as Int32 5 and TipNar "" as DBNull, while text such as
            ' "5a" makes Convert.ToInt32 throw FormatException.
            If TipNar = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Convert.ToInt32(TipNar)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If BrNarOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_NarOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_NarOd", Convert.ToInt32(BrNarOd)))
            End If
            If BrNarDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_NarDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_NarDo", Convert.ToInt32(BrNarDo)))
            End If
            If DatNarOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_NarOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_NarOd", Convert.ToDateTime(DatNarOd)))
            End If
            If DatNarDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_NarDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_NarDo", Convert.ToDateTime(DatNarDo)))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                ' Komint is sent as a string, unlike the numeric codes, so it cannot cause a
                ' conversion error here.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
            End If
            ' With VI = VlezIzlez.Site, KojIzv is empty and @VlIzl is sent as DBNull.
            If KojIzv = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", KojIzv))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
        End With

        Pregled = New IzvPreglMater(cr, sp, Opis1, Opis2, Opis3)
        Pregled.Text = Opis1
        Pregled.OutPutNa = EkranPrinter
        Pregled.Orientacija = Polariz
        ' The command has to be handed over before Startuvaj, which comes next.
        Pregled.PostTekRep(sqlCmd)

        Pregled.Startuvaj()

        ' For any other EkranPrinter value, Startuvaj still runs but Show is not called.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Pregled.Show()
        End If

    End Sub
    ''' <summary>
    ''' Launches crAnalNarackiPoPat over sp_NarackiPoPatnici; TipNar is required, while the dates
    ''' and GrPat are optional.
    ''' </summary>
    Public Shared Sub AnalNarackiPoPat(ByVal EkranPrinter As String, ByVal TipNar As String, ByVal DatNarOd As String, ByVal DatNarDo As String, _
        ByVal GrPat As String)
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim Pregled As IzvPreglMater
        Dim cr As String = "crAnalNarackiPoPat"
        Dim sp As String = "sp_NarackiPoPatnici"
        Dim Opis1 As String = "ANALITIKA NA PROFAKTURI, NARA^KI"
        Dim Opis2 As String = ""
        Dim Opis3 As String = ""

        ' A missing TipNar stops the method with a message before any lookup or command setup.
        If TipNar = "" Then
            Msg.Por("VnTipNar")
            Exit Sub
        End If

        If TipNar <> "" Then
            Dim oTNar As BazaTipNar = New BazaTipNar
            Dim Greska As Greski
            If oTNar.Podigni(TipNar, PodigniOpcii.Postoecki, Greska) Then
                Opis2 = Opis2 + TipNar + " " + oTNar.ImeNar
            End If
        End If

        If DatNarOd <> "" Then
            ' Unlike PreglIspecNarac, this period line has no trailing vbCrLf, and its end stays
            ' blank when DatNarDo is empty.
            Opis3 = "od " + Format(Convert.ToDateTime(DatNarOd), "dd/MM/yyyy") + " do " + If(DatNarDo = "", "", Format(Convert.ToDateTime(DatNarDo), "dd/MM/yyyy"))
        End If

        ' The group name goes on a new line under the period in Opis3, not into Opis2 as TipNar
        ' does.
        If GrPat.Trim <> "" Then
            Dim oGrPat As BazaGrPat = New BazaGrPat
            Dim Greska As Greski
            If oGrPat.Podigni(GrPat, PodigniOpcii.Postoecki, Greska) Then
                Opis3 = Opis3 + vbCrLf + GrPat + " " + oGrPat.ImeGrPat
            End If
        End If

        With sqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            If TipNar = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Convert.ToInt32(TipNar)))
            End If

            If DatNarOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatNarOd)))
            End If
            If DatNarDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatNarDo)))
            End If

            If GrPat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", GrPat))
            End If

        End With

        Pregled = New IzvPreglMater(cr, sp, Opis1, Opis2, Opis3)
        Pregled.Text = Opis1
        Pregled.OutPutNa = EkranPrinter
        ' Orientacija is not set here, so the report keeps whatever IzvPreglMater uses when it is
        ' not assigned.
        Pregled.PostTekRep(sqlCmd)

        Pregled.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Pregled.Show()
        End If

    End Sub
    ''' <summary>
    ''' Launches one of the ORC reports. KojIzv picks the report file, procedure and title, and the
    ''' PoDok flag and the extra caption Opis5 reach the report through separate calls.
    ''' </summary>
    Public Shared Sub ORCpoDok(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDO As String, _
                               ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komint As String, ByVal KoiOE As String, ByVal KojaGOrgEd As String, ByVal KojIzv As KakovReport, ByVal KojKomint As String)

        Dim sqlCmd As New SqlClient.SqlCommand
        Dim Pregled As IzvPreglMater
        Dim cr As String = "crOrcPoDok"
        Dim sp As String = "sp_Anal_MatDok_ORC"
        Dim Opis1 As String = "OSTVARENA RAZLIKA NA CENI PO IZLEZNI DOKUMENTI"
        Dim Opis2 As String = ""
        Dim Opis3 As String = ""
        ' Opis5 is not passed to the constructor; it reaches the report later through
        ' Pregled.Opis3.
        Dim Opis5 As String = ""
        Dim PoDok As String
        Dim Polariz As String

        Polariz = "L"

        ' OrgEd or KoiOE must be given; with both empty, the method shows a message and returns
        ' before any lookup.
        If OrgEd = "" And KoiOE = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If

        ' PoDokument keeps the defaults from the declarations. PoArtikl and Detalen share
        ' sp_Anal_MatDok_ORC_PoArt but use different report files. All three set PoDok to "D", and
        ' any other KojIzv keeps the default report, procedure and title with PoDok "N".
        If KojIzv = KakovReport.PoDokument Then
            PoDok = "D"
        ElseIf KojIzv = KakovReport.PoArtikl Then
            PoDok = "D"
            cr = "crOrcPoArt"
            sp = "sp_Anal_MatDok_ORC_PoArt"
            Opis1 = "OSTVARENA RAZLIKA NA CENI PO ARTIKLI"
        ElseIf KojIzv = KakovReport.Detalen Then
            PoDok = "D"
            cr = "crOrcPoArtIspr"
            sp = "sp_Anal_MatDok_ORC_PoArt"
            Opis1 = "OSTVARENA RAZLIKA NA CENI PO ARTIKLI"

        Else
            PoDok = "N"
        End If

        If OrgEd <> "" Then
            Dim oOE As BazaOrgEd = New BazaOrgEd
            Dim Greska As Greski
            If oOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Opis2 = Opis2 & OrgEd & " " & oOE.ImeOE & vbCrLf
            End If
        End If

        ' KojaGOrgEd is caption text only and is not sent as a parameter; KoiOE is the value that
        ' reaches @KoiOE.
        If KojaGOrgEd <> "" Then
            Opis2 = Opis2 & KojaGOrgEd & vbCrLf
        End If

        ' The same rule applies here: an empty DatDokDO leaves the end of the period blank.
        If DatDokOd <> "" Then
            Opis2 = Opis2 & "od " & Convert.ToString(Format(Convert.ToDateTime(DatDokOd), "dd/MM/yyyy")) & " do " & If(DatDokDO = "", "", Convert.ToString(Format(Convert.ToDateTime(DatDokDO), "dd/MM/yyyy"))) & vbCrLf
        End If

        If TipDok <> "" Then
            Dim oTDok As BazaTipDok = New BazaTipDok
            Dim Greska As Greski
            If oTDok.Podigni(TipDok, PodigniOpcii.Postoecki, Greska) Then
                Opis2 = Opis2 & TipDok & " " & oTDok.ImeDok & vbCrLf
            End If
        End If

        If TipNal <> "" Then
            Dim oTNal As BazaTipNal = New BazaTipNal
            Dim Greska As Greski
            If oTNal.Podigni(TipNal, PodigniOpcii.Postoecki, Greska) Then
                Opis3 = Opis3 & TipNal & " " & oTNal.ImeNal & vbCrLf
            End If
        End If

        If BrNalOd <> "" Then
            Opis3 = Opis3 & "br. nalog od " & BrNalOd & " do" + BrNalDo & vbCrLf
        End If

        ' The same rule applies here: an empty DatNalDo leaves the end of the period blank.
        If DatNalOd <> "" Then
            ' This is the last Opis3 piece and has no trailing vbCrLf, unlike the pieces before
            ' it.
            Opis3 = Opis3 & "od " & Convert.ToString(Format(Convert.ToDateTime(DatNalOd), "dd/MM/yyyy")) & " do " & If(DatNalDo = "", "", Convert.ToString(Format(Convert.ToDateTime(DatNalDo), "dd/MM/yyyy")))
        End If

        If BrDokOd <> "" Then
            Opis5 = Opis5 & "br. dokument od " & BrDokOd & " do" & BrDokDo & vbCrLf
        End If

        ' KojKomint is caption text only; the customer filter sent to the procedure is Komint.
        If KojKomint <> "" Then
            Opis5 = Opis5 & KojKomint
        End If

        ' The parameter set is the same whichever report KojIzv chose, so both procedures receive
        ' identical parameters.
        With sqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp

            If TipNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If

            If TipDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            ' KoiOE is sent as text, so it is not checked for being numeric.
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If

            If BrNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If
            If BrNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If
            If BrDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If
            If BrDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDO = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDO)))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
            End If

        End With

        Pregled = New IzvPreglMater(cr, sp, Opis1, Opis2, Opis3)
        Pregled.Text = Opis1
        Pregled.OutPutNa = EkranPrinter
        Pregled.Orientacija = Polariz
        Pregled.PostTekRep(sqlCmd)
        ' OrcPoDok and Opis3 are called after PostTekRep and before Startuvaj, so the report has
        ' the PoDok flag and the extra caption before it starts.
        Pregled.OrcPoDok(PoDok)
        Pregled.Opis3(Opis5)
        Pregled.Startuvaj()

        ' As in the other launchers, only "E" or "G" shows the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Pregled.Show()
        End If

    End Sub
End Class
