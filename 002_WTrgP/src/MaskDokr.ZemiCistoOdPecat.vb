' Part of the document editing form, covering several jobs: building document lines from a stored
' procedure, refreshing a client's points balance, and setting the tax checkboxes from a price
' number. It also works out the special print-form code, replaces the order-closing data before
' saving, and records an immediate cash payment. Most methods read and write the shared MojDokr
' document object and the form's controls, and load related records through the Podigni calls with
' PodigniOpcii.Postoecki. The tax methods run in a chain: ChkSporedC sets chkSoDanok, then
' PostChkSporedTipd may override it, and only then is the value pushed to the document. Database
' calls use the shared connection cn, and errors are shown in message boxes rather than passed to
' the caller.
Imports System.Drawing.Printing
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class MaskDokr
    Inherits MaskOpst

#Region "Metodi"

    ''' <summary>
    ''' Fills SiteStavki in two passes. The first pass keeps only the rows from
    ''' sp_Pecat_Art_Po_PopisDok where Kolic exceeds Popis. The second pass adds article, tariff and
    ''' customer data to every element. If no row qualifies, the array keeps whatever the caller
    ''' passed in, and the second pass still runs over it.
    ''' </summary>
    Private Sub ZemiCistoOdPecat(ByVal TempDokr As BazaDokr, ByRef SiteStavki() As Stavr, ByVal wDatDokOd As Date, ByVal wDatDokDo As Date)
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        Dim CmdTxt As String
        Dim Filter As String = ""

        Try
            CmdTxt = "sp_Pecat_Art_Po_PopisDok"
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = CmdTxt
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@RbrPopis", "1"))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", ObjVoInt("2")))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", ObjVoInt("1")))
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_PopisDok_Od", wDatDokOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_PopisDok_Do", wDatDokDo))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", MojDokr.Sifra_Kup))
                ' An empty object code is sent as a database null instead of an empty string.
                If MojDokr.Sifra_Obj <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", MojDokr.Sifra_Obj))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", System.DBNull.Value))
                End If
                dr = .ExecuteReader

            End With

            ' Starts at -1 so the first kept row lands at index 0. After the loop it holds the
            ' last filled index.
            Dim wSo_St As Integer = -1
            Dim wSo_sifart As String
            Dim wSo_kol As Decimal
            Dim wSo_Ostaveno As Decimal
            Dim wSo_Popis As Decimal
            Dim wDifPP As Decimal

            While dr.Read()

                wSo_sifart = dr.Item("Sifra_art").ToString()
                wSo_kol = ObjVoDec(dr.Item("Kolic"))
                wSo_Popis = ObjVoDec(dr.Item("Popis"))
                wSo_Ostaveno = ObjVoDec(dr.Item("Ostaveno"))

                ' Only a positive remainder becomes a line. For example, Kolic 10 with Popis 4
                ' gives a line with STKolic 6, while Kolic 3 with Popis 5 is skipped.
                wDifPP = wSo_kol - wSo_Popis
                If wDifPP <= 0 Then Continue While
                wSo_St += 1
                ' The first kept row replaces any array passed in by the caller. Each later row
                ' grows the array by one and keeps the earlier elements.
                If wSo_St = 0 Then
                    ReDim SiteStavki(0)
                Else
                    ReDim Preserve SiteStavki(wSo_St)
                End If

                With SiteStavki(wSo_St)
                    .STSifra_Art = wSo_sifart
                    .STKolic = wDifPP
                End With
            End While
            dr.Close()

            Dim ba_komint As New BazaKomint
            Dim wUces As Decimal = 0
            Dim Greska As Greski
            ' The customer record is loaded once, and its discount is copied to every line. If the
            ' customer is not found, the discount stays 0.
            If ba_komint.Podigni(MojDokr.Sifra_Kup, PodigniOpcii.Postoecki, Greska) Then wUces = ba_komint.UcesKom

            Dim ba_art As New BazaArtikl
            Dim ba_tar As New BazaTarifi
            Dim j As Integer
            If Not SiteStavki Is Nothing Then
                For wSo_St = 0 To UBound(SiteStavki)

                    j = wSo_St
                    SiteStavki(j).STKolic = Math.Abs(SiteStavki(j).STKolic)

                    ' When the article is not found, its name, unit, tariff and price fields are
                    ' left as they were. The discount and the blanked fields below are still set.
                    If ba_art.Podigni(SiteStavki(j).STSifra_Art, PodigniOpcii.Postoecki, Greska) Then
                        SiteStavki(j).STImeArt = ba_art.ImeArt
                        SiteStavki(j).STSEdmera = ba_art.EdM

                        SiteStavki(j).STPTar = ba_art.Sifra_Tar
                        ' If the tariff record cannot be loaded, a fixed tax base percentage of 5
                        ' is used instead.
                        If ba_tar.Podigni(ba_art.Sifra_Tar, PodigniOpcii.Postoecki, Greska) Then
                            SiteStavki(j).STPOsn = ba_tar.ProcOsn
                        Else
                            SiteStavki(j).STPOsn = ObjVoDec(5)
                        End If

                        SiteStavki(j).STDokCena = ba_art.Dogcena
                        ' The storage price starts out equal to the article's agreed price.
                        SiteStavki(j).STMagCena = SiteStavki(j).STDokCena

                    End If

                    SiteStavki(j).STUces = wUces
                    SiteStavki(j).STNabCena = 0

                    ' Serial, supplier, cost, colour and size fields are cleared, so no earlier
                    ' data is carried over into the new lines.
                    SiteStavki(j).STKontrSer = ""
                    SiteStavki(j).STAlt_Kolic = 0
                    SiteStavki(j).STDobav = ""
                    SiteStavki(j).STTros = ""
                    SiteStavki(j).STEdMera = ""

                    SiteStavki(j).STSifBoja = ""
                    SiteStavki(j).STimeBoja = ""
                    SiteStavki(j).STSifVelic = ""
                    SiteStavki(j).StImeVelic = ""

                Next
            End If

        Catch e As Exception
            MessageBox.Show(e.GetBaseException.ToString & " " & e.Message)
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try

    End Sub


