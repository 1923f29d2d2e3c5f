' Tracks which input area of the mask has focus and adjusts the item grid to match, through two
' flags, bGridAktiven for item fields and bGridDeklAktiven for declaration fields, which the Enter
' handlers set and MozePreviewNavig reads. Each time an item or declaration field gains focus,
' NapredStavki recomputes column widths, read-only states and form width from MojDokr and
' TekParam. SpecDodPolinja either proposes the last lot when no article code is given or runs a
' stored procedure and writes the unit and a computed quantity into the current row. DrugoLoad
' prepares the form and picks a scale form from a config file, OdPocetok resets the document
' state, and DaliOdRabNal looks up the work-order number linked to a loaded document.
Imports WTrgP.Konv
Imports WTrgP.modPrv
Imports WTrgP.Pecati
Imports WTrgP.PodNasMaster
Imports WTrgP.Zemi
Imports WTrgP.ZemiStdContext
Imports Microsoft.VisualBasic

Imports System.Math

Partial Public Class MaskMagStavr
    Inherits MaskOpst


    ''' <summary>
    ''' Header fields get Pole_Enter, item-row fields get Pole_Enter2 plus Pole_KeyDown2, and the
    ''' two declaration fields get Pole_Enter1; the group a field is placed in decides which flag is
    ''' set when it gains focus, so a new field must be added to the matching group.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOETros.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_kup.Enter, AddressOf Pole_Enter
        AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Pat.Enter, AddressOf Pole_Enter

        AddHandler txtIdentif_br.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic.Enter, AddressOf Pole_Enter2
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter2
        AddHandler txtLot.Enter, AddressOf Pole_Enter2
        AddHandler txtRokRed.Enter, AddressOf Pole_Enter2
        AddHandler txtLokac.Enter, AddressOf Pole_Enter2
        AddHandler txtKatStatus.Enter, AddressOf Pole_Enter2
        AddHandler txtKatPak.Enter, AddressOf Pole_Enter2
        AddHandler txtAltSerBr.Enter, AddressOf Pole_Enter2
        AddHandler txtSpecOzn.Enter, AddressOf Pole_Enter2
        AddHandler txtSifra_Oe_WHM.Enter, AddressOf Pole_Enter2
        AddHandler txtSifra_Oper.Enter, AddressOf Pole_Enter2
        AddHandler txtNarID.Enter, AddressOf Pole_Enter2
        AddHandler txtLokacPrima.Enter, AddressOf Pole_Enter2
        AddHandler txtSSCC.Enter, AddressOf Pole_Enter2

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtLot.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtRokRed.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtLokac.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKatStatus.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtKatPak.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtAltSerBr.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtSpecOzn.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtSifra_Oe_WHM.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtSifra_Oper.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtNarID.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtLokacPrima.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtSSCC.KeyDown, AddressOf Pole_KeyDown2

        AddHandler txtDekl.Enter, AddressOf Pole_Enter1
        AddHandler txtDeklOpis.Enter, AddressOf Pole_Enter1

    End Sub

    ''' <summary>
    ''' Returns False in every state, so this base-class option stays off for this mask.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is allowed only while both flags are False, which is the state Pole_Enter
    ''' leaves after a header field gains focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven OrElse bGridDeklAktiven Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' PromeniDeklArt runs only when the previous focus was in the declaration area, so it must be
    ''' called before the flags are cleared, or that pending change would be skipped.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        If bGridDeklAktiven = True Then
            PromeniDeklArt()
        End If
        bGridAktiven = False
        bGridDeklAktiven = False
    End Sub
    ''' <summary>
    ''' Entering a declaration field turns off the item flag and reapplies the grid layout, which
    ''' also disables preview navigation.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridDeklAktiven = True
        bGridAktiven = False
        NapredStavki()
    End Sub
    ''' <summary>
    ''' Order matters: pending declaration changes are applied first, then the flags are set, then
    ''' the lot lock is applied, and NapredStavki runs last, so its WHM block can set the lot column
    ''' again and its setting then wins.
    ''' </summary>
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        If bGridDeklAktiven = True Then
            PromeniDeklArt()
        End If
        bGridAktiven = True
        bGridDeklAktiven = False
        ' bDokrOdRabNal is set by DaliOdRabNal; a document with a linked work-order number gets a
        ' locked lot column here.
        If bDokrOdRabNal = True Then
            lstStavki.PoleSetReadOnly("lot", True)
        Else
            lstStavki.PoleSetReadOnly("lot", False)
        End If
        NapredStavki()
        ' The declaration list is filled only when article code and lot are both non-blank and
        ' EtikMagPoDekl is "D"; in all other cases it is cleared so a previous row's list does not
        ' remain.
        If txtSifArt.Text.Trim <> "" AndAlso txtLot.Text.Trim <> "" AndAlso EtikMagPoDekl = "D" Then
            PolniDekl(txtSifArt.Text.Trim)
        Else
            BrisiDeklLista()
        End If
    End Sub
    ''' <summary>
    ''' Three independent blocks run in sequence: the altserbr column, the WHM lot and location
    ''' columns, and the SSCC column. When both set the form width, the SSCC block runs later, so
    ''' 1210 overrides 1130.
    ''' </summary>
    Private Sub NapredStavki()
        ' With AltKolicDali "D" the altserbr column is shown and editable; otherwise its width is
        ' 0 and it is read-only, which hides it.
        If MojDokr.AltKolicDali = "D" Then
            lstStavki.PoleSetSirina("altserbr", 55)
            lstStavki.PoleSetReadOnly("altserbr", False)
            If TekParam.Whm = "D" Then
                Me.Width = 1130
                lstStavki.PoleSetSirina("katpak", 55)
                lstStavki.PoleSetSirina("katstatus", 55)
                lstStavki.PoleSetSirina("sifart", 80)
                lstStavki.PoleSetSirina("lot", 170)
            End If
        Else
            lstStavki.PoleSetSirina("altserbr", 0)
            lstStavki.PoleSetReadOnly("altserbr", True)
        End If

        ' The WHM block applies only when WHMNov10 is on, PocDatWHM10 is later than DefDatum, and
        ' WHM_Star_Sistem returns False for the document's Sifra_oe.
        If TekParam.WHMNov10 = True AndAlso TekParam.PocDatWHM10 > DefDatum AndAlso WHM_Star_Sistem(MojDokr.Sifra_oe) = False Then
            ' Three document kinds lock lot, rokred, lokac and katstatus unless VnesLotIzlWHM10 is
            ' "D": VlIzl "I" with positive Znak, VlIzl "I" with negative Znak plus Sifra_Za "3"
            ' and LotoviImaPrim not "X", and VlIzl "V" with negative Znak. Example: VlIzl "V",
            ' Znak -1, VnesLotIzlWHM10 "N" locks them, while Znak +1 leaves them editable.
            If VnesLotIzlWHM10 = "D" OrElse Not ((MojDokr.VlIzl = "I" AndAlso MojDokr.Znak > 0) OrElse (MojDokr.VlIzl = "I" AndAlso MojDokr.Znak < 0 AndAlso MojDokr.Sifra_Za = "3" AndAlso MojDokr.LotoviImaPrim <> "X") OrElse (MojDokr.VlIzl = "V" AndAlso MojDokr.Znak < 0)) Then
                lstStavki.PoleSetReadOnly("lot", False)
                lstStavki.PoleSetReadOnly("rokred", False)
                lstStavki.PoleSetReadOnly("lokac", False)
                lstStavki.PoleSetReadOnly("katstatus", False)
            Else
                lstStavki.PoleSetReadOnly("lot", True)
                lstStavki.PoleSetReadOnly("rokred", True)
                lstStavki.PoleSetReadOnly("lokac", True)
                lstStavki.PoleSetReadOnly("katstatus", True)
            End If

            ' This case swaps katpak for lokprima: imeart shrinks to 250 to make room for a
            ' 125-wide lokprima, editable only when WHM_1LokPrim is empty. Otherwise lokprima is
            ' hidden and katpak is shown and editable.
            If MojDokr.Sifra_Za = "3" AndAlso MojDokr.LotoviImaPrim <> "X" Then
                lstStavki.PoleSetSirina("imeart", 250)
                lstStavki.PoleSetSirina("lokprima", 125)
                If MojDokr.WHM_1LokPrim = "" Then
                    lstStavki.PoleSetReadOnly("lokprima", False)
                Else
                    lstStavki.PoleSetReadOnly("lokprima", True)
                End If
                lstStavki.PoleSetSirina("katpak", 0)
                lstStavki.PoleSetReadOnly("katpak", True)
            Else
                lstStavki.PoleSetSirina("imeart", 300)
                lstStavki.PoleSetSirina("lokprima", 0)
                lstStavki.PoleSetReadOnly("lokprima", True)
                lstStavki.PoleSetSirina("katpak", 55)
                lstStavki.PoleSetReadOnly("katpak", False)
            End If

        End If

        ' The SSCC column appears when either SSCC parameter is "D". It is locked for the same
        ' three document kinds as the WHM test above, but without the VnesLotIzlWHM10 exception.
        If TekParam.DaliSSCC = "D" OrElse TekParam.DaliSSCCEdenArtPriem = "D" Then
            Me.Width = 1210
            If (MojDokr.VlIzl = "I" AndAlso MojDokr.Znak > 0) OrElse (MojDokr.VlIzl = "I" AndAlso MojDokr.Znak < 0 AndAlso MojDokr.Sifra_Za = "3" AndAlso MojDokr.LotoviImaPrim <> "X") OrElse (MojDokr.VlIzl = "V" AndAlso MojDokr.Znak < 0) Then
                lstStavki.PoleSetReadOnly("sscc", True)
            Else
                lstStavki.PoleSetReadOnly("sscc", False)
            End If
            lstStavki.PoleSetSirina("sscc", 110)
        Else
            lstStavki.PoleSetReadOnly("sscc", True)
            lstStavki.PoleSetSirina("sscc", 0)
        End If
    End Sub
    ''' <summary>
    ''' Returns True for any OdRed.
    ''' </summary>
    Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Passes both arguments straight to SpecDodPolinja.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj)
    End Sub

    Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        Dim cmdArt As SqlClient.SqlCommand
        Dim cmdTxt As String
        Dim VratekaSif As Boolean
        Dim wEdinica As String
        Dim wZaliha As Decimal
        Dim UsloviOk As Boolean

        wSifArt = wSifArt.Trim
        ' This early exit is taken for an empty trimmed code unless PosebniMaski is LotSoRok, or
        ' is GS1_128 with Lot_RokDatProiz "R". Then txtLot receives bPoslLot unless
        ' MojDokr.Sifra_dok is listed in acTipDokNePredlLot, and no query runs. With LotSoRok, an
        ' empty code still goes to the procedure.
        If (wSifArt = "" AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.LotSoRok) AndAlso (TekParam.PosebniMaski <> PosebniMaskiMozni.GS1_128 OrElse TekParam.FormaBarGS1.Lot_RokDatProiz <> "R") Then
            UsloviOk = True
            If Array.IndexOf(acTipDokNePredlLot, MojDokr.Sifra_dok) >= 0 Then
                UsloviOk = False
            End If
            If UsloviOk Then
                txtLot.Text = bPoslLot
            End If
            Exit Sub
        End If

        ' Only @sifra_art and @sifra_oe are inputs, the latter converted from txtSifOETros by
        ' TxtVoInt16; every other parameter is an output. Of the outputs, only @imakomerc,
        ' @edmera, @vlez and @izlez are read below.
        cmdArt = New SqlClient.SqlCommand
        cmdTxt = "SP_lanvenex_opsiren"

        With cmdArt
            .CommandType = CommandType.StoredProcedure
            .CommandText = cmdTxt
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOETros.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4

            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            .Parameters("@RokKontrDali").Direction = ParameterDirection.Output

            ' As a ReturnValue parameter, @Greska receives the procedure's RETURN code rather than
            ' a named output, and zero is treated as success.
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            ' ExecuteNonQuery is not wrapped in Try here, so a database error propagates to the
            ' caller.
            .ExecuteNonQuery()
            ' On success bTekFaktor comes from @imakomerc, txtEdM gets the trimmed unit, and the
            ' "zaliha" cell gets @vlez minus @izlez in bKolicFormat. For example, 120.5 and 20
            ' give 100.5. On a nonzero code, nothing on the form changes.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                VratekaSif = True
                bTekFaktor = ObjVoDec(cmdArt.Parameters("@imakomerc").Value)
                wEdinica = Konv.ObjVoStr(cmdArt.Parameters("@edmera").Value).Trim
                With lstStavki
                    txtEdM.Text = wEdinica
                    wZaliha = ObjVoDec(cmdArt.Parameters("@vlez").Value) - ObjVoDec(cmdArt.Parameters("@izlez").Value)
                    .Stavi("zaliha", wZaliha.ToString(bKolicFormat))
                End With
            Else
                VratekaSif = False
            End If

        End With

    End Sub

    ''' <summary>
    ''' Sets the first focus to txtSifOETros and makes the article and quantity fields editable
    ''' before the one-time setup below.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ForsirajNajlevo()
        Me.ActiveControl = txtSifOETros
        txtSifArt.MozeReadOnly = False
        txtKolic.MozeReadOnly = False


        SlobTekst.Font = New Drawing.Font(TekProm.fontTekNum, 10.0F)

        ' A list holding exactly one empty string is treated as having no entries, so MagStTipdIma
        ' and, below, TDRabNalLotIma are set False in that case.
        If Not acMagStTipd Is Nothing AndAlso acMagStTipd.Length = 1 AndAlso acMagStTipd(0) = "" Then
            MagStTipdIma = False
        End If
        If Not acTDRabNalLot Is Nothing AndAlso acTDRabNalLot.Length = 1 AndAlso acTDRabNalLot(0) = "" Then
            TDRabNalLotIma = False
        End If

        ' Each new load starts MojDokr with the default Proiz_Org_Trosok.
        MojDokr.Proiz_Org_Trosok = DefProizOrgTrosok

        Dim VagaKonfig As String = ""
        ' KojaFirmaVaga is read from VagaKonfig.xml only when the file exists. A missing file or
        ' an unmatched value falls through to the default NorrelorOdVaga, and each of the four
        ' scale forms receives MagOgrPakZaKG.
        If System.IO.File.Exists(PatekaKonfig & "VagaKonfig.xml") Then
            VagaKonfig = Zemi.ZemiDrugXML(PatekaKonfig, "VagaKonfig.xml", "KojaFirmaVaga")
            VagaKonfig = VagaKonfig.Trim
        End If

        If VagaKonfig = "ZV" Then
            frmOdVagaZV = New NorrelorOdVagaZV(MagOgrPakZaKG)
        ElseIf VagaKonfig = "LANRAVAN" Then
            frmOdVagaLANRAVAN = New NorrelorOdVagaLANRAVAN(MagOgrPakZaKG)
        ElseIf VagaKonfig = "CALNOREL" Then
            frmOdVagaCALNOREL = New NorrelorOdVagaCALNOREL(MagOgrPakZaKG)
        Else
            frmOdVaga = New NorrelorOdVaga(MagOgrPakZaKG)
        End If

        ' With MaskMagVnesPatn "D" the list moves down 30 and shrinks by 30, so its bottom edge
        ' stays in place.
        If MaskMagVnesPatn = "D" Then
            lstStavki.Top += 30
            lstStavki.Height -= 30
        End If
    End Sub


    ''' <summary>
    ''' Clears the document object and the six stored order and document strings, reinitialises the
    ''' article map, and copies the cleared object back to the form before the declaration list is
    ''' emptied.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojDokr.Odnovo()
        bSifOeNar = ""
        bSifNar = ""
        bBrNar = ""
        bSifOeDok = ""
        bSifDok = ""
        bBrDok = ""
        MapArtNapolni(False, Nothing, 1, "", "")
        MojDokr_DodeliOdObj()

        BrisiDeklLista()
        ' Focus is moved only when the field can take it, since a hidden or disabled control would
        ' not.
        If txtSifOETros.Visible And txtSifOETros.Enabled Then
            Me.ActiveControl = txtSifOETros
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the lookup ran without error, whether or not a number was found. It
    ''' returns False for documents not loaded from the database, for a DokrID of zero or less, and
    ''' on any exception.
    ''' </summary>
    Private Function DaliOdRabNal() As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim wBroj_RabN As String

        ' Both the flag and txtBrRabNal are reset first, so every path that skips the lookup or
        ' fails leaves no stale work-order number from the previous document.
        bDokrOdRabNal = False
        txtBrRabNal.Text = ""
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            If MojDokr.DokrID > 0 Then
                Try
                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "SP_PodigniDokRabNalDokrId"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@DokrID", MojDokr.DokrID))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", SqlDbType.Int))
                        .Parameters("@Broj_RabN").Direction = ParameterDirection.Output
                        .ExecuteNonQuery()
                        wBroj_RabN = ObjVoStr(cmd.Parameters("@Broj_RabN").Value)
                        ' bDokrOdRabNal becomes True only when the output converts to a non-empty
                        ' string, and the same value is stored in both txtBrRabNal and
                        ' MojDokr.Broj_RabNal.
                        If wBroj_RabN = "" Then
                            bDokrOdRabNal = False
                        Else
                            bDokrOdRabNal = True
                        End If
                        txtBrRabNal.Text = wBroj_RabN
                        MojDokr.Broj_RabNal = wBroj_RabN
                    End With
                Catch ex As Exception
                    MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                    Return False
                End Try
                Return True
            End If
        End If

        Return False
    End Function

End Class
