' Builds and opens a listing report over card holders filtered by many optional bounds. First it
' turns the filter arguments into two header text blocks: frmParams, seeded from sInfo(0), and
' NazivRepSub, seeded from sInfo(1). Then it fills a stored-procedure command with one parameter
' per filter and passes the command and both texts to an IzvPreglMatic object, which runs and
' shows the report. An empty string means no filter throughout, and for Aktiven and Tuzen the code
' "S" means no filter.
Imports System.Windows.Forms
Imports WTrgP.Izvestai
Imports WTrgP.Baza

Partial Public Class IzvMatic

#Region " Pregled na korisnicite "

    ''' <summary>
    ''' Arguments arrive as strings and are converted only when the command is filled. Podred and
    ''' KorSoProm are enums that get mapped to one-letter codes before use.
    ''' </summary>
    Public Shared Sub PregKorisnici(ByVal EkranPrinter As String, _
                ByVal OrgEd As String, ByVal GOrgEd As String, ByVal Kom As String, ByVal Aktiven As String, Podred As Podreduvanje, _
                ByVal TipKartKor As String, ByVal KorOd As String, ByVal KorDo As String, _
                ByVal DatZacOd As String, ByVal DatZacDo As String, KorSoProm As DaNe, _
                ByVal DatPromOd As String, ByVal DatPromDo As String, ByVal DenOd As String, ByVal DenDo As String, _
                ByVal MesOd As String, ByVal MesDo As String, ByVal PromOd As String, ByVal PromDo As String, _
                ByVal Tuzen As String)

        Dim Cmd As New SqlClient.SqlCommand, CmdNazivi As New SqlClient.SqlCommand, GreskaR As Greski
        Dim ReportName, StoredProcedure, frmParams, NazivRepTit, NazivRepSub, KorSoOE, Pod, krSoPr As String

        ReportName = "crPregledKorisnici"
        StoredProcedure = "sp_PregledKorisnici"
        NazivRepTit = "PREGLED NA KORISNICI"
        frmParams = ""
        NazivRepSub = ""

        ' When KorSoOE is not "D" and no OrgEd is given, card lookups below pass "1" instead of
        ' OrgEd as the first argument to Podigni.
        KorSoOE = TekParam.ZemiStr("KorSoOE")

        ' Both codes default to "S". For example, Podred = PoIme gives "A", PoKomintent gives "K",
        ' and any other order stays "S". KorSoProm = Da gives "P" and Ne gives "N". The same two
        ' codes go to the procedure and to rpt.PregKor.
        Pod = "S"
        krSoPr = "S"
        If Podred = Podreduvanje.PoIme Then
            Pod = "A"
        ElseIf Podred = Podreduvanje.PoKomintent Then
            Pod = "K"
        End If
        If KorSoProm = DaNe.Da Then
            krSoPr = "P"
        ElseIf KorSoProm = DaNe.Ne Then
            krSoPr = "N"
        End If

        ' DajKoment gets only OrgEd, GOrgEd and Kom. PolniKoment then fills sInfo, whose first two
        ' entries may be Nothing, hence the checks before Trim.
        DajKoment(OrgEd, "", GOrgEd, "", "", "", "", Kom, "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)
        If Not sInfo(0) Is Nothing Then
            frmParams = sInfo(0).Trim
        End If
        If Not sInfo(1) Is Nothing Then
            NazivRepSub = sInfo(1).Trim
        End If

        ' "od" with the holder's name starts a new header line, and the "do" bound below is
        ' appended to the current line. A name is added only when Podigni finds the record, so an
        ' unknown code leaves that bound out of the header while it is still sent to the
        ' procedure.
        If KorOd <> "" Then
            Dim Kor As New BazaKartKor
            If KorSoOE <> "D" AndAlso OrgEd = "" Then
                If Kor.Podigni("1", KorOd, PodigniOpcii.Postoecki, GreskaR) Then frmParams &= vbCrLf & "od " & KorOd & " " & Kor.ImeKor
            Else
                If Kor.Podigni(OrgEd, KorOd, PodigniOpcii.Postoecki, GreskaR) Then frmParams &= vbCrLf & "od " & KorOd & " " & Kor.ImeKor
                If OrgEd <> "" Then
                    Dim OE As New BazaOrgEd
                    If OE.Podigni(OrgEd, PodigniOpcii.Postoecki, GreskaR) Then frmParams &= vbCrLf & "Org. ed.: " & OrgEd & " " & OE.ImeOE
                End If
            End If
        End If
        If KorDo <> "" Then
            Dim Kor As New BazaKartKor
            If KorSoOE <> "D" AndAlso OrgEd = "" Then
                If Kor.Podigni("1", KorDo, PodigniOpcii.Postoecki, GreskaR) Then frmParams &= " do " & KorDo & " " & Kor.ImeKor
            Else
                If Kor.Podigni(OrgEd, KorDo, PodigniOpcii.Postoecki, GreskaR) Then frmParams &= " do " & KorDo & " " & Kor.ImeKor
                If OrgEd <> "" Then
                    Dim OE As New BazaOrgEd
                    ' The organisational-unit line is written here only when the lower bound did
                    ' not already write it.
                    If KorOd = "" AndAlso OE.Podigni(OrgEd, PodigniOpcii.Postoecki, GreskaR) Then frmParams &= vbCrLf & "Org. ed.: " & OrgEd & " " & OE.ImeOE
                End If
            End If
        End If

        If Aktiven = "D" Then
            frmParams &= vbCrLf & "AKTIVNI"
        ElseIf Aktiven = "N" Then
            frmParams &= vbCrLf & "NEAKTIVNI"
        End If
        ' Turnover dates are formatted through Konv.DateTimeVoDat, while the amount bounds on the
        ' next line are printed exactly as typed.
        If DatPromOd <> "" OrElse DatPromDo <> "" Then frmParams &= vbCrLf & "promet od " & Konv.DateTimeVoDat(DatPromOd) & " do " & Konv.DateTimeVoDat(DatPromDo)
        If PromOd <> "" OrElse PromDo <> "" Then frmParams &= vbCrLf & "promet od " & PromOd & " do " & PromDo

        ' The type name is looked up and appended only if the code exists. The joining dates,
        ' birthday day and month ranges and the Tuzen flag follow in the same subtitle block.
        If TipKartKor <> "" Then
            Dim tkk As New BazaTipKartKor
            If tkk.Podigni(TipKartKor, PodigniOpcii.Postoecki, GreskaR) Then NazivRepSub &= vbCrLf & TipKartKor & " " & tkk.Ime
        End If
        If DatZacOd <> "" OrElse DatZacDo <> "" Then NazivRepSub &= vbCrLf & "za~leneti od " & Konv.DateTimeVoDat(DatZacOd) & " do " & Konv.DateTimeVoDat(DatZacDo)
        ' The birthday day and month lines are added only for the bounds that were given.
        If DenOd <> "" OrElse DenDo <> "" Then NazivRepSub &= vbCrLf & "(den) rodeni od " & DenOd & " do " & DenDo
        If MesOd <> "" OrElse MesDo <> "" Then NazivRepSub &= vbCrLf & "(mesec) rodeni od " & MesOd & " do " & MesDo
        If Tuzen = "D" Then
            NazivRepSub &= vbCrLf & "TU@ENI"
        ElseIf Tuzen = "N" Then
            NazivRepSub &= vbCrLf & "NETU@ENI"
        End If

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StoredProcedure

            ' An empty filter is sent as DBNull. Unit and type codes, days and months are
            ' converted with Konv.ObjVoInt, dates with ObjVoDate and amounts with ObjVoDec. Kom
            ' and the card bounds are passed as strings.
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", Konv.ObjVoInt(GOrgEd)))
            End If
            If Kom = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Kom))
            End If
            ' Any Aktiven value other than "S" is passed unchanged, but the header above mentions
            ' only "D" and "N".
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", IIf(Aktiven = "S", DBNull.Value, Aktiven)))
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", Pod))
            If TipKartKor = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipKartKor", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipKartKor", Konv.ObjVoInt(TipKartKor)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor_Od", IIf(KorOd = "", DBNull.Value, KorOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor_Do", IIf(KorDo = "", DBNull.Value, KorDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Dat_Zacl_Od", IIf(DatZacOd = "", DBNull.Value, Konv.ObjVoDate(DatZacOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Dat_Zacl_Do", IIf(DatZacDo = "", DBNull.Value, Konv.ObjVoDate(DatZacDo))))
            ' @Podred and @KorSoPromet always receive a code, never DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@KorSoPromet", krSoPr))
            .Parameters.Add(New SqlClient.SqlParameter("@Dat_Promet_Od", IIf(DatPromOd = "", DBNull.Value, Konv.ObjVoDate(DatPromOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Dat_Promet_Do", IIf(DatPromDo = "", DBNull.Value, Konv.ObjVoDate(DatPromDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Den_Raganje_Od", IIf(DenOd = "", DBNull.Value, Konv.ObjVoInt(DenOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Den_Raganje_Do", IIf(DenDo = "", DBNull.Value, Konv.ObjVoInt(DenDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Mesec_Raganje_Od", IIf(MesOd = "", DBNull.Value, Konv.ObjVoInt(MesOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Mesec_Raganje_Do", IIf(MesDo = "", DBNull.Value, Konv.ObjVoInt(MesDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Promet_Od", IIf(PromOd = "", DBNull.Value, Konv.ObjVoDec(PromOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Promet_Do", IIf(PromDo = "", DBNull.Value, Konv.ObjVoDec(PromDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Tuzen", IIf(Tuzen = "S", DBNull.Value, Tuzen)))
        End With

        ' The command is handed over with PostTekRep before PregKor and Startuvaj run. The report
        ' window is shown only when EkranPrinter is "E" or "G".
        Dim rpt As New IzvPreglMatic(ReportName, StoredProcedure, NazivRepTit, frmParams, NazivRepSub)
        rpt.Text = NazivRepTit
        rpt.OutPutNa = EkranPrinter
        rpt.PostTekRep(Cmd)
        rpt.PregKor(Pod, krSoPr)
        rpt.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rpt.Show()
    End Sub

#End Region

End Class
