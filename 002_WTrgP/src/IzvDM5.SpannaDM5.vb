' Builds and launches the report that runs the stored procedure sp_SMD_Analiza_Spanna over filters
' chosen by the caller. SpannaDM5 turns each filter value into two things: a readable header line,
' looked up by code and gathered into Komentar or Avtor, and a SqlCommand parameter. Both texts
' and the command then go to a new IzvPreglDM5 form, which is started and, for some output
' targets, shown. aFLT_Param and aFLT_Opisi do the same two jobs for a
' NasPanelPopUpArtikli.AFLTStru filter set: one adds parameters to a given command and the other
' appends header lines to caller-owned strings. Both paths use the same parameter names.
Partial Public Class IzvDM5

    '##################################################################################################################
    Public Shared Sub SpannaDM5(ByVal EkranPrinter As String, ByVal SifOe As String, ByVal SifGrOrg As String, ByVal PrikPoObj As Boolean, _
                               ByVal DatProdOd As Date, ByVal DatProdDo As Date, ByVal SiteDatProd As Boolean, _
                               ByVal Podg As String, ByVal Gr As String, ByVal Asort As String, ByVal Obl As String, ByVal PodObl As String, _
                               ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kto As String, ByVal Brand As String, ByVal ZBrand As String, _
                               ByVal Layout As String, ByVal Lok As String, ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, _
                                 ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal ADrugo6 As String, ByVal ADrugo7 As String, ByVal LayOutUnit As String, _
                                ByVal ListaSifArt As String, _
                                ByVal PatMan As String, ByVal PatRef As String)

        ' The command is filled in the With block below and then handed, still unexecuted, to the
        ' report form.
        Dim cmdNekoj As New SqlClient.SqlCommand
        Dim frmNekoj As IzvPreglDM5
        ' ImeSPNeko serves both as the command text and as a constructor argument of the form, and
        ' OpisNeko serves both as the window caption and as another constructor argument.
        Dim ImeSPNeko As String = "sp_SMD_Analiza_Spanna"
        Dim OpisNeko As String = "Analiza Spanne"
        Dim RepNeko As String = "crNemaTakov"

        ' Two header texts are built side by side: Komentar collects the period, org-unit,
        ' org-group, group, subgroup and assortment lines, and Avtor collects the rest. Both start
        ' empty, so the later concatenations never work on Nothing.
        Dim Avtor As String
        Dim Komentar As String

        Avtor = ""
        Komentar = ""

        ' When SiteDatProd is False a date range is in force, so the header gets the two resource
        ' strings around the short dates. The same flag later decides whether @Datum_Od and
        ' @Datum_Do are sent at all.
        If SiteDatProd = False Then Komentar = resOpisi.GetStrRob("p-od") & DatProdOd.ToShortDateString() & resOpisi.GetStrRob("p-do") & DatProdDo.ToShortDateString()
        ' Each following piece starts with vbCrLf, so if the date line is absent Komentar begins
        ' with a line break. For example, SiteDatProd True with SifOe set gives vbCrLf & SifOe & "
        ' " & name, which the Trim at form construction reduces to a single line.
        If SifOe <> "" Then
            Komentar = Komentar & vbCrLf & SifOe & " " & BazaOrgEd.ImeDaj(SifOe)
        End If
        If SifGrOrg <> "" Then
            Komentar = Komentar & vbCrLf & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)
        End If

        ' One Greski variable is passed to every Podigni lookup below.
        Dim aNekoj As Greski
        If Gr <> "" Then
            Dim qGr As BazaGrupi = New BazaGrupi
            ' When Podigni with Postoecki returns False, only the header line is dropped. The
            ' group code is still sent to the procedure further down, so a code with no match
            ' still takes part in the filter.
            If qGr.Podigni(Gr, PodigniOpcii.Postoecki, aNekoj) Then
                Komentar = Komentar & vbCrLf & Gr & " " & qGr.ImeGrupa
            End If
        End If
        If Podg <> "" Then
            Dim qPodgr As BazaPodgrupi = New BazaPodgrupi
            If qPodgr.Podigni(Podg, PodigniOpcii.Postoecki, aNekoj) Then
                Komentar = Komentar & vbCrLf & Podg & " " & qPodgr.ImePodGr
            End If
        End If
        If Asort <> "" Then
            Dim qAsort As BazaAsortiman = New BazaAsortiman

            If qAsort.Podigni(Asort, PodigniOpcii.Postoecki, aNekoj) Then
                Komentar = Komentar & vbCrLf & Asort & " " & qAsort.Ime_Asort
            End If
        End If

        If Obl <> "" Then
            Dim qObl As BazaOblast = New BazaOblast
            If qObl.Podigni(Obl, PodigniOpcii.Postoecki, aNekoj) Then
                ' Avtor is assigned here, not appended, because Oblast is the first candidate
                ' piece of Avtor. Every later piece appends after it.
                Avtor = Obl & " " & qObl.Ime_Oblast
            End If
        End If

        If PodObl <> "" Then
            Dim qPodObl As BazaPodOblast = New BazaPodOblast
            If qPodObl.Podigni(PodObl, PodigniOpcii.Postoecki, aNekoj) Then
                Avtor = Avtor & vbCrLf & PodObl & " " & qPodObl.Ime_PodOblast
            End If
        End If

        If PatMan <> "" Then
            Avtor = Avtor & vbCrLf & "Men.Asort:" & PatMan & " " & BazaPatnici.ImeDaj(PatMan)
        End If

        If PatRef <> "" Then
            Avtor = Avtor & vbCrLf & "Ref.Asort:" & PatRef & " " & BazaPatnici.ImeDaj(PatRef)
        End If

        Dim sArtIme As String = ""
        ' The article range text is gathered in sArtIme first so it lands on one Avtor line.
        ' Example: with both ends found it reads "ArtOd name1 " then a space, the p-do resource
        ' text, then "ArtDo name2". With only ArtDo found it is the same tail starting with a
        ' space.
        If ArtOd <> "" Then
            Dim qArt As BazaArtikl = New BazaArtikl
            If qArt.Podigni(ArtOd, PodigniOpcii.Postoecki, aNekoj) Then
                sArtIme = ArtOd & " " & qArt.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim qArt As BazaArtikl = New BazaArtikl
            If qArt.Podigni(ArtDo, PodigniOpcii.Postoecki, aNekoj) Then
                sArtIme = sArtIme & " " & resOpisi.GetStrRob("p-do") & ArtDo & " " & qArt.ImeArt
            End If
        End If
        If (sArtIme <> "") Then
            Avtor = Avtor & vbCrLf & sArtIme
        End If

        If Kto <> "" Then
            Dim qKup As BazaKomint = New BazaKomint
            If qKup.Podigni(Kto, PodigniOpcii.Postoecki, aNekoj) Then
                ' This piece is joined with the fa-dob resource text instead of vbCrLf, so it
                ' continues the current last line of Avtor.
                Avtor = Avtor & resOpisi.GetStrRob("fa-dob") & Kto & " " & qKup.ImeKup
            End If
        End If

        If Layout <> "" Then
            Dim qLayout As BazaLayOut = New BazaLayOut()
            If qLayout.Podigni(Layout, PodigniOpcii.Postoecki, aNekoj) Then
                Avtor = Avtor & vbCrLf & Layout & " " & qLayout.Ime_Layout
            End If
        End If

        If LayOutUnit <> "" Then
            Dim qLayoutUnit As BazaLayOutUnit = New BazaLayOutUnit()
            If qLayoutUnit.Podigni(LayOutUnit, PodigniOpcii.Postoecki, aNekoj) Then
                Avtor = Avtor & vbCrLf & LayOutUnit & " " & qLayoutUnit.Ime_LayoutUnit
            End If
        End If

        If ListaSifArt <> "" Then
            ' Only the list passed through UnvStr.DesnoPopolni with width 65, followed by " ...",
            ' goes into the header. The full list is still sent as @ListaSifArt.
            Avtor = Avtor & vbCrLf & UnvStr.DesnoPopolni(ListaSifArt, 65, " "c) & " ..."
        End If

        With cmdNekoj
            ' cn is the connection held outside this class, and TekOpc.TimeOutGolem supplies the
            ' command timeout.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ImeSPNeko

            ' Parameters follow two patterns. Those inside If blocks are left out when empty, so
            ' the procedure's declared default applies. The IIf ones are always sent and carry
            ' DBNull for an empty filter.
            If SiteDatProd = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatProdOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatProdDo))
            End If
            If SifOe <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", SifOe))
            End If
            If SifGrOrg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", SifGrOrg))
            End If
            ' @Zbirno is sent, with the value "D", only when PrikPoObj is False; otherwise it is
            ' omitted.
            If PrikPoObj = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Zbirno", "D"))
            End If
            ' IIf returns Object, so the SqlParameter value is either the code string or
            ' DBNull.Value.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Asort", IIf(Asort = "", DBNull.Value, Asort)))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oblast", IIf(Obl = "", DBNull.Value, Obl)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PodOblast", IIf(PodObl = "", DBNull.Value, PodObl)))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
            ' Brand, ZBrand, the Drugo values and the layout unit go through Konv.ObjVoInt before
            ' being sent. Group, subgroup, assortment, area, article, Kto, layout and location
            ' codes are sent as strings.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Zbiren", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Layout", IIf(Layout = "", DBNull.Value, Layout)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_LayoutUnit", IIf(LayOutUnit = "", DBNull.Value, Konv.ObjVoInt(LayOutUnit))))

            If ListaSifArt <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ListaSifArt", ListaSifArt))
            End If

            If PatMan <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Man", PatMan))
            End If
            If PatRef <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Ref", PatRef))
            End If
        End With

        ' Both header texts are trimmed here, which removes the leading vbCrLf left when the first
        ' candidate piece of a text was missing.
        frmNekoj = New IzvPreglDM5(RepNeko, ImeSPNeko, OpisNeko, Komentar.Trim, Avtor.Trim)

        frmNekoj.Text = OpisNeko
        ' The output target and the command are both set before Startuvaj is called.
        frmNekoj.OutPutNa = EkranPrinter
        frmNekoj.PostTekRep(cmdNekoj)
        frmNekoj.Startuvaj()
        ' The form is shown only for EkranPrinter "E" or "G". Any other value leaves it unshown
        ' after Startuvaj has run.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmNekoj.Show()
        End If

    End Sub

    '***************************************************************************************************************************
    '***************************************************************************************************************************
    Private Shared Sub aFLT_Param(ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, ByVal cmdNekoj As SqlClient.SqlCommand)

        ' Appends a parameter to the caller's command for each non-empty field of aFLT. Empty
        ' fields are omitted rather than sent as DBNull. Every value goes in as the field's
        ' string, with no Konv.ObjVoInt step. Parameters already on the command are kept, since
        ' nothing here clears the collection.
        With cmdNekoj
            If aFLT.Grupa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", aFLT.Grupa))
            End If
            If aFLT.Podgrupa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", aFLT.Podgrupa))
            End If
            If aFLT.Asortiman <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Asort", aFLT.Asortiman))
            End If

            If aFLT.Oblast <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oblast", aFLT.Oblast))
            End If
            If aFLT.PodOblast <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PodOblast", aFLT.PodOblast))
            End If

            If aFLT.ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", aFLT.ArtOd))
            End If
            If aFLT.ArtDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", aFLT.ArtDo))
            End If

            If aFLT.Dobavuvac <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", aFLT.Dobavuvac))
            End If
            If aFLT.Brand <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", aFLT.Brand))
            End If
            If aFLT.ZBrand <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Zbiren", aFLT.ZBrand))
            End If
            If aFLT.Lokacija <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", aFLT.Lokacija))
            End If

            If aFLT.LayOutUnit <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_LayoutUnit", aFLT.LayOutUnit))
            End If

            If aFLT.Drugo1 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", aFLT.Drugo1))
            End If
            If aFLT.Drugo2 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", aFLT.Drugo2))
            End If
            If aFLT.Drugo3 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", aFLT.Drugo3))
            End If
            If aFLT.Drugo4 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", aFLT.Drugo4))
            End If
            If aFLT.Drugo5 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", aFLT.Drugo5))
            End If
            If aFLT.Drugo6 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", aFLT.Drugo6))
            End If
            If aFLT.Drugo7 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", aFLT.Drugo7))
            End If

            If aFLT.ListaSifArt <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ListaSifArt", aFLT.ListaSifArt))
            End If


            If aFLT.PatMan <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Man", aFLT.PatMan))
            End If
            If aFLT.PatRef <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Ref", aFLT.PatRef))
            End If

        End With

    End Sub

    '***************************************************************************************************************************
    Private Shared Sub aFLT_Opisi(ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, ByRef Avtor As String, ByRef Komentar As String)

        ' Appends one header line per non-empty aFLT field to the caller's strings, each with a
        ' leading vbCrLf, so the result starts with a line break unless the caller trims it.
        ' Group, subgroup, article range and article list go to Avtor, and the other fields go to
        ' Komentar. Names come from each table's shared ImeDaj rather than an instance Podigni.
        If aFLT.Grupa <> "" Then
            Avtor = Avtor & vbCrLf & aFLT.Grupa & " " & BazaGrupi.ImeDaj(aFLT.Grupa)
        End If
        If aFLT.Podgrupa <> "" Then
            Avtor = Avtor & vbCrLf & "Podgr:" & aFLT.Podgrupa & " " & BazaPodgrupi.ImeDaj(aFLT.Podgrupa)
        End If
        If aFLT.Asortiman <> "" Then
            Komentar = Komentar & vbCrLf & "Asort:" & aFLT.Asortiman & " " & BazaAsortiman.ImeDaj(aFLT.Asortiman)
        End If

        If aFLT.Oblast <> "" Then
            Komentar = Komentar & vbCrLf & "Oblast:" & aFLT.Oblast & " " & BazaOblast.ImeDaj(aFLT.Oblast)
        End If
        If aFLT.PodOblast <> "" Then
            Komentar = Komentar & vbCrLf & "Podoblast:" & aFLT.PodOblast & " " & BazaPodOblast.ImeDaj(aFLT.PodOblast)
        End If

        If aFLT.ArtOd <> "" Then
            Avtor = Avtor & vbCrLf & "Art.od: " & aFLT.ArtOd & " " & BazaArtikl.ImeDaj(aFLT.ArtOd)
        End If
        If aFLT.ArtDo <> "" Then
            Avtor = Avtor & vbCrLf & "Art.do: " & aFLT.ArtDo & " " & BazaArtikl.ImeDaj(aFLT.ArtDo)
        End If

        If aFLT.Dobavuvac <> "" Then
            Komentar = Komentar & vbCrLf & "Dobav:" & aFLT.Dobavuvac & " " & BazaKomint.ImeDaj(aFLT.Dobavuvac)
        End If

        If aFLT.Brand <> "" Then
            Komentar = Komentar & vbCrLf & "Brand:" & aFLT.Brand & " " & BazaBrand.ImeDaj(aFLT.Brand)
        End If
        If aFLT.ZBrand <> "" Then
            Komentar = Komentar & vbCrLf & "ZbBrand:" & aFLT.ZBrand & " " & BazaZbBrand.ImeDaj(aFLT.ZBrand)
        End If
        If aFLT.Lokacija <> "" Then
            ' Location is written as the bare code, with no name lookup.
            Komentar = Komentar & vbCrLf & "Lokacija:" & aFLT.Lokacija
        End If

        If aFLT.LayOutUnit <> "" Then
            Komentar = Komentar & vbCrLf & "LayOutUnit:" & aFLT.LayOutUnit & " " & BazaLayOutUnit.ImeDaj(aFLT.LayOutUnit)
        End If

        If aFLT.ListaSifArt <> "" Then
            Avtor = Avtor & vbCrLf & UnvStr.DesnoPopolni(aFLT.ListaSifArt, 65, " "c) & " ..."
        End If


        ' Both partner lines use BazaPatnici.ImeDaj, as SpannaDM5 does for PatMan and PatRef. Here
        ' they carry shorter labels and go to Komentar instead of Avtor.
        If aFLT.PatMan <> "" Then
            Komentar = Komentar & vbCrLf & "Man:" & aFLT.PatMan & " " & BazaPatnici.ImeDaj(aFLT.PatMan)
        End If
        If aFLT.PatRef <> "" Then
            Komentar = Komentar & vbCrLf & "Ref:" & aFLT.PatRef & " " & BazaPatnici.ImeDaj(aFLT.PatRef)
        End If

    End Sub

End Class
