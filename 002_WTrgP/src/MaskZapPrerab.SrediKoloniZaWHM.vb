' Sets up the WHM columns and the row-leave checks of two item grids, lstStavki and lstStavki2.
' Three comma-separated code lists decide whether kontrser in lstStavki is filled from the work
' order number (MojRabNal.BrojRabN) or from the lot in MojRabNal.Lot. The lists are
' ZapPrerabProizLotOdTros, ZapPrerabProizLotOdBroj and ZapPrerabProizLotOdTrosBroj, each tested
' for MojRabNal.Sifra_OeProiz. OdiVoNovRed2 records MojRabNal.Lot as lstStavki2 rows are left, and
' OdiVoNovRed later copies that lot into lstStavki rows, so in the lot case lstStavki2 must be
' filled first. Article lookups fill tariff, base percent and unit from a stored procedure into
' whichever grid is named.
Partial Public Class MaskZapPrerab
    Inherits MaskOpst
    ''' <summary>
    ''' Shows or hides the five WHM columns of the given grid and decides which of them may be
    ''' edited. When bTrosiliProiz is "T", every shown column is locked.
    ''' </summary>
    Private Sub SrediKoloniZaWHM(ByVal lstOpst As NasLstEd, ByVal Prikazi As Boolean, ByVal bTrosiliProiz As String)
        Dim pom4 As String()
        Dim pom As String()
        Dim bProiz As Boolean
        Dim pom2 As String()
        With lstOpst
            If Prikazi = True Then
                .PoleSetSirina("kontrser", 90)
                .PoleSetSirina("rokred", 80)
                .PoleSetSirina("whmlokac", 60)
                .PoleSetSirina("sts", 30)
                .PoleSetSirina("imests", 80)
                If bTrosiliProiz = "T" Then
                    .PoleSetReadOnly("sts", True)
                    .PoleSetReadOnly("rokred", True)
                    .PoleSetReadOnly("kontrser", True)
                    .PoleSetReadOnly("imests", True)
                    .PoleSetReadOnly("whmlokac", True)
                Else
                    ' bProiz starts True, and four list tests then run in order, each overriding
                    ' the one before. A match in OgrVnsSamo1ArtProiz can only undo the first test.
                    ' A match in ZapPrerabProizLotOdBroj or ZapPrerabProizLotOdTrosBroj always
                    ' ends False. Example: a code listed in both OgrVnsSamo1ArtProiz and
                    ' ZapPrerabProizLotOdBroj ends False.
                    bProiz = True
                    pom4 = ZapPrerabProizLotOdTros.Split(",")
                    pom = ZapPrerabProizLotOdBroj.Split(",")
                    ' Lists are split on commas without trimming, and Array.IndexOf needs an
                    ' exact, case-sensitive match. So a list entry written with a leading space
                    ' does not match.
                    If ZapPrerabProizLotOdTros <> "" AndAlso pom4 IsNot Nothing AndAlso Array.IndexOf(pom4, MojRabNal.Sifra_OeProiz) >= 0 Then
                        bProiz = False
                    End If
                    If OgrVnsSamo1ArtProiz <> "" Then
                        pom2 = OgrVnsSamo1ArtProiz.Split(",")
                        If Array.IndexOf(pom2, MojRabNal.Sifra_OeProiz) >= 0 Then
                            bProiz = True
                        End If
                    End If
                    If ZapPrerabProizLotOdBroj <> "" AndAlso pom IsNot Nothing AndAlso Array.IndexOf(pom, MojRabNal.Sifra_OeProiz) >= 0 Then
                        bProiz = False
                    End If
                    If ZapPrerabProizLotOdTrosBroj <> "" Then
                        If ZapPrerabProizLotOdTrosBroj.Split(","c) IsNot Nothing Then
                            If Array.IndexOf(ZapPrerabProizLotOdTrosBroj.Split(","c), MojRabNal.Sifra_OeProiz) >= 0 Then
                                bProiz = False
                            End If
                        End If
                    End If
                    ' A False bProiz means OdiVoNovRed fills kontrser itself, so the user may not
                    ' type it. rokred stays editable in both cases.
                    If bProiz = False Then
                        .PoleSetReadOnly("rokred", False)
                        .PoleSetReadOnly("kontrser", True)
                    Else
                        .PoleSetReadOnly("rokred", False)
                        .PoleSetReadOnly("kontrser", False)
                    End If
                    .PoleSetReadOnly("sts", False)
                    .PoleSetReadOnly("imests", True)
                    ' whmlokac is locked whenever the work order carries a value in WHM_1LokProiz.
                    If MojRabNal.WHM_1LokProiz <> "" Then
                        .PoleSetReadOnly("whmlokac", True)
                    Else
                        .PoleSetReadOnly("whmlokac", False)
                    End If
                End If
            Else
                ' For Selviria only the produced grid keeps kontrser visible and keeps its
                ' current editability when the other WHM columns are hidden.
                If TekParam.PosebniMaski <> PosebniMaskiMozni.Selviria OrElse bTrosiliProiz <> "P" Then
                    .PoleSetSirina("kontrser", 0)
                    .PoleSetReadOnly("kontrser", True)
                End If
                .PoleSetSirina("rokred", 0)
                .PoleSetReadOnly("rokred", True)
                .PoleSetSirina("sts", 0)
                .PoleSetReadOnly("sts", True)
                .PoleSetSirina("imests", 0)
                .PoleSetReadOnly("imests", True)
                .PoleSetSirina("whmlokac", 0)
                .PoleSetReadOnly("whmlokac", True)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Locks cena and pcena in lstStavki when bVleziProCena is True and Sifra_OeProiz is an entry
    ''' of OENeVleziZapPr. It never unlocks them.
    ''' </summary>
    Public Sub NapredStavkiProiz()
        Dim pom2 As String()
        If bVleziProCena = True AndAlso OENeVleziZapPr <> "" Then
            pom2 = OENeVleziZapPr.Split(",")
            If Array.IndexOf(pom2, MojRabNal.Sifra_OeProiz) >= 0 Then
                lstStavki.PoleSetReadOnly("cena", True)
                lstStavki.PoleSetReadOnly("pcena", True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as NapredStavkiProiz, applied to lstStavki2. It checks Sifra_OeTros against
    ''' OENeVleziZapTr under bVleziTroCena.
    ''' </summary>
    Public Sub NapredStavkiTrosok()
        Dim pom2 As String()
        If bVleziTroCena = True AndAlso OENeVleziZapTr <> "" Then
            pom2 = OENeVleziZapTr.Split(",")
            If Array.IndexOf(pom2, MojRabNal.Sifra_OeTros) >= 0 Then
                lstStavki2.PoleSetReadOnly("cena", True)
                lstStavki2.PoleSetReadOnly("pcena", True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks row OdRed of lstStavki before it is left, and returning False keeps the user on that
    ''' row. The planned-price check refuses a row that has an article when both flags are "D" and
    ''' txtCena converts to zero or less.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        If bZapPrerabPrikCenaCinenje = "D" Then PrikCenaCinenje()
        If MoraDaImaPlanCena = "D" AndAlso MojRabNal.VleciPlanskaCProiz = "D" AndAlso txtSifArt.Text <> "" AndAlso Konv.ObjVoDec(txtCena.Text) <= 0 Then
            Msg.Por("nema-cenaplan")
            Return False
        End If
        Dim pom As String()
        Dim pom4 As String()
        pom4 = ZapPrerabProizLotOdTros.Split(",")
        pom = ZapPrerabProizLotOdBroj.Split(",")
        ' Lot rules apply only when WHMNov10 is on and PocDatWHM10 is later than Konv.DefDatum. A
        ' match in ZapPrerabProizLotOdBroj wins over the other two lists because it is tested
        ' first.
        If TekParam.WHMNov10 = True AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            If ZapPrerabProizLotOdBroj <> "" AndAlso pom IsNot Nothing AndAlso Array.IndexOf(pom, MojRabNal.Sifra_OeProiz) >= 0 Then
                'demek ne prasuvame za lot
                If lstStavki.Pole("sifart", OdRed).Trim <> "" Then lstStavki.Stavi("kontrser", OdRed, MojRabNal.BrojRabN)
                ' Like the other early returns, this skips the lblTekKolic refresh at the end.
                Return True
            ElseIf (ZapPrerabProizLotOdTros <> "" AndAlso pom4 IsNot Nothing AndAlso Array.IndexOf(pom4, MojRabNal.Sifra_OeProiz) >= 0) OrElse (ZapPrerabProizLotOdTrosBroj <> "" AndAlso ZapPrerabProizLotOdTrosBroj.Split(","c) IsNot Nothing AndAlso Array.IndexOf(ZapPrerabProizLotOdTrosBroj.Split(","c), MojRabNal.Sifra_OeProiz) >= 0) Then
                ' The lot comes from MojRabNal.Lot, which OdiVoNovRed2 sets. If no lot is recorded
                ' yet, a row with an article is refused, while a blank row may still be left.
                If Konv.ObjVoStr(MojRabNal.Lot).Trim <> "" Then
                    If lstStavki.Pole("sifart", OdRed).Trim <> "" Then lstStavki.Stavi("kontrser", OdRed, MojRabNal.Lot)
                Else
                    If lstStavki.Pole("sifart", OdRed).Trim <> "" Then
                        MsgBox("Prvo treba da se vnese sto se trosi.")
                        Return False
                    Else
                        Return True 'taka dozvolija da se ostavi se prazno
                    End If
                End If
            End If
        End If
        ' Only rows that fall through reach this refresh, including a row that was just given the
        ' lot.
        If lblTekKolic.Visible Then lblTekKolic.Text = Konv.ObjVoStr(PresmetajKolic)
        Return True
    End Function

    ''' <summary>
    ''' Adds kolic over rows 1 to BrojNaRedici, counting only rows whose sifart is non-empty.
    ''' Example: rows (A,2), (blank,5), (B,3) give 5. An empty grid gives 0.
    ''' </summary>
    Private Function PresmetajKolic() As Decimal
        Dim BrojRedovi As Integer
        Dim i As Integer
        Dim wSifArt As String
        Dim wKolic As Decimal
        BrojRedovi = lstStavki.BrojNaRedici
        wKolic = 0
        For i = 1 To BrojRedovi
            wSifArt = Konv.ObjVoStr(lstStavki.Pole("sifart", i))
            If wSifArt <> "" Then
                wKolic = wKolic + Konv.ObjVoDec(lstStavki.Pole("kolic", i))
            End If
        Next
        Return wKolic
    End Function
    ''' <summary>
    ''' Returns True exactly when OdiVoNovRed would fill kontrser itself, because it uses the same
    ''' WHM test and the same three lists. Both functions must change together.
    ''' </summary>
    Private Function TrebaLotZabrana() As Boolean
        Dim pom As String()
        Dim pom4 As String()
        pom4 = ZapPrerabProizLotOdTros.Split(",")
        pom = ZapPrerabProizLotOdBroj.Split(",")
        If TekParam.WHMNov10 = True AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            If ZapPrerabProizLotOdBroj <> "" AndAlso pom IsNot Nothing AndAlso Array.IndexOf(pom, MojRabNal.Sifra_OeProiz) >= 0 Then
                'demek ne prasuvame za lot
                Return True
            ElseIf (ZapPrerabProizLotOdTros <> "" AndAlso pom4 IsNot Nothing AndAlso Array.IndexOf(pom4, MojRabNal.Sifra_OeProiz) >= 0) OrElse (ZapPrerabProizLotOdTrosBroj <> "" AndAlso ZapPrerabProizLotOdTrosBroj.Split(","c) IsNot Nothing AndAlso Array.IndexOf(ZapPrerabProizLotOdTrosBroj.Split(","c), MojRabNal.Sifra_OeProiz) >= 0) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Records the lot from txtPloviKontrSer2 as lstStavki2 rows are left. A blank text box never
    ''' replaces a lot that is already recorded.
    ''' </summary>
    Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
        If bZapPrerabPrikCenaCinenje = "D" Then PrikCenaCinenje()
        Dim pom4 As String()
        pom4 = ZapPrerabProizLotOdTros.Split(",")
        If TekParam.WHMNov10 = True AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            If ZapPrerabProizLotOdTros <> "" AndAlso Array.IndexOf(pom4, MojRabNal.Sifra_OeProiz) >= 0 Then
                ' Under ZapPrerabProizLotOdTros all rows must share one lot. The first lot is
                ' kept, and a different non-blank lot is refused.
                If MojRabNal.Lot = "" Then
                    MojRabNal.Lot = txtPloviKontrSer2.Text.Trim
                ElseIf MojRabNal.Lot <> txtPloviKontrSer2.Text.Trim AndAlso txtPloviKontrSer2.Text.Trim <> "" Then
                    MsgBox("Ne smee artikli so razlicni lotovi.Veke ima lot:" & MojRabNal.Lot)
                    Return False
                End If
            ElseIf ZapPrerabProizLotOdTrosBroj <> "" AndAlso ZapPrerabProizLotOdTrosBroj.Split(","c) IsNot Nothing Then
                If Array.IndexOf(ZapPrerabProizLotOdTrosBroj.Split(","c), MojRabNal.Sifra_OeProiz) >= 0 Then
                    If MojRabNal.Lot = "" Then
                        MojRabNal.Lot = txtPloviKontrSer2.Text.Trim
                    ElseIf MojRabNal.Lot <> txtPloviKontrSer2.Text.Trim AndAlso txtPloviKontrSer2.Text.Trim <> "" Then
                        ' Here mixed lots are allowed, and the lot falls back to the work order
                        ' number. Example: L1 then L2 leaves BrojRabN, and a later row with
                        ' another lot keeps it.
                        MojRabNal.Lot = MojRabNal.BrojRabN
                    End If
                End If
            End If
        End If
        ' Returns True in every case except the lot conflict above, including when WHM mode is
        ' off.
        Return True
    End Function
    ''' <summary>
    ''' KojGrid 1 targets lstStavki and its boxes, and any other value targets lstStavki2. The
    ''' lookup runs only when DrugArtiklPaZatoaForsiraj is True or the tariff box is empty, so a
    ''' tariff already shown is kept for the same article.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal KojGrid As Integer)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub
        Dim SifTar As String
        Dim cmd As SqlClient.SqlCommand
        Dim CitacRead As SqlClient.SqlDataReader
        Dim ex As Exception
        Try
            If KojGrid = 1 Then
                SifTar = txtDSifTar.Text.Trim
            Else
                SifTar = txtDSifTar2.Text.Trim
            End If
            If DrugArtiklPaZatoaForsiraj = True OrElse SifTar = "" Then
                cmd = New SqlClient.SqlCommand
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Pregl_Katart_Kratok"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
                    CitacRead = .ExecuteReader
                End With
                With CitacRead
                    ' Only the first returned row is used. When no row comes back, the fields keep
                    ' their values.
                    If .Read = True Then
                        If KojGrid = 1 Then
                            Smesti1Dod(txtDSifTar, lblDPOsn, txtSifTar, txtPOsn, txtEdM, lstStavki, CitacRead)
                        Else
                            Smesti1Dod(txtDSifTar2, lblDPOsn2, txtSifTar2, txtPOsn2, txtEdM2, lstStavki2, CitacRead)
                        End If
                    End If
                    .Close()
                End With
            End If
        Catch ex
            ' The inner Try also swallows a failed close; a reader that was never opened is
            ' not closed.
            Try
                If CitacRead IsNot Nothing Then CitacRead.Close()
                MessageBox.Show(ex.Message)
            Catch
            End Try
        End Try
        ' SpecDodPolinja runs whenever the article is non-empty, even if the lookup was skipped or
        ' failed. It receives the factor flag that belongs to the chosen grid.
        If KojGrid = 1 Then
            SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj, KojGrid, bTekFaktor)
        Else
            SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj, KojGrid, bTekFaktor2)
        End If
    End Sub
    ''' <summary>
    ''' Citac must already be positioned on a row. The boxes are set first and the grid cells are
    ''' copied from them, so grid and boxes hold the same text. Convert.ToString turns a database
    ''' null into an empty string.
    ''' </summary>
    Private Sub Smesti1Dod(ByVal txtDSifTar As System.Windows.Forms.TextBox, ByVal lblDPOsn As System.Windows.Forms.Label, ByVal txtSifTar As System.Windows.Forms.TextBox, ByVal txtPOsn As System.Windows.Forms.TextBox, ByVal txtEdM As System.Windows.Forms.TextBox, ByVal lstOpst As NasLstEd, ByVal Citac As SqlClient.SqlDataReader)
        With Citac
            txtDSifTar.Text = Convert.ToString(.Item("Sifra_tar"))
            lblDPOsn.Text = Convert.ToString(.Item("procosn"))
            txtEdM.Text = Konv.ObjVoStr(.Item("EdMera"))
            txtSifTar.Text = txtDSifTar.Text
            txtPOsn.Text = lblDPOsn.Text
        End With
        With lstOpst
            .Stavi("ptar", txtDSifTar.Text)
            .Stavi("posn", lblDPOsn.Text)
            .Stavi("edm", txtEdM.Text)
        End With
    End Sub

End Class