#End Region

#Region "Events"

    Private Sub SlobTekst_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekst.KeyDown

        ' Alt together with the numeric keypad plus key asks the text control for its next list
        ' entry, keyed by the trimmed document type code. The selection is then collapsed so the
        ' new text is not highlighted.
        If e.KeyCode = Keys.Add And e.Alt Then
            SlobTekst.SledenLista(txtSifra_dok.Text.Trim)
            SlobTekst.SelectionLength = 0
            Exit Sub
        End If

    End Sub

    Private Sub SlobTekstG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlobTekstG.KeyDown

        If e.KeyCode = Keys.Add And e.Alt Then
            SlobTekstG.SledenLista(txtSifra_dok.Text.Trim)
            SlobTekstG.SelectionLength = 0
            Exit Sub
        End If
    End Sub

    Private Sub txtMest_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMest.Validated
        MojDokr.Sifra_Mest = txtMest.Text
    End Sub

    ''' <summary>
    ''' The client code is stored on the document first, because PrikSaldoPoeni reads the client
    ''' code for its query.
    ''' </summary>
    Private Sub txtSifKlient_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKlient.Validated
        MojDokr.Sifra_Kor = txtSifKlient.Text
        PrikSaldoPoeni()
    End Sub


    ''' <summary>
    ''' Shows the client's remaining points as the earned Poeni minus the DadeniPoeni from the
    ''' summary procedure. For example, 120 earned and 150 given shows -30, and the points entry box
    ''' is then disabled and cleared.
    ''' </summary>
    Private Sub PrikSaldoPoeni()

        Dim dr As SqlDataReader
        Dim SaldoPoeni As Decimal = 0

        Try
            Dim cmd As New SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglDokKlient_Sumarno"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", MojDokr.Sifra_oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Date.Today))
                ' The same code is passed as both the lower and upper bound, so the summary covers
                ' only this one client.
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_KlientOd", txtSifKlient.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_KlientDo", txtSifKlient.Text))

                ' The current document's id is sent only when the document was loaded from the
                ' database.
                If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrID_Iskluci", MojDokr.DokrID))
                End If

                dr = .ExecuteReader()
            End With

            With dr
                If .Read Then
                    SaldoPoeni = ObjVoDec(dr.Item("Poeni")) - ObjVoDec(dr.Item("DadeniPoeni"))
                    lbltxtSaldo.Text = SaldoPoeni.ToString
                    ' A negative balance disables points entry. A zero or positive balance does
                    ' not re-enable it here, and when no row is returned the label keeps its old
                    ' value.
                    If SaldoPoeni < 0 Then
                        txtVnesPoeni.Enabled = False
                        txtVnesPoeni.Text = ""
                    End If

                End If
                .Close()
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Try
                dr.Close()
            Catch ex2 As Exception
            End Try
        End Try

    End Sub

#End Region

#Region "Aktiviraj/De"

    ''' <summary>
    ''' Fills in the fixed unit and document type codes and runs the unit validation handler
    ''' directly, so the dependent data loads as if the user had typed the code. The unit field is
    ''' then locked.
    ''' </summary>
    Private Sub PopolniOeDok()
        txtSifra_oe.Text = bFixOe
        txtSifra_dok.Text = bFixDok
        txtSifra_oe_Validated(Nothing, Nothing)
        txtSifra_oe.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Same as PopolniOeDok but with a given unit code and without locking the field. The text is
    ''' selected so the user can overwrite it.
    ''' </summary>
    Private Sub PopolniOeDef(ByVal wSifOe As Integer)
        txtSifra_oe.Text = wSifOe.ToString
        txtSifra_oe_Validated(Nothing, Nothing)
        txtSifra_oe.SelectAll()
    End Sub

    Private Shared Sub NajdiGrOrgPredlC(ByVal TxGrOrgPredlNabc As String, ByRef acTxGrOrgPredlNabc() As String)
        'Ako nema podatoci, acTxGrOrgPredlNabc ja ostava Nothing

        Dim Ba_GrOrg As New BazaGrOrg
        Dim Greska As Greski

        ' The output is reset first. It stays Nothing when the group is not found or has no unit
        ' list, and becomes an empty array when the list exists but has no elements.
        acTxGrOrgPredlNabc = Nothing
        If Ba_GrOrg.Podigni(TxGrOrgPredlNabc, PodigniOpcii.Postoecki, Greska) Then

            If Not Ba_GrOrg.OrgEdinici Is Nothing Then
                ' ReDim to -1 makes a zero-length array, which the loop then grows one element at
                ' a time as it copies each unit code.
                ReDim acTxGrOrgPredlNabc(-1)
                Dim i As Integer
                For i = 0 To UBound(Ba_GrOrg.OrgEdinici)
                    ReDim Preserve acTxGrOrgPredlNabc(i)
                    acTxGrOrgPredlNabc(i) = Ba_GrOrg.OrgEdinici(i)
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' The region labels change only when the region is found. Otherwise they keep their previous
    ''' text.
    ''' </summary>
    Private Sub PrikRegion(ByVal wRegion As String)

        Dim Greska As Greski
        Dim Ba_GReg As New BazaGRegion

        If Ba_GReg.Podigni(wRegion, PodigniOpcii.Postoecki, Greska) Then
            lbltxtRegion.Text = wRegion
            lblImeReg.Text = Ba_GReg.ImeRegion
        End If

    End Sub


    Private Function ProvTend() As Boolean

        ' The restriction check runs only for units whose code is exactly three characters long
        ' and starts with bPocOeTend. All other units pass without a check.
        If MojDokr.Sifra_oe.Length <> 3 Then Return True
        If Not MojDokr.Sifra_oe.StartsWith(bPocOeTend) Then Return True
        'Provjera za ogranicenja pred selekcija
        Return MatStavki.ProvTendOgranic(MojDokr)

    End Function

    ''' <summary>
    ''' Maps a price number to the tax checkbox. Numbers 1 to 3 use the matching CenaNSoDanok flag,
    ''' "N" meaning without tax and "D" meaning with tax. A number of zero or less, a number above
    ''' CeniFixKolku, a higher number, or a flag with any other value leaves the checkbox untouched.
    ''' For example, 2 with Cena2SoDanok = "N" unchecks it.
    ''' </summary>
    Private Sub ChkSporedC(ByVal wPredvidenaCena As Integer)

        Dim OGranPoPodrac As Boolean = True
        Dim wSoDanok As Boolean = True

        If wPredvidenaCena <= 0 Then
             OGranPoPodrac = False
        ElseIf wPredvidenaCena > TekParam.CeniFixKolku Then
             OGranPoPodrac = False
        ElseIf wPredvidenaCena = 1 AndAlso TekParam.Cena1SoDanok = "N" Then
            wSoDanok = False
        ElseIf wPredvidenaCena = 2 AndAlso TekParam.Cena2SoDanok = "N" Then
            wSoDanok = False
        ElseIf wPredvidenaCena = 3 AndAlso TekParam.Cena3SoDanok = "N" Then
            wSoDanok = False
        ElseIf wPredvidenaCena = 1 AndAlso TekParam.Cena1SoDanok = "D" Then
            wSoDanok = True
        ElseIf wPredvidenaCena = 2 AndAlso TekParam.Cena2SoDanok = "D" Then
            wSoDanok = True
        ElseIf wPredvidenaCena = 3 AndAlso TekParam.Cena3SoDanok = "D" Then
            wSoDanok = True
        Else
            OGranPoPodrac = False
        End If

        ' The order matters: PostChkSporedTipd may clear the box again for the document type
        ' before PostDokrSoDanok copies the final state to the document.
        If OGranPoPodrac = True Then
            chkSoDanok.Checked = wSoDanok
            PostChkSporedTipd()
            PostDokrSoDanok()
        End If

    End Sub

    Private Sub ChkSporedMagC(ByVal wPredvidenaCenaM As Integer)
        ' This check is active only when KonfForsDanMag is "D" or "F".
        If KonfForsDanMag = "D" Or KonfForsDanMag = "F" Then
        Else
            Exit Sub
        End If

        Dim OGranPoPodrac As Boolean = True
        Dim wSoDanok As Boolean = True
        Dim Greska As Greski

        If wPredvidenaCenaM <= 0 Then
            OGranPoPodrac = False
        ElseIf wPredvidenaCenaM > TekParam.CeniFixKolku Then
            ' With "F", the one number just above the fixed prices is also accepted. For example,
            ' with CeniFixKolku = 3, a price number of 4 takes its tax setting from the
            ' organisational unit's DanDokMaska.
            If KonfForsDanMag = "F" AndAlso wPredvidenaCenaM = TekParam.CeniFixKolku + 1 Then
                '1.Kluc za OrgEd
                Dim OeKluc As String = ""
                ' For a Sifra_Za "3" document with PosCenaPriPren "D", the receiving unit's
                ' settings are used instead of the document's own unit.
                If MojDokr.Sifra_Za = "3" AndAlso MojDokr.PosCenaPriPren = "D" Then
                    OeKluc = MojDokr.Sifra_prim
                Else
                    OeKluc = MojDokr.Sifra_oe
                End If

                '2. Baza org edinica
                Dim ba_OE As New BazaOrgEd
                If ba_OE.Podigni(OeKluc, PodigniOpcii.Postoecki, Greska) Then
                    If ba_OE.DanDokMaska = "D" Then
                        wSoDanok = True
                    Else
                        wSoDanok = False
                    End If
                Else
                    OGranPoPodrac = False
                End If

            Else
                OGranPoPodrac = False
            End If
        ElseIf wPredvidenaCenaM = 1 AndAlso TekParam.Cena1SoDanok = "N" Then
            wSoDanok = False
        ElseIf wPredvidenaCenaM = 2 AndAlso TekParam.Cena2SoDanok = "N" Then
            wSoDanok = False
        ElseIf wPredvidenaCenaM = 3 AndAlso TekParam.Cena3SoDanok = "N" Then
            wSoDanok = False
        ElseIf wPredvidenaCenaM = 1 AndAlso TekParam.Cena1SoDanok = "D" Then
            wSoDanok = True
        ElseIf wPredvidenaCenaM = 2 AndAlso TekParam.Cena2SoDanok = "D" Then
            wSoDanok = True
        ElseIf wPredvidenaCenaM = 3 AndAlso TekParam.Cena3SoDanok = "D" Then
            wSoDanok = True
        Else
            OGranPoPodrac = False
        End If

        If OGranPoPodrac = True Then
            chkMagSoDanok.Checked = wSoDanok
            PostDokrMagSoDanok()
        Else
            ' Unlike ChkSporedC, an undecided case is not skipped here. The box falls back to the
            ' unit's OEDanCena flag and is still pushed to the document.
            If MojDokr.OEDanCena = "D" Then
                chkMagSoDanok.Checked = True
            Else
                chkMagSoDanok.Checked = False
            End If
            PostDokrMagSoDanok()
        End If


    End Sub

    Private Sub PostChkSporedTipd()

        ' A document type forced to net prices clears both tax boxes and pushes both to the
        ' document at once.
        If MojDokr.ForsNetoCTipD = "D" Then
            chkSoDanok.Checked = False
            chkMagSoDanok.Checked = False
            PostDokrSoDanok()
            PostDokrMagSoDanok()
            Exit Sub
        End If

        ' Otherwise the boxes are cleared only when type analysis is on and the type has no tax.
        ' Here the document is not updated directly; ChkSporedC calls PostDokrSoDanok right after
        ' this.
        If Not (bTipdImaDanokAnaliziraj = "D" AndAlso MojDokr.ImaDanokTipD = "N") Then Exit Sub

        chkSoDanok.Checked = False
        chkPlatenDDV.Checked = False

    End Sub

    ''' <summary>
    ''' Checking the box clears the margin percent and reruns its validation, so the document drops
    ''' the margin. Unchecking it changes nothing.
    ''' </summary>
    Private Sub chkNorrelorPredlVlezMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNorrelorPredlVlezMarza.Validated
        If chkNorrelorPredlVlezMarza.Checked = False Then Exit Sub
        txtProcMarza.Text = ""
        txtProcMarza_Validated(Nothing, Nothing)
    End Sub

    Private Sub lblAvtTreb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAvtTreb.Click
        PredlOptZal()
    End Sub

