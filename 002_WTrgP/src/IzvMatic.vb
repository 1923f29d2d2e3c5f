' Builds stored-procedure-backed report previews for master-data listings. Each Shared method
' picks a report name, a procedure and a title, and fills a SqlCommand on the shared connection
' cn. It then drives a report form (IzvPreglOpst or IzvPreglMatic) in a fixed order: construct,
' set Text and OutPutNa, PostTekRep(cm), any report-specific setup, Startuvaj, and Show only when
' the output code is "E" or "G". Filter arguments arrive as strings in which empty means no filter
' and is sent as DBNull, and codes that resolve through a Podigni lookup are also turned into
' header text for the form. PregProdMesta can instead hand its command to
' SrvEtikProd.ZemiProdMesta, which reports a count back through wKolkuEtik.
Imports System.Data.SqlClient
Imports WTrgP.EntitetKomint

Partial Public Class IzvMatic

  Private Shared sInfo() As String
  Private Shared Koment() As String

  ''' <summary>
  ''' Runs sp_Pregled_GrOrg without parameters and shows it through the generic IzvPreglOpst form.
  ''' </summary>
  Public Shared Sub PregGrOrgEd(ByVal EkranPrinter As String)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglOpst
    Dim z As Integer
    Dim Rpt As String
    Dim Proc As String
    Dim Naslov As String

    Rpt = "crPrGrOrgEd"
    Proc = "sp_Pregled_GrOrg"
    Naslov = "PREGLED NA GRUPI ORGANIZACIONI EDINICI"

    With cm
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = Proc
    End With

    frm = New IzvPreglOpst(Rpt, Proc, Naslov, "", "")
    frm.Text = Naslov
    frm.OutPutNa = EkranPrinter
    ' The command is attached with PostTekRep before Startuvaj, so the form starts with this
    ' command already set.
    frm.PostTekRep(cm)
    frm.Startuvaj()
    ' Only output codes "E" and "G" display the form. Any other code still runs Startuvaj but
    ' leaves the form unshown.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frm.Show()
    End If
  End Sub
  ''' <summary>
  ''' Same flow as PregGrOrgEd, with sp_Pregled_GrPat and report crPrGrPat.
  ''' </summary>
  Public Shared Sub PregGrPat(ByVal EkranPrinter As String)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglOpst
    Dim z As Integer
    Dim Rpt As String
    Dim Proc As String
    Dim Naslov As String

    Rpt = "crPrGrPat"
    Proc = "sp_Pregled_GrPat"
    Naslov = "PREGLED NA GRUPI PATNICI"

    With cm
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = Proc
    End With

    frm = New IzvPreglOpst(Rpt, Proc, Naslov, "", "")
    frm.Text = Naslov
    frm.OutPutNa = EkranPrinter
    frm.PostTekRep(cm)
    frm.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frm.Show()
    End If
  End Sub

  ''' <summary>
  ''' Uses IzvPreglMatic because it needs the extra PodgArt call. The DaNe flag becomes "D" or "N"
  ''' and is passed to the form rather than to the procedure.
  ''' </summary>
  Public Shared Sub PodgrArt(ByVal EkranPrinter As String, ByVal PrikMarza As DaNe)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglMatic
    Dim z As Integer
    Dim Rpt As String
    Dim Proc As String
    Dim Naslov As String
    Dim xMarza As String = "N"

    Rpt = "crPrPodgrupi"
    Proc = "sp_Pregl_Podgr"
    Naslov = "PREGLED NA PODGRUPI ARTIKLI"
    ' When TekParam.DM5 is "D", only the title changes; the procedure and the @Tabela value stay
    ' the same.
    If TekParam.DM5 = "D" Then Naslov = "PREGLED NA GRUPI ARTIKLI"

    If PrikMarza = DaNe.Da Then xMarza = "D"

    With cm
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = Proc
      ' @Tabela is fixed to "Podgrupi" whatever DM5 holds.
      .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Podgrupi"))
    End With

    frm = New IzvPreglMatic(Rpt, Proc, Naslov, "", "")
    frm.Text = Naslov
    frm.OutPutNa = EkranPrinter
    frm.PostTekRep(cm)
    frm.PodgArt(xMarza)
    frm.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frm.Show()
    End If
  End Sub
  Public Shared Sub PreglEdMeri(ByVal EkranPrinter As String)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglOpst
    Dim z As Integer
    Dim Rpt As String
    Dim Proc As String
    Dim Naslov As String

    Rpt = "crNemaTakov"
    Proc = "sp_Pregl_EdMeri"
    Naslov = "PREGLED NA EDINICI MERI"

    ' CommandTimeout is not set here, so this command keeps the SqlCommand default instead of
    ' TekOpc.TimeOutStd.
    With cm
      .Connection = cn
      .CommandType = CommandType.StoredProcedure
      .CommandText = Proc
    End With

    frm = New IzvPreglOpst(Rpt, Proc, Naslov, "", "")
    frm.Text = Naslov
    frm.OutPutNa = EkranPrinter
    frm.PostTekRep(cm)
    frm.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frm.Show()
    End If
  End Sub
  ''' <summary>
  ''' Builds the sales-point listing. Every non-empty filter becomes both a procedure parameter and,
  ''' when its code resolves, a line of header text. The command goes either to the local label
  ''' service or to the report form, depending on SmestiLokalno.
  ''' </summary>
  Public Shared Sub PregProdMesta(ByVal EkranPrinter As String, _
                                ByVal SifMst As String, _
                                ByVal Kom As String, _
                                ByVal DaliAkt As String, _
                                ByVal KoiMesta As String, _
                                ByVal Reg As String, _
                                ByVal Podr As String, _
                                ByVal SmestiLokalno As Boolean, _
                                ByRef wKolkuEtik As Integer, _
                                ByVal PrikAdr As DaNe, _
                                ByVal Posr As String, _
                                ByVal Grad As String, _
                                ByVal DaliSporni As String, _
                                ByVal Pregled As DaNe, _
                                ByVal Tip As String, _
                                ByVal TipKup As String, _
                                ByVal KPod2 As String, _
                                ByVal GrKup As String, _
                                ByVal Pat As String, _
                                ByVal PatKomintPat As DaNe, _
                                ByVal PatOdDokPat As DaNe, _
                                ByVal PatZal As String, _
                                ByVal SifMstOd As String, _
                                ByVal SifMstDo As String)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglMatic
    Dim z As Integer
    Dim Rpt As String
    Dim Proc As String
    Dim Naslov, s11, s12, xFirma As String
    Dim G As Greski
    Dim xDod1, xDod2, xPatKptPat, xPatOdDok As String

    Rpt = "crPrProdMesta"
    Proc = "sp_PregledProdMest"
    Naslov = "PREGLED NA PRODA@NI MESTA"
    s11 = ""
    s12 = ""
    Dim xAdresa As String = "N"
    xFirma = TekParam.KojaFirma.Trim
    xDod1 = ""
    xDod2 = ""
    xPatKptPat = "N"
    xPatOdDok = "N"

    If PrikAdr = DaNe.Da Then xAdresa = "D"
    ' Report selection is layered: Podr "G" picks the grouped report, but Pregled = Ne then
    ' overrides it. For example, Podr "G" with Pregled Ne ends with crPopListaProdMesta.
    If Podr = "G" Then Rpt = "crPrProdMestaGrp"
    If PatKomintPat = DaNe.Da Then xPatKptPat = "D"
    If PatOdDokPat = DaNe.Da Then xPatOdDok = "D"

    If Pregled = DaNe.Ne Then
      Rpt = "crPopListaProdMesta"
      ' The inventory-list title depends on the firm code read from TekParam.KojaFirma.
      If xFirma = "CALNOREL" Then Naslov = "POPISNA LISTA NA PRODA@NI MESTA" Else Naslov = "POPISNA LISTA NA FRI@IDERI"
    End If

    ' Header block s11 gets each lookup only when Podigni returns True. An unresolved code adds no
    ' header line, but its filter parameter is still sent below. Errors in G are not inspected.
    If SifMst <> "" Then
      Dim BPM As New BazaProdMest
      If BPM.Podigni(SifMst, PodigniOpcii.Postoecki, G) Then
        s11 = SifMst + vbCrLf
      End If
    End If
    If Kom <> "" Then
      Dim BK As New BazaKomint
      If BK.Podigni(Kom, PodigniOpcii.Postoecki, G) Then
        s11 = s11 + Kom + " " + BK.ImeKup + vbCrLf
      End If
    End If
    If DaliAkt = "A" Then
      s11 = s11 + "AKTIVNI" + vbCrLf
    ElseIf DaliAkt = "N" Then
      s11 = s11 + "OTPI[ANI" + vbCrLf
    End If
    ' The KoiMesta texts end without vbCrLf, so a resolved Tip name is appended on the same line
    ' after a space. For example, KoiMesta "U" with a found Tip gives "VO UPOTREBA <ImeTipProdM>".
    If KoiMesta = "L" Then
      s11 = s11 + "VO MAGACIN"
    ElseIf KoiMesta = "U" Then
      s11 = s11 + "VO UPOTREBA"
    ElseIf KoiMesta = "K" Then
      s11 = s11 + "KAJ KOMERCIJALIST"
    End If
    If Tip <> "" Then
      Dim BtipPm As New BazaTipProdMesto
      If BtipPm.Podigni(Tip, PodigniOpcii.Postoecki, G) Then
        s11 = s11 + " " + BtipPm.ImeTipProdM + vbCrLf
      End If
    End If

    ' Second header block s12 holds the status, intermediary, region and city. The city line has
    ' no trailing vbCrLf, so it ends the block.
    If DaliSporni = "D" Then
      s12 = s12 + "SPORNI" + vbCrLf
    ElseIf DaliSporni = "N" Then
      s12 = s12 + "REDOVNI" + vbCrLf
    End If
    If Posr <> "" Then
      Dim BK As New BazaKomint
      If BK.Podigni(Posr, PodigniOpcii.Postoecki, G) Then
        s12 &= "Posrednik: " & Posr & " " & BK.ImeKup + vbCrLf
      End If
    End If
    If Reg <> "" Then
      Dim BReg As New BazaGRegion
      If BReg.Podigni(Reg, PodigniOpcii.Postoecki, G) Then
        s12 &= "Region: " & Reg & " " & BReg.ImeRegion + vbCrLf
      End If
    End If
    If Grad <> "" Then
      Dim BG As New BazaGrad
      If BG.Podigni(Grad, PodigniOpcii.Postoecki, G) Then
        s12 &= "Grad: " & Grad & " " & BG.ImeGrad
      End If
    End If

    ' xDod1 is still empty here, so this assignment and the later appends build lines that each
    ' start with vbCrLf. The leading break is removed when xDod1.Trim is passed to Opis12.
    If GrKup <> "" Then xDod1 = vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup

    If Pat <> "" Then
      Dim xBp As New BazaPatnici
      If xBp.Podigni(Pat, PodigniOpcii.Postoecki, G) Then
        xDod1 &= vbCrLf & Pat & "  " & xBp.Ime
      End If
    End If
    If PatZal <> "" Then
      Dim xBpZal As New BazaPatnici
      If xBpZal.Podigni(PatZal, PodigniOpcii.Postoecki, G) Then
        xDod1 &= vbCrLf & PatZal & "  " & xBpZal.Ime
      End If
    End If
    ' xDod2 starts with the KPod2 text without a leading break. The TipKup line is then added
    ' after vbCrLf.
    If KPod2 <> "" Then
      Dim xBKPod2 As New BazaKDrugo2
      If xBKPod2.Podigni(KPod2, PodigniOpcii.Postoecki, G) Then
        xDod2 &= KPod2 & " " & xBKPod2.Ime
      End If
    End If
    If TipKup <> "" Then
      Dim xBtk As New BazaGTipKup
      If xBtk.Podigni(TipKup, PodigniOpcii.Postoecki, G) Then
        xDod2 &= vbCrLf & TipKup & " " & xBtk.ImeTipKup
      End If
    End If

    With cm
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = Proc
      ' Empty filters become DBNull. SifMst, Tip, KPod2, Pat and PatZal go through Konv.ObjVoInt,
      ' and the other codes are sent as the strings received.
      If SifMst = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMst)))
      If Kom = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Kom))
      If DaliAkt = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DaliAktiven", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@DaliAktiven", DaliAkt))
      If DaliSporni = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DaliSporen", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@DaliSporen", DaliSporni))
      If Reg = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", Reg))
      If Grad = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", Grad))
      ' @KoiProdMest is always sent as the raw string, even when empty, unlike the filters around
      ' it that switch to DBNull.
      .Parameters.Add(New SqlClient.SqlParameter("@KoiProdMest", KoiMesta))
      If Posr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Posrednik", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Posrednik", Posr))
      .Parameters.Add(New SqlClient.SqlParameter("@Sif_TipProdM", IIf(Tip = "", System.DBNull.Value, Konv.ObjVoInt(Tip))))
      If TipKup = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
      If KPod2 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod2", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.ObjVoInt(KPod2)))
      If GrKup = "" Then .Parameters.Add(New SqlClient.SqlParameter("@GrKup", System.DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Pat = "", System.DBNull.Value, Konv.ObjVoInt(Pat))))
      ' Both Pat flags are always sent as "D" or "N", derived from the DaNe arguments.
      .Parameters.Add(New SqlClient.SqlParameter("@PatOdKomintPat", xPatKptPat))
      .Parameters.Add(New SqlClient.SqlParameter("@PatOdDok", xPatOdDok))
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Zal", IIf(PatZal = "", System.DBNull.Value, Konv.ObjVoInt(PatZal))))

      ' The code range is added only when both bounds are non-empty. If one bound is given alone,
      ' neither @Sifra_MestOd nor @Sifra_MestDo is added.
      If Not (SifMstOd = String.Empty) And Not (SifMstDo = String.Empty) Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MestOd", Konv.ObjVoInt(SifMstOd)))
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MestDo", Konv.ObjVoInt(SifMstDo)))
      End If
    End With

    ' On the local path no form is created, and the header strings built above are not used.
    ' wKolkuEtik is passed ByRef to ZemiProdMesta; this method does not set it on the form path.
    If SmestiLokalno Then
      Call SrvEtikProd.ZemiProdMesta(cm, wKolkuEtik)
    Else
      ' Trim removes the trailing vbCrLf left by the last appended header line.
      frm = New IzvPreglMatic(Rpt, Proc, Naslov, s11.Trim, s12.Trim)
      frm.Text = Naslov
      frm.OutPutNa = EkranPrinter
      frm.PostTekRep(cm)
      ' PrProdMesta receives the Podr code and the address flag, and Opis12 the extra lines. Both
      ' are set before Startuvaj.
      frm.PrProdMesta(Podr, xAdresa)
      frm.Opis12(xDod1.Trim, xDod2.Trim)

      frm.Startuvaj()
      If EkranPrinter = "E" Or EkranPrinter = "G" Then
        frm.Show()
      End If
    End If

  End Sub
  Public Shared Sub PregGrKor(ByVal EkranPrinter As String)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglOpst
    Dim z As Integer
    Dim Rpt As String
    Dim Proc As String
    Dim Naslov As String

    Rpt = "crPrGKor"
    Proc = "sp_KorVoGrupi"
    ' The title is chosen from Zemi.JazikEkr. "HR" gives one wording, and every other value gives
    ' the default one.
    If Zemi.JazikEkr = "HR" Then
      Naslov = "PREGLED GRUPE KORISNIKA"
    Else
      Naslov = "PREGLED NA KORISNICI PO GRUPI"
    End If

    With cm
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = Proc
    End With

    frm = New IzvPreglOpst(Rpt, Proc, Naslov, "", "")
    frm.Text = Naslov
    frm.OutPutNa = EkranPrinter
    frm.PostTekRep(cm)
    frm.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frm.Show()
    End If
  End Sub
  Public Shared Sub PreglFiTab(ByVal EkranPrinter As String, ID As String)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglOpst
    Dim z As Integer
    Dim Rpt As String
    Dim Proc As String
    Dim Naslov As String

    Rpt = "crPreglFiTab"
    Proc = "sp_Pregl_FiIzvestaj"
    Naslov = "PREGLED NA DEFINICIJA NA KORISNI^KITE IZVE[TAI"

    With cm
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutStd()
      .CommandType = CommandType.StoredProcedure
      .CommandText = Proc
      ' An empty ID sends DBNull for @FiID; otherwise ID is converted with Konv.ObjVoInt.
      If ID <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@FiID", Konv.ObjVoInt(ID))) Else .Parameters.Add(New SqlClient.SqlParameter("@FiID", System.DBNull.Value))
    End With

    frm = New IzvPreglOpst(Rpt, Proc, Naslov, "", "")
    frm.Text = Naslov
    frm.OutPutNa = EkranPrinter
    frm.PostTekRep(cm)
    frm.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frm.Show()
    End If
  End Sub
  ''' <summary>
  ''' Builds the composition report. The firm code picks the report, the procedure and the price
  ''' parameters, and two header blocks are assembled: sCeni for the price basis and unit, s11 for
  ''' the article, schema and raw-material ranges.
  ''' </summary>
  Public Shared Sub Sostav( _
                          ByVal EkranPrinter As String, _
                          ByVal ArtOd As String, _
                          ByVal ArtDo As String, _
                          ByVal OrgEd As String, _
                          ByVal sKojaCena As KojaCena, _
                          ByVal SifSema As String, _
                          ByVal PrikCeni As DaNe, _
                          ByVal SoDanok As DaNe, _
                          ByVal SurovOd As String, _
                          ByVal SurovDo As String)
    Dim cm As New SqlClient.SqlCommand
    Dim frm As IzvPreglMatic
    Dim G As Greski
    Dim z As Integer
    Dim Rpt, KoiArt, sCeni, s11, Naslov As String
    Dim AkoAktivni As String = "N"
    Dim NaIzvestajPlusCeni As String = "N"
    Dim AkoSmis As String = "N"
    Dim Firma As String = TekParam.KojaFirma.Trim
    Dim xCenaSoDanok As String = "D"

    ' These values serve the firm code tested below. Every other firm switches to crPrSostavG and
    ' sp_PregledSostavGSostav a few lines later.
    Rpt = "crPrSostav"
    KoiArt = "sp_PregledSostav"
    Naslov = "PREGLED NA SOSTAVNICI"
    sCeni = ""
    s11 = ""
    AkoSmis = "N"

    ' For CALNOREL, showing prices needs an organisational unit. Without one the method shows
    ' message "VnOrgEd" and stops before building any command.
    If Firma = "CALNOREL" AndAlso OrgEd = "" AndAlso PrikCeni = DaNe.Da Then
      Msg.Por("VnOrgEd")
      Exit Sub
    End If

    If Firma <> "CALNOREL" Then
      Rpt = "crPrSostavG"
      KoiArt = "sp_PregledSostavGSostav"
      ' For other firms, a tax line is added only when OrgEd is given and the price kind is
      ' Kataloska or NNabCena. The two blocks exclude each other through SoDanok, so at most one
      ' tax line is added.
      If OrgEd <> "" Then
        If sKojaCena = KojaCena.Kataloska OrElse _
           sKojaCena = KojaCena.NNabCena Then
          If SoDanok = DaNe.Da Then
            sCeni = "Cena so danok" & vbCrLf
          End If
        End If
      End If
      If OrgEd <> "" Then
        If sKojaCena = KojaCena.Kataloska OrElse _
           sKojaCena = KojaCena.NNabCena Then
          If SoDanok = DaNe.Ne Then
            sCeni = "Cena bez danok" & vbCrLf
          End If
        End If
      End If
    End If

    ' AkoSmis tests the trimmed schema code, while the header text and the @Proiz_Sema check below
    ' test it untrimmed.
    If SifSema.Trim <> "" Then
      AkoSmis = "D"
    End If

    If PrikCeni = DaNe.Da Then
      NaIzvestajPlusCeni = "D"
    End If
    If SoDanok = DaNe.Ne Then
      xCenaSoDanok = "N"
    End If
    ' AkoAktivni maps the price kind: Kataloska gives "D", NNabCena gives "P", and any other kind
    ' leaves "N". The value goes both to the procedure and to PrSostav. Example for another firm:
    ' OrgEd "5" found, Kataloska, SoDanok Da gives sCeni = "Cena so danok", "Tekovni ceni", "5
    ' <ImeOE>" on three lines.
    If sKojaCena = KojaCena.Kataloska Then
      AkoAktivni = "D"
      sCeni = sCeni & "Tekovni ceni" & vbCrLf
    ElseIf sKojaCena = KojaCena.NNabCena Then
      AkoAktivni = "P"
      sCeni = sCeni & "Pros. nabavni ceni" & vbCrLf
    End If

    If OrgEd <> "" Then
      Dim bOE As New BazaOrgEd
      If bOE.Podigni(OrgEd, PodigniOpcii.Postoecki, G) Then
        sCeni = sCeni & OrgEd & " " & bOE.ImeOE
      End If
    End If

    ' Each end of the article range is looked up on its own. If only ArtDo resolves, s11 starts
    ' with " do ...". The vbCrLf is added whenever either bound was given, even if neither
    ' resolves.
    If ArtOd <> "" OrElse ArtDo <> "" Then
      Dim bArtOd As New BazaArtikl
      If bArtOd.Podigni(ArtOd, PodigniOpcii.Postoecki, G) Then
        s11 = "od " & ArtOd & " " & bArtOd.ImeArt
      End If
      Dim bArtDo As New BazaArtikl
      If bArtDo.Podigni(ArtDo, PodigniOpcii.Postoecki, G) Then
        s11 = s11 & " do " & ArtDo & " " & bArtDo.ImeArt
      End If
      s11 = s11 & vbCrLf
    End If

    If SifSema <> "" Then
      s11 &= "{ema br. " & SifSema & vbCrLf
    End If
    ' The raw-material line is appended last without a trailing vbCrLf, so it closes the s11
    ' block.
    If SurovOd <> "" OrElse SurovDo <> "" Then
      Dim BsurAOd As New BazaArtikl
      If BsurAOd.Podigni(SurovOd, PodigniOpcii.Postoecki, G) Then
        s11 = s11 & "surovina od " & SurovOd & " " & BsurAOd.ImeArt
      End If
      Dim BsurADo As New BazaArtikl
      If BsurADo.Podigni(SurovDo, PodigniOpcii.Postoecki, G) Then
        s11 = s11 & " do " & SurovDo & " " & BsurADo.ImeArt
      End If
    End If

    With cm
      .Connection = cn
      ' This report uses TekOpc.TimeOutGolem instead of the standard timeout used by the other
      ' listings here.
      .CommandTimeout = TekOpc.TimeOutGolem()
      .CommandType = CommandType.StoredProcedure
      .CommandText = KoiArt
      If OrgEd <> "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", System.DBNull.Value))
      End If
      If ArtOd <> "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Artikal_Od", ArtOd))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Artikal_Od", System.DBNull.Value))
      End If
      If ArtDo <> "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Artikal_Do", ArtDo))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Artikal_Do", System.DBNull.Value))
      End If
      If SurovOd <> "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Surovina_Od", SurovOd))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Surovina_Od", System.DBNull.Value))
      End If
      If SurovDo <> "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Surovina_Do", SurovDo))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Surovina_Do", System.DBNull.Value))
      End If

      ' Only the CALNOREL procedure receives @Grupa_Oe, which is always DBNull, and @Proiz_Sema.
      ' For other companies the schema number still appears in the header and in AkoSmis but is
      ' not sent to the procedure.
      If Firma = "CALNOREL" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Oe", System.DBNull.Value))
        If SifSema <> "" Then
          .Parameters.Add(New SqlClient.SqlParameter("@Proiz_Sema", Konv.ObjVoInt(SifSema)))
        Else
          .Parameters.Add(New SqlClient.SqlParameter("@Proiz_Sema", System.DBNull.Value))
        End If

        ' @PoNabCena and @PrikTekCena both carry AkoAktivni ("D", "P" or "N"). Only the other
        ' firms also receive @CenaSoDanok, which is "D" unless SoDanok is Ne.
        .Parameters.Add(New SqlClient.SqlParameter("@PoNabCena", AkoAktivni))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@PrikTekCena", AkoAktivni))
        .Parameters.Add(New SqlClient.SqlParameter("@CenaSoDanok", xCenaSoDanok))
      End If
    End With

    ' sCeni is passed as the first header and s11 as the second. Unlike PregProdMesta, neither is
    ' trimmed, so the trailing line breaks reach the form.
    frm = New IzvPreglMatic(Rpt, KoiArt, Naslov, sCeni, s11)
    frm.Text = Naslov
    frm.OutPutNa = EkranPrinter
    frm.PostTekRep(cm)
    ' PrSostav receives the price-kind code, the schema flag and the show-prices flag before
    ' Startuvaj runs the report.
    frm.PrSostav(AkoAktivni, AkoSmis, NaIzvestajPlusCeni)
    frm.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      frm.Show()
    End If
  End Sub

End Class
