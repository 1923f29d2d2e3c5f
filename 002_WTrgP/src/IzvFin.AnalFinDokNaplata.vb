' Builds a recapitulation of documents by days of payment. The caller's filter values become
' parameters for the stored procedure sp_Anal_FinDokPlat, which runs once through ExecuteNonQuery
' and fills six decimal output totals. Two header texts, SOE and SrtFil, are built from lookups of
' the chosen organisational unit, customer, Pod1, Pod2 and Pat records. The same SqlCommand, the
' headers and the totals then go to an IzvPreglFin form in the fixed order PostTekRep,
' AnalFinDokNaplata, Startuvaj.
Imports System.Data.SqlClient

Partial Public Class IzvFin

        Public Shared Sub AnalFinDokNaplata(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Komint As String, ByVal KontraKomint As DaNe, ByVal KomintDo As String, ByVal ImeOd As String, ByVal ImeDo As String, ByVal TipKup As String, ByVal KontraTipKup As DaNe, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal Kontrapod2 As DaNe, ByVal Pod3 As String, ByVal Kontrapod3 As DaNe, ByVal Nivo As String, ByVal Pat As String, ByVal TipDok As String, ByVal Pod4 As String, ByVal KontraPod4 As DaNe, ByVal Pod5 As String, ByVal KontraPod5 As DaNe, ByVal SifTip As String, ByVal sSkala As String)

        Dim sqlc As New SqlCommand
        Dim Neto, DDV As Decimal
        Dim f As IzvPreglFin
        Dim SrtFil, NazivR, SOE, KompFil, KantinaFil, FKomFil, Pod1Fil, Pod2Fil, Pod3Fil, Pod4Fil As String
        Dim Netito, DDVal As Decimal
        Dim g As Greski
        Dim CrtaReportKopce As String = "crAnalFinDokNaplata"
        Dim NazivSP As String = "sp_Anal_FinDokPlat"
        NazivR = "REKAPITULAR PO DENOVI NA NAPLATA"
        KompFil = ""
        KantinaFil = ""
        FKomFil = ""
        Pod1Fil = ""
        Pod2Fil = ""
        Pod3Fil = ""
        Pod4Fil = ""
        Netito = 0
        Neto = 0
        DDVal = 0
        DDV = 0

        Dim aSkala, bSkala, SkalaC, dSkala, SkalaE, SkalaF As Integer
        Dim nizaskala() As String
        Dim VkNaplat, VkFkDDV As Decimal
        VkNaplat = 0 : VkFkDDV = 0
        ' sSkala must hold at least six comma-separated pieces, or indexing nizaskala throws
        ' IndexOutOfRangeException; extra pieces are ignored. With "0,30,60,90,120,180", the
        ' fourth piece "90" is what ObjVoInt receives for dSkala, which is sent as @Skala4 and
        ' later passed to the form.
        nizaskala = Split(sSkala, ",")
        aSkala = ObjVoInt(nizaskala(0))
        bSkala = ObjVoInt(nizaskala(1))
        SkalaC = ObjVoInt(nizaskala(2))
        dSkala = ObjVoInt(nizaskala(3))
        SkalaE = ObjVoInt(nizaskala(4))
        SkalaF = ObjVoInt(nizaskala(5))

        ' The local names do not follow the flags: KontraPod1 feeds @KFPod1 through KantinaFil,
        ' and Kontrapod3 feeds @KFPod3 through Pod1Fil. KontraTipKup feeds @KFTipkup through
        ' Pod4Fil. Keep this routing when adding a flag.
        If KontraKomint = DaNe.Da Then KompFil = "D"
        If KontraPod1 = DaNe.Da Then KantinaFil = "D"
        If Kontrapod2 = DaNe.Da Then FKomFil = "D"
        If Kontrapod3 = DaNe.Da Then Pod1Fil = "D"
        If KontraPod4 = DaNe.Da Then Pod2Fil = "D"
        If KontraPod5 = DaNe.Da Then Pod3Fil = "D"
        If KontraTipKup = DaNe.Da Then Pod4Fil = "D"

        ' SOE starts as Nothing, which VB concatenation treats as empty, so later appends work
        ' when no unit is given. A failed Podigni lookup just leaves its line out; g is passed to
        ' each lookup but never read here.
        If SifOrgEd <> "" Then
            Dim OE As New BazaOrgEd
            If OE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, g) = True Then SOE = "Org.ed.: " & SifOrgEd & " " & OE.ImeOE & vbCrLf
        End If
        ' The line is added when either bound is given, and both bounds still go through
        ' Konv.DateTimeVoDat even if one is empty.
        If DatDokOd <> "" Or DatDokDo <> "" Then SOE = SOE & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        If Komint <> "" Then
            Dim KO As New BazaKomint
            If KO.Podigni(Komint, PodigniOpcii.Postoecki, g) = True Then SOE = SOE & "Komintent: " & Komint & " " & KO.ImeKup & vbCrLf
        End If
        ' This is appended unconditionally, so the header always ends with the customer-type
        ' label, even for an empty TipKup, and it has no trailing line break.
        SOE = SOE & "Tip na kupuva~: " & TipKup
        ' SrtFil shows only Pod1, Pod2, Pat and TipDok. Pod3, Pod4, Pod5, Nivo, SifTip and the
        ' name range filter the query but appear in neither header.
        If Pod1 <> "" Then
            Dim KDo1 As New BazaKDrugo1
            If KDo1.Podigni(Pod1, PodigniOpcii.Postoecki, g) = True Then SrtFil = Pod1 & " " & KDo1.Ime & vbCrLf
        End If

        If Pod2 <> "" Then
            Dim KDo2 As New BazaKDrugo2
            If KDo2.Podigni(Pod2, PodigniOpcii.Postoecki, g) = True Then SrtFil = SrtFil & Pod2 & " " & KDo2.Ime & vbCrLf
        End If

        ' The header test trims Pat, but @Sifra_Pat below tests the untrimmed value, so a Pat of
        ' only spaces gets no header line yet still reaches ObjVoInt.
        If Pat.Trim <> "" Then
            Dim Pat1 As New BazaPatnici
            If Pat1.Podigni(Pat, PodigniOpcii.Postoecki, g) = True Then SrtFil = SrtFil & Pat & " " & Pat1.Ime & vbCrLf
        End If

        If TipDok.Trim <> "" Then SrtFil = SrtFil & "Tip dok.: " & TipDok

        ' cn is used as it stands, and nothing here opens or closes it. ExecuteNonQuery needs it
        ' open already.
        With sqlc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = NazivSP
            .Parameters.Add(New SqlParameter("@Skala1", aSkala))
            .Parameters.Add(New SqlParameter("@Skala2", bSkala))
            .Parameters.Add(New SqlParameter("@Skala3", SkalaC))
            .Parameters.Add(New SqlParameter("@Skala4", dSkala))
            .Parameters.Add(New SqlParameter("@Skala5", SkalaE))
            .Parameters.Add(New SqlParameter("@Skala6", SkalaF))
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt16 throws on text that is not a whole number in -32768..32767. For
                ' example, "40000" raises OverflowException before the procedure runs.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", TipDok))
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture, so an unparsable date string
                ' throws FormatException here.
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", Komint))
            End If

            If KomintDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If

            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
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

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", TxtVoInt16(SifTip)))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If

            If KantinaFil = "" Then

                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@KFPod1", KantinaFil))
            End If

            If FKomFil = "" Then

                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@KFPod2", FKomFil))
            End If

            If Pod1Fil = "" Then

                .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@KFPod3", Pod1Fil))
            End If

            If Pod2Fil = "" Then

                .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@KFPod4", Pod2Fil))
            End If

            If Pod3Fil = "" Then

                .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@KFPod5", Pod3Fil))
            End If

            If Pod4Fil = "" Then

                .Parameters.Add(New SqlParameter("@KFTipkup", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@KFTipkup", Pod4Fil))
            End If


            If KompFil = "" Then

                .Parameters.Add(New SqlParameter("@KFSifra_Kup", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@KFSifra_Kup", KompFil))
            End If

            If ImeOd = "" Then

                .Parameters.Add(New SqlParameter("@Ime_Kup_Od", DBNull.Value))

            Else

                .Parameters.Add(New SqlParameter("@Ime_Kup_Od", ImeOd))
            End If

            If ImeDo = "" Then

                .Parameters.Add(New SqlParameter("@Ime_Kup_Do", DBNull.Value))

            Else

                .Parameters.Add(New SqlParameter("@Ime_Kup_Do", ImeDo))
            End If

            If Nivo = "" Then

                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If


            If Pat = "" Then

                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Sifra_Pat", ObjVoInt(Pat)))
            End If

            ' All six outputs are decimals with scale 4 that start as DBNull.Value.
            ' Convert.ToDecimal(DBNull.Value) throws InvalidCastException, so the procedure must
            ' assign every one of them.
            .Parameters.Add(New SqlParameter("@Neto", SqlDbType.Decimal))
            .Parameters("@Neto").Value = DBNull.Value
            .Parameters("@Neto").Scale = 4
            .Parameters("@Neto").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@DDV", SqlDbType.Decimal))
            .Parameters("@DDV").Value = DBNull.Value
            .Parameters("@DDV").Scale = 4
            .Parameters("@DDV").Direction = ParameterDirection.Output


            .Parameters.Add(New SqlParameter("@DenoviNapl", SqlDbType.Decimal))
            .Parameters("@DenoviNapl").Value = DBNull.Value
            .Parameters("@DenoviNapl").Scale = 4
            .Parameters("@DenoviNapl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@DenoviFakt", SqlDbType.Decimal))
            .Parameters("@DenoviFakt").Value = DBNull.Value
            .Parameters("@DenoviFakt").Scale = 4
            .Parameters("@DenoviFakt").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Vk_Naplata", SqlDbType.Decimal))
            .Parameters("@Vk_Naplata").Value = DBNull.Value
            .Parameters("@Vk_Naplata").Scale = 4
            .Parameters("@Vk_Naplata").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Vk_Fakt", SqlDbType.Decimal))
            .Parameters("@Vk_Fakt").Value = DBNull.Value
            .Parameters("@Vk_Fakt").Scale = 4
            .Parameters("@Vk_Fakt").Direction = ParameterDirection.Output

            ' Output values are only filled once ExecuteNonQuery returns, which is why all reads
            ' follow it.
            .ExecuteNonQuery()
            Neto = Convert.ToDecimal(.Parameters("@Neto").Value)
            DDV = Convert.ToDecimal(.Parameters("@DDV").Value)
            ' Netito takes @DenoviNapl and DDVal takes @DenoviFakt. The form receives them in that
            ' order, right after Neto and DDV.
            Netito = Convert.ToDecimal(.Parameters("@DenoviNapl").Value)
            DDVal = Convert.ToDecimal(.Parameters("@DenoviFakt").Value)

            VkNaplat = Convert.ToDecimal(.Parameters("@Vk_Naplata").Value)
            VkFkDDV = Convert.ToDecimal(.Parameters("@Vk_Fakt").Value)

        End With

        ' PostTekRep gets the same sqlc, with its parameters and output values still attached. The
        ' totals and the six scale bounds come next, and Startuvaj runs only after both.
        f = New IzvPreglFin(CrtaReportKopce, NazivSP, NazivR, SOE, SrtFil)
        f.Text = NazivR
        f.OutPutNa = EkranPrinter
        f.PostTekRep(sqlc)

        f.AnalFinDokNaplata(Neto, DDV, Netito, DDVal, VkNaplat, VkFkDDV, aSkala, bSkala, SkalaC, dSkala, SkalaE, SkalaF)

        f.Startuvaj()


        ' Only "E" and "G" show the form. For any other EkranPrinter value the form is still built
        ' and started, but Show is not called here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then f.Show()

    End Sub


End Class
