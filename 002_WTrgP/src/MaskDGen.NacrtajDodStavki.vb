' Lays out and fills a strip of extra item details below the item list lstStavki: tariff code,
' percent basis, current stock, current price and two value fields. PrikDodPolinja fills the strip
' from columns of the current list row. NajdiDodPolinja fills the tariff and percent from the
' stored procedure sp_Pregl_Katart_Kratok and writes them back to the row. Enter handlers set the
' shared flag bGridAktiven, which decides whether MozePreviewNavig permits preview navigation.
' OdiVoNovRed can block leaving a row while a required control number is still empty.
Imports System.Data.SqlClient

Partial Public Class MaskDGen
    Inherits MaskOpst

    ''' <summary>
    ''' Builds the group box as caption/value pairs placed left to right at fixed pixel offsets
    ''' inside a 780-wide box. Captions come from the resource strings, and value labels get a fixed
    ''' single border. The box is then added to VoPanel.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim fontNts As New Font(TekProm.fontTek, 10)
        Dim fontNNts As New Font(TekProm.fontTekNum, 9)

        With grboxDodStavki
            ' The box sits 238 pixels below the top of lstStavki, so lstStavki must already be
            ' positioned when this runs.
            .Location = New System.Drawing.Point(5, lstStavki.Top + 238)
            .Size = New System.Drawing.Size(780, 40)
        End With

        lblSifTar.Text = resTek.GetStrRob("tarifa")
        lblSifTar.Location = New Point(6, 13)
        lblSifTar.AutoSize = True
        lblSifTar.Font = fontNNts

        txtDSifTar.Location = New Point(56, 12)
        txtDSifTar.Size = New Size(30, 18)

        lblDDvProc.Text = resTek.GetStrRob("m-ProcOsn")
        lblDDvProc.Location = New Point(104, 13)
        lblDDvProc.Size = New Size(55, 18)
        lblDDvProc.Font = fontNNts

        lblDPOsn.Location = New System.Drawing.Point(164, 13)
        lblDPOsn.Size = New System.Drawing.Size(30, 17)
        lblDPOsn.BorderStyle = BorderStyle.FixedSingle
        lblDPOsn.Font = fontNNts

        lblpTekSost.Text = resMat.GetStrRob("md-teksost")
        lblpTekSost.Location = New Point(209, 13)
        lblpTekSost.AutoSize = True
        lblpTekSost.Font = fontNNts

        lblTekSost.Location = New Point(255, 12)
        lblTekSost.Size = New Size(70, 18)
        lblTekSost.BorderStyle = BorderStyle.FixedSingle
        lblTekSost.Font = fontNNts
        lblTekSost.BackColor = Color.GreenYellow

        lblpTekCena.Text = resMat.GetStrRob("md-tekcena")
        lblpTekCena.Location = New Point(344, 13)
        lblpTekCena.AutoSize = True
        lblpTekCena.Font = fontNNts

        lblTekCena.Location = New Point(380, 12)
        lblTekCena.Size = New Size(70, 18)
        lblTekCena.BorderStyle = BorderStyle.FixedSingle
        lblTekCena.Font = fontNNts

        lblpDokVr.Text = resMat.GetStrRob("md-nabvr")
        lblpDokVr.Location = New Point(468, 13)
        lblpDokVr.AutoSize = True
        lblpDokVr.Font = fontNNts

        lblDokVr.Location = New Point(520, 12)
        lblDokVr.Size = New Size(90, 18)
        lblDokVr.BorderStyle = BorderStyle.FixedSingle
        lblDokVr.Font = fontNNts

        lblpMagVr.Text = resMat.GetStrRob("md-magvr")
        lblpMagVr.Location = New Point(633, 13)
        lblpMagVr.AutoSize = True
        lblpMagVr.Font = fontNNts

        lblMagVr.Location = New Point(682, 12)
        lblMagVr.Size = New Size(90, 18)
        lblMagVr.BorderStyle = BorderStyle.FixedSingle
        lblMagVr.Font = fontNNts

        ' Each control is added to the box before the box itself goes onto the panel. Moving a
        ' control means changing both its Location and this list.
        grboxDodStavki.Controls.AddRange(New Control() {lblSifTar, txtDSifTar, lblDDvProc, lblDPOsn, lblpDokVr, lblDokVr, lblpMagVr, lblMagVr, lblpTekSost, lblTekSost, lblpTekCena, lblTekCena})
        VoPanel.Controls.AddRange(New Control() {grboxDodStavki})
    End Sub

    ''' <summary>
    ''' Copies four columns of the current lstStavki row into the strip. lblDokVr and lblMagVr are
    ''' not touched here and keep whatever they last showed.
    ''' </summary>
    Private Sub PrikDodPolinja()
        With lstStavki
            txtDSifTar.Text = .Pole("ptar")
            lblDPOsn.Text = .Pole("posn")
            lblTekSost.Text = .Pole("zaliha")
            lblTekCena.Text = .Pole("tekcena")
        End With
    End Sub

    ''' <summary>
    ''' Sorts controls into two groups by their Enter handler: header fields clear bGridAktiven and
    ''' item-entry fields set it. Only the item-entry fields also get Pole_KeyDown. Each call
    ''' attaches the handlers again, so this should run once per form.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifOETros.Enter, AddressOf Pole_Enter
        AddHandler txtSifOEProiz.Enter, AddressOf Pole_Enter
        AddHandler txtSifDokTros.Enter, AddressOf Pole_Enter
        AddHandler txtSifDokProiz.Enter, AddressOf Pole_Enter
        AddHandler txtBrDokDokr.Enter, AddressOf Pole_Enter
        AddHandler txtSifPrimTros.Enter, AddressOf Pole_Enter
        AddHandler txtSifPrimProiz.Enter, AddressOf Pole_Enter
        AddHandler txtIdentif_Br.Enter, AddressOf Pole_Enter
        AddHandler txtIspratnica.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtRok.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_dosp.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_kup.Enter, AddressOf Pole_Enter
        AddHandler lstObj.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtAltKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtDrgKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter1
        AddHandler txtDSifTar.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviKontrSer.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviTros.Enter, AddressOf Pole_Enter1
        AddHandler txtPloviOpisEdmera.Enter, AddressOf Pole_Enter1

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtAltKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDrgKolic.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPCena.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPakuv.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDSifTar.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviKontrSer.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviTros.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtPloviOpisEdmera.KeyDown, AddressOf Pole_KeyDown
    End Sub

    ''' <summary>
    ''' Both overrides return False, so these buttons are off for this form regardless of state.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is allowed only while the last entered field was a header field. Entering
    ''' any item-entry field blocks it until a header field is entered again.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then Return False
        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns False only when all of these hold: an article code is entered, DGen.RokKontrSer is
    ''' not "E", TrebaKontrSer reports KontrolniBroevi, ZemiSamoPrvKontr is "D" and
    ''' txtPloviKontrSer1 is empty. For example, article "100" with RokKontrSer "D",
    ''' ZemiSamoPrvKontr "D" and an empty txtPloviKontrSer1 shows "VnKontrBr" and returns False.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        If txtSifArt.Text <> "" AndAlso Me.DGen.RokKontrSer <> "E" Then
            Select Case UnvRokKontr.TrebaKontrSer(txtSifArt.Text, bTekRokKontrDali, Me.MojIspr.DaliRokKontr)
                Case BazaDokr.KakviKontrolniBroevi.KontrolniBroevi
                    If Me.ZemiSamoPrvKontr = "D" AndAlso txtPloviKontrSer1.Text = "" Then
                        Msg.Por("VnKontrBr") : Return False
                    End If
            End Select
        End If
        Return True
    End Function

    ''' <summary>
    ''' A blank code exits at once, so SpecDodPolinja is skipped as well. Otherwise SpecDodPolinja
    ''' always runs at the end, even after a failed lookup.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal KojGrid As Integer)
        wSifArt = wSifArt.Trim()
        If wSifArt = "" Then Exit Sub

        Dim PTar_PosnCount, PTar_Posn As String, PrevReader As SqlDataReader
        Try
            PTar_PosnCount = txtDSifTar.Text.Trim

            ' The lookup runs only when forced or when txtDSifTar is blank. For example, with the
            ' flag False and txtDSifTar "5", the existing tariff is kept and no query is sent.
            If DrugArtiklPaZatoaForsiraj OrElse PTar_PosnCount = "" Then
                Dim cmd As SqlCommand = New SqlCommand
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Pregl_Katart_Kratok"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                    ' Uses the shared connection cn, which must be open. The reader is closed
                    ' below so cn is free for SpecDodPolinja.
                    PrevReader = .ExecuteReader
                End With

                With PrevReader
                    ' Only the first row is used; if there is no row, all fields stay unchanged.
                    If .Read Then Smesti1Dod(txtDSifTar, lblDPOsn, txtSifTar, txtPOsn, lstStavki, PrevReader)
                    .Close()
                End With
            End If
        Catch ex As System.Exception
            ' Closing the reader and showing the message are wrapped again so that nothing here
            ' can stop the call to SpecDodPolinja.
            Try
                If PrevReader IsNot Nothing Then PrevReader.Close()
                MessageBox.Show(ex.Message)
            Catch : End Try
        End Try

        SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj, KojGrid, bTekFaktor)
    End Sub

    ''' <summary>
    ''' The parameters shadow the class fields of the same names, so the caller picks which controls
    ''' receive the values. The values go into both the strip and the header boxes and into the row
    ''' columns "ptar" and "posn", which is where PrikDodPolinja reads them back later.
    ''' </summary>
    Private Sub Smesti1Dod( _
     ByVal txtDSifTar As TextBox, ByVal lblDPOsn As Label, ByVal txtSifTar As TextBox, ByVal txtPOsn As TextBox, _
     ByVal lstOpst As NasLstEd, ByVal Citac As SqlDataReader)
        With Citac
            ' Convert.ToString turns a database NULL into an empty string, so a missing tariff
            ' clears the fields rather than failing.
            txtDSifTar.Text = Convert.ToString(.Item("Sifra_tar"))
            lblDPOsn.Text = Convert.ToString(.Item("procosn"))
            txtSifTar.Text = txtDSifTar.Text
            txtPOsn.Text = lblDPOsn.Text
        End With
        With lstOpst
            .Stavi("ptar", txtDSifTar.Text)
            .Stavi("posn", lblDPOsn.Text)
        End With
    End Sub

End Class
