' Two shared routines build order reports the same way. Each checks its required inputs and
' assembles two heading texts (strFormula and strSelFormula) from the names found for the entered
' codes. It then fills a stored-procedure SqlCommand, sending each empty filter as DBNull. Finally
' it hands the report name, procedure, title, headings and command to an IzvPreglMater. That
' object is set up in a fixed order: constructor, Text, OutPutNa, PostTekRep(cmd), then sorting or
' totals, then Startuvaj, and Show only for screen or graph output.
Imports System.Data.SqlClient

Partial Public Class IzvMater


#Region "Sledewe na naracki"

    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means no filter, both in the heading
    ''' and in the matching SQL parameter. The method chooses the report, procedure and orientation
    ''' from KolicVredn and Sledenje, and the sort code from Podr, before anything is queried.
    ''' </summary>
    Public Shared Sub SledNaracki(ByVal EkranPrinter As String, _
                                  ByVal TipNar As String, ByVal OrgEd As String, _
                                  ByVal BrNar As String, _
                                  ByVal DatNarOd As String, ByVal DatNarDo As String, _
                                  ByVal Komint As String, _
                                  ByVal ArtOd As String, ByVal ArtDo As String, _
                                  ByVal Podr As Podreduvanje, _
                                  ByVal KoiNar As String, _
                                  ByVal KolicVredn As String, _
                                  ByVal Sledenje As DaNe, _
                                  ByVal GrNar As String)

        ' The command is only built here and is never executed in this method; it is passed to
        ' IzvP.PostTekRep.
        Dim cmd As New SqlClient.SqlCommand
        Dim IzvP As IzvPreglMater
        Dim strFormula As String
        Dim strSelFormula As String
        Dim rpt As String = "crSledNarackiVred"
        Dim sp As String = "sp_Naracki_Sledenje"
        Dim strNaslov As String = "SLEDEWE NA NARA^KI"
        Dim Orient As String = "P"
        Dim Pod As String
        ' One bGreska is shared by every Podigni lookup; a lookup only decides whether its heading
        ' line is added.
        Dim bGreska As Greski

        strFormula = ""
        strSelFormula = ""

        ' Pod is "S" unless Podr is Podreduvanje.PoIme, which makes it "I". It is sent both as
        ' @Podred and to IzvP.Podreduvanje, so the query and the report get the same value.
        Pod = "S"

        ' GrNar is required, and the method returns before any lookup or command setup when it is
        ' empty.
        If GrNar = "" Then
            Msg.Por("VnTipGrNar") : Exit Sub
        End If

        If Podr = Podreduvanje.PoIme Then
            Pod = "I"
        End If

        ' KolicVredn "K" switches to crSledNarackiKol in portrait, while "KV" keeps
        ' crSledNarackiVred but in landscape. Any other value keeps both defaults.
        If KolicVredn = "K" Then
            rpt = "crSledNarackiKol"
        ElseIf KolicVredn = "KV" Then
            Orient = "L"
        End If

        ' This runs after the KolicVredn step so it overrides both rpt and Orient. For example,
        ' "KV" with Sledenje = Da gives crNaracanoRealiz in portrait from sp_Naracano_Realizirano.
        If Sledenje = DaNe.Da Then
            sp = "sp_Naracano_Realizirano"
            rpt = "crNaracanoRealiz"
            Orient = "P"
        End If

        ' Each strFormula line is prefixed with vbNewLine, so the text starts with a line break
        ' whenever any line is added.
        If OrgEd <> "" Then
            Dim OrgE As New BazaOrgEd
            If OrgE.Podigni(OrgEd, PodigniOpcii.Postoecki, bGreska) Then
                strFormula &= vbNewLine & OrgEd & " " & OrgE.ImeOE
            End If
        End If

        If TipNar <> "" Then
            Dim TipN As New BazaTipNar
            If TipN.Podigni(TipNar, PodigniOpcii.Postoecki, bGreska) Then
                strFormula &= vbNewLine & TipNar & " " & TipN.ImeNar
            End If
        End If

        If BrNar <> "" Then
            strFormula &= vbNewLine & "br. nara~ka " & BrNar
        End If

        ' A KoiNar other than "D" or "E" adds no heading line but is still sent unchanged as
        ' @KoiNar.
        If KoiNar = "D" Then
            strFormula &= vbNewLine & "Doma{ni nara~ki"
        ElseIf KoiNar = "E" Then
            strFormula &= vbNewLine & "Nara~ki - stranstvo"
        End If

        ' Prakjaci granki vo seleciona formula

        If ArtOd <> "" Then
            Dim art As New BazaArtikl
            If art.Podigni(ArtOd, PodigniOpcii.Postoecki, bGreska) Then
                ' The start article is assigned rather than appended, so it becomes the first text
                ' of strSelFormula. If only ArtDo is found, the text begins with " do ".
                strSelFormula = ArtOd & " " & art.ImeArt
            End If
        End If

        If ArtDo <> "" Then
            Dim art As New BazaArtikl
            If art.Podigni(ArtDo, PodigniOpcii.Postoecki, bGreska) Then
                strSelFormula &= " do " & ArtDo & " " & art.ImeArt
            End If
        End If

        ' Convert.ToDateTime throws on text it cannot parse, before the command is built. The same
        ' strings are converted again for the date parameters.
        If DatNarOd <> "" Then
            ' Whenever DatNarOd is filled it is formatted into the heading; DatNarDo is added
            ' only when it is filled too.
            strSelFormula &= vbNewLine & "od " & Convert.ToString(Format(Convert.ToDateTime(DatNarOd), "dd/MM/yyyy")) & If(DatNarDo <> "", " do " & Convert.ToString(Format(Convert.ToDateTime(DatNarDo), "dd/MM/yyyy")), "") & vbNewLine
        End If

        If Komint <> "" Then
            Dim kup As New BazaKomint
            If kup.Podigni(Komint, PodigniOpcii.Postoecki, bGreska) Then
                strSelFormula &= vbNewLine & Komint & " " & kup.ImeKup
            End If
        End If

        If GrNar <> "" Then
            Dim grup As New BazaGrNar
            If grup.Podigni(GrNar, PodigniOpcii.Postoecki, bGreska) Then
                strSelFormula &= vbNewLine & GrNar & " " & grup.ImeGrNar
            End If
        End If

        ' Empty filters become DBNull. Non-empty order type, org unit and order number go through
        ' Convert.ToInt32, which throws on non-numeric text. Customer and article codes are sent
        ' as strings.
        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            If GrNar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_GrNar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_GrNar", Konv.ObjVoInt(GrNar)))
            End If
            If TipNar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt32(TipNar)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If BrNar = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNar)))
            End If
            If DatNarOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Convert.ToDateTime(DatNarOd)))
            End If
            If DatNarDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Convert.ToDateTime(DatNarDo)))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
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
            ' @Podred and @KoiNar are always added, even when KoiNar is an empty string.
            .Parameters.Add(New SqlParameter("@Podred", Pod))
            .Parameters.Add(New SqlParameter("@KoiNar", KoiNar))
        End With

        ' PostTekRep receives the filled command before Startuvaj is called.
        IzvP = New IzvPreglMater(rpt, sp, strNaslov, strFormula, strSelFormula)
        IzvP.Text = strNaslov
        IzvP.OutPutNa = EkranPrinter
        IzvP.Orientacija = Orient
        IzvP.PostTekRep(cmd)
        IzvP.Podreduvanje(Pod)
        ' The quantity/value choice is passed to Startuvaj only in the non-tracking mode. The
        ' tracking report starts without it.
        If Sledenje = DaNe.Ne Then
            IzvP.Startuvaj(KolicVredn)
        Else
            IzvP.Startuvaj()
        End If

        ' For any EkranPrinter other than "E" or "G", the form is not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvP.Show()
        End If

    End Sub

#End Region 'Sledewe na naracki

#Region "Pregled na odloz. naracki"

    ''' <summary>
    ''' Pregled na odloz. naracki
    ''' </summary>
    ''' <param name="EkranPrinter">E = ekran, P = printer, G = grafikon</param>
    ''' <param name="TipNar">Tip na nara~ka</param>
    ''' <param name="OrgEd">Organizaciona edinica</param>
    ''' <param name="DatNarOd">Datum od</param>
    ''' <param name="DatNarDo">Datum do</param>
    Public Shared Sub PreglOdlozNarac(ByVal EkranPrinter As String, _
                               ByVal TipNar As String, _
                               ByVal OrgEd As String, _
                               ByVal DatNarOd As String, ByVal DatNarDo As String, _
                               ByVal Zbirno As DaNe)
        ' The flow is the same as SledNaracki, but with a fixed report, procedure and title, no
        ' orientation setting and no sort code.
        Dim cmd As New SqlClient.SqlCommand
        Dim IzvP As IzvPreglMater
        Dim strFormula As String
        Dim strSelFormula As String
        Dim rpt As String = "crPreglNarOdloz"
        Dim sp As String = "sp_Pregl_Narac_Odlozeno"
        Dim strNaslov As String = "NARA^KA ZA DOBAVUVA^ PO ODLO@ENA ISPORAKA"
        Dim bGreska As Greski
        Dim Zbir As String

        strFormula = ""
        strSelFormula = ""
        Zbir = "N"

        ' Both the org unit and the order type are required. That is why @Sifra_Nar and @Sifra_OE
        ' are added below without a DBNull alternative.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd") : Exit Sub
        End If

        If TipNar = "" Then
            Msg.Por("VnTipNar") : Exit Sub
        End If

        ' Zbir stays "N" unless Zbirno is DaNe.Da, which makes it "D". It feeds both @ZbirnoPoArt
        ' and IzvP.Zbirno.
        If Zbirno = DaNe.Da Then
            Zbir = "D"
        End If

        If OrgEd <> "" Then
            Dim OrgE As New BazaOrgEd
            If OrgE.Podigni(OrgEd, PodigniOpcii.Postoecki, bGreska) Then
                ' In this report strFormula starts with the org unit and then gets the date range,
                ' while the order type alone goes into strSelFormula.
                strFormula = OrgEd & " " & OrgE.ImeOE
            End If
        End If

        If DatNarOd <> "" Then
            ' As in the tracking report, the end date is added to the heading only when filled.
            strFormula &= vbNewLine & "od " & Convert.ToString(Format(Convert.ToDateTime(DatNarOd), "dd/MM/yyyy")) & If(DatNarDo <> "", " do " & Convert.ToString(Format(Convert.ToDateTime(DatNarDo), "dd/MM/yyyy")), "") & vbNewLine
        End If

        If TipNar <> "" Then
            Dim TipN As New BazaTipNar
            If TipN.Podigni(TipNar, PodigniOpcii.Postoecki, bGreska) Then
                strSelFormula = TipNar & " " & TipN.ImeNar
            End If
        End If

        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            ' Both codes go through Konv.ObjVoInt here, not Convert.ToInt32.
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Konv.ObjVoInt(TipNar)))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            If DatNarOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Convert.ToDateTime(DatNarOd)))
            End If
            If DatNarDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Convert.ToDateTime(DatNarDo)))
            End If
            .Parameters.Add(New SqlParameter("@ZbirnoPoArt", Zbir))
        End With

        IzvP = New IzvPreglMater(rpt, sp, strNaslov, strFormula, strSelFormula)
        IzvP.Text = strNaslov
        IzvP.OutPutNa = EkranPrinter
        IzvP.PostTekRep(cmd)
        ' Zbirno is set after PostTekRep and before Startuvaj, mirroring where SledNaracki calls
        ' Podreduvanje.
        IzvP.Zbirno(Zbir)

        IzvP.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvP.Show()
        End If
    End Sub

#End Region 'Pregled na odloz. naracki
End Class
