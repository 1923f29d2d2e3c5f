' Runs a batch job that turns turnover rows for a date and optional organisational unit into lines
' of a chosen ledger order. It also offers a button that runs an order-opening procedure for the
' same inputs. The processing step first validates or creates the order, then locks it against
' other stations. It then loads the rows into the shared bStavki array and posts them in a single
' transaction. Finally it releases the lock. All database work uses the shared connection cn.
Option Strict On
Imports System.Data.SqlClient
Partial Public Class ObrKnizPromet

    ''' <summary>
    ''' One row returned by the turnover procedure; DP decides whether Iznos is posted as debit
    ''' ("D") or credit (anything else).
    ''' </summary>
    Public Structure GStavki
        Public Sifra_OE As String
        Public Rbr As Integer
        Public BrKasa, Sif_Nac, Kod_Kniz, DP, Kto_Anal As String
        Public Posn, Iznos As Decimal
    End Structure
    Private iGreska As Integer

    ''' <summary>
    ''' Filled by NapolniStavki and read by AzhurirajStavki, so it must be loaded before posting
    ''' begins; after loading it holds exactly one element per row read.
    ''' </summary>
    Private bStavki() As GStavki
    Private ProcedObrKnizProm As String

    Private Sub txtBrNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Enter
        ' Only fires when an order type is entered and the number is still blank, so a number the
        ' user has typed is never overwritten.
        If txtSifNal.Text.Trim() <> "" And txtBrNal.Text.Trim() = "" Then
            Dim wBrnal As New BazaBrNal
            With wBrnal
                .Sifra_Nal = txtSifNal.Text
                ' Loads the record for the typed order type and copies its Broj_nal into the
                ' number field; if nothing is found the field stays blank.
                If .Podigni(True, PodigniOpcii.Postoecki, Nothing) Then
                    txtBrNal.Text = .Broj_nal.ToString
                End If
            End With
        End If
    End Sub

    Private Sub cmdOtv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOtv.Click

        Dim cm As New SqlCommand
        Dim trSQL As SqlClient.SqlTransaction

        Try
            ' The procedure call and its commit share one transaction, so a failure rolls back
            ' whatever the procedure changed before the error is shown.
            trSQL = cn.BeginTransaction

            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .Transaction = trSQL
                .CommandText = "sp_OtvoriNalVoPromet"
                .Parameters.Clear()
                ' A blank organisational unit is sent as DBNull rather than a number; IIf
                ' evaluates both branches, so the conversion of the text still runs either way.
                .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(txtOrgEd.Text.Trim <> "", Konv.ObjVoInt(txtOrgEd.Text.Trim()), DBNull.Value)))
                .Parameters.Add(New SqlParameter("@Datum", Konv.ObjVoDate(txtDatOd.Value)))
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(txtSifNal.Text.Trim())))
                .Parameters.Add(New SqlParameter("@Broj_Nal", Konv.ObjVoInt(txtBrNal.Text.Trim())))
                .ExecuteNonQuery()
                trSQL.Commit()
                TekstPoraki.Text = "Otvoreni se stavkite"
            End With
        Catch ex As Exception
            If trSQL IsNot Nothing Then
                trSQL.Rollback()
            End If
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The custom controls are created before InitializeComponent so the designer code and
    ''' NacrtajEkran find them already built. The read parameter is appended as a suffix to the
    ''' turnover procedure name.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New ErrorProvider
        lblSifNal = New Label
        lblImeNal = New Label
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv, True)
        lblImeOrgEd = New Label
        lblOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv, True)
        lblBrDokOd = New Label
        txtBrDokOd = New NumTextBox(True)
        txtBrDokDo = New NumTextBox(True)
        lblDatOd = New Label
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox
        lblPrazen = New Label
        lblBrNal = New Label
        txtBrNal = New NumTextBox(True)
        grbOpcii = New GroupBox
        lblZatvNal = New Label
        lblOtvNovNal = New Label
        chZatvNal = New OpstCheckBox
        chOtvNovNal = New OpstCheckBox
        grboxOtv = New System.Windows.Forms.GroupBox
        cmdOtv = New System.Windows.Forms.Button
        ProcedObrKnizProm = Konv.ObjVoStr(TekParam.ZemiStr("ProcedObrKnizProm"))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Builds the form in two columns: unit, date, order type and order number on the left, and a
    ''' group with the open button on the right.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleOpisMe("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovGroup(grboxOtv, "prazen")
        DodButton("meni-otvkniz", 12, cmdOtv)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)

        ' The move of grbOpcii and the larger button are applied after layout, so they adjust the
        ' positions that NacrtajEkran computed.
        chZatvNal.Checked = True
        With grbOpcii
            .Top += 130
        End With
        With cmdOtv
            .Height += 30
        End With
    End Sub

    ''' <summary>
    ''' Height passed to OpstiPodatociForma when the form is laid out.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The steps run in a required order: validation (which may create the order), locking, loading
    ''' rows, posting, and release. An early exit happens only before the lock is taken, so
    ''' OslobTekNalog runs whenever the lock was obtained, whether posting succeeded or failed.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        Dim wSifNal As String = txtSifNal.Text
        Dim wBrNal As Integer = Konv.ObjVoInt(txtBrNal.Text)

        ' txtDatOd.Value goes in by reference; for an existing order, Proverki replaces it with
        ' that order's date, which is then used for loading and posting.
        If Not Proverki(wSifNal, wBrNal, txtDatOd.Value, TekstPoraki) Then
            Exit Sub
        End If

        If Not ZafatiNalog(TekstPoraki, txtSifNal.Text.Trim(), txtBrNal.Text.Trim()) Then
            Exit Sub
        End If

        '################################################
        '###     AZURIRAJ  ZAGLAVJE  I STAVKI         ###            
        '################################################


        If NapolniStavki() Then
            If AzhurirajStavki() Then
                TekstPoraki.Text = resTek.GetStrRob("uspesno")
            Else
                TekstPoraki.Text = resTek.GetStrRob("neuspesno") & " - azhuriranje"
            End If
        Else
            TekstPoraki.Text = resTek.GetStrRob("neuspesno") & " - polni stavki"
        End If

        OslobTekNalog(txtSifNal.Text, txtBrNal.Text.Trim)
    End Sub

    ''' <summary>
    ''' Returns True even when no rows come back; in that case bStavki ends as an empty array.
    ''' </summary>
    Private Function NapolniStavki() As Boolean

        Dim sqlKom As New SqlCommand
        Dim rMal As SqlClient.SqlDataReader
        Try

            Dim iMaxDim As Integer
            ReDim bStavki(-1)

            iMaxDim = 100
            With sqlKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                ' The configured suffix picks which variant of the turnover procedure is called.
                .CommandText = "sp_PrometPoNacPlak_ZaKasStav" & ProcedObrKnizProm.Trim
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(txtOrgEd.Text.Trim <> (""), Konv.ObjVoInt(txtOrgEd.Text.Trim), DBNull.Value)))
                .Parameters.Add(New SqlParameter("@Datum", Konv.ObjVoDate(txtDatOd.Value)))

                rMal = .ExecuteReader()
            End With
            Dim bvBroj As Integer = -1
            ' Starts with 101 slots (indexes 0 to 100) and grows by 100 whenever the row index
            ' passes the bound. For example, the 102nd row (index 101) grows the array to indexes
            ' 0 to 200.
            ReDim Preserve bStavki(iMaxDim)
            While rMal.Read()
                bvBroj += 1
                If bvBroj > iMaxDim Then
                    iMaxDim += 100
                    ReDim Preserve bStavki(iMaxDim)
                End If
                bStavki(bvBroj).Sifra_OE = Konv.ObjVoStr(rMal("Sifra_Oe"))
                bStavki(bvBroj).Rbr = Konv.ObjVoInt(rMal("Rbr"))
                bStavki(bvBroj).BrKasa = Konv.ObjVoStr(rMal("BrKasa"))
                bStavki(bvBroj).Sif_Nac = Konv.ObjVoStr(rMal("Sifra_Nac"))
                bStavki(bvBroj).Kod_Kniz = Konv.ObjVoStr(rMal("Kod_Kniz")).Trim
                bStavki(bvBroj).DP = Konv.ObjVoStr(rMal("DP"))
                bStavki(bvBroj).Kto_Anal = Konv.ObjVoStr((rMal("Kto_Anal")))
                bStavki(bvBroj).Posn = Konv.ObjVoDec(rMal("Posn"))
                bStavki(bvBroj).Iznos = Konv.ObjVoDec(rMal("Iznos"))

            End While
            ' Trims the array to the rows actually read. Three rows leave indexes 0 to 2, and no
            ' rows give ReDim(-1), an empty array whose UBound is -1.
            iMaxDim = bvBroj
            ReDim Preserve bStavki(iMaxDim)
            rMal.Close()

            Return True
        Catch ex As Exception
            ' The inner Try stops a failed Close from hiding the original error message.
            Try
                rMal.Close()
            Catch ex1 As Exception
            End Try
            MsgBox(Konv.ObjVoStr(ex))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All order lines and the closing procedure run in one transaction, so the order gets either
    ''' every line plus the procedure's changes or nothing.
    ''' </summary>
    Private Function AzhurirajStavki() As Boolean
        Dim trSQL As SqlClient.SqlTransaction

        Dim sqlKom As New SqlCommand

        Dim i, iPostojni, iMax As Integer
        Dim aRspeh As Boolean = True
        Dim MaxVal As Integer
        iMax = 0

        Dim StDolzi, StPobaruva As Decimal
        Try
            MaxVal = OdrediBrNal(txtSifNal.Text.Trim(), txtBrNal.Text.Trim())
            iMax += MaxVal
            trSQL = cn.BeginTransaction

            ' With an empty bStavki this loop does nothing, and sp_AzurNalVoPromet still runs and
            ' commits.
            For i = 0 To UBound(bStavki)

                StDolzi = 0D
                StPobaruva = 0D

                If bStavki(i).DP = "D" Then
                    StDolzi = Konv.ObjVoDec(bStavki(i).Iznos.ToString)
                    StPobaruva = 0D
                Else
                    StPobaruva = Konv.ObjVoDec(bStavki(i).Iznos.ToString)
                    StDolzi = 0D
                End If

                ' Rows with a zero amount are skipped and do not use up a line number, so
                ' numbering stays consecutive over posted rows only.
                If (StDolzi <> 0D OrElse StPobaruva <> 0D) Then
                    iMax += 1

                    ' Each line is written inside trSQL with the running number iMax, the row's
                    ' account, unit and debit/credit amounts. Any result other than Zacuvano rolls
                    ' back all lines written so far and stops the loop.
                    If SrvGlk.AzStavkaAvt(txtSifNal.Text.Trim(), txtBrNal.Text.Trim(), txtDatOd.Value, iMax, bStavki(i).Kto_Anal, _
                    txtDatOd.Value, "", bStavki(i).Sifra_OE, StDolzi, StPobaruva, "", 0, 0, "", 0D, 0D, trSQL, "D", "N", 0, _
                    "", "", "", Nothing) <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                        trSQL.Rollback()
                        aRspeh = False
                        Exit For
                    End If
                End If


            Next i

            ' The procedure is reached only when every line was saved, and the commit covers both
            ' the lines and this procedure.
            If aRspeh Then
                Try

                    With sqlKom
                        .Connection = cn
                        .CommandType = CommandType.Text
                        .CommandType = CommandType.StoredProcedure
                        .Transaction = trSQL
                        .CommandText = "sp_AzurNalVoPromet"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(txtOrgEd.Text.Trim <> "", Konv.ObjVoInt(txtOrgEd.Text.Trim()), DBNull.Value)))
                        .Parameters.Add(New SqlParameter("@Datum", Konv.ObjVoDate(txtDatOd.Value)))
                        .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(txtSifNal.Text.Trim())))
                        .Parameters.Add(New SqlParameter("@Broj_Nal", Konv.ObjVoInt(txtBrNal.Text.Trim())))
                        .ExecuteNonQuery()

                    End With
                    trSQL.Commit()
                Catch ex As Exception
                    trSQL.Rollback()
                    MsgBox(ex.ToString)
                    Return False
                End Try

            Else
                Return False

            End If
            iPostojni = i

        Catch ex As Exception
            Try
                trSQL.Rollback()
            Catch ex1 As Exception

            End Try
            MsgBox(Konv.ObjVoStr(ex))
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Calls sp_ZatvNalozi for the single current order (the from and to numbers are the same, with
    ''' no date limits). Every row it returns is reported as an order with a balance that stayed
    ''' open. If no row is returned, the order is reported as closed.
    ''' </summary>
    Private Sub ZatvoriGoNalogot()
        Dim cm As New SqlCommand
        Dim dRd As SqlDataReader
        Dim Rspeh As Boolean = True
        Dim BrojNal As String
        Dim SifraNal As String
        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZatvNalozi"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Nal", txtSifNal.Text))
            .Parameters.Add(New SqlParameter("@Broj_Nal", txtBrNal.Text))
            .Parameters.Add(New SqlParameter("@Broj_NalDo", txtBrNal.Text))
            .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Sts_Kniz", "D"))
            dRd = .ExecuteReader()
        End With
        With dRd
            While .Read()
                SifraNal = Konv.ObjVoStr(.Item("Sifra_Nal"))
                BrojNal = Konv.ObjVoStr(.Item("Broj_Nal"))
                With TekstPoraki
                    .Text &= vbCrLf & "Nal " & SifraNal & "/" & BrojNal & " ima saldo i ne e zatvoren" & vbCrLf
                End With
                Rspeh = False
            End While
            .Close()
        End With
        If Rspeh Then
            TekstPoraki.Text &= vbCrLf & "Nalogot e zatvoren " & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Returns False after asking for the missing type or number, because Return Nothing in a
    ''' Boolean function yields False. A missing order is created, and that creation's result
    ''' decides the outcome unless it is some other value, in which case checking continues. An
    ''' already posted order (Sts_kniz "D") is refused.
    ''' </summary>
    Private Shared Function Proverki(ByVal SifNal As String, ByVal TekBrNal As Integer, ByRef DatNal As Date, _
    ByRef txZaPoraki As OpstTextBox) As Boolean
        Dim wNal As New BazaNalozi
        Dim pg As Greski
        With wNal
            If SifNal = "" Then
                Msg.Por("VnSifNal")
            ElseIf TekBrNal < 1 Then
                Msg.Por("VnBrNal")
            Else
                Dim iBr As Integer
                .Sifra_Nal = SifNal
                .Broj_Nal = TekBrNal
                If Not .Podigni(True, PodigniOpcii.Postoecki, pg) Then
                    ' The order is created with the date passed in, which is the form's date,
                    ' since no existing order supplies one.
                    Dim azVal As SrvGlk.RezAzStavkaGlk = SrvGlk.KreirajNalog(SifNal, TekBrNal.ToString, DatNal, True)
                    If azVal = SrvGlk.RezAzStavkaGlk.Zacuvano Then
                        Return True
                    ElseIf azVal = SrvGlk.RezAzStavkaGlk.NeEZacuvanoGreska Then
                        Return False
                    End If
                Else

                    If .Sts_kniz = "D" Then
                        txZaPoraki.Text = resTek.GetStrRob("proknal")
                        Return False
                    Else
                        ' Because DatNal is ByRef, the existing order's date is handed back to the
                        ' caller's argument.
                        DatNal = .Datum_Nal ' Datum na prahanjeto
                    End If
                End If
                ' Counts lines the order already has in GStav; if there are any, the user must
                ' confirm, and the default answer is No, before processing continues.
                Dim cmr As New SqlClient.SqlCommand("SELECT Count(*) FROM GStav Where Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal", cn)
                cmr.Parameters.Add(New SqlParameter("@Sifra_Nal", SifNal))
                cmr.Parameters.Add(New SqlParameter("@Broj_Nal", TekBrNal))
                iBr = Konv.ObjVoInt(cmr.ExecuteScalar)
                If iBr > 0 Then
                    Dim res As ResN = ResNasi.ResNorrelorDaj
                    Dim dstrHelp As String = res.GetStrRob("prodolzi")
                    If Not Msg.Norrelor("knizvogstav", dstrHelp, DaNe.Ne) Then
                        Return False
                    End If
                End If
                txZaPoraki.Text = ""
                Return True
            End If
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' A Zafaten or Greska result means the lock was not obtained; the reason is appended to the
    ''' message box and False stops processing. Any other result counts as success.
    ''' </summary>
    Private Shared Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, ByVal Sifra_Nal As String, ByVal Broj_Nal As String) As Boolean
        ' Pending window messages are processed before the lock check runs.
        Application.DoEvents()
        Dim wYesNo As SrvGlk.ZafatenNalog = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)
        If wYesNo = SrvGlk.ZafatenNalog.Greska OrElse wYesNo = SrvGlk.ZafatenNalog.Zafaten Then
            JaviNemozeNalog(txtZaPor, wYesNo, Sifra_Nal, Broj_Nal)
            Return False
        Else
            Return True
        End If
    End Function

    Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)
        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            With txtZaPor
                .Text &= "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica"
            End With
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            With txtZaPor
                .Text &= "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal
            End With
        End If
    End Sub

    ''' <summary>
    ''' Releases the lock taken in ZafatiNalog; IzvrsiObrabotka calls it whether or not posting
    ''' succeeded.
    ''' </summary>
    Private Shared Sub OslobTekNalog(ByVal Sifra_nal As String, ByVal Broj_Nal As String)
        SrvGlk.Oslobodi_Nalog(Sifra_nal, Broj_Nal)
    End Sub

    Private Function OdrediBrNal(ByVal SifNal As String, ByVal BrNal As String) As Integer
        Dim SqlCm As New SqlCommand
        Dim MaxVal As Integer = 0

        Try

            With SqlCm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MaxRbrZaNalog"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Nal", SifNal))
                .Parameters.Add(New SqlParameter("@Broj_Nal", BrNal))
                ' Output parameters need an explicit type and direction to carry values back; the
                ' starting value of 0 is replaced by what the procedure returns.
                .Parameters.Add(New SqlParameter("@Max1", SqlDbType.Int))
                .Parameters.Item("@Max1").Direction = ParameterDirection.Output
                .Parameters.Item("@Max1").Value = 0
                .Parameters.Add(New SqlParameter("@Max2", SqlDbType.Int))
                .Parameters.Item("@Max2").Direction = ParameterDirection.Output
                .Parameters.Item("@Max2").Value = 0
                .ExecuteNonQuery()
                MaxVal = Konv.ObjVoInt(.Parameters.Item("@Max1").Value)
            End With

        Catch ex As Exception
            Throw
        End Try
        Return MaxVal

    End Function

End Class
