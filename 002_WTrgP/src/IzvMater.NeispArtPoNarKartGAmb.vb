' Builds two material reports for IzvMater. Each shared method turns its string and DaNe arguments
' into flag letters and stored procedure parameters on a SqlCommand bound to cn. It then creates
' an IzvPreglMater, passes it the command through PostTekRep and a report-specific setup call,
' runs Startuvaj, and shows the form only for output code "E" or "G". Most empty filter strings
' become DBNull parameters, and non-empty dates go through Convert.ToDateTime, so a date that
' cannot be parsed throws before any report object exists. NeispArtPoNar never runs the command
' itself, while KartGAmb executes it first to read three decimal output values and hands them to
' the report.
Imports System.Drawing.Printing

Partial Public Class IzvMater

    ''' <summary>
    ''' Prepares the sp_NeisporacaniArt command and the crNeispArtPoNar report. The three DaNe
    ''' switches become "D"/"N" letters, and only the location switch is sent to the procedure.
    ''' </summary>
    Public Shared Sub NeispArtPoNar(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, _
          ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNarOd As String, ByVal DatNarDo As String, _
          ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, _
          ByVal Podgrupa As String, ByVal Lok As String, ByVal KFLok As DaNe, _
          ByVal StPoOrgEd As DaNe, ByVal ZbPoArt As DaNe)
        Dim OpisOpsti As String
        Dim com As New SqlClient.SqlCommand
        Dim rep As IzvPreglMater
        Dim ifcOpisi As IzvPreglOpisi
        Dim KFLokString As String, OpisParam As String, Tek As String
        Dim FlaOpisi() As String
        Dim KFStPoO As String, KFZbPoA As String
        Dim SPArt As String = "sp_NeisporacaniArt"
        Dim ImeRepTabela As String = "crNeispArtPoNar"
        Tek = "IZVE[TAJ ZA NEISPORA^ANI ARTIKLI"
        ' Defaults are set first and then flipped by the DaNe checks. For example, KFLok=Da,
        ' StPoOrgEd=Ne and ZbPoArt=Ne give KFLokString "D", KFStPoO "N" and KFZbPoA "N". KFStPoO
        ' stays "D" for any StPoOrgEd other than DaNe.Ne.
        KFLokString = "N"
        KFStPoO = "D"
        KFZbPoA = "N"
        If (KFLok = DaNe.Da) Then KFLokString = "D"
        If (StPoOrgEd = DaNe.Ne) Then KFStPoO = "N"
        If (ZbPoArt = DaNe.Da) Then KFZbPoA = "D"

        With com
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPArt
            ' Each optional filter follows the same pattern: an empty string sends DBNull,
            ' otherwise the value is sent. Only the organization code is converted, through
            ' Konv.ObjVoInt.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
            ' Document and order dates are parsed here with Convert.ToDateTime, so a malformed
            ' date string raises an exception at this point.
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", _
                        Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", _
                        Convert.ToDateTime(DatDokDo)))
            End If
            If DatNarOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", _
                        Convert.ToDateTime(DatNarOd)))
            End If
            If DatNarDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", _
                        Convert.ToDateTime(DatNarDo)))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            End If
            ' The location flag is always added, even when Lok is empty and @Lokacija is DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", KFLokString))
        End With
        rep = New IzvPreglMater(ImeRepTabela, SPArt, Tek, OpisParam, OpisOpsti)

        rep.ImaFlaOpisi = True
        ifcOpisi = New IzvPreglOpisi()

        ' Only the organization, document dates, articles, group, subgroup and location arguments
        ' are passed for the description block. The order dates are not among them, and the other
        ' slots receive empty strings or DaNe.Ne.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOE, "", DatDokOd, DatDokDo, _
                "", "", "", "", "", "", ArtikalOd, ArtikalDo, "", DaNe.Ne, "", DaNe.Ne, "", _
                DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", _
                DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
                DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                "", "", DaNe.Ne, "", Lok, KFLok, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, _
                "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
                DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")

        rep.FlaOpisi = FlaOpisi
        rep.Text = Tek
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(com)
        ' KFStPoO and KFZbPoA reach the report only through this call. They are never added as
        ' procedure parameters.
        rep.NeispArtNar(KFStPoO, KFZbPoA)
        rep.Startuvaj()
        ' Any other output code still runs Startuvaj but never calls Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Builds the packaging card. PoKomint picks between two procedures and two parameter sets, and
    ''' the header texts Tek, OpisParam and OpisOpsti are assembled from lookups before the command
    ''' runs.
    ''' </summary>
    Public Shared Sub KartGAmb(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal Komint As String, _
ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal SifAmb As String, _
ByVal PoKomint As DaNe, ByVal KupDob As KupuvacDobavuvac, ByVal Povratna As String, ByVal GAmb As DaNe, _
ByVal KoiOE As String, ByVal Objekt As String, ByVal KakovIzv As KakovReport, ByVal VklAmbDok As DaNe)

        Dim com As New SqlClient.SqlCommand
        Dim rep As IzvPreglMater
        Dim OpisParam As String
        Dim Tek As String
        Dim VklFalAmb As String

        Dim OpisOpsti As String
        Dim Greska As Greski, PrethLevZa As Decimal, PrethRazlZad As Decimal
        Dim SPArt As String = "sp_Kart_Ambalaza"
        Dim SPPrinc As String = "sp_Kart_Ambalaza"
        Dim ImeRepTabela As String = "crKartGAmb"
        Tek = "KARTICA NA AMBALA@A ZA KUPUVA^"
        OpisParam = ""
        OpisOpsti = "AMBALA@A" & vbNewLine

        Dim KakovPoKup As String, FilterPoObj As String
        Dim KojIzv As String

        ' These defaults survive whenever the matching output parameter comes back DBNull, so a
        ' missing coefficient counts as 1 rather than 0.
        PrethRazlZad = 0
        PrethLevZa = 0
        Dim PolKakov As IzvIfc.PolinjaReport
        Dim KoefLevaGA As Decimal = 1

        KakovPoKup = "K"
        FilterPoObj = "A"
        KojIzv = "C"
        VklFalAmb = "N"
        Dim IfcK As New IzvIfcKom

        ' KojIzv stays "C" unless KakovIzv is PoFakturi ("D") or PoKomintent ("K"). VklFalAmb
        ' becomes "D" only in this branch, when VklAmbDok is Da.
        If PoKomint = DaNe.Ne Then
            If KakovIzv = KakovReport.PoFakturi Then
                KojIzv = "D"
                OpisParam = "Vo odnos na dobavuva~i" & vbNewLine
            ElseIf KakovIzv = KakovReport.PoKomintent Then
                KojIzv = "K"
                OpisParam = "Vo odnos na kupuva~i" & vbNewLine
            End If
            If VklAmbDok = DaNe.Da Then
                VklFalAmb = "D"
                OpisParam = OpisParam & "Vklu~ena polna ambala`a" & vbNewLine
            End If
        Else
            ' The supplier title is chosen only for the per-komintent path. The other path gets
            ' its own title a few lines below.
            If KupDob = KupuvacDobavuvac.Dobavuvac Then
                Tek = "KARTICA NA AMBALA@A ZA DOBAVUVA^"
            End If
        End If
        ' FilterPoObj "G" is later sent as @Amb_GAmb and also passed to SostGAmbalaza, so it
        ' affects both the data and the report setup.
        If GAmb = DaNe.Da Then
            OpisOpsti = "GRUPNA AMABALA@A" & vbNewLine
            FilterPoObj = "G"
        End If
        ' SPArt switches procedures, but SPPrinc keeps the original name, and SPPrinc is what the
        ' report constructor receives.
        If PoKomint = DaNe.Ne Then
            SPArt = "sp_Kart_Ambalaza_OE"
            Tek = "KARTICA NA AMBALA@A ZA ORGANIZACIONA EDINICA"
        End If

        If KupDob = KupuvacDobavuvac.Dobavuvac Then
            KakovPoKup = "D"
        End If

        ' A lookup that fails leaves the text unchanged. Greska is filled but never checked.
        If Komint <> "" Then
            Dim Kup As New BazaKomint
            If Kup.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                OpisParam = OpisParam & Komint & " " & Kup.ImeKup.Trim
            End If
        End If
        If Objekt <> "" Then
            Dim Objek As New BazaKObj
            ' The object is looked up by both Komint and Objekt, so its name can only be found
            ' together with the komintent code.
            If Objek.Podigni(Komint, Objekt, PodigniOpcii.Postoecki, Greska) Then
                OpisParam = OpisParam & vbNewLine & Objekt & " " & Objek.ImeObj
            End If
        End If
        If SifOrgEd <> "" Then
            Dim Orged As New BazaOrgEd
            If Orged.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                ' These assignments replace OpisOpsti rather than append to it. If both SifOrgEd
                ' and KoiOE resolve, the KoiOE line wins and the earlier heading is dropped.
                OpisOpsti = SifOrgEd & " " & Orged.ImeOE & vbNewLine
            End If
        End If
        If KoiOE <> "" Then
            Dim GrOrg As New BazaGrOrg
            If GrOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                OpisOpsti = KoiOE & " " & GrOrg.ImeGrOrg.Trim & vbNewLine
            End If
        End If

        ' The packaging and date lines are appended after whichever heading is left in OpisOpsti.
        If SifAmb <> "" Then
            Dim Amb As New BazaAmbal
            If Amb.Podigni(SifAmb, PodigniOpcii.Postoecki, Greska) Then
                OpisOpsti = OpisOpsti & SifAmb & " " & Amb.ImeAmb & vbNewLine
            End If
        End If
        If DatDokOd <> "" Then
            ' The label comes from the report field definition when one is found, otherwise a
            ' fixed text is used. DatDokDo is formatted even when it is empty.
            If IfcK.NajdiPoleReportIma("kkDatDokOd", PolKakov) Then
                OpisOpsti = OpisOpsti & PolKakov.Tekst & Konv.DateTimeVoDat(DatDokOd) & _
                    " to " & Konv.DateTimeVoDat(DatDokDo)
            Else
                OpisOpsti = OpisOpsti & "dok. od " & Konv.DateTimeVoDat(DatDokOd) & _
                                       " do " & Konv.DateTimeVoDat(DatDokDo)

            End If
        End If

        With com
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SPArt

            ' For example, PoKomint=Ne with KakovIzv=PoFakturi and VklAmbDok=Da sends
            ' @VkluciAmbOdDok="D" and @KojIzv="D" to sp_Kart_Ambalaza_OE. None of the komintent or
            ' object parameters are sent on that path.
            If PoKomint = DaNe.Da Then
                If Komint = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@KupDob", KakovPoKup))

                .Parameters.Add(New SqlClient.SqlParameter("@Amb_GAmb", FilterPoObj))

                If Objekt = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
                Else
                    ' Objekt is converted to an integer only on the per-komintent path.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Konv.ObjVoInt(Objekt)))
                End If
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VkluciAmbOdDok", VklFalAmb))
                .Parameters.Add(New SqlClient.SqlParameter("@KojIzv", KojIzv))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
            End If
            If SifAmb = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", SifAmb))
            End If

            ' Unlike the other filters, @Povratna is sent as given, so an empty string is not
            ' turned into DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Povratna", Povratna))

            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            ' Three decimal output parameters with scale 4 start as DBNull. The procedure fills
            ' them with the prior balances and the coefficient.
            .Parameters.Add(New SqlClient.SqlParameter("@PrethZadolz", SqlDbType.Decimal))
            .Parameters("@PrethZadolz").Value = DBNull.Value
            .Parameters("@PrethZadolz").Scale = 4
            .Parameters("@PrethZadolz").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@PrethRazdolz", SqlDbType.Decimal))
            .Parameters("@PrethRazdolz").Value = DBNull.Value
            .Parameters("@PrethRazdolz").Scale = 4
            .Parameters("@PrethRazdolz").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@VoGamb", SqlDbType.Decimal))
            .Parameters("@VoGamb").Value = DBNull.Value
            .Parameters("@VoGamb").Scale = 4
            .Parameters("@VoGamb").Direction = ParameterDirection.Output

            ' The command is executed here, synchronously, so the output values exist before the
            ' report is built. The same command object, with its parameters still attached, is
            ' then handed to PostTekRep.
            .ExecuteNonQuery()

            ' Each output value is read only when the procedure returned a non-null value.
            ' Otherwise the defaults set earlier (0, 0, 1) remain.
            If Not (.Parameters("@PrethZadolz").Value Is System.DBNull.Value) Then
                PrethLevZa = Convert.ToDecimal(.Parameters("@PrethZadolz").Value)
            End If
            If Not (.Parameters("@PrethRazdolz").Value Is System.DBNull.Value) Then
                PrethRazlZad = Convert.ToDecimal(.Parameters("@PrethRazdolz").Value)
            End If

            If Not (.Parameters("@VoGamb").Value Is System.DBNull.Value) Then
                KoefLevaGA = Convert.ToDecimal(.Parameters("@VoGamb").Value)
            End If

        End With

        rep = New IzvPreglMater(ImeRepTabela, SPPrinc, Tek, OpisParam, OpisOpsti)

        rep.Text = Tek
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(com)
        ' Passes the prior balances and the coefficient to the report before Startuvaj runs,
        ' together with the FilterPoObj letter ("A" or "G").
        rep.KartGAmbalaza(PrethLevZa, PrethRazlZad, KoefLevaGA)
        rep.SostGAmbalaza(FilterPoObj)
        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If
    End Sub
End Class
