' Two shared report launchers each build a stored-procedure SqlCommand from text filter arguments,
' turning each empty filter into a database NULL, and hand it to an IzvPreglKomerc report window.
' Both follow the same order: pick layout, title and orientation, fill the command's parameters,
' construct the report from the layout and procedure names, collect the filter description lines
' through IzvPreglOpisi.PopolniOpisi, set output target and orientation, pass the command with
' PostTekRep, apply a report-specific display setting, then call Startuvaj. The report form is
' shown only when the output code is "E" or "G". STTPoKomercReg switches layout on PrikTezina,
' while ProdPoMesEkstInt will not run unless both document-type filters are given.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc
    ''' <summary>
    ''' Calls sp_STT_Komercijalisti_Brendovi with one named parameter per filter. An empty string
    ''' means "no filter" and is sent as DBNull.Value. Non-empty numeric codes are converted before
    ''' binding, so the conversions decide which bad inputs fail.
    ''' </summary>
    Public Shared Sub STTPoKomercReg(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, _
                                  ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
                                  ByVal KupOd As String, ByVal KupDo As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, _
                                  ByVal TipKup As String, _
                                  ByVal Brand As String, ByVal Zbiren As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                                  ByVal KoiGradovi As String, ByVal Pat As String, _
                                  ByVal TipDokProd As String, _
                                  ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Regioni As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
                                  ByVal KomercKako As String, ByVal Nivo As String, ByVal Kateg As String, _
                                  ByVal RabDenMes As Integer, ByVal RabDenPer As Integer, ByVal PrikTezina As DaNe, ByVal GrPat As String, ByVal Kto As String)
        ' The command is only configured in this method and never executed here. It reaches the
        ' report through PostTekRep once every parameter has been added.
        Dim cmd As SqlCommand = New SqlCommand
        Dim cr As IzvPreglKomerc
        Dim cro As IzvPreglOpisi
        Dim sKomandaMaster As String, sNaslov As String, sOpisMaster As String, sProc As String, sOpisDet As String
        Dim sFla() As String
        Dim ssCrV As String

        ' These defaults describe the PrikTezina = DaNe.Da case: the crSTTKomercReg layout, the
        ' per-salesperson title and portrait "P" orientation.
        sProc = "crSTTKomercReg"
        sKomandaMaster = "sp_STT_Komercijalisti_Brendovi"
        sNaslov = "STT PO KOMERCIJALISTI I REGIONI"
        sOpisMaster = ""
        sOpisDet = ""
        ssCrV = "P"

        ' Only DaNe.Ne swaps in the crSTTReg layout, landscape "L" and the regional title, and the
        ' stored procedure stays the same. The parameter branch below tests DaNe.Da instead, so
        ' the two checks are not exact mirrors of each other.
        If PrikTezina = DaNe.Ne Then
            ssCrV = "L"
            sProc = "crSTTReg"
            sNaslov = "STT PO REGIONI"
        End If

        ' The description copy has apostrophes and spaces removed, so "'A', 'B'" becomes "A,B".
        ' The raw GrPat text is what goes to @GrPat further down.
        If GrPat <> "" Then
            sOpisMaster = Replace(Replace(GrPat, "'", ""), " ", "")
        End If


        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            ' With CommandType.StoredProcedure, parameters bind by name, so the order of the Add
            ' calls below does not matter. Each name must still match a parameter of the
            ' procedure.
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sKomandaMaster

            ' The same flag drives both switches: DaNe.Da sends @PrikaziSto "T" with @PoArtHier
            ' "D", and any other value sends "K" with "N".
            If PrikTezina = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@PrikaziSto", "T"))

                .Parameters.Add(New SqlParameter("@PoArtHier", "D"))
            Else
                .Parameters.Add(New SqlParameter("@PrikaziSto", "K"))

                .Parameters.Add(New SqlParameter("@PoArtHier", "N"))
            End If

            ' RabDenMes maps to @VkDenovi and RabDenPer to @Denovi. The same two values are passed
            ' again to MesIzvNestle, so keep the two places in step.
            .Parameters.Add(New SqlParameter("@VkDenovi", RabDenMes))
            .Parameters.Add(New SqlParameter("@Denovi", RabDenPer))

            If Kateg = "" Then
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", Kateg))
            End If

            ' Unlike the other filters, the organisational-unit code is judged by its integer
            ' value. Any text that Konv.TxtVoInt turns into 0 sends NULL, and otherwise the value
            ' is re-converted with Konv.TxtVoInt16.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If

            ' Pod1 to Pod5 go through Konv.TxtVoInt16, while Drugo1 to Drugo5 below go through
            ' Konv.ObjVoInt. SqlParameter infers the database type from the .NET type of the
            ' value, so the two groups can reach the procedure with different SQL types.
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            ' Convert.ToDateTime parses using the current culture. Text it cannot parse throws a
            ' FormatException here, before any report object is created.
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

            ' KomercKako is bound as given with no empty-to-NULL check, so an empty string reaches
            ' the procedure as an empty string.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))


            ' Each end of the article range is checked on its own, so leaving one end empty gives
            ' an open-ended range with a NULL bound on that side.
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If

            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If


            ' Regioni and KoiGradovi further down are passed as a single text value each, exactly
            ' as the caller built them.
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand and Zbiren are narrowed to Int16 here, while ProdPoMesEkstInt converts the
                ' same kind of codes with Convert.ToInt32.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            If Zbiren = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(Zbiren)))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If

            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If

            ' IIf returns Object, which lets the two branch types differ. This sends the
            ' unmodified GrPat, quotes and spaces included, while the cleaned copy is used only
            ' for the description.
            .Parameters.Add(New SqlParameter("@GrPat", IIf(GrPat = "", DBNull.Value, GrPat)))

            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If

        End With

        ' The constructor receives the layout name, the procedure name, the title and the two
        ' description texts chosen above.
        cr = New IzvPreglKomerc(sProc, sKomandaMaster, sNaslov, sOpisMaster, sOpisDet)
        cr.ImaFlaOpisi = True
        cro = New IzvPreglOpisi

        ' PopolniOpisi takes its many arguments purely by position, and the "" and DaNe.Ne entries
        ' fill slots this report does not use. Here SifOrgEd and KoiOrgEd take the first two
        ' slots, while ProdPoMesEkstInt puts its group code in the third. Moving any argument
        ' silently changes which description it labels.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, _
                                         "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, _
                                         DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, TipKup, "", "", TipDokProd, "", "", "", Brand, DaNe.Ne, "", Pod1, _
                                         DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", Zbiren, DaNe.Ne, "", Pat, _
                                         DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, Regioni, Drugo1, DaNe.Ne, "", Drugo2, _
                                         DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                                         "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", sFla, "", "")
        ' sFla is handed to the report only after PopolniOpisi has been called with it, because
        ' ImaFlaOpisi was switched on above.
        cr.FlaOpisi = sFla
        cr.Text = sNaslov


        cr.OutPutNa = EkranPrinter
        ' This is "P" or "L", as chosen by the PrikTezina check at the start.
        cr.Orientacija = ssCrV
        cr.PostTekRep(cmd)
        ' This runs between PostTekRep and Startuvaj, the same slot ProdPoMesEkstInt uses for its
        ' Prikazi call.
        cr.MesIzvNestle(RabDenMes, RabDenPer)
        cr.Startuvaj()
        ' Only the "E" and "G" output codes open the report as a form. Any other code gets
        ' Startuvaj alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cr.Show()
        End If

    End Sub


    ''' <summary>
    ''' Calls sp_ZV_Fakturirano with separate external and internal document-type filters. The
    ''' remaining filters follow the same empty-to-NULL rule as STTPoKomercReg, and the display
    ''' letter is passed to the report instead of to the procedure.
    ''' </summary>
    Public Shared Sub ProdPoMesEkstInt(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Konto As String, _
                                       ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal KFLok As DaNe, _
                                       ByVal Brand As String, ByVal ZbBrand As String, ByVal PrikIskl As DaNe, _
                                       ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
                                       ByVal Drugo5 As String, ByVal SifTar As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Danok As DaNe, ByVal Prik As PrikaziSto, ByVal TipDokEkst As String, ByVal TipDokInt As String)

        Dim cmd As SqlCommand = New SqlCommand
        Dim cr As IzvPreglKomerc
        Dim cro As IzvPreglOpisi
        Dim sKomandaMaster As String, sNaslov As String, sOpisMaster As String, sOpisDet As String, sProc As String
        Dim sFla() As String
        Dim g As Greski
        Dim ImeProc As String
        ' _SoDDV starts as "D" and becomes "N" only when Danok is DaNe.Ne. _SamoLokac stays empty
        ' unless KFLok is DaNe.Da.
        Dim _SoDDV As String = "D"
        Dim _SamoLokac As String = ""

        sProc = "crProdPoMesEkstInt"
        ImeProc = "sp_ZV_Fakturirano"

        sNaslov = "PRODA@BA PO MESECI (eksterno/interno)"
        sOpisMaster = ""
        sOpisDet = ""


        ' Both document types are required. If either is missing, the message keyed "VnTipDok" is
        ' shown and the method returns before any command or report is built.
        If TipDokEkst = "" OrElse TipDokInt = "" Then
            Msg.Por("VnTipDok")
            Return
        End If

        ' The master description lists the external and internal document types on two separate
        ' lines.
        sOpisMaster = "Tip na dok. eksterno: " & TipDokEkst
        sOpisMaster = sOpisMaster & vbCrLf & "Tip na dok. interno: " & TipDokInt

        ' This flag is inverted: PrikIskl = DaNe.Ne gives "D", and any other value gives "N". For
        ' example, PrikIskl = DaNe.Da sends @Iskluci = 'N'.
        Dim Ede As String = "N"
        If PrikIskl = DaNe.Ne Then Ede = "D"
        If KFLok = DaNe.Da Then _SamoLokac = "D"
        If Danok = DaNe.Ne Then _SoDDV = "N"


        ' This report is always landscape, whatever the filters.
        Dim _Orient As String = "L"
        ' Only PrikaziSto.BTezina ("T") and PrikaziSto.Vrednost ("V") change the default "K". The
        ' letter is never bound as a SQL parameter; it goes to cr.Prikazi after the command is
        ' posted.
        Dim _PrikaziSto As String = "K"
        If Prik = PrikaziSto.BTezina Then
            _PrikaziSto = "T"
        ElseIf Prik = PrikaziSto.Vrednost Then
            _PrikaziSto = "V"
        End If

        ' The account is looked up only to label the report. When Podigni fails, no line is added
        ' to sOpisDet, but the account is still sent as the @Kto filter.
        If Konto <> "" Then
            Dim p As New BazaKomint
            If p.Podigni(Konto, PodigniOpcii.Postoecki, g) Then
                ' The trailing vbCrLf is removed again by the Trim applied when the report is
                ' constructed.
                sOpisDet = "Dobavuva~: " & Konto & " " & p.ImeKup & vbCrLf
            End If
        End If


        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeProc

            ' These two parameters skip the empty-to-NULL check because the guard above has
            ' already rejected empty values.
            .Parameters.Add(New SqlParameter("@TipDokProdExt", TipDokEkst))
            .Parameters.Add(New SqlParameter("@TipDokProdInt", TipDokInt))

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Here the organisational unit is tested only for empty text, not for zero as in
                ' STTPoKomercReg, and it is converted with Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", GOrgEd))
            End If

            ' Unparseable date text throws from Convert.ToDateTime, as in STTPoKomercReg.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_do", Convert.ToDateTime(DatDo)))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If


            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If SifTar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", SifTar))
            End If


            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            ' @KFLokacija is either "D" or NULL and is never sent as "N".
            If _SamoLokac = "D" Then
                .Parameters.Add(New SqlParameter("@KFLokacija", _SamoLokac))
            Else
                .Parameters.Add(New SqlParameter("@KFLokacija", DBNull.Value))
            End If


            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Convert.ToInt32 throws a FormatException for non-numeric text and an
                ' OverflowException for values outside the Int32 range.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            ' @Iskluci and @SoDDV always carry a letter and are never NULL.
            .Parameters.Add(New SqlParameter("@Iskluci", Ede))
            .Parameters.Add(New SqlParameter("@SoDDV", _SoDDV))

            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

        End With

        ' Trim removes the line break left at the end of sOpisDet after the account line, and any
        ' surrounding whitespace in the master text.
        cr = New IzvPreglKomerc(sProc, ImeProc, sNaslov, sOpisMaster.Trim, sOpisDet.Trim)
        cr.ImaFlaOpisi = True
        cro = New IzvPreglOpisi

        ' The slot layout here differs from the call in STTPoKomercReg. GOrgEd sits third, KFLok
        ' follows Lokacija as a DaNe value, and _SoDDV and SifTar sit near the end, so each
        ' argument must stay in its exact position.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", GOrgEd, DatOd, DatDo, _
                                            "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, _
                                            DaNe.Ne, "", "", DaNe.Ne, Podgrupa, "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, _
                                            "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", ZbBrand, DaNe.Ne, _
                                            "", "", DaNe.Ne, "", Lokacija, KFLok, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, _
                                            "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, _
                                            "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", _SoDDV, SifTar, DaNe.Ne, "", sFla, "", "")
        cr.FlaOpisi = sFla
        cr.Text = sNaslov

        cr.OutPutNa = EkranPrinter
        cr.Orientacija = _Orient
        cr.PostTekRep(cmd)
        ' The "K", "T" or "V" chosen above reaches the report here, after PostTekRep and before
        ' Startuvaj.
        cr.Prikazi(_PrikaziSto)
        cr.Startuvaj()

        ' As in STTPoKomercReg, only the "E" and "G" output codes show the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cr.Show()
        End If
    End Sub


End Class
