' Handles part of the MaskDokRabNal form for documents tied to a work order: header field checks,
' tariff, stock and warehouse defaults for the entry row, row and document totals, and printing
' with optional labels. Validated and Enter handlers copy box values into MojDokRabNal. Moving
' between rows of lstStavki2 reloads the extra fields, recomputes packaging and calls PrikSumi,
' which gets each row's amount from IznosRed. PecatiTekObjekt prints the document, then labels for
' the current item, and in mode "P" GS1 labels for every row. The mode flag bTrosIliProiz ("T" or
' "P") is read throughout and changes which checks, options and reports apply.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class MaskDokRabNal
	Inherits WTrgP.MaskOpst

#Region "Dokum"
#End Region

#Region "Zaglavje"
#End Region

#Region "Stavki"
#End Region


	''' <summary>
	''' In mode "T" the lot lookup runs only when the txtSifOETros code is an exact element of the
	''' comma list RabNOELotNeVlezi, so with an empty list it never runs. In any other mode it
	''' always runs. Afterwards the trimmed number is stored in MojDokRabNal.BrojRabN, and a default
	''' phase may be filled in.
	''' </summary>
	Private Sub txtBrRabNal_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated
        Dim wKolProiz As String
        Dim wDatProiz As String
        Dim wKolic As Decimal
        If bTrosIliProiz = "T" Then
            If RabNOELotNeVlezi <> "" Then
                Dim redici() As String = RabNOELotNeVlezi.Split(",")
                ' Array.IndexOf compares whole strings exactly, so spaces matter: "10,20" matches
                ' code "20", but "10, 20" does not.
                If Array.IndexOf(redici, CType(txtSifOETros.Text, Object)) >= 0 Then
                    NajdiLotOdRabNal(bLotOdRabNal, wSifArtSur, wDatProiz, wKolic)
                End If
            End If
        Else
            NajdiLotOdRabNal(bLotOdRabNal, wSifArtSur, wKolProiz, wKolic)
        End If
        MojDokRabNal.BrojRabN = txtBrRabNal.Text.Trim
        ' The default phase is filled only when the phase box is empty and TekParam.RN_SoPProces
        ' is "D". Its Validated handler is then called directly with Nothing arguments, because
        ' setting Text in code does not raise Validated.
        If txtSifra_PFaza.Text = "" Then
            If TekParam.RN_SoPProces = "D" Then
                txtSifra_PFaza.Text = NajdiDefaultFaza()
                txtSifra_PFaza_Validated(Nothing, Nothing)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Stores the trimmed code and then checks MojDokRabNal.Sifra_Za against the mode: "T" requires
    ''' "1" and any other mode requires "2". On a mismatch the user gets a message box and
    ''' Ponisti_Akc(True) is called.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        MojDokRabNal.Sifra_dok = txtSifDok.Text.Trim
        If bTrosIliProiz = "T" Then
            If MojDokRabNal.Sifra_Za <> "1" Then
                MsgBox("Nesoodveten tip na dokument")
                Ponisti_Akc(True)
            End If
        Else
            If MojDokRabNal.Sifra_Za <> "2" Then
                MsgBox("Nesoodveten tip na dokument")
                Ponisti_Akc(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A next number is proposed only when TxtVoInt reads the box as below 1 and both txtSifOETros
    ''' and txtSifDok are filled, so a number the user typed is never replaced.
    ''' </summary>
    Private Sub txtBrDok_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If TxtVoInt(txtBrDok.Text) < 1 Then
            If txtSifOETros.Text <> "" AndAlso txtSifDok.Text <> "" Then
                txtBrDok.Text = MojDokRabNal.SledenBroj()
            End If
        End If
    End Sub

    ''' <summary>
    ''' For a document loaded from the database with ZabraniPromenaBrojRabNalog "D", the box becomes
    ''' read-only and an Enter key is sent so focus moves on. The method then exits before any
    ''' selection prompt.
    ''' </summary>
    Private Sub txtBrRabNal_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter
        If MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            If ZabraniPromenaBrojRabNalog = "D" Then
                txtBrRabNal.ReadOnly = True
                SendKeys.Send(vbCr)
                Exit Sub
            End If
        End If
        ' An empty or zero number opens PrasajRabotenNalog unless the trimmed
        ' IzberiRabotenNalogProzorec is "N".
        If txtBrRabNal.Text.Trim = "" OrElse ObjVoInt(txtBrRabNal.Text) = 0 Then
            If IzberiRabotenNalogProzorec.Trim <> "N" Then
                PrasajRabotenNalog()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every change of the box is copied straight to MojDokRabNal.Kolic_Topli as a decimal.
    ''' </summary>
    Private Sub txtKolicTopli_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKolicTopli.Validated
        MojDokRabNal.Kolic_Topli = TxtVoDec(txtKolicTopli.Text)
    End Sub


    Private Sub txtDSifTar2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDSifTar2.Validated
        ' Passes the second set of controls, so ObrDSifTar writes into lstStavki2 and its boxes.
        ObrDSifTar(txtDSifTar2, lblDPOsn2, lstStavki2, txtSifTar2, txtPOsn2)
    End Sub

    ''' <summary>
    ''' Reads the rate for the typed tariff code from sp_PodigniTarifa on the shared connection cn.
    ''' It then copies the code and the rate into the list fields "ptar" and "posn" and into the two
    ''' target boxes. The label is cleared first, so a failed or empty lookup writes "" as the rate
    ''' everywhere.
    ''' </summary>
    Private Sub ObrDSifTar(ByVal wtxtDSifTar As TextBox, ByVal wlblDPOsn As Label, ByVal lstOpst As NasLstEd, ByVal wtxtSifTar As TextBox, ByVal wtxtPOsn As TextBox)
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader
        wlblDPOsn.Text = ""
        Try
            cmd = New SqlCommand()
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_tar", wtxtDSifTar.Text))

                dr = .ExecuteReader()

            End With
            ' If several rows come back, the last one wins. If none do, the label stays empty,
            ' and that empty value is copied into the row below.
            While dr.Read()
                wlblDPOsn.Text = Convert.ToString(dr("procosn"))
            End While
            dr.Close()
        Catch myException As Exception
            ' Nested Try: if ExecuteReader itself threw, dr is Nothing and Close would throw
            ' again; that second error is swallowed here.
            Try
                System.Windows.Forms.MessageBox.Show(myException.Message)
                dr.Close()
            Catch
            End Try
        End Try
        ' These copies run after both success and failure, so the row always receives the typed
        ' tariff code, even when no rate was found.
        lstOpst.Stavi("ptar", wtxtDSifTar.Text)
        lstOpst.Stavi("posn", wlblDPOsn.Text)
        wtxtSifTar.Text = wtxtDSifTar.Text
        wtxtPOsn.Text = wlblDPOsn.Text
    End Sub

    ''' <summary>
    ''' Reloads the extra fields for the item, then may propose a warehouse status and location.
    ''' Each step only fills an empty box. It always returns True, so leaving the field is never
    ''' blocked.
    ''' </summary>
    Private Function txtSifArt2_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, txtLot.Text)
        PrikDodPolinja2()
        If TekParam.Whm = "D" Then
            If TekParam.WHMNov10 Then
                If MojDokRabNal.VlIzl = "V" Then
                    If PredlStsWHM <> "" Then
                        If txtPloviKatSts.Text = "" Then
                            ' PredlStsWHM has two forms. With "=" after the first character it is
                            ' a comma list of code=status pairs, and the first pair whose trimmed
                            ' code equals Sifra_oe gives the status. For example, "01=A,02=B" with
                            ' Sifra_oe "02" gives "B". Pairs without "=" are skipped, and no match
                            ' leaves the box empty. Any other value is used whole as the status.
                            If PredlStsWHM.IndexOf("=") > 0 Then
                                Dim ar() As String = PredlStsWHM.Split(",")
                                Dim kom As Integer = 0
                                Dim redn As String
                                Dim kodd As String
                                Dim koll As String
                                For kom = 0 To UBound(ar)
                                    redn = ar(kom)
                                    kodd = ""
                                    koll = ""
                                    If redn.IndexOf("="c) > 0 Then
                                        kodd = redn.Split("=")(0)
                                        koll = redn.Split("=")(1)
                                        If kodd.Trim = MojDokRabNal.Sifra_oe Then
                                            txtPloviKatSts.Text = koll.Trim
                                            Exit For
                                        End If
                                    End If
                                Next
                            Else
                                txtPloviKatSts.Text = PredlStsWHM
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The default location depends only on WHMNov10, not on TekParam.Whm or VlIzl. It is taken
        ' from WHM_DefLok when LotoviEvid is not "X" and the box is still empty.
        If TekParam.WHMNov10 Then
            If MojDokRabNal.LotoviEvid <> "X" Then
                If MojDokRabNal.WHM_DefLok <> "" Then
                    If txtPloviLokac.Text = "" Then
                        txtPloviLokac.Text = MojDokRabNal.WHM_DefLok
                    End If
                End If
            End If
        End If

        Return True
    End Function

#Region "Stavki"

    ''' <summary>
    ''' Same refresh as the start of txtSifArt2_Izlez, but without the status and location defaults.
    ''' It runs when the item box reports a provisional value.
    ''' </summary>
    Private Sub txtSifArt2_ImamVrednost() Handles txtSifArt2.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, txtLot.Text)
        PrikDodPolinja2()
    End Sub

    ''' <summary>
    ''' On moving to another row, the extra fields are reloaded from that row's "sifart" and "lot"
    ''' with the change flag False. Then packaging is recalculated and the totals are redrawn with
    ''' the two checkbox tax flags.
    ''' </summary>
    Private Sub lstStavki2_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki2.VoNovaRedica
        NajdiDodPolinja(lstStavki2.Pole("sifart"), False, lstStavki2.Pole("lot"))
        PrikDodPolinja2()
        PresmPakuv2()
        PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked)
    End Sub

	''' <summary>
	''' The stock key is the trimmed item, a space, the untrimmed colour, a colon and the trimmed
	''' size. For example, "A12", "05" and "M" give "A12 05:M". When the lookup fails, both boxes
	''' keep their previous values. It always returns True.
	''' </summary>
	Private Function txtSifBoja_Izlez() As Boolean
        Dim sifart As String
		Dim wKol As Decimal
        sifart = txtSifArt2.Text.Trim & " " & txtSifBoja.Text & ":" & txtSifVel.Text.Trim
        If DajZalihaSoMagPelveLin(txtSifOETros.Text, txtSifArt2.Text, sifart, wKol) Then
            txtPloviTekSost2.Text = wKol.ToString
            lblTekSost2.Text = wKol.ToString(bKolicFormat)
        End If
        Return True
	End Function

	''' <summary>
	''' Same lookup as txtSifBoja_Izlez, so stock is refreshed on leaving either the colour or the
	''' size box.
	''' </summary>
	Private Function txtSifVel_Izlez() As Boolean
        Dim sifart As String
		Dim wKol As Decimal
		sifart = txtSifArt2.Text.Trim & " " & txtSifBoja.Text & ":" & txtSifVel.Text.Trim
        If DajZalihaSoMagPelveLin(txtSifOETros.Text, txtSifArt2.Text, sifart, wKol) Then
            txtPloviTekSost2.Text = wKol.ToString
            lblTekSost2.Text = wKol.ToString(bKolicFormat)
        End If
        Return True
	End Function

    ''' <summary>
    ''' Adds up IznosRed over rows 1 to BrojNaRedici, with both "wanted with tax" flags False, so
    ''' the totals come out without tax. The document total comes from "cena" and the store total
    ''' from "pcena". Rows are rounded inside IznosRed and the sums are rounded again to
    ''' bZaokrSumaDok. With no rows, both labels show zero.
    ''' </summary>
    Private Sub PrikSumi(ByVal lstOpst As NasLstEd, ByVal wlblDokVr As Label, ByVal wlblMagVr As Label, ByVal SoDanDok As Boolean, ByVal SoDanMag As Boolean)
        Dim brred As Integer
        Dim i As Integer
        Dim IznosD As Decimal
        Dim IznosM As Decimal
        Dim SumaD As Decimal
        Dim SumaM As Decimal
        Dim Danok1 As Decimal
        Dim Danok2 As Decimal
        Dim VkDanok1 As Decimal = 0
        Dim VkDanok2 As Decimal = 0
        With lstOpst
            brred = .BrojNaRedici
            For i = 1 To brred
                ' The two False arguments ask for amounts without tax, while SoDanDok and SoDanMag
                ' say whether the row prices already include tax.
                IznosRed(IznosD, IznosM, lstOpst, i, False, False, Danok1, Danok2, SoDanDok, SoDanMag)
                SumaD += IznosD
                SumaM += IznosM
                VkDanok1 += Danok1
                VkDanok2 += Danok2
            Next
            VkDanok1 = Decimal.Round(VkDanok1, 2)
            VkDanok2 = Decimal.Round(VkDanok2, 2)
            SumaD = Decimal.Round(SumaD, bZaokrSumaDok)
            SumaM = Decimal.Round(SumaM, bZaokrSumaDok)
            wlblDokVr.Text = SumaD.ToString(bSumaFormat)
            wlblMagVr.Text = SumaM.ToString(bSumaFormat)
        End With
    End Sub

    ''' <summary>
    ''' Returns one row's document and store amounts plus its tax through the ByRef parameters. A
    ''' row with an empty item code gives zeros for all four outputs and exits early. The tax rate
    ''' is the row's "posn" percent.
    ''' </summary>
    Private Sub IznosRed(ByRef IznosDok As Decimal, ByRef IznosMag As Decimal, ByVal lstOpst As NasLstEd, ByVal KojRed As Integer, ByVal BaraSoDanDok As Boolean, ByVal BaraSoDanMag As Boolean, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByVal wSoDanDok As Boolean, ByVal wSoDanMag As Boolean)
        'Slicna na IznosRed za PregledMagPromet

        Dim wSifart As String
        Dim wDankDok As Decimal
        Dim wDankMag As Decimal
        Dim vPCena As Decimal
        Dim vKolic As Decimal
        Dim vCena As Decimal
        Dim wDanoki As Decimal
        With lstOpst
            wDanoki = TxtVoDec(.Pole("posn", KojRed))
            wSifart = .Pole("sifart", KojRed).Trim
            If wSifart = "" Then
                IznosDok = 0
                IznosMag = 0
                Danok1 = 0
                Danok2 = 0
                Exit Sub
            End If
            ' Price factor. Wanted with tax and price includes tax: 1. Wanted with tax, price
            ' without: 1+rate/100. Wanted without, price includes tax: 1/(1+rate/100). Neither: 1.
            ' For example, rate 18, a price including tax, and without tax wanted give 1/1.18;
            ' quantity 2 at 118 gives 236/1.18 = 200.
            If BaraSoDanDok Then
                If wSoDanDok Then
                    wDankDok = 1
                Else
                    wDankDok = 1 + wDanoki / 100
                End If
            Else
                If wSoDanDok Then
                    wDankDok = 1 / (1 + wDanoki / 100)
                Else
                    wDankDok = 1
                End If
            End If
            ' The same four cases decide the store-price factor from BaraSoDanMag and wSoDanMag.
            If BaraSoDanMag Then
                If wSoDanMag Then
                    wDankMag = 1
                Else
                    wDankMag = 1 + wDanoki / 100
                End If
            Else
                If wSoDanMag Then
                    wDankMag = 1 / (1 + wDanoki / 100)
                Else
                    wDankMag = 1
                End If
            End If
            vKolic = TxtVoDec(.Pole("kolic", KojRed))
            vCena = TxtVoDec(.Pole("cena", KojRed))
            vPCena = TxtVoDec(.Pole("pcena", KojRed))
            ' The tax goes into Danok1 when the rate is above bGranDanok and into Danok2
            ' otherwise; the other output is zero. It is always quantity × cena × rate/100, for
            ' example 2 × 118 × 18/100 = 42.48.
            If wDanoki > bGranDanok Then
                Danok2 = 0
                Danok1 = vKolic * vCena * wDanoki / 100
            Else
                Danok1 = 0
                Danok2 = vKolic * vCena * wDanoki / 100
            End If
            ' Both amounts use the same rounding digits, bZaokrStavkaDok. The document amount uses
            ' cena and the store amount uses pcena.
            IznosDok = Decimal.Round(vKolic * vCena * wDankDok, bZaokrStavkaDok)
            IznosMag = Decimal.Round(vKolic * vPCena * wDankMag, bZaokrStavkaDok)
        End With
    End Sub

