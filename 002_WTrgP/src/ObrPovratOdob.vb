''' <summary>
''' Loads the stored state of one order item, identified by unit, order type, order number and
''' article, and saves how its quantity is split between txtStornoFra, txtPriem and the
''' txtNeodobreno flag. btnPrikazi checks the four key fields and confirms the order exists, then
''' Prikazi reads the item's rows, sums their quantities and fills the inputs. IzvrsiObrabotka
''' checks the entries against that total and calls Promeni once or twice. The keys saved by
''' btnPrikazi and the row count iW are shared between these steps, so the show button must run
''' before processing.
''' </summary>
Public Class ObrPovratOdob
    Inherits WTrgP.ObrOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Default order type that DrugoLoad places in txtSifra_Nar when the form opens.
    ''' </summary>
    Private bDefSifNar As String = "90"
    Private bLokFra As String = "33"
    Private bLokPriem As String = "29"

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Keys saved by btnPrikazi. Promeni uses these values, not the text boxes, so editing a key
    ''' after showing does not change which item is written.
    ''' </summary>
    Private bSifOE As String, bBrNar As String, bSifArt As String, bSifNar As String = "90"
    ''' <summary>
    ''' Number of rows read by the last Prikazi. It decides which entry combinations are allowed and
    ''' how many writes are made.
    ''' </summary>
    Private iW As Integer = 0
    ''' <summary>
    ''' Set by Promeni only after the command runs without an exception. It lets a failed first
    ''' write stop the second one.
    ''' </summary>
    Private bZapisano As Boolean = False
    Private bKojaObr As String = ""

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim MojFont As New Font(TekProm.fontTekNum, 10)
        Dim g As Font = New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", Me.TocnaVisina, TekProm.fontTekNum, 9, 2000)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        NovGroup(Me.grboxOsn)
        DodPoleOpis("p-OE", 3, Me.lblSifra_Oe, Me.txtSifra_Oe, Me.lblImeOrg, 15)
        DodPoleOpis("m-SifNar", 3, Me.lblSifra_Nar, Me.txtSifra_Nar, Me.lblImeNar, 15)
        DodPole("p-br_naracka", 6, Me.lblBroj_Nar, Me.txtBroj_Nar)
        DodPoleOpis("p-art", 6, Me.lblSifra_Art, txtSifra_Art, Me.lblImeArt, 15)
        DodButton("p-prik", 10, Me.btnPrikazi)

        ZavrsiGroup(410)

        NovGroup(Me.grboxPod)
        DodPole("m-vkupno", 6, Me.lblVk, Me.lblVkupno)
        DodPole("m-kolicstorfakt", 6, Me.lblStornoFra, Me.txtStornoFra)
        DodPole("m-kolicpriem", 6, Me.lblPriem, Me.txtPriem)
        DodPole("m-nemozepovrat", 2, Me.lblNeodobreno, Me.txtNeodobreno)

        ZavrsiGroup(410)

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = Me.txtSifra_Oe
        Me.txtSifra_Nar.Text = bDefSifNar

    End Sub


    Protected Overrides Sub IzvrsiObrabotka()

        ' At least one of the three inputs must be filled. txtNeodobreno cannot be combined with
        ' either quantity.
        If txtStornoFra.Text = "" AndAlso txtPriem.Text = "" AndAlso txtNeodobreno.Text = "" Then
            Msg.Por("VnesPole") : Exit Sub
        End If
        If txtStornoFra.Text.Trim <> "" AndAlso txtNeodobreno.Text.Trim <> "" Then
            Msg.Por("VnesEdnoPole") : Exit Sub
        End If
        If txtPriem.Text.Trim <> "" AndAlso txtNeodobreno.Text.Trim <> "" Then
            Msg.Por("VnesEdnoPole") : Exit Sub
        End If
        ' Both quantities together are accepted only when exactly two rows were loaded. With one
        ' row, or three or more, only one quantity may be entered.
        If txtStornoFra.Text.Trim <> "" AndAlso txtPriem.Text.Trim <> "" AndAlso iW <> 2 Then
            Msg.Por("VnesEdnoPole") : Exit Sub
        End If
        Dim wVkupno As Decimal = Konv.ObjVoDec(lblVkupno.Text)
        Dim wStornoFra As Decimal = Konv.ObjVoDec(txtStornoFra.Text)
        Dim wPriem As Decimal = Konv.ObjVoDec(txtPriem.Text)
        Dim wNeodob As String = txtNeodobreno.Text
        Dim wLokac As String = ""

        ' With one row, the filled quantity may not exceed the total, and it picks the location to
        ' send. For example, with a total of 10, entering 12 shows KolicPomala with " <= 10". If
        ' only txtNeodobreno is filled, wLokac stays empty.
        If txtStornoFra.Text.Trim <> "" AndAlso iW = 1 Then
            If wStornoFra > wVkupno Then Msg.Por("KolicPomala", " <= " & wVkupno.ToString) : Exit Sub
            wLokac = bLokFra
        End If

        If txtPriem.Text.Trim <> "" AndAlso iW = 1 Then
            If wPriem > wVkupno Then Msg.Por("KolicPomala", " <= " & wVkupno.ToString) : Exit Sub
            wLokac = bLokPriem
        End If

        ' With two rows, the two quantities together may not exceed the total. For example, with a
        ' total of 10, 6 plus 5 equals 11 and is rejected.
        If iW = 2 Then
            If wVkupno < (wStornoFra + wPriem) Then Msg.Por("KolicPomala", " <= " & wVkupno.ToString) : Exit Sub
        End If

        ' With one row, a single call writes whatever was entered. More than one row writes
        ' twice, once per location, and each call sends only its own quantity. With no rows
        ' nothing is written.
        If iW = 1 Then
            Promeni(wStornoFra, wPriem, wNeodob, wLokac, "")
        ElseIf iW > 1 Then
            Promeni(wStornoFra, wPriem, wNeodob, wLokac, "1")
            ' If the first write failed, the second is skipped.
            If Not bZapisano Then Exit Sub
            Promeni(wStornoFra, wPriem, wNeodob, wLokac, "2")
        End If

        Me.ActiveControl = Me.txtSifra_Oe
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtSifra_Oe
    End Sub

    Private Sub btnPrikazi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrikazi.Click

        ' The four key fields are checked in order. The first empty one is reported and nothing is
        ' loaded.
        If txtSifra_Oe.Text.Trim = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If txtSifra_Nar.Text.Trim = "" Then Msg.Por("VnTipNar") : Exit Sub
        If txtBroj_Nar.Text.Trim = "" Then Msg.Por("VnBrNar") : Exit Sub
        If txtSifra_Art.Text.Trim = "" Then Msg.Por("VnArtikl") : Exit Sub

        txtNeodobreno.Enabled = True

        Dim bNarac As New BazaNaracki

        bSifOE = txtSifra_Oe.Text.Trim
        bSifNar = txtSifra_Nar.Text.Trim
        bBrNar = txtBroj_Nar.Text.Trim
        bSifArt = txtSifra_Art.Text.Trim
        ' Resetting the count before the lookup means a missing order or an exception leaves zero
        ' rows, so processing then writes nothing.
        iW = 0

        Dim bGreski As Greski
        Try
            ' Prikazi runs only when Podigni reports that the order exists. Any exception is shown
            ' in a message box.
            If bNarac.Podigni(bSifOE, bSifNar, bBrNar, WTrgP.PodigniOpcii.Postoecki, bGreski) Then
                Prikazi(bSifOE, bSifNar, bBrNar, bSifArt)
            Else
                Msg.Por("nar-nepostoi")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The first row sets the total. It fills exactly one input: "N" in txtNeodobreno when
    ''' PrifPredlog is N, otherwise Kolic_BO in the input matching its Lokacija. If the location
    ''' matches neither code, the inputs keep their previous text. Each later row adds its Kolic to
    ''' the total and puts its Kolic_BO into txtPriem if that is empty, otherwise into txtStornoFra.
    ''' For example, rows (Kolic 4, location 33, Kolic_BO 3) and (Kolic 6, Kolic_BO 5) give a total
    ''' of 10, txtStornoFra 3 and txtPriem 5.
    ''' </summary>
    Private Sub Prikazi(ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrNar As String, ByVal wSifArt As String)
        Dim bCmd As New SqlClient.SqlCommand, rdr As SqlClient.SqlDataReader

        lblVkupno.Text = ""
        iW = 0

        Try
            With bCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajStaNaracZaPovrat"
                .Parameters.Clear()
                .Parameters.Add("@Sifra_OE", wSifOE)
                .Parameters.Add("@Sifra_Nar", wSifNar)
                .Parameters.Add("@Broj_Nar", wBrNar)
                .Parameters.Add("@Sifra_Art", wSifArt)
                rdr = .ExecuteReader
            End With
            With rdr
                While .Read
                    iW = iW + 1

                    If iW = 1 Then
                        lblVkupno.Text = Konv.ObjVoStr(rdr("Kolic"))
                        If Konv.ObjVoStr(rdr("PrifPredlog")) = "N" Then
                            txtNeodobreno.Text = "N" : txtStornoFra.Text = "" : txtPriem.Text = ""
                        Else
                            If Konv.ObjVoStr(rdr("Lokacija")) = bLokFra Then
                                txtStornoFra.Text = Konv.ObjVoStr(rdr("Kolic_BO")) : txtPriem.Text = "" : txtNeodobreno.Text = ""
                            ElseIf Konv.ObjVoStr(rdr("Lokacija")) = bLokPriem Then
                                txtPriem.Text = Konv.ObjVoStr(rdr("Kolic_BO")) : txtStornoFra.Text = "" : txtNeodobreno.Text = ""
                            End If
                        End If
                        txtNeodobreno.Enabled = True
                    Else
                        ' The running total is kept in the label text and converted back to
                        ' decimal for each row.
                        lblVkupno.Text = (Konv.ObjVoDec(rdr("Kolic")) + Konv.ObjVoDec(lblVkupno.Text)).ToString
                        If txtPriem.Text.Trim = "" Then
                            txtPriem.Text = Konv.ObjVoStr(rdr("Kolic_BO"))
                        ElseIf txtStornoFra.Text.Trim = "" Then
                            txtStornoFra.Text = Konv.ObjVoStr(rdr("Kolic_BO"))
                        End If
                        txtNeodobreno.Text = ""
                        ' With several rows, the flag is cleared and locked, because the
                        ' per-location writes never send @PrifPredlog.
                        txtNeodobreno.Enabled = False
                    End If

                End While
                .Close()
            End With
        Catch ex As Exception
            ' The reader is closed on error so the shared connection cn is not left with an open
            ' reader.
            If rdr IsNot Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub Promeni(ByVal wStornoFra As Decimal, ByVal wPriem As Decimal, ByVal wNeodob As String, ByVal wLokac As String, ByVal wKoe As String)
        Dim bCmd As New SqlClient.SqlCommand
        bZapisano = False

        Try
            With bCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromeniStaNaracZaPovrat"
                .Parameters.Clear()
                .Parameters.Add("@Sifra_OE", bSifOE)
                .Parameters.Add("@Sifra_Nar", bSifNar)
                .Parameters.Add("@Broj_Nar", bBrNar)
                .Parameters.Add("@Sifra_Art", bSifArt)
                If wKoe = "1" Then
                    .Parameters.Add("@StornoFra", IIf(txtStornoFra.Text.Trim = "", DBNull.Value, wStornoFra))
                    .Parameters.Add("@Priem", DBNull.Value)
                    .Parameters.Add("@PrifPredlog", DBNull.Value)
                    .Parameters.Add("@Lokacija", bLokFra)
                    .Parameters.Add("@Koe", wKoe)
                ElseIf wKoe = "2" Then
                    .Parameters.Add("@StornoFra", DBNull.Value)
                    .Parameters.Add("@Priem", IIf(txtPriem.Text.Trim = "", DBNull.Value, wPriem))
                    .Parameters.Add("@PrifPredlog", DBNull.Value)
                    .Parameters.Add("@Lokacija", bLokPriem)
                    .Parameters.Add("@Koe", wKoe)
                Else
                    .Parameters.Add("@StornoFra", IIf(txtStornoFra.Text.Trim = "", DBNull.Value, wStornoFra))
                    .Parameters.Add("@Priem", IIf(txtPriem.Text.Trim = "", DBNull.Value, wPriem))
                    .Parameters.Add("@PrifPredlog", IIf(txtNeodobreno.Text.Trim = "", DBNull.Value, wNeodob))
                    .Parameters.Add("@Lokacija", wLokac)
                End If
                .ExecuteNonQuery()
                bZapisano = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the four menu keys for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim izlenos(3) As String
        izlenos(0) = "a-komint"
        izlenos(1) = "a-kartart"
        izlenos(2) = "a-kartkup"
        izlenos(3) = "a-analmatdok"

        DefMeniLevo = izlenos
    End Function


End Class
