' Produces a trade book report: each of the two routines runs a stored procedure and hands its
' results to an IzvPreglMater report form. Each routine first builds header text from its
' arguments and from a BazaOrgEd lookup of the organisational unit. It then fills a SqlCommand on
' the shared connection cn with input parameters and decimal output parameters, and executes it
' once. The outputs can only be read after ExecuteNonQuery, and each DBNull output becomes zero.
' The same executed command and the totals then go to the form, which is started and shown only
' for output codes "E" or "G".
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Chooses the procedure and report names by TekParam.Drzava, sends the date range and flags,
    ''' and collects six output totals. Empty date strings become DBNull, and non-empty ones are
    ''' parsed with Convert.ToDateTime, which throws on text it cannot parse.
    ''' </summary>
    Public Shared Sub TrgKniga(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOtv As String, _
                               ByVal DatPoc As String, ByVal DatKraj As String, ByVal s902 As DaNe, ByVal s903 As DaNe, ByVal s904 As DaNe, ByVal PrenSVlez As DaNe, _
                               ByVal KnTrgPecFisc As String, ByVal sDokTrgKniga As DaNe)
        Dim cmdTrgKniga As New SqlCommand
        Dim cmdCrTrgKniga As New SqlCommand
        ' Shema is assigned only in the "CG" branch and read only when Drzava is "CG", so the two
        ' checks must stay in step.
        Dim Shema, ETOpis As String
        Dim IzvPrep As IzvPreglMater
        Dim ImeRepTK As String = "crKnigaTrg"
        Dim NazRep As String
        Dim OrgEdin, Sub3, OrgEdinEKD As String
        Dim BazaOE As BazaOrgEd
        Dim leb As Decimal
        Dim ProcL As String
        Dim PecFisc As Decimal
        Dim greskiBaza As Greski

        Dim ProdVred As Decimal
        Dim imeSpTK As String = "sp_KnigaTrg"
        Dim DatPocString As String
        Dim Dali902, Dali903, Dali904, DokTrgK As String

        NazRep = UCase(resOpisi.GetStrRob("rt-ev-trg"))
        OrgEdin = ""
        Sub3 = ""
        PecFisc = 0
        Dim PNab As Decimal
        Dim VkupNab As Decimal = 0
        leb = 0
        Dim VkupMarza As Decimal = 0
        Dim IskluciPoVlez, DaliPrenSVlez, PoNabCenaStavr As String
        ' These TekParam settings are read once per call; IskluciPoVlez is sent only when it is
        ' not blank after trimming.
        IskluciPoVlez = TekParam.ZemiStr("iskluci_sifri_prim")
        ETOpis = TekParam.ZemiStr("ET_Opis")
        DaliPrenSVlez = "D"
        ProcL = "EDB: " + TekParam.ZemiStr("EDB")
        OrgEdinEKD = TekParam.KojaFirma.Trim
        PoNabCenaStavr = TekParam.ZemiStr("TrgKniga_PoNabCenaStavr")

        ' Only an explicit DaNe.Ne gives "N"; every other value keeps the default "D".
        If PrenSVlez = DaNe.Ne Then DaliPrenSVlez = "N"

        ' The country checks are separate Ifs, but Drzava holds one value, so at most one of them
        ' changes the names; "SR" changes only the report, while "BH" gives the report and the
        ' procedure the same name.
        If TekParam.Drzava = "SR" Then
            ImeRepTK = "crKnigaTrg_SR"
        End If

        If TekParam.Drzava = "BH" Then
            ImeRepTK = "sp_KnigaTrg_BH"
            imeSpTK = "sp_KnigaTrg_BH"
        End If

        Dim StareMagacin As String
        ' For "CG" the procedure name is the same either way; only the report differs, and any GM
        ' value other than "G" selects crKnigaTrgCGM.
        If TekParam.Drzava = "CG" Then
            Dim bazaOEPocetok As New BazaOrgEd
            bazaOEPocetok.Podigni(SifOrgEd, PodigniOpcii.Postoecki, greskiBaza)
            StareMagacin = bazaOEPocetok.GM
            If StareMagacin = "G" Then
                imeSpTK = "sp_KnigaTrg_CG"
                Shema = "sp_KnigaTrg"
                ImeRepTK = "crKnigaTrgCG"
            Else
                imeSpTK = "sp_KnigaTrg_CG"
                Shema = "sp_KnigaTrg"
                ImeRepTK = "crKnigaTrgCGM"
            End If
        End If

        BazaOE = New BazaOrgEd
        ' The unit caption is set only when the lookup succeeds, otherwise OrgEdin stays empty in
        ' the header.
        If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, greskiBaza) Then
            OrgEdin = resOpisi.GetStrRob("p-orged").ToUpper & SifOrgEd & " " & BazaOE.ImeOE
        End If
        ' Sub3 is built in two parts, so with only DatKraj given it holds just the "to" part and
        ' no "from" part.
        If DatPoc <> "" Then Sub3 = resOpisi.GetStrRob("za-period-od") & Konv.DateTimeVoDat(DatPoc)
        If DatKraj <> "" Then Sub3 = Sub3 & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatKraj)
        ' Like the other uses of DatPoc, this conversion is guarded. An empty start date leaves
        ' DatPocString empty.
        If DatPoc <> "" Then DatPocString = Konv.DateTimeVoDat(Format(Convert.todatetime(DatPoc), "dd/MM/yyyy")) Else DatPocString = ""
        ' Each DaNe flag becomes "D" for Da and "N" for any other value, which is the text the
        ' procedure receives.
        If s902 = DaNe.Da Then Dali902 = "D" Else Dali902 = "N"
        If s903 = DaNe.Da Then Dali903 = "D" Else Dali903 = "N"
        If s904 = DaNe.Da Then Dali904 = "D" Else Dali904 = "N"
        If sDokTrgKniga = DaNe.Da Then DokTrgK = "D" Else DokTrgK = "N"

        With cmdTrgKniga
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = imeSpTK
            .Parameters.Clear()
            ' @PoNabCenaStavr is added only for the two listed firm codes or when the setting is
            ' "D"; otherwise the parameter is not sent at all.
            If OrgEdinEKD = "VANE" OrElse OrgEdinEKD = "ANI" OrElse PoNabCenaStavr = "D" Then
                .Parameters.Add(New SqlParameter("@PoNabCenaStavr", "D"))
            End If

            ' SifOrgEd goes to the procedure as an integer through Konv.ObjVoInt rather than as
            ' the raw string.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            If DatOtv <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Otv", Convert.todatetime(DatOtv)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Otv", DBNull.Value))
            End If
            If DatPoc <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.todatetime(DatPoc)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatKraj <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.todatetime(DatKraj)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            If Dali902 <> "" Then
                .Parameters.Add(New SqlParameter("@Dali_902", Dali902))
            Else
                .Parameters.Add(New SqlParameter("@Dali_902", DBNull.Value))
            End If
            If Dali903 <> "" Then
                .Parameters.Add(New SqlParameter("@Dali_903", Dali903))
            Else
                .Parameters.Add(New SqlParameter("@Dali_903", DBNull.Value))
            End If
            If Dali904 <> "" Then
                .Parameters.Add(New SqlParameter("@Dali_904", Dali904))
            Else
                .Parameters.Add(New SqlParameter("@Dali_904", DBNull.Value))
            End If
            ' The exclusion list is trimmed before it is sent, and a blank list leaves the
            ' parameter out.
            If IskluciPoVlez.Trim <> "" Then .Parameters.Add(New SqlParameter("@Iskluci_Sifri_Prim", IskluciPoVlez.Trim))
            .Parameters.Add(New SqlParameter("@PrenStornoVlez", DaliPrenSVlez))
            ' KnTrgPecFisc is passed through unchanged, with no empty-string check, unlike the
            ' date arguments.
            .Parameters.Add(New SqlParameter("@PecFisc_PoDatPec", KnTrgPecFisc))
            If DokTrgK = "D" Then
                .Parameters.Add(New SqlParameter("@RazlCeniSamoTKdok", "D"))
            Else
                .Parameters.Add(New SqlParameter("@RazlCeniSamoTKdok", "N"))
            End If
            ' The six outputs are all declared as decimal(18,4) with a starting value of 0, which
            ' allows up to 14 digits before the decimal point and 4 after it.
            .Parameters.Add(New SqlParameter("@ProdVredn", SqlDbType.Decimal))
            .Parameters("@ProdVredn").Value = 0
            .Parameters("@ProdVredn").Precision = 18
            .Parameters("@ProdVredn").Scale = 4
            .Parameters("@ProdVredn").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@VkalkDan", SqlDbType.Decimal))
            .Parameters("@VkalkDan").Value = 0
            .Parameters("@VkalkDan").Precision = 18
            .Parameters("@VkalkDan").Scale = 4
            .Parameters("@VkalkDan").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@ObvrskaDan", SqlDbType.Decimal))
            .Parameters("@ObvrskaDan").Value = 0
            .Parameters("@ObvrskaDan").Precision = 18
            .Parameters("@ObvrskaDan").Scale = 4
            .Parameters("@ObvrskaDan").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@VrednProd", SqlDbType.Decimal))
            .Parameters("@VrednProd").Value = 0
            .Parameters("@VrednProd").Precision = 18
            .Parameters("@VrednProd").Scale = 4
            .Parameters("@VrednProd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@NabVred", SqlDbType.Decimal))
            .Parameters("@NabVred").Value = 0
            .Parameters("@NabVred").Precision = 18
            .Parameters("@NabVred").Scale = 4
            .Parameters("@NabVred").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Uplata_Dr", SqlDbType.Decimal))
            .Parameters("@Uplata_Dr").Value = 0
            .Parameters("@Uplata_Dr").Precision = 18
            .Parameters("@Uplata_Dr").Scale = 4
            .Parameters("@Uplata_Dr").Direction = ParameterDirection.Output
            ' The procedure runs synchronously with the long timeout TekOpc.TimeOutGolem;
            ' SqlCommand requires cn to be open already.
            .ExecuteNonQuery()
            ' Outputs map to locals as follows: ProdVredn to PecFisc, VkalkDan to PNab, ObvrskaDan
            ' to leb, VrednProd to ProdVred, NabVred to VkupNab and Uplata_Dr to VkupMarza; a
            ' DBNull in any of them gives 0.
            If Not .Parameters("@ProdVredn").Value Is DBNull.Value Then PecFisc = Convert.ToDecimal(.Parameters("@ProdVredn").Value) Else PecFisc = 0
            If Not .Parameters("@VkalkDan").Value Is DBNull.Value Then PNab = Convert.ToDecimal(.Parameters("@VkalkDan").Value) Else PNab = 0
            If Not .Parameters("@ObvrskaDan").Value Is DBNull.Value Then leb = Convert.ToDecimal(.Parameters("@ObvrskaDan").Value) Else leb = 0
            If Not .Parameters("@VrednProd").Value Is DBNull.Value Then ProdVred = Convert.ToDecimal(.Parameters("@VrednProd").Value) Else ProdVred = 0
            If Not .Parameters("@NabVred").Value Is DBNull.Value Then VkupNab = Convert.ToDecimal(.Parameters("@NabVred").Value) Else VkupNab = 0
            If Not .Parameters("@Uplata_Dr").Value Is DBNull.Value Then VkupMarza = Convert.ToDecimal(.Parameters("@Uplata_Dr").Value) Else VkupMarza = 0

        End With

        ' For "CG" the form gets Shema ("sp_KnigaTrg") as its second argument instead of the
        ' executed name "sp_KnigaTrg_CG"; every other country gets imeSpTK.
        If TekParam.Drzava = "CG" Then
            IzvPrep = New IzvPreglMater(ImeRepTK, Shema, NazRep, OrgEdin, Sub3)
        Else
            IzvPrep = New IzvPreglMater(ImeRepTK, imeSpTK, NazRep, OrgEdin, Sub3)
        End If

        IzvPrep.Text = NazRep
        IzvPrep.OutPutNa = EkranPrinter
        ' The calls run in this order: PostTekRep receives the already executed command, TrgKniga
        ' passes the totals, and Startuvaj then runs the report.
        IzvPrep.PostTekRep(cmdTrgKniga)
        IzvPrep.TrgKniga(PecFisc, PNab, leb, ProdVred, DatPocString, VkupNab, ProcL, ETOpis, VkupMarza)
        IzvPrep.Startuvaj()
        ' Output codes other than "E" or "G" still run Startuvaj, but the form is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPrep.Show()

    End Sub

    ''' <summary>
    ''' Runs a discount-unit variant with a fixed procedure and report and no country switch; it
    ''' reads five outputs and passes 0 as the margin total.
    ''' </summary>
    Public Shared Sub TrgKniga2(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE_Disk As String, ByVal DatOtv As String, _
                                ByVal DatPoc As String, ByVal DatKraj As String, ByVal PrikSoMarza As DaNe)
        Dim cmdTrgKniga As New SqlCommand
        Dim cmdCrTrgKniga As New SqlCommand
        ' DiskOEMoraPecFisk controls @MoraPecFisk, which is sent only when this setting is exactly
        ' "N".
        Dim ProcL, ETOpis, DiskOEMoraPecFisk As String
        Dim IzvPrep As IzvPreglMater
        Dim ImeRepTK As String = "crKnigaTrg2"
        Dim NazRep As String
        Dim OrgEdin, Sub3 As String
        Dim BazaOE As BazaOrgEd
        Dim leb, PNab As Decimal
        Dim PecFisc As Decimal
        Dim greskiBaza As Greski
        Dim DatPocString As String
        Dim ProdVred As Decimal
        Dim imeSpTK As String = "sp_KnigaTrg_Diskont"

        NazRep = "EVIDENCIJA NA TRGOVIJA"
        OrgEdin = ""
        Sub3 = ""
        PecFisc = 0
        Dim VkupNab As Decimal = 0
        Dim PrikaziSoM As String
        leb = 0
        ProcL = "EDB: " + TekParam.ZemiStr("EDB")
        PrikaziSoM = "N"
        ETOpis = TekParam.ZemiStr("ET_Opis")
        DiskOEMoraPecFisk = TekParam.ZemiStr("DiskOeMoraPecFisk")
        ' PrikSoMarza maps to "D" only for DaNe.Da; the "N" set above covers every other value.
        If PrikSoMarza = DaNe.Da Then PrikaziSoM = "D"
        BazaOE = New BazaOrgEd
        If BazaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, greskiBaza) Then
            OrgEdin = "ORG.EDINICA - DISKONT: " & SifOrgEd & " " & BazaOE.ImeOE
        End If
        ' The list of warehouse units is added on a new line even when the unit lookup failed, so
        ' the header can then begin with a line break.
        If KoiOE_Disk <> "" Then OrgEdin = OrgEdin + vbCrLf + "ORG.EDINICI - MAGACIN: " & KoiOE_Disk
        ' Here the period text is literal, whereas TrgKniga builds it from resource strings.
        If DatPoc <> "" Then Sub3 = "za period od " & Konv.DateTimeVoDat(DatPoc)
        If DatKraj <> "" Then Sub3 = Sub3 & " do " & Konv.DateTimeVoDat(DatKraj)
        ' Guarded here as well; an empty DatPoc leaves DatPocString empty.
        If DatPoc <> "" Then DatPocString = Konv.DateTimeVoDat(Format(Convert.todatetime(DatPoc), "dd/MM/yyyy")) Else DatPocString = ""
        With cmdTrgKniga
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = imeSpTK
            .Parameters.Clear()
            ' @PrikaziSoMarza is always sent, unlike the optional parameters of TrgKniga.
            .Parameters.Add(New SqlParameter("@PrikaziSoMarza", PrikaziSoM))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            ' KoiOE_Disk is passed as text, unchanged, to both the procedure and the header, and
            ' an empty value becomes DBNull.
            If KoiOE_Disk <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_Oe_Diskont", KoiOE_Disk))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Oe_Diskont", DBNull.Value))
            End If
            If DatOtv <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Otv", Convert.todatetime(DatOtv)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Otv", DBNull.Value))
            End If
            If DatPoc <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.todatetime(DatPoc)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatKraj <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.todatetime(DatKraj)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            ' Any DiskOeMoraPecFisk value other than "N", including an empty one, leaves
            ' @MoraPecFisk out.
            If DiskOEMoraPecFisk = "N" Then .Parameters.Add(New SqlParameter("@MoraPecFisk", "N"))
            ' There is no @Uplata_Dr output here, so this routine has one output fewer than
            ' TrgKniga.
            .Parameters.Add(New SqlParameter("@ProdVredn", SqlDbType.Decimal))
            .Parameters("@ProdVredn").Value = 0
            .Parameters("@ProdVredn").Precision = 18
            .Parameters("@ProdVredn").Scale = 4
            .Parameters("@ProdVredn").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@VkalkDan", SqlDbType.Decimal))
            .Parameters("@VkalkDan").Value = 0
            .Parameters("@VkalkDan").Precision = 18
            .Parameters("@VkalkDan").Scale = 4
            .Parameters("@VkalkDan").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@ObvrskaDan", SqlDbType.Decimal))
            .Parameters("@ObvrskaDan").Value = 0
            .Parameters("@ObvrskaDan").Precision = 18
            .Parameters("@ObvrskaDan").Scale = 4
            .Parameters("@ObvrskaDan").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@VrednProd", SqlDbType.Decimal))
            .Parameters("@VrednProd").Value = 0
            .Parameters("@VrednProd").Precision = 18
            .Parameters("@VrednProd").Scale = 4
            .Parameters("@VrednProd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@NabVred", SqlDbType.Decimal))
            .Parameters("@NabVred").Value = 0
            .Parameters("@NabVred").Precision = 18
            .Parameters("@NabVred").Scale = 4
            .Parameters("@NabVred").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            ' The mapping and the DBNull-to-zero rule are the same as in TrgKniga, for the five
            ' outputs this procedure returns.
            If Not .Parameters("@ProdVredn").Value Is DBNull.Value Then PecFisc = Convert.ToDecimal(.Parameters("@ProdVredn").Value) Else PecFisc = 0
            If Not .Parameters("@VkalkDan").Value Is DBNull.Value Then PNab = Convert.ToDecimal(.Parameters("@VkalkDan").Value) Else PNab = 0
            If Not .Parameters("@ObvrskaDan").Value Is DBNull.Value Then leb = Convert.ToDecimal(.Parameters("@ObvrskaDan").Value) Else leb = 0
            If Not .Parameters("@VrednProd").Value Is DBNull.Value Then ProdVred = Convert.ToDecimal(.Parameters("@VrednProd").Value) Else ProdVred = 0
            If Not .Parameters("@NabVred").Value Is DBNull.Value Then VkupNab = Convert.ToDecimal(.Parameters("@NabVred").Value) Else VkupNab = 0
        End With
        ' The report name and procedure name are fixed for this routine, so the form always
        ' receives crKnigaTrg2 and sp_KnigaTrg_Diskont.
        IzvPrep = New IzvPreglMater(ImeRepTK, imeSpTK, NazRep, OrgEdin, Sub3)
        IzvPrep.Text = NazRep
        IzvPrep.OutPutNa = EkranPrinter
        IzvPrep.PostTekRep(cmdTrgKniga)
        ' 0D fills the margin argument, because this procedure returns no margin total.
        IzvPrep.TrgKniga(PecFisc, PNab, leb, ProdVred, DatPocString, VkupNab, ProcL, ETOpis, 0D)
        IzvPrep.Startuvaj()
        ' As in TrgKniga, the form is shown only for "E" or "G", after Startuvaj has run.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPrep.Show()

    End Sub


End Class