#End Region


    ''' <summary>
    ''' Asks for print options and prints the document. It then prints labels for the current item
    ''' when the organisation is listed, and in mode "P" with WHM active it prints GS1 labels row by
    ''' row. The label steps run even when the option dialog returns False.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        ' These defaults apply if the option dialog leaves them unchanged: one copy, and values
        ' shown ("D").
        Dim KolkuDoknicaKalk As Integer = 1
        Dim ImaIzbor As Boolean = True
        Dim VredVlez As String = "D"
        Dim SmenaPecatena As Boolean = False

        If bTrosIliProiz = "P" Then
            ' Mode "P" asks only for the copy count. Other modes also ask whether values are
            ' printed, via VredVlez.
            ImaIzbor = Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuDoknicaKalk)
        Else
            ImaIzbor = Izbor.Opcii("pec-dokumenti", "kolku-trebuv", KolkuDoknicaKalk, "vredn-da-ne", VredVlez)
        End If
        If ImaIzbor Then
            ' Processes pending window messages so the dialog is cleared before the print work
            ' starts.
            Application.DoEvents()
            ' Report type: Priemnica in mode "P", TrebuvanjeKolic when values are turned off
            ' ("N"), otherwise Trebuvanje.
            Dim TipObr As TipObrazec = TipObrazec.Trebuvanje
            If bTrosIliProiz = "P" Then
                TipObr = TipObrazec.Priemnica
            ElseIf VredVlez.ToUpper = "N" Then
                TipObr = TipObrazec.TrebuvanjeKolic
            End If
            Try
                ' In mode "T", the shift report is printed first when RN_SmenskiIzv is "D" and a
                ' shift is entered. SmenaPecatena records this, so the retry below does not print
                ' it twice.
                If bTrosIliProiz = "T" Then
                    If RN_SmenskiIzv = "D" Then
                        If txtSifSmena.Text.Trim <> "" Then
                            IzvMater.SmenskiIzv("E", txtSifOETros.Text, MojDokRabNal.BrojRabN, "", txtDatDok.Value, txtSifSmena.Text)
                            SmenaPecatena = True
                        End If
                    End If
                End If
                ' PecatiWHMDok chooses between the IzvWHM and the IzvMater document report. Both
                ' get "E" as the first argument here.
                If PecatiWHMDok = "D" Then
                    IzvWHM.PreglMaterDok("E", txtSifOETros.Text, MojDokRabNal.Broj_dok, txtSifDok.Text, DaNe.Ne, DaNe.Da)
                Else
                    IzvMater.FakturaKalkulacija("E", txtSifOETros.Text, txtSifDok.Text, MojDokRabNal.Broj_dok, "", TipObr, False, DaNe.Ne, KolkuDoknicaKalk, KojaCena.Osnovna, KojaCena.Osnovna, "N", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
            Catch aex1 As ArithmeticException
                ' On an ArithmeticException the same reports are run again with "P" instead of
                ' "E". The shift report is repeated only if it had not been printed before the
                ' error.
                If bTrosIliProiz = "T" AndAlso Not SmenaPecatena Then
                    If RN_SmenskiIzv = "D" Then
                        If txtSifSmena.Text.Trim <> "" Then
                            IzvMater.SmenskiIzv("E", txtSifOETros.Text, MojDokRabNal.BrojRabN, "", txtDatDok.Value, txtSifSmena.Text)
                        End If
                    End If
                End If
                If PecatiWHMDok = "D" Then
                    IzvWHM.PreglMaterDok("P", txtSifOETros.Text, MojDokRabNal.Broj_dok, txtSifDok.Text, DaNe.Ne, DaNe.Da)
                Else
                    IzvMater.FakturaKalkulacija("P", txtSifOETros.Text, txtSifDok.Text, MojDokRabNal.Broj_dok, "", TipObr, False, DaNe.Ne, KolkuDoknicaKalk, KojaCena.Osnovna, KojaCena.Osnovna, "N", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
            Catch ex As Exception
                ' Any other error only shows its message. Printing then continues with the label
                ' steps below.
                MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
            End Try
        End If

        Dim wDaliEtiketa1f As DaNe
        ' Labels are printed only when MojDokRabNal.Sifra_oe is an exact element of the comma list
        ' PecEtikOrg.
        If PecEtikOrg.Trim <> "" Then
            Dim redici() As String = PecEtikOrg.Split(",")
            If Array.IndexOf(redici, CType(MojDokRabNal.Sifra_oe, Object)) >= 0 Then
                wDaliEtiketa1f = DaNe.Da
                Dim bEtikPOdok As String
                If Izbor.Opcii("pec_etik", "etikpodok", bEtikPOdok, 3) Then
                    ' An answer of "d", "D" or "1" prints labels, and "1" also sets the label flag
                    ' to Ne. Any other answer prints nothing.
                    If bEtikPOdok.ToLower = "d" OrElse bEtikPOdok = "1" Then
                        If bEtikPOdok = "1" Then wDaliEtiketa1f = DaNe.Ne
                        ' GS1_128 prints one label for the item in the entry boxes, not for the
                        ' document rows. The label objects are not kept, so creating them is the
                        ' print step.
                        If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                            'pecatenje Ean128
                            Dim KodArt3 As String = txtSifArt2.Text.Trim
                            Dim KolkuPak3 As Decimal = TxtVoDec(txtKolic2.Text)
                            Dim KolkuKomerc As Decimal = TxtVoDec(txtPakuv2.Text)
                            ' A packaging of zero counts as one, so the lot string is built for at
                            ' least one commercial unit.
                            If KolkuKomerc = 0 Then
                                KolkuKomerc = 1
                            End If
                            Dim wLespoj As String = BazaMagStavr.OdLotVoSpecOzn(txtLot.Text, KodArt3, KolkuPak3, 1, KolkuKomerc, "", txtPloviRokRed.Text, False)
                            Dim xPE1f As PecEtikGS1 = New PecEtikGS1(Me, KodArt3, txtImeArt2.Text.Trim, wLespoj, txtLot.Text.Trim, txtPloviRokRed.Text.Trim, 1, KolkuPak3, "C:\ib\Etiketi\GS128.xml")
                        Else
                            ' DaliPelveLin "D" uses PecEtik2 with the "PelveLin" layout. Otherwise
                            ' PecEtik prints from the document keys.
                            If TekParam.DaliPelveLin = "D" Then
                                Dim xPE2f As New PecEtik2(Me, MojDokRabNal.Sifra_oe, MojDokRabNal.Sifra_dok, MojDokRabNal.Broj_dok, wDaliEtiketa1f, "PelveLin", Podreduvanje.Nema, "", "")
                            Else
                                Dim xPE1f As PecEtik = New PecEtik(Me, MojDokRabNal.Sifra_oe, MojDokRabNal.Sifra_dok, MojDokRabNal.Broj_dok, wDaliEtiketa1f, DaNe.Da, DaNe.Ne, "", DaNe.Ne, "", "")
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Per-row GS1 labels need all of these: mode "P", Whm "D", WHMNov10, PocDatWHM10 after
        ' DefDatum, LotoviEvid not "X", and the answer "D" to "pec_etik".
        If TekParam.Whm = "D" Then
            If bTrosIliProiz = "P" Then
                If TekParam.WHMNov10 Then
                    If TekParam.PocDatWHM10 > DefDatum Then
                        If MojDokRabNal.LotoviEvid <> "X" Then
                            Dim ImaPec As String = "N"
                            If Izbor.Opcii("", "pec_etik", ImaPec, 2) AndAlso ImaPec.ToUpper = "D" Then
                                Dim wDaliEtiketa2 As DaNe
                                Dim PotekaEtik As String

                                wDaliEtiketa2 = DaNe.Ne
                                PotekaEtik = "C:\ib\wtrg\Etiketi\GS1\GS1.xml"
                                ' If the fixed template file is missing, the copy under PatekaExe
                                ' is used instead.
                                If IO.File.Exists(PotekaEtik) = False Then
                                    PotekaEtik = PatekaExe & "Etiketi\GS1\GS1.xml"
                                End If
                                ' wDaliEtiketa2 becomes Da only with DaliSSCCEdenArtPriem "D", one
                                ' particular KojaFirma value, and the answer "N" to a second
                                ' option.
                                If TekParam.DaliSSCCEdenArtPriem = "D" Then
                                    If TekParam.KojaFirma = "OBBEVIA" Then
                                        If Izbor.Opcii("", "makedonski", ImaPec, 2) AndAlso ImaPec.ToUpper = "N" Then
                                            wDaliEtiketa2 = DaNe.Da
                                        End If
                                    End If
                                End If
                                Dim BazaZaBarKod As New BazaABarPak
                                Dim BazaArt As New BazaArtikl
                                Dim pGreski As Greski
                                Dim KomercVoPak As Integer
                                Dim StvKomerc As Integer
                                Dim KomercVoEtik As Integer
                                Dim MoreOdEden As Boolean = False
                                Dim wPriemSSCC As String = ""
                                Dim BrPolniPak As Integer
                                ' For each row: KomercVoPak and StvKomerc come from the article,
                                ' or stay 0 if it is not found. BBK1 is the barcode for quantity 1
                                ' and BBK2 the largest package. BBK3 is the barcode for
                                ' KomercVoPak, falling back to the largest package. Rows whose
                                ' barcodes fail to load, or whose BBK3 is Nothing, get no labels.
                                For i As Integer = 0 To UBound(MojDokRabNal.Stavki)
                                    KomercVoPak = 0
                                    StvKomerc = 0
                                    Dim BBK1 As BazaABarPak.BarKodovi = New BazaABarPak.BarKodovi()
                                    If BazaArt.Podigni(MojDokRabNal.Stavki(i).STSifra_Art, PodigniOpcii.Postoecki, pGreski) Then
                                        KomercVoPak = BazaArt.Imakomerc
                                        StvKomerc = BazaArt.Imabroevi
                                    End If
                                    ' One BazaABarPak serves all rows, so it is reset before each
                                    ' row's article is set.
                                    BazaZaBarKod.Odnovo()
                                    BazaZaBarKod.Sifra_Art = MojDokRabNal.Stavki(i).STSifra_Art
                                    If BazaZaBarKod.Podigni(True, PodigniOpcii.Postoecki, pGreski) Then
                                        ' Reset for every row, so the previous row's result cannot
                                        ' skip the fallback to NajGolemoPak.
                                        MoreOdEden = False
                                        BazaZaBarKod.DajBarKodZaKolic(1, BBK1)
                                        Dim BBK2 As BazaABarPak.BarKodovi = BazaZaBarKod.NajGolemoPak
                                        Dim BBK3 As BazaABarPak.BarKodovi
                                        If KomercVoPak > 0 Then
                                            MoreOdEden = BazaZaBarKod.DajBarKodZaKolic(KomercVoPak, BBK3)
                                        End If
                                        If MoreOdEden = False Then
                                            BBK3 = BazaZaBarKod.NajGolemoPak
                                        End If

                                        If IsNothing(BBK3) = False Then
                                            ' When the largest package holds exactly KomercVoPak
                                            ' and StvKomerc is positive, StvKomerc is used as its
                                            ' quantity instead.
                                            If BBK2.ZaKolic = KomercVoPak AndAlso StvKomerc > 0 Then
                                                BBK2.ZaKolic = StvKomerc
                                            End If
                                            Dim wZaKolic As Decimal = 1
                                            If IsNothing(BBK2) = False AndAlso BBK2.ZaKolic > 0 Then
                                                ' Full packages and remainder. For example, qty 250,
                                                ' BBK2 100 and BBK3 10 give BrPolniPak = 2 and
                                                ' KomercVoEtik = 100/10 = 10. 2*100 ≠ 250, so
                                                ' olk1voedPak = 250 - 2*100 = 50.
                                                BrPolniPak = Math.Floor(MojDokRabNal.Stavki(i).STKolic / BBK2.ZaKolic)
                                                wZaKolic = BBK2.ZaKolic
                                                If BBK3.ZaKolic > 0 Then
                                                    KomercVoEtik = BBK2.ZaKolic / BBK3.ZaKolic
                                                Else
                                                    ' If BBK3 has no quantity, the whole row quantity is
                                                    ' printed as the count per label.
                                                    KomercVoEtik = MojDokRabNal.Stavki(i).STKolic
                                                End If
                                            Else
                                                ' Without a usable BBK2, packages are counted by
                                                ' BBK3's size. If that is also zero, BrPolniPak is
                                                ' the whole quantity and wZaKolic stays 1; for
                                                ' example, quantity 7 gives 7 packages of 1.
                                                If BBK3.ZaKolic > 0 Then
                                                    BrPolniPak = Math.Floor(MojDokRabNal.Stavki(i).STKolic / BBK3.ZaKolic)
                                                    wZaKolic = BBK3.ZaKolic
                                                Else
                                                    BrPolniPak = ObjVoInt(MojDokRabNal.Stavki(i).STKolic)
                                                End If
                                            End If
                                            Dim olk1voedPak As Integer
                                            ' olk1voedPak is an Integer, so a fractional remainder
                                            ' is rounded when it is assigned.
                                            If (BrPolniPak * wZaKolic) = MojDokRabNal.Stavki(i).STKolic Then
                                                olk1voedPak = 0
                                            Else
                                                olk1voedPak = MojDokRabNal.Stavki(i).STKolic - (BrPolniPak * wZaKolic)
                                            End If
                                            ' With PecZbirnaEtikImaKomerc "D" and a positive
                                            ' KomercVoPak, packages are counted by KomercVoPak
                                            ' instead. For example, quantity 30 and KomercVoPak 10
                                            ' give 3 labels of 10 and no remainder.
                                            If TekParam.ZemiStr("PecZbirnaEtikImaKomerc") = "D" Then
                                                If KomercVoPak > 0 Then
                                                    KomercVoEtik = KomercVoPak
                                                    BrPolniPak = ObjVoInt(MojDokRabNal.Stavki(i).STKolic / KomercVoPak)
                                                    If ObjVoDec(BrPolniPak * KomercVoPak) = MojDokRabNal.Stavki(i).STKolic Then
                                                        olk1voedPak = 0
                                                    Else
                                                        olk1voedPak = ObjVoInt(MojDokRabNal.Stavki(i).STKolic - (BrPolniPak * KomercVoPak))
                                                    End If
                                                End If
                                            End If
                                            ' One label run for the full packages, with BrPolniPak
                                            ' copies. The SSCC from the row is passed only when
                                            ' DaliSSCCEdenArtPriem is "D".
                                            If BrPolniPak > 0 Then
                                                If TekParam.DaliSSCCEdenArtPriem = "D" Then
                                                    wPriemSSCC = MojDokRabNal.Stavki(i).STSSCC
                                                    Dim xpecgs1 As New PecEtikGS1(Me, MojDokRabNal.Stavki(i).STSifra_Art, BBK3.SifPak, MojDokRabNal.Stavki(i).STRok, MojDokRabNal.Stavki(i).STKontrSer, wDaliEtiketa2, BrPolniPak, KomercVoEtik, PotekaEtik, "", wPriemSSCC)
                                                Else
                                                    Dim xpecgs1 As New PecEtikGS1(Me, MojDokRabNal.Stavki(i).STSifra_Art, BBK3.SifPak, MojDokRabNal.Stavki(i).STRok, MojDokRabNal.Stavki(i).STKontrSer, DaNe.Ne, BrPolniPak, KomercVoEtik, PotekaEtik, "", "")
                                                End If
                                            End If
                                            ' Remainder labels. With KomercVoPak > 0, one label
                                            ' covers the whole commercial units in the remainder,
                                            ' and a BBK1 label covers what is left. For example,
                                            ' remainder 50 with KomercVoPak 12 gives a label of 4,
                                            ' then a BBK1 label of 2. Remainder 48 gives only the
                                            ' label of 4. With KomercVoPak 0, the whole remainder
                                            ' goes on one BBK1 label.
                                            If olk1voedPak > 0 Then
                                                Dim ImaPecPak As Boolean = True
                                                Dim xbarkzaPak As BazaABarPak.BarKodovi
                                                If KomercVoPak > 0 Then
                                                    If TekParam.ZemiStr("PecZbirnaEtikImaKomerc") = "D" Then
                                                        ImaPecPak = True
                                                        xbarkzaPak = BBK3
                                                    Else
                                                        ' If no barcode exists for KomercVoPak, ImaPecPak
                                                        ' becomes False and no remainder label is printed
                                                        ' for this row.
                                                        ImaPecPak = BazaZaBarKod.DajBarKodZaKolic(KomercVoPak, xbarkzaPak)
                                                    End If
                                                    If ImaPecPak Then
                                                        If TekParam.DaliSSCCEdenArtPriem = "D" Then
                                                            wPriemSSCC = MojDokRabNal.Stavki(i).STSSCC
                                                            Dim xpecgs1 As New PecEtikGS1(Me, MojDokRabNal.Stavki(i).STSifra_Art, xbarkzaPak.SifPak, MojDokRabNal.Stavki(i).STRok, MojDokRabNal.Stavki(i).STKontrSer, wDaliEtiketa2, 1, Math.Floor(olk1voedPak / KomercVoPak), PotekaEtik, "", wPriemSSCC)
                                                        Else
                                                            Dim xpecgs1 As New PecEtikGS1(Me, MojDokRabNal.Stavki(i).STSifra_Art, xbarkzaPak.SifPak, MojDokRabNal.Stavki(i).STRok, MojDokRabNal.Stavki(i).STKontrSer, DaNe.Ne, 1, Math.Floor(olk1voedPak / KomercVoPak), PotekaEtik, "", "")
                                                        End If
                                                        ' If the remainder divides exactly, no single-unit
                                                        ' label is needed. Otherwise only the part below
                                                        ' KomercVoPak is kept.
                                                        If (Math.Floor(olk1voedPak / KomercVoPak) * KomercVoPak) <> olk1voedPak Then
                                                            olk1voedPak = olk1voedPak - CInt(Math.Floor(olk1voedPak / KomercVoPak)) * KomercVoPak
                                                        Else
                                                            ImaPecPak = False
                                                        End If
                                                    End If
                                                End If
                                                If ImaPecPak Then
                                                    Dim xpecgs1 As New PecEtikGS1(Me, MojDokRabNal.Stavki(i).STSifra_Art, BBK1.SifPak, MojDokRabNal.Stavki(i).STRok, MojDokRabNal.Stavki(i).STKontrSer, DaNe.Ne, 1, olk1voedPak, PotekaEtik, "", "")
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
