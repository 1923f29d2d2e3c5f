' Handles field exit, key and row events on the MaskMagStavr item form, and prints the current
' document. The document record MojDokr and the TekParam settings drive every decision. The
' *_Izlez functions fill empty boxes with defaults and return False only after a Msg.Por message.
' txtLot_Izlez refills lstDekl through PolniDekl or empties it through BrisiDeklLista, and both
' F12 handlers put the choice from an frmMatic picker into a box. The article-field handlers and
' the row handler all call NajdiDodPolinja before PrikDodPolinja, and PecatiTekObjekt chooses
' reports from MagSerBr, DokOdmaStavrDali, acMagStTipd and TekParam.Whm.
Partial Public Class MaskMagStavr
	Inherits MaskOpst
	
	''' <summary>
	''' Refreshes the extra fields and the PresmPakuv figures, then fills txtLokac, txtKatStatus and
	''' txtLokacPrima. It only writes into boxes that are still empty, so anything the user typed is
	''' kept, and it always returns True.
	''' </summary>
	Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
        PresmPakuv()
		
        If TekParam.Whm = "D" AndAlso TekParam.WHMNov10 AndAlso MojDokr.VlIzl = "V" Then
            ' WHM_1Lok is used only when it is not blank after Trim, and only if txtLokac is still
            ' empty.
            If MojDokr.WHM_1Lok.Trim() <> "" Then
                If txtLokac.Text = "" Then
                    txtLokac.Text = MojDokr.WHM_1Lok
                End If
            End If
        End If
		
        If TekParam.Whm = "D" AndAlso TekParam.WHMNov10 AndAlso MojDokr.VlIzl = "V" Then
            If PredlStsWHM <> "" AndAlso txtKatStatus.Text = "" Then
                ' PredlStsWHM has two forms. A list such as "10=A, 20=B" is searched for the entry
                ' whose trimmed left side equals Sifra_oe; with Sifra_oe "20" the entry " 20=B"
                ' gives "B". Text with no "=" after its first character is copied whole. Entries
                ' without "=" are skipped, and if nothing matches the box stays empty.
                If PredlStsWHM.IndexOf("=") > 0 Then
                    Dim stDde() As String = PredlStsWHM.Split(New Char() {","c})
                    Dim idd As Integer = 0
                    For idd = 0 To UBound(stDde)
                        Dim stRedDde As String = stDde(idd)
                        Dim stSifOE As String = ""
                        Dim stStatus As String = ""
                        If stRedDde.IndexOf("="c) > 0 Then
                            stSifOE = stRedDde.Split(New Char() {"="c})(0)
                            stStatus = stRedDde.Split(New Char() {"="c})(1)
                            ' Sifra_oe itself is compared untrimmed, so it matches only if it has
                            ' no padding of its own.
                            If stSifOE.Trim() = MojDokr.Sifra_oe Then
                                txtKatStatus.Text = stStatus.Trim()
                                Exit For
                            End If
                        End If
                    Next
                Else
                    txtKatStatus.Text = PredlStsWHM
                End If
            End If
        End If
		
        ' Unlike the blocks above, this one does not check VlIzl. When Znak > 0 it uses the
        ' document's WHM_1LokPrim, or WHM_DefLokPrim if that is blank. Otherwise it loads the
        ' BazaOrgEd for txtSifOETros and uses that record's WHM_1Lok or WHM_DefLok.
        If MojDokr.Sifra_Za = "3" AndAlso TekParam.Whm = "D" AndAlso TekParam.WHMNov10 Then
            If txtLokacPrima.Text = "" Then
                If MojDokr.Znak > 0 Then
                    If MojDokr.WHM_1LokPrim.Trim() <> "" Then
                        txtLokacPrima.Text = MojDokr.WHM_1LokPrim
                    Else
                        txtLokacPrima.Text = MojDokr.WHM_DefLokPrim
                    End If
                Else
                    Dim MojOE As New BazaOrgEd
                    Dim Gres As Greski
                    If (MojOE.Podigni(txtSifOETros.Text, PodigniOpcii.Postoecki, Gres)) Then
                        If MojOE.WHM_1Lok.Trim() <> "" Then
                            txtLokacPrima.Text = MojOE.WHM_1Lok
                        Else
                            txtLokacPrima.Text = MojOE.WHM_DefLok
                        End If
                    Else
                        ' A failed Podigni shows the message, leaves txtLokacPrima empty and still
                        ' lets the function return True.
                        Msg.Por("nevnorgprim")
                    End If
                End If
            End If
        End If
		
		Return True
	End Function
	
	''' <summary>
	''' bPoslLot and the lstDekl list are refreshed only when the lot does not carry an expiry date:
	''' not LotSoRok, and not GS1_128 with Lot_RokDatProiz "R". The list is filled only when there
	''' is an article, a lot and EtikMagPoDekl "D"; otherwise it is emptied.
	''' </summary>
	Private Function txtLot_Izlez() As Boolean
        Dim stSifArt As String = txtSifArt.Text.Trim()
        If TekParam.PosebniMaski <> PosebniMaskiMozni.LotSoRok AndAlso Not (TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.Lot_RokDatProiz = "R") Then
            bPoslLot = txtLot.Text.Trim()
            If stSifArt <> "" AndAlso bPoslLot <> "" AndAlso EtikMagPoDekl = "D" Then
                PolniDekl(stSifArt)
            Else
                BrisiDeklLista()
            End If
        End If
        ' For the LKL form, a lot whose first six characters pass ProveriDatum must have "-" as
        ' its seventh character. "240315-A" passes, but "240315A" is blocked and returns False.
        ' Length > 6 keeps Substring(6, 1) in range.
        If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.FormaBarKod = "LKL" AndAlso txtLot.Text.Length > 6 Then
            If BazaMagStavr.ProveriDatum(txtLot.Text.Substring(0, 6)) Then
                If txtLot.Text.Substring(6, 1) <> "-" Then
                    Msg.Por("posledatcrta")
                    Return False
                End If
            End If
        End If
        ' Length >= 6 keeps Substring(0, 6) in range. The lot's six-character prefix is copied
        ' into txtRokRed only when that box is empty and ProveriDatum accepts the prefix.
        If TekParam.WHMNov10 AndAlso TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso TekParam.FormaBarGS1.Lot_RokDatProiz = "R" AndAlso txtLot.Text.Length >= 6 AndAlso txtRokRed.Text = "" Then
            If BazaMagStavr.ProveriDatum(txtLot.Text.Substring(0, 6)) Then
                txtRokRed.Text = txtLot.Text.Substring(0, 6)
            End If
        End If
        ' This runs after the block above, so a prefix taken from the lot wins. A generated value
        ' is used only if txtRokRed is still blank, and only for VlIzl "V" or for "I" with a
        ' negative Znak.
        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum AndAlso TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso WHMKakovRokProiz <> "" Then
            If txtRokRed.Text.Trim() = "" Then
                If MojDokr.VlIzl = "V" OrElse (MojDokr.VlIzl = "I" AndAlso MojDokr.Znak < 0) Then
                    txtRokRed.Text = BazaMagStavr.GenerirajWHMRokProiz(txtSifArt.Text.Trim(), WHMKakovRokProiz, MojDokr.Datum_dok)
                End If
            End If
        End If
        ' Only for records loaded from the database: a lot that was not blank (bBeseLot) cannot be
        ' changed. A blank bBeseLot allows any new lot, and both sides are trimmed before
        ' comparing.
        If TekParam.DaliSSCC = "D" And MojDokr.VlIzl = "V" AndAlso MojDokr.Znak > 0 Then
            If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                If bBeseLot.Trim() <> txtLot.Text.Trim() AndAlso bBeseLot.Trim() <> "" Then
                    Msg.Por("nemozeprom-lot")
                    Return False
                End If
            End If
        End If
		Return True
	End Function
	
	Private Function txtLokac_Izlez() As Boolean
        txtLokac.Text = txtLokac.Text.ToUpper()
        Return True
	End Function
	
	''' <summary>
	''' F12 builds StPrmSt for the picker, starting from txtSifOETros or, if it is above zero,
	''' Sifra_Oe_Whm. ImaVal is True only when the value came from a document WHM code, and only a
	''' False ImaVal lets a WHM_Def_Org other than "" and "S" replace it.
	''' </summary>
	Private Sub txtLokac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLokac.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.F12 Then
            Dim StPrmSt As String = txtSifOETros.Text.Trim()
            Dim ImaVal As Boolean = False
            If MojDokr.Sifra_Oe_Whm > 0 Then
                StPrmSt = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm)
                ImaVal = True
            Else
                ImaVal = False
            End If
            ' For documents with Sifra_Za "3", negative Znak and VlIzl "I", a LotoviImaPrim other
            ' than "X" switches to the receiving side: Sifra_Oe_Whm_Prim, or else txtSifOEPrim.
            ' The "X" branch picks the same source as the default above.
            If MojDokr.Sifra_Za = "3" And MojDokr.Znak < 0 And MojDokr.VlIzl = "I" Then
                If MojDokr.LotoviImaPrim <> "X" Then
                    If MojDokr.Sifra_Oe_Whm_Prim > 0 Then
                        StPrmSt = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm_Prim)
                        ImaVal = True
                    Else
                        StPrmSt = txtSifOEPrim.Text.Trim
                        ImaVal = False
                    End If
                Else
                    If MojDokr.Sifra_Oe_Whm > 0 Then
                        StPrmSt = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm)
                        ImaVal = True
                    Else
                        StPrmSt = txtSifOETros.Text.Trim
                        ImaVal = False
                    End If
                End If
            End If
            If TekParam.WHM_Def_Org <> "" AndAlso TekParam.WHM_Def_Org <> "S" AndAlso Not ImaVal Then
                StPrmSt = TekParam.WHM_Def_Org
            End If
            ' A blank StPrmSt only shows the message. An empty Odbrano means nothing was chosen,
            ' and the box is left as it was.
            If StPrmSt.Trim <> "" Then
                Dim MojMatic As New frmMatic("WHMLOKACIJA", StPrmSt, "S")
                MojMatic.ShowDialog()
                Dim Odb As String = MojMatic.Odbrano
                If Odb <> "" Then
                    ' Only the text before the first space is kept, so "A01-02 R3" becomes
                    ' "A01-02". A leading space gives Ind 0, so no split happens, and Trim only
                    ' strips the ends.
                    Dim Ind As Integer = Odb.IndexOf(" ")
                    If Ind > 0 Then Odb = Odb.Split(New Char() {" "c})(0)
                    txtLokac.Text = Odb.Trim
                    ' Sends Enter to the active window once the box holds the chosen value.
                    System.Windows.Forms.SendKeys.Send(vbCr)
                End If
            Else
                Msg.Por("nevnorgprim")
            End If
        End If
	End Sub
	
	Private Function txtLokacPrim_Izlez() As Boolean
        txtLokacPrima.Text = txtLokacPrima.Text.ToUpper()
		Return True
	End Function
	
	''' <summary>
	''' This mirrors the txtLokac F12 handler with the sides swapped. The default is the receiving
	''' side (Sifra_Oe_Whm_Prim or txtSifOEPrim), and Sifra_Za "3" documents with negative Znak and
	''' VlIzl "I" use Sifra_Oe_Whm or txtSifOETros instead. LotoviImaPrim is not checked here.
	''' </summary>
	Private Sub txtLokacPrima_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLokacPrima.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.F12 Then
            Dim StPrmSt As String = ""
            Dim ImaVal As Boolean = False
            If MojDokr.Sifra_Oe_Whm_Prim > 0 Then
                StPrmSt = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm_Prim) : ImaVal = True
            Else
                StPrmSt = txtSifOEPrim.Text.Trim : ImaVal = False
            End If
            If MojDokr.Sifra_Za = "3" And MojDokr.Znak < 0 And MojDokr.VlIzl = "I" Then
                If MojDokr.Sifra_Oe_Whm > 0 Then
                    StPrmSt = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm) : ImaVal = True
                Else
                    StPrmSt = txtSifOETros.Text.Trim : ImaVal = False
                End If
            End If
            If TekParam.WHM_Def_Org <> "S" AndAlso TekParam.WHM_Def_Org <> "" AndAlso Not ImaVal Then
                StPrmSt = TekParam.WHM_Def_Org
            End If
            If StPrmSt.Trim <> "" Then
                Dim MojMatic As New frmMatic("WHMLOKACIJA", StPrmSt, "S")
                MojMatic.ShowDialog()
                Dim Odb As String = MojMatic.Odbrano
                If Odb <> "" Then
                    Dim Ind As Integer = Odb.IndexOf(" ")
                    If Ind > 0 Then Odb = Odb.Split(New Char() {" "c})(0)
                    txtLokacPrima.Text = Odb.Trim
                    System.Windows.Forms.SendKeys.Send(vbCr)
                End If
            Else
                Msg.Por("nevnorgprim")
            End If
        End If
	End Sub
	
	''' <summary>
	''' Rebuilds lstDekl from the article's DeklArt text between PocniCrtanje and
	''' ZavrsiCrtanjeBezFokus. If Podigni fails, RazdDek stays Nothing and the list ends with just
	''' the empty row added at the end.
	''' </summary>
	Private Sub PolniDekl(ByVal SifArt As String)
        lstDekl.PocniCrtanje()
        lstDekl.BrisiLista()
		Dim Pomestena As String
		Dim IDif As Integer
		Dim IPosl As Integer
		Dim UBDek As Integer
		Dim RazdDek() As String
		Dim SifEM As String
        Dim Gres As Greski
        Dim i As Integer = 0
        Dim defBr As String
        Dim RedDekl() As String

        ' defBr changes to "P" at the first "*dp" line and stays "P". A "*rok" line therefore
        ' counts from txtDatDok if a "*dp" line came before it, and from the lot date otherwise,
        ' so the order of DeklArt lines matters.
        defBr = "K"
		Pomestena = ""
        RazdDek = Nothing : SifEM = ""
        Dim MiArt As New BazaArtikl
        If MiArt.Podigni(SifArt, PodigniOpcii.Postoecki, Gres) Then
            ' RokTraDen is the number of days added to build the "*rok" value.
            RazdDek = Split(MiArt.DeklArt, vbCrLf) : i = MiArt.RokTraDen
            SifEM = MiArt.EdM.Trim()
        End If
		
        If Not RazdDek Is Nothing Then
            UBDek = UBound(RazdDek)
            Dim Kol As String = txtKolic.Text.Trim() : Dim Loti As String = txtLot.Text.Trim()
            ' Keeps the first six lot characters and reorders them in pairs: "240315AB" becomes
            ' "240315", then "15.03.24". Lots of five characters or fewer are left unchanged, and
            ' IsDate decides whether they can be used below.
            If Loti.Length > 5 Then Loti = Loti.Substring(0, 6) : Loti = Mid(Loti, 5, 2) & "." & Mid(Loti, 3, 2) & "." & Mid(Loti, 1, 2)

            For IDif = 0 To UBDek
                ' Only lines starting with "*" give rows. The label is the part before the first
                ' ":", with every "*" removed.
                If RazdDek(IDif).StartsWith("*") Then
                    Dim RazdRed() As String = Split(RazdDek(IDif), ":")
                    IPosl = UBound(RazdRed) : Pomestena = "D"
                    Dim StRed1 As String = "" : Dim StRed2 As String = ""
                    StRed1 = RazdRed(0)
                    ' A line without ":" gives an empty value, and Pomestena stays "D".
                    If IPosl > 0 Then
                        StRed2 = RazdRed(1)
                        If StRed2.Length >= 1 Then ' vo slucaj D end of line
                            ' A value that starts with "*" after Trim is saved, before any
                            ' placeholder replacement, as the third-column text. Pomestena is
                            ' reset to "D" for each line.
                            If StRed2.Trim.StartsWith("*") Then Pomestena = StRed2
                        End If
                        ' Only the first placeholder found in the order *dk, *dp, *rok, *nto is
                        ' replaced, though Replace changes every occurrence of that one. *dk
                        ' becomes the lot date, or blanks the value if IsDate rejects it.
                        If InStr(StRed2, "*dk") > 0 Then
                            If IsDate(Loti) Then StRed2 = Replace(StRed2, "*dk", Loti) Else StRed2 = ""
                        ElseIf InStr(StRed2, "*dp") > 0 Then
                            StRed2 = Replace(StRed2, "*dp", Format(txtDatDok.Value, "dd.MM.yy")) : defBr = "P"
                        ElseIf InStr(StRed2, "*rok") > 0 Then
                            If defBr = "P" Then
                                ' With txtDatDok 01.03.24 and RokTraDen 30, this gives "31.03.24".
                                ' If there was no earlier "*dp" and no usable lot date, the value
                                ' is blanked.
                                StRed2 = Replace(StRed2, "*rok", Format(DateAdd(DateInterval.Day, i, txtDatDok.Value), "dd.MM.yy"))
                            ElseIf IsDate(Loti) Then
                                StRed2 = Replace(StRed2, "*rok", Format(DateAdd(DateInterval.Day, i, Konv.ObjVoDate(Loti)), "dd.MM.yy"))
                            Else : StRed2 = ""
                            End If
                        ElseIf InStr(StRed2, "*nto") > 0 Then
                            ' Gives the quantity, two spaces, then the unit, for example "12  KG".
                            StRed2 = Replace(StRed2, "*nto", Kol & "  " & SifEM)
                        End If
                    End If
                    ' The third column repeats the replaced value unless the saved "*" text took
                    ' its place.
                    Dim StZa As String = "" : If Pomestena = "D" Then StZa = StRed2 Else StZa = Pomestena

                    RedDekl = New String() {Replace(StRed1, "*", ""), StRed2, StZa} : lstDekl.DodajRedica(RedDekl)
                End If
            Next
        End If
        ' An empty row is always appended, so the list is never left with no rows.
        lstDekl.DodajRedica()
        lstDekl.ZavrsiCrtanjeBezFokus() : lstDekl.PocniBezFokus()
	End Sub
	
	''' <summary>
	''' Uses the same drawing sequence as the end of PolniDekl, and does so only when EtikMagPoDekl
	''' is "D". This leaves one empty row.
	''' </summary>
	Private Sub BrisiDeklLista()
        If EtikMagPoDekl = "D" Then
            lstDekl.PocniCrtanje() : lstDekl.BrisiLista() : lstDekl.DodajRedica() : lstDekl.ZavrsiCrtanjeBezFokus() : lstDekl.PocniBezFokus()
        End If
	End Sub
	
	''' <summary>
	''' Refreshes only the extra fields. PresmPakuv and the location defaults run only on field
	''' exit.
	''' </summary>
	Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
	End Sub
	
	''' <summary>
	''' Reads the article from the grid's "sifart" cell with False as the change flag, then
	''' recalculates. txtSifra_Oe_WHM is refilled only when WHM_Def_Org is "S" or blank and
	''' PocDatWHM10 is set past Konv.DefDatum.
	''' </summary>
	Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PresmPakuv()
        PrikSumi()
        If TekParam.Whm = "D" Then
            If TekParam.WHM_Def_Org = "S" OrElse TekParam.WHM_Def_Org.Trim() = "" Then
                If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
                    If MojDokr.Sifra_Oe_Whm > 0 Then
                        txtSifra_Oe_WHM.Text = Konv.ObjVoStr(MojDokr.Sifra_Oe_Whm)
                    Else
                        txtSifra_Oe_WHM.Text = txtSifOETros.Text
                    End If
                End If
            End If
        End If
	End Sub
	
	''' <summary>
	''' Has three paths. MagSerBr "D" prints only PakingLista. Otherwise it prints the
	''' FakturaKalkulacija reports, then the warehouse output, which is PreglMaterDok when Whm is
	''' "D" and KontrListPriem plus labels when it is not.
	''' </summary>
	Protected Overrides Sub PecatiTekObjekt()
		Dim KolkuDok As Integer
		Dim DaliSSCC As String
        Dim DaliEtik As DaNe
        Dim StEtik As String
        Dim StGSikt As String

		' KolkuDok starts at 1 and is read after each Izbor.Opcii call. Those calls take the
		' counts, so their values decide how many copies print.
		KolkuDok = 1
        StEtik = "D"
        DaliEtik = DaNe.Da
        StGSikt = ""
        If MagSerBr = "D" Then
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuDok) Then
                System.Windows.Forms.Application.DoEvents()
                Try
                    ' Printing errors are shown in a MsgBox and not raised again.
                    IzvMater.PakingLista("P", MojDokr.Sifra_oe, MojDokr.Broj_dok, TipObrazec.Faktura, KolkuDok, MojDokr.Sifra_dok)
                Catch improt As Exception
                    MsgBox(improt.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
                End Try
            End If
        Else
            If DokOdmaStavrDali(MojDokr.Sifra_dok) Then
                If Izbor.Opcii("pec-dokumenti", "kolku-mat-dokumenti", KolkuDok) AndAlso KolkuDok > 0 Then
                    System.Windows.Forms.Application.DoEvents()
                    If MojDokr.VlIzl = "V" Then
                        IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, KolkuDok, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    Else
                        IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObrazec.Faktura, False, DaNe.Ne, KolkuDok, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If
                End If
            ElseIf MagStTipdIma AndAlso 0 <= Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) Then
                If MojDokr.VlIzl = "V" OrElse MojDokr.Sifra_Za = "3" Then
                    If Izbor.Opcii("pec-dokumenti", "kolku-mat-dokumenti", KolkuDok) AndAlso KolkuDok > 0 Then
                        System.Windows.Forms.Application.DoEvents()
                        If MojDokr.VlIzl = "V" Then
                            IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, KolkuDok, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                        ElseIf MojDokr.Sifra_Za = "3" Then
                            If MojDokr.TipObr = "TRE" Then
                                Dim Lotpom As Integer = TekParam.F3PrenPrlist
                                ' Values above 6 are reduced by 7, so 7 gives 0 and no PList,
                                ' while 8 gives 1 and PList prints.
                                If Lotpom > 6 Then Lotpom = Lotpom - 7
                                If Lotpom > 0 Then IzvMater.FakturaKalkulacija("E", MojDokr.Sifra_prim, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObrazec.PList, False, DaNe.Ne, KolkuDok, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                                If TekParam.F3PrenIsp > 0 Then IzvMater.FakturaKalkulacija("E", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObrazec.Trebuvanje, False, DaNe.Ne, KolkuDok, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                            Else : IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObrazec.Trebuvanje, False, DaNe.Ne, KolkuDok, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                            End If
                        End If
                    End If
                End If
            End If

            ' Applies only to VlIzl "V" documents. Every other value leaves DaliSSCC empty.
            DaliSSCC = TekParam.ZemiStr("IdentifKart_MagStavr")
            If MojDokr.VlIzl <> "V" Then DaliSSCC = ""
            If TekParam.Whm = "D" Then
                Dim StPrKnjUs As String = ""
                ' StPrKnjUs starts as "D" and is offered as an extra option only in the SSCC case.
                ' Otherwise it stays "", and the control list at the end is skipped.
                If DaliSSCC = "D" Then
                    StPrKnjUs = "D" : Izbor.Opcii("pec-dokumenti", "kolku-mag-dokumenti", KolkuDok, "p-identif_kart", StPrKnjUs)
                Else : Izbor.Opcii("pec-dokumenti", "kolku-mag-dokumenti", KolkuDok)
                End If
                System.Windows.Forms.Application.DoEvents()
                If KolkuDok > 0 Then
                    Dim PrknjUsl As DaNe = DaNe.Ne
                    ' PrknjUsl is Da for documents in acMagStTipd, except TRE documents with
                    ' Sifra_Za "3".
                    If MagStTipdIma AndAlso 0 <= Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) Then
                        PrknjUsl = DaNe.Da
                        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.TipObr = "TRE" Then PrknjUsl = DaNe.Ne
                    End If
                    Try
                        ' Prints KolkuDok copies. An exception stops the remaining copies, and the
                        ' message is shown.
                        For ii As Integer = 1 To KolkuDok
                            IzvWHM.PreglMaterDok("P", MojDokr.Sifra_oe, MojDokr.Broj_dok, MojDokr.Sifra_dok, DaNe.Ne, PrknjUsl)
                        Next
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
                    End Try
                End If
                If StPrKnjUs = "D" Then
                    Try
                        IzvMater.KontrListPriem("P", txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, TipObrazec.Faktura, False, 1, StGSikt, DaNe.Da)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
                    End Try
                End If
            Else
                Dim StIdIfKart As String = "etik-po-dok"
                If DaliSSCC = "D" Then StIdIfKart = "p-identif_kart"
                If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuDok, StIdIfKart, StEtik) Then
                    System.Windows.Forms.Application.DoEvents()
                    Dim TipOb As TipObrazec = TipObrazec.Trebuvanje : Dim Kolicka As Integer = 0
                    ' StEtik "D" in any case gives one label with DaliEtik Da. A number such as
                    ' "3" gives three labels with DaliEtik Ne. Any other text gives none.
                    If StEtik.ToUpper = "D" Then
                        Kolicka = 1
                    ElseIf IsNumeric(StEtik) Then
                        DaliEtik = DaNe.Ne : Kolicka = Convert.ToInt16(StEtik)
                    End If
                    If MojDokr.Sifra_Za = "3" Then StGSikt = "D"
                    Dim KontrPec As Boolean = False : Dim EtikPec As Integer = 0
                    ' The control list prints first, and KontrPec records that it finished. The
                    ' SSCC case then prints the list Kolicka times with DaNe.Da. Otherwise one
                    ' label object is constructed per label and not used afterwards, so each
                    ' label's work is done by its constructor.
                    Try : IzvMater.KontrListPriem("P", txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, TipObrazec.Faktura, False, KolkuDok, StGSikt, DaNe.Ne)
                        KontrPec = True
                        If DaliSSCC = "D" Then
                            IzvMater.KontrListPriem("P", txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, TipObrazec.Faktura, False, Kolicka, StGSikt, DaNe.Da)
                        Else
                            For i2Eti As Integer = 1 To Kolicka
                                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                                    Dim PEt As New WTrgP.PecEtik2(Me, txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, DaliEtik, "EAN128")
                                Else : Dim PetOb As New WTrgP.PecEtik(Me, txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, DaliEtik, DaNe.Da, DaNe.Ne, "", DaNe.Ne, "", "")
                                End If
                                ' Counts the labels finished so far, for the retry below.
                                EtikPec = i2Eti
                            Next
                        End If
                    Catch ex As ArithmeticException
                        Try
                            If Not KontrPec Then IzvMater.KontrListPriem("P", txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, TipObrazec.Faktura, False, KolkuDok, StGSikt, DaNe.Ne)
                            If DaliSSCC = "D" Then
                                IzvMater.KontrListPriem("P", txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, TipObrazec.Faktura, False, Kolicka, StGSikt, DaNe.Da)
                            Else
                                For i2Eti As Integer = EtikPec + 1 To Kolicka
                                    If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                                        Dim PEt As New WTrgP.PecEtik2(Me, txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, DaliEtik, "EAN128")
                                    Else : Dim PetOb As New WTrgP.PecEtik(Me, txtSifOETros.Text, txtSifDok.Text, MojDokr.Broj_dok, DaliEtik, DaNe.Da, DaNe.Ne, "", DaNe.Ne, "", "")
                                    End If
                                Next
                            End If
                        Catch ex2 As Exception
                            MsgBox(ex2.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
                        End Try
                    Catch improt As Exception
                        MsgBox(improt.Message, MsgBoxStyle.Information, "Greska pri pecatenje")
                    End Try
                End If
            End If
        End If
	End Sub
End Class
