''' <summary>
''' Reopens documents that were already transferred: for a chosen unit, document type and number
''' range, each document is deleted at the other location through a web service and its transfer
''' mark is then cleared locally. IzvrsiObrabotka checks the inputs and the transfer configuration
''' (ProvTipDok), then passes the range to the shared OtvPrenesen, which reports into whatever text
''' box it is given. When the document type's Sifra_Za is "3", each document has a counterpart at
''' the receiving unit that must exist and is reset in the same transaction. Leaving the unit, type
''' or first-number box refreshes a label with that document's date, customer and order.
''' </summary>
Public Class ObrOznNePren

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)

        lblSifDok = New Label
        lblImeDok = New Label
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)

        lblBrDokOd = New Label
        txtBrDokOd = New NumTextBox(True)
        txtBrDokDo = New NumTextBox(True)
        lblOrgEdPr = New Label
        lblImeOrgEdPr = New Label
        ' Unlike the other two code boxes, the receiving unit is not tied to GreskaProv;
        ' OtvPrenesen only insists on it for Sifra_Za "3" types.
        txtOrgEdPr = New TugaSifra("OrgEd", 3, lblImeOrgEdPr, Nothing, True)

        lblDatOd = New Label
        txtDatOd = New DatumTextBox()
        txtDatDo = New DatumTextBox()
        lblDodInf = New Label
        lblDodInfTX = New Label
        lblPrazen = New Label

        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The error provider must point at this form before the fields that report through it are
        ' laid out.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        ' The "to" number sits to the right of the "from" box and shares its label, which is why
        ' DrugoLoad appends both words to that label.
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        DodPoleOpisMe("p-org_ed_prim", 3, lblOrgEdPr, txtOrgEdPr, lblImeOrgEdPr, 10)
        DodPoleMe("prazen", 25, lblDodInf, lblDodInfTX)
        NadoluTekMe(2.0!)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        lblBrDokOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        TekstPoraki.Top += 20
        TekstPoraki.Height -= 20
        ' The info label grows by two label heights so the date, customer and order text fits.
        lblDodInfTX.Height += 2 * lblDodInf.Height

        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        ' An empty "to" number means one document; it is copied before validation so ProvTipDok's
        ' range check sees a span of zero.
        If txtBrDokDo.Text = "" Then
            txtBrDokDo.Text = txtBrDokOd.Text
        End If

        If txtOrgEd.Text = "" Or _
            txtSifDok.Text = "" Or _
            txtBrDokOd.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
        ElseIf ProvTipDok() = False Then

        Else
            TekstPoraki.Text = ""
            Dim BrDokOd, BrDokDo As Integer
            BrDokOd = Konv.TxtVoInt(txtBrDokOd.Text)
            BrDokDo = Konv.TxtVoInt(txtBrDokDo.Text)
            OtvPrenesen(txtOrgEd.Text, txtSifDok.Text, BrDokOd, BrDokDo, txtOrgEdPr.Text, TekstPoraki)
        End If
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Public Shared Function OtvPrenesen(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal BrDokOd As Integer, ByVal BrDokDo As Integer, ByVal Sifra_Prim As String, ByVal txtZaPoraki As OpstTextBox) As Boolean
        Dim Sql, SqlDrug, SqlR As String
        Dim RowOk As Boolean
        Dim i As Integer
        Dim StatusDod As String
        Dim vsOk As Boolean = True

        Dim Cmd As New SqlClient.SqlCommand
        Dim Tran As SqlClient.SqlTransaction
        Dim VrsFakt As String

        Dim tDokr As New BazaDokr, tTipDok As New BazaTipDok
        Dim AktPod As Greski
        Dim VoTrans As Boolean


        VrsFakt = ""
        StatusDod = ""
        If tTipDok.Podigni(Sifra_Dok, PodigniOpcii.Postoecki, AktPod) Then
            VrsFakt = tTipDok.Sifra_Za
        End If
        If VrsFakt = "3" Then
            StatusDod = "D"
            If Sifra_Prim = "" Then
                txtZaPoraki.Text = txtZaPoraki.Text & resTek.GetStrRob("vnesi") & " " & resTek.GetStrRob("p-org_ed_prim") & vbCrLf
                Return False
            End If
        End If
        ' Shared callers may pass 0 as the upper bound for a single document. If BrDokOd is above
        ' BrDokDo the loop does not run, only the closing message is added and True is returned.
        If BrDokDo = 0 Then BrDokDo = BrDokOd
        For i = BrDokOd To BrDokDo
            SqlR = i.ToString
            Try
                RowOk = True
                ' StatusDod is "D" only for Sifra_Za "3" types, so lookups for other types use an
                ' empty status.
                If tDokr.Podigni(Sifra_OE, Sifra_Dok, SqlR, Sifra_Prim, StatusDod, PodigniOpcii.Postoecki, AktPod) = False Then
                    txtZaPoraki.Text = txtZaPoraki.Text & resTek.GetStrRob("nepostoi") & " " & Sifra_OE & "-" & Sifra_Dok & "/" & SqlR & vbCrLf
                    ' A missing document only marks this number as skipped; the loop continues
                    ' with the next one.
                    txtZaPoraki.BackColor = Color.Red
                    txtZaPoraki.ForeColor = Color.Black
                    RowOk = False
                End If
                If RowOk AndAlso VrsFakt = "3" Then
                    Dim tDokrP As New BazaDokr
                    ' The counterpart lives at the receiving unit, so the unit and receiver codes
                    ' are swapped and the status becomes "P".
                    If tDokrP.Podigni(tDokr.Sifra_prim, Sifra_Dok, SqlR, Sifra_OE, "P", PodigniOpcii.Postoecki, AktPod) = False Then
                        txtZaPoraki.Text = txtZaPoraki.Text & resTek.GetStrRob("nepostoi") & " " & tDokr.Sifra_prim & "-" & Sifra_Dok & "/" & SqlR
                        txtZaPoraki.BackColor = Color.Red
                        txtZaPoraki.ForeColor = Color.Black
                        ' Exit Function returns the Boolean default False and skips the remaining
                        ' numbers and the closing "zavrsi" line.
                        Exit Function
                    End If
                End If
                Dim StrPor As String = ""

                If RowOk Then
                    ' The remote copy is deleted before any local change, so a failed or refused
                    ' remote delete leaves the local row marked as transferred.
                    Dim wSrv As New WebRefSrv.wTrgSrv
                    If wSrv.BrisiDokr(Sifra_OE, Sifra_Dok, SqlR, Sifra_Prim, StatusDod, StrPor) = False Then
                        MessageBox.Show("DOKUMENT-" & SqlR & " GRESKA PRI BRISENJE NA DRUGATA LOKACIJA")
                        RowOk = False
                    ElseIf StrPor = "A" Then
                        MessageBox.Show("DOKUMENTOT " & SqlR & " E AZURIRAN NA DRUGATA LOKACIJA" & vbCrLf & "I NE MOZE DA SE OZNACI KAKO NEPRENESEN")
                        RowOk = False
                    End If
                End If


                If RowOk Then
                    ' Convert.ToInt32 throws on a non-numeric code, which lands in the Catch below
                    ' and reports this number as unchanged. Example: unit "12", type "5", number 7
                    ' gives WHERE SIFRA_OE = 12 AND SIFRA_DOK = 5 AND BROJ_DOK = 7.
                    Sql = "UPDATE DOKR SET Prenesen = NULL " & _
                        " WHERE SIFRA_OE = " & Convert.ToInt32(Sifra_OE) & _
                        " AND SIFRA_DOK = " & Convert.ToInt32(Sifra_Dok) & _
                        " AND BROJ_DOK = " & Convert.ToInt32(SqlR)
                    If VrsFakt = "3" Then
                        Sql &= " AND Sifra_Prim = " & Convert.ToInt32(Sifra_Prim) & " AND ImaDodatna = 'D'"
                    End If

                    If VrsFakt = "3" Then
                        ' The counterpart loses its order number and recap flag rather than its
                        ' transfer mark, keyed by the receiver as unit and the sender as receiver.
                        SqlDrug = "UPDATE DOKR SET Broj_nal = NULL, VoRekap = NULL " & _
                        " WHERE SIFRA_OE = " & Convert.ToInt32(tDokr.Sifra_prim) & _
                        " AND SIFRA_DOK = " & Convert.ToInt32(Sifra_Dok) & _
                        " AND BROJ_DOK = " & Convert.ToInt32(SqlR)
                        If VrsFakt = "3" Then
                            SqlDrug &= " AND Sifra_Prim = " & Convert.ToInt32(Sifra_OE) & " AND ImaDodatna = 'P'"
                        End If
                    End If

                    ' Both updates share one transaction so the document and its counterpart are
                    ' reset together; VoTrans tells the Catch whether a rollback is due.
                    Tran = cn.BeginTransaction
                    VoTrans = True
                    ' The same command object is reused for every number, so its text and
                    ' transaction are set again on each pass.
                    With Cmd
                        .Connection = cn
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                        .Transaction = Tran
                        .ExecuteNonQuery()
                        If VrsFakt = "3" Then
                            .CommandText = SqlDrug
                            .ExecuteNonQuery()
                        End If
                    End With
                    Tran.Commit()
                    VoTrans = False
                    txtZaPoraki.Text = txtZaPoraki.Text & resTek.GetStrRob("otvoren") & " " & UnvFormat.OeDokBroj(Sifra_OE, Sifra_Dok, SqlR) & vbCrLf
                End If
            Catch ex As Exception
                ' Rollback errors are swallowed so one failed document does not stop the loop.
                If VoTrans Then
                    Try
                        Tran.Rollback()
                    Catch
                    End Try
                End If
                ' A failure clears the overall result but the loop carries on with the remaining
                ' numbers.
                vsOk = False
                txtZaPoraki.Text = txtZaPoraki.Text & resTek.GetStrRob("neizmeneto") & " " & UnvFormat.OeDokBroj(Sifra_OE, Sifra_Dok, SqlR) & vbCrLf
                txtZaPoraki.BackColor = Color.Red
                txtZaPoraki.ForeColor = Color.Black
                MessageBox.Show(ex.Message)
            End Try

        Next

        txtZaPoraki.Text = txtZaPoraki.Text & vbCrLf & resTek.GetStrRob("zavrsi")
        Return vsOk
    End Function

    Private Function ProvTipDok() As Boolean
        Dim BrDokOd, BrDokDo As Integer
        BrDokOd = Konv.TxtVoInt(txtBrDokOd.Text)
        BrDokDo = Konv.TxtVoInt(txtBrDokDo.Text)
        ' The span is To minus From: 100 to 151 gives 51 and is refused, while 100 to 150 gives 50
        ' and passes.
        If BrDokDo - BrDokOd > 50 Then
            TekstPoraki.Text = "Ne moze da se otvorat poveke od 50 dokumenti"
            Return False
        End If
        Dim Podatoci As SrvKonfObj.NasKonfDokObj
        ProvTipDok = True
        ' The configuration is looked up by unit, type and receiving unit, with empty boxes
        ' converted through Konv.TxtVoInt.
        ProvTipDok = SrvKonfObj.NajdiOdKonfObj("DOKR", Konv.TxtVoInt(txtOrgEd.Text), Konv.TxtVoInt(txtSifDok.Text), Konv.TxtVoInt(txtOrgEdPr.Text), Podatoci)
        If ProvTipDok Then
            ' Reopening is allowed only where this location is the configured source, a
            ' destination is set and Sinhr_Bris is "D"; each failure shows its own message.
            If Podatoci.Izvor.Trim = "" Then
                Msg.Kazi("nedozv-ovoj-obj")
                ProvTipDok = False
            ElseIf Podatoci.Izvor <> TekParam.ImeOvojObj Then
                Msg.Kazi("nedozv-ovoj-obj")
                ProvTipDok = False
            ElseIf Podatoci.PrenosVoObj = "" Then
                Msg.Kazi("ne-se-prenesuva", "nema sto da se raboti")
                ProvTipDok = False
            ElseIf Podatoci.Sinhr_Bris <> "D" Then
                Msg.Kazi("nema-sinhbrs")
                ProvTipDok = False
            End If
        End If
    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        StaviDodInf()
        ' Resets the message box colour, which OtvPrenesen turns red on any failed document.
        TekstPoraki.BackColor = SystemColors.ControlLightLight
    End Sub


    Private Sub StaviDodInf()
        lblDodInfTX.Text = ""
        Dim DodInf As String
        Dim dr As SqlClient.SqlDataReader
        Dim Cmd As New SqlClient.SqlCommand

        DodInf = ""

        ' Runs only when unit, type and first number are all filled in, so each of the three
        ' Validated handlers can call it in any order.
        If txtOrgEd.Text <> "" AndAlso txtSifDok.Text <> "" AndAlso txtBrDokOd.Text <> "" Then

            With Cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT D.Datum_Dok, D.Sifra_Nal, D.Broj_Nal, D.Sifra_Kup, K.ImeKup, " & _
                    "N.Datum_nal FROM Dokr D LEFT OUTER JOIN Komint K ON D.Sifra_Kup=K.Sifra_Kup " & _
                    "INNER JOIN Nalozi N ON D.Sifra_Nal=N.Sifra_Nal AND D.Broj_Nal=N.Broj_Nal " & _
                    "WHERE D.Sifra_OE=@SifraOE AND D.Sifra_DOk=@SifraDok" & _
                    " AND D.Broj_Dok=@BrojDok"
                .Parameters.AddWithValue("@SifraOE", txtOrgEd.Text)
                .Parameters.AddWithValue("@SifraDok", txtSifDok.Text)
                .Parameters.AddWithValue("@BrojDok", txtBrDokOd.Text)

                dr = .ExecuteReader

            End With

            With dr
                If .Read Then
                    DodInf = "Datum " & Konv.ObjVoStr(.Item("Datum_Dok"))
                    Dim imeKom As String = Konv.ObjVoStr(.Item("ImeKup"))
                    If imeKom <> "" Then
                        DodInf &= " Komint. " & Konv.ObjVoStr(.Item("Sifra_Kup")) & " " & imeKom
                    End If

                    ' Customer details are added only when a customer name was found; the order
                    ' part is always added.
                    DodInf &= " Nalog " & Konv.ObjVoStr(.Item("Sifra_Nal")) & "/" _
                    & Konv.ObjVoStr(.Item("Broj_Nal")) & " od " & Konv.ObjVoStr(.Item("Datum_Nal"))
                End If

            End With
            dr.Close()
            ' Strips midnight time parts so dates read as plain dates.
            lblDodInfTX.Text = DodInf.Replace("00:00:00", "")
        End If

    End Sub

    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        StaviDodInf()

    End Sub

    Private Sub txtBrDokOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokOd.Validated
        StaviDodInf()
    End Sub

End Class