#End Region

#Region "Sifarski"

    ''' <summary>
    ''' Looks for the trimmed document type code in a comma-separated list. List entries are not
    ''' trimmed, so "10, 20" matches "10" but not "20". The wTipDok argument is not read; the code
    ''' of MojDokr is used instead.
    ''' </summary>
    Private Function ImaKlauzulaTipD(ByVal wTipDok As String) As Boolean
        If SpecFormaPecTipd.Trim = "" Then Return False
        Dim Sporedba() As String = SpecFormaPecTipd.Split(","c)
        If Array.IndexOf(Sporedba, MojDokr.Sifra_dok.Trim) < 0 Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Uses the same matching as ImaKlauzulaTipD, but against the TipdRok0 list.
    ''' </summary>
    Private Function ImaTipDRok0(ByVal wTipDok As String) As Boolean
        If TipdRok0.Trim = "" Then Return False
        Dim Sporedba() As String = TipdRok0.Split(","c)
        If Array.IndexOf(Sporedba, MojDokr.Sifra_dok.Trim) < 0 Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Returns the code for the special print form. An empty string means none, a "P" prefix
    ''' carries a percentage, and in fixed-price mode "N" marks specific refusals. Which branch runs
    ''' depends on SpecFormaPecSpecRabatKomint.
    ''' </summary>
    Private Function ProvSpecFormaPec(ByVal wMojDokr As BazaDokr) As String

        ' Customer-discount mode. This branch reads MojDokr rather than the wMojDokr argument.
        If SpecFormaPecSpecRabatKomint = "D" Then
            '-------Rabat spec--------------------
            If Array.IndexOf(acSpecFormaOENeTreba, MojDokr.Sifra_oe) >= 0 Then Return ""
            'Izleguvanja
            With MojDokr
                ' Applies only to outgoing documents with Sifra_Za "1", a non-negative sign and a
                ' customer. Anything else gets no form.
                If .VlIzl <> "I" Then Return ""
                If .Sifra_Za <> "1" Then Return ""
                If .Znak < 0 Then Return ""
                If .Sifra_Kup.Trim = "" Then Return ""

            End With

            'Opcija - specifikacijata moze da e samo za odredeni tipdoi
            If Not SpecFormaPecTipd.Trim = "" Then
                Dim Sporedba() As String = SpecFormaPecTipd.Split(","c)
                If Array.IndexOf(Sporedba, MojDokr.Sifra_dok.Trim) < 0 Then Return ""
            End If

            ' Document types in this list take their discount from the document type record, and
            ' the customer's discount is not consulted at all.
            If bTipDokFixRabat_OdDok.Trim <> "" Then
                Dim Sporedba() As String = bTipDokFixRabat_OdDok.Split(","c)
                If Array.IndexOf(Sporedba, MojDokr.Sifra_dok.Trim) > -1 Then
                    Dim GreskaTip As Greski

                    Dim ba_tipde As New BazaTipDok
                    If ba_tipde.Podigni(MojDokr.Sifra_dok.Trim, PodigniOpcii.PostoiNepostoi, GreskaTip) Then

                        ' A type discount of 12.5 gives "P12.5" and 10 gives "P10". A negative
                        ' value means no discount, so no form is used.
                        If ba_tipde.Fix_Rabat >= 0 Then
                            Return "P" & ba_tipde.Fix_Rabat.ToString("##0.##")
                        Else
                            'Bez Rabat
                            Return ""
                        End If
                    Else
                        'Greska
                        Return ""
                    End If
                End If
            End If

            Dim Ba_Komint As New BazaKomint
            Dim Greska As Greski
            If Ba_Komint.Podigni(MojDokr.Sifra_Kup, PodigniOpcii.Postoecki, Greska) Then

                ' Only a positive customer discount produces a form.
                If Ba_Komint.Spec_Rabat > 0 Then
                    ' In this mode the discount is followed by "D" and "V" parts. A customer with
                    ' God_Rabat above 0 gets "D00V00"; otherwise the document's two day counts are
                    ' formatted through SrediSifra.
                    If DenaMaxRabPlakOdOrg = "D" Then
                        Dim TVrakjaMR As String = "P" & Ba_Komint.Spec_Rabat.ToString()

                        If Ba_Komint.God_Rabat > 0 Then
                            TVrakjaMR += "D00V00"
                        Else
                            TVrakjaMR = TVrakjaMR & "D" & TekProm.SrediSifra(MojDokr.DenaMaxRabPlak.ToString, 2) & "V" & TekProm.SrediSifra(MojDokr.DenaRabPlak.ToString, 2)
                        End If
                        Return TVrakjaMR
                    Else
                        Return "P" & Ba_Komint.Spec_Rabat.ToString("##0.##")
                    End If

                Else
                    Return ""
                End If

            End If

            '-------------------------EndRabatSpec---------------------------
        Else
            'Fiks cena
            With wMojDokr
                ' Fixed-price mode. It needs a configured percentage and price list, and an
                ' outgoing Sifra_Za "1" document with a customer.
                If SpecFormaPecProc = 0 Then Return ""
                If SpecFormaPecKoic = "" Then Return ""
                If .VlIzl <> "I" Then Return ""
                If .Sifra_Za <> "1" Then Return ""
                If .Sifra_Kup.Trim = "" Then Return ""

            End With
            Dim TKoic As String
            Dim TIzvor As String
            Dim CenaK1M2M3 As String
            Dim KoefKupuvac As Decimal = 0
            ' Returns the customer's price code, and fills in the price source and customer
            ' coefficient through ByRef arguments.
            TKoic = UnvKomObj.KomDajKojaCena_i_Aneksi(MojDokr.Sifra_Kup, TIzvor, CenaK1M2M3, KoefKupuvac).Trim

            If TKoic = "" Then Return ""
            ' This is a substring test on the configured text, not a match on a list entry.
            If SpecFormaPecKoic.IndexOf(TKoic) < 0 Then Return ""
            If TIzvor.Trim = "" Then Return ""
            ' From here on, a refusal returns "N" instead of an empty string, so callers can tell
            ' these cases apart from a document that does not qualify at all.
            If MatStavki.ImaVoPosFraGrupa Then Return "N"

            '------------Opcija - specifikacijata moze da e samo za odredeni tipdoi------------------------ 
            If Not SpecFormaPecTipd.Trim = "" Then
                Dim Sporedba() As String = SpecFormaPecTipd.Split(","c)
                If Array.IndexOf(Sporedba, MojDokr.Sifra_dok.Trim) < 0 Then Return "N"
            End If
            '---------------------------------------------------------------------------------------

            Dim TProcSpecFormaPec As Decimal = SpecFormaPecProc

            ' With the flexible discount on, a positive customer coefficient replaces the
            ' configured percentage. For example, a coefficient of 4.5 overrides 3. Whenever the
            ' resulting percentage is positive, the line discounts are reset through MatStavki.
            If SpecFormaPecFlexRabat = "D" Then
                If KoefKupuvac > 0 Then
                    TProcSpecFormaPec = KoefKupuvac
                End If

                If TProcSpecFormaPec > 0 Then
                    MatStavki.PostaviRabat_0_AmaPaziNaSpecRabatOdArtikl(MojDokr.Sifra_oe, MojDokr.Datum_dok)
                End If
            End If

            ' The percentage is appended without a format string, unlike the "##0.##" used in the
            ' other branch.
            Return "P" & TProcSpecFormaPec.ToString
        End If

    End Function

    ''' <summary>
    ''' Discount is allowed unless the restriction is on and the document type is listed. This
    ''' lookup compares the untrimmed type code.
    ''' </summary>
    Public Function MozeRabatOvojTipD() As Boolean

        If RabatOgrTipdIma = False Then Return True

        If Array.IndexOf(acRabatOgrTipd, MojDokr.Sifra_dok) >= 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Prepares the order that closes the order lines. It returns False only when the closing order
    ''' code cannot be found.
    ''' </summary>
    Private Function ProvZatvNarStav() As Boolean
        Dim Greska As Greski, TSifNarZatv As String = ""

        ' For a document loaded from the database, the flag is rebuilt from NarIdZatv, and the
        ' closing order code is looked up from that id.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            If MojDokr.NarIdZatv > 0 Then
                MojDokr.OdZatvNarStav = "D"
                UnvNarVoDokr.DajSifNarZaNarId(MojDokr.NarIdZatv, Nothing, TSifNarZatv, Nothing)
            Else
                MojDokr.OdZatvNarStav = "N"
            End If
        End If

        If MojDokr.OdZatvNarStav <> "D" Then
            'Ne se zatvaraat stavkite od nar.
            Return True
        End If

        ' For a new document, the closing order code comes from the order group. A missing group
        ' turns the flag off, shows a message and fails.
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then
            Dim ba_grnar As New BazaGrNar
            If Not ba_grnar.Podigni(MojDokr.ZatvNarStavki.GrNar, PodigniOpcii.Postoecki, Greska) Then
                Msg.Por("tipnarzatv")
                MojDokr.OdZatvNarStav = "N"
                Return False
            End If
            TSifNarZatv = ba_grnar.SifNarZatv
        End If

        If TSifNarZatv = "" Then
            Msg.Por("sifnarzatv")
            Return False
        End If

        If MojDokr.OdZatvNarStav = "D" Then
            Dim ba_nar As New BazaNaracki
            With ba_nar
                .ForsNov = True
                .Sifra_oe = MojDokr.Sifra_prim
                .Sifra_Nar = TSifNarZatv
                .Broj_Nar = .SledenBroj
            End With
            Dim BrStavki As Integer, I As Integer
            BrStavki = MojDokr.Stavki.Length
            ' With no lines, the function succeeds without replacing ZatvNarStavki.
            If BrStavki <= 0 Then
                Return True
            End If

            Dim MatNar(BrStavki - 1) As StaNaracki
            For I = 0 To BrStavki - 1
                MatNar(I).STSifra_Art = MojDokr.Stavki(I).STSifra_Art
                ' Quantities are negated, so a document line of 7 becomes -7 on the closing order.
                MatNar(I).STKolic = -MojDokr.Stavki(I).STKolic
            Next
            MaskNarStavki.DrugiPodatMatStavki(MatNar, ba_nar.Sifra_oe, "D", "D")

            ba_nar.Stavki = MatNar

            ' The closing data is rebuilt from scratch. Only GrNar is kept from the old value, the
            ' date is taken from the document, and the prepared order object is attached.
            Dim NovZatvNar As BazaDokr.ZatvNarStav
            With NovZatvNar
                .Sifra_Oe = ba_nar.Sifra_oe
                .Sifra_Nar = ba_nar.Sifra_Nar
                .Broj_Nar = ba_nar.Broj_Nar
                .GrNar = MojDokr.ZatvNarStavki.GrNar
                .DatumNar = MojDokr.Datum_dok
                .MojNarSamoKluc = ba_nar
            End With
            MojDokr.ZatvNarStavki = NovZatvNar

        End If
        Return True
    End Function

    ''' <summary>
    ''' Asks for an immediate payment in a modal dialog and records the amounts. Cancelling returns
    ''' False and changes nothing.
    ''' </summary>
    Private Function ProvUplOdmaDokrKasa() As Boolean

        Dim bKursEvroFra As Decimal = 0
        ' Reads two exchange rates for the document date: the returned one and a second one passed
        ' back ByRef for invoice amounts.
        Dim bKursEvro As Decimal = BazaKrsVaznost.DajKursZaDatum("001", MojDokr.Datum_dok, 0, 0, bKursEvroFra)

        Dim frmUplDenEvro As New NorrelorOdmaKasa("a-qwe", bKursEvro, bKursEvroFra, MozePrethPlatFra)

        frmUplDenEvro.lbltxtIznos.Text = MojDokr.Toc200.ToString
        frmUplDenEvro.ShowDialog()

        If frmUplDenEvro.Izbra = False Then
            frmUplDenEvro.Close()
            Return False
        Else

            Dim IznosEur As Decimal = TxtVoDec(frmUplDenEvro.txtIznosEur.Text)
            Dim IznosDen As Decimal = TxtVoDec(frmUplDenEvro.txtIznosDen.Text)
            Dim IznosFra As Decimal = TxtVoDec(frmUplDenEvro.txtIznosFra.Text)
            Dim IznosFraOst As Decimal = TxtVoDec(frmUplDenEvro.txtIznosFraOst.Text)
            Dim IznosGotv As Decimal = TxtVoDec(frmUplDenEvro.lbltxtOstanuva.Text)

            ' The rates are stored as soon as the dialog is confirmed, even when every amount is
            ' zero.
            bSegaKursKasa = bKursEvro
            bSegaKursKasaFra = bKursEvroFra

            Dim tekText As String = ""
            If IznosEur <> 0 Then tekText += "Plateno so Eur:" & IznosEur.ToString
            If IznosDen <> 0 Then
                If tekText <> "" Then tekText += "   +   "
                tekText += "Plateno so Den:" & IznosDen.ToString
            End If

            If IznosFra <> 0 Then
                If tekText <> "" Then tekText += "   +   "
                tekText += "Plateno na faktura Eur:" & IznosFra.ToString
            End If

            If IznosFraOst <> 0 Then
                ' The remaining invoice amount is also shown converted at the invoice rate and
                ' rounded to whole units. For example, 100 at a rate of 60.4 shows 6040.
                tekText += vbCr & "Ostanuva za plakanje na f-ra  Eur:" & IznosFraOst.ToString & "  (" & Math.Round(IznosFraOst * bSegaKursKasaFra, 0).ToString & " Den)"
            End If

            If IznosGotv <> 0 Then tekText += vbCr & "Ostanuva za plakanje gotovina Eur:" & IznosGotv.ToString

            ' Assigned even when empty, so any earlier text is cleared.
            MojDokr.TekstPosle = tekText

            ' The payment flag and the five amount slots, in the order shown, are set only when at
            ' least one amount was non-zero.
            If tekText <> "" Then
                bSegaImaUplOdmaDokrKasa = True
                bacUplOdmaDokrKasa(0) = IznosEur
                bacUplOdmaDokrKasa(1) = IznosDen
                bacUplOdmaDokrKasa(2) = IznosFra
                bacUplOdmaDokrKasa(3) = IznosFraOst
                bacUplOdmaDokrKasa(4) = IznosGotv
            End If

            frmUplDenEvro.Close()
            Return True
        End If

    End Function

#End Region


End Class
