' Two screens that clear a closed or marked state so records can be changed again. ObrOtvPopis
' works on one popis, chosen by org unit and date. It checks that the popis exists and is closed.
' It stops if either linked document has a nonzero Broj_nal. Otherwise it deletes those documents
' and runs sp_IzmeniPopis4, all in one transaction. ObrOtvKnizFin walks a range of financial
' document numbers and, for each document marked "F", deletes its FAvtVrski links, subtracts their
' amounts from the linked GStav lines and clears the mark, with one transaction per document.
Option Strict On
Option Explicit On 
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class ObrOtvPopis

    ''' <summary>
    ''' Org unit code the user is restricted to; empty means no restriction. Only DrugoLoad fills
    ''' it.
    ''' </summary>
    Dim bFixOe As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtSifOE = New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
        txtDatum = New DatumTextBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "OTVORAWE NA POPIS"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-opopis", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleMe("m-datpopis", 8, lblDatum, txtDatum)

        ZavrsiNovBezGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        ' With Zemi.OgraniciSamoNaOrgedVns set, the org unit field is locked to that code and only
        ' the date is prefilled, from that org's latest popis. Otherwise both fields come from the
        ' latest popis overall. Focus goes to the first field the user can still change.
        If Zemi.OgraniciSamoNaOrgedVns.Trim <> "" Then
            bFixOe = Zemi.OgraniciSamoNaOrgedVns.Trim
            PopolniOrg()
            Dim pop As ZaglPopis = BazaPopis.NajdiPoslPopisZaOrg(modPrv.cn, bFixOe)
            txtDatum.Value = pop.Datum
            Me.ActiveControl = txtDatum
        Else
            Dim pop As ZaglPopis = BazaPopis.NajdiPoslPopis(modPrv.cn)
            txtSifOE.Text = CStr(pop.Sifra_OE)
            txtDatum.Value = pop.Datum
            Me.ActiveControl = txtSifOE
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function


    Protected Overrides Sub IzvrsiObrabotka()
        CistoKnizi()
        ' Focus goes back to the same first editable field that DrugoLoad chose.
        If Zemi.OgraniciSamoNaOrgedVns.Trim <> "" Then
            Me.ActiveControl = txtDatum
        Else
            Me.ActiveControl = txtSifOE
        End If
    End Sub

    Private Sub CistoKnizi()
        ' Podigni's Boolean result is compared with this constant, so a document counts as loaded
        ' only when Podigni returns True.
        Const bFastExecute As Boolean = True
        Dim cm As New SqlCommand
        ' Tells the Catch block whether a transaction is open. It is set right after
        ' BeginTransaction and cleared right after Commit, because tra is still Nothing before
        ' that point.
        Dim bImaGrPopis As Boolean = False ' za BazaPopis
        Dim bDokrProknizen As Boolean, bDvaProknizen As Boolean
        Dim lOE As Integer
        Dim dcos As BazaDokr, dva As BazaDokr
        Dim pop As BazaPopis

        pop = New BazaPopis()
        dcos = New BazaDokr()
        dva = New BazaDokr()

        Dim rGr As New Greski
        ' The typed code must convert to at least 1; an empty or zero field stops here with a "not
        ' entered" message before any database work.
        lOE = Konv.TxtVoInt(txtSifOE.Text)
        If lOE < 1 Then
            TekstPoraki.Text = resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("p-OE")
            Exit Sub
        End If
        Dim tra As SqlTransaction = Nothing
        Try
            'rasknizuvaj
            With pop
                ' Datum and Sifra_OE are set first, and IDPopis, Zatvoren and the document fields
                ' are read from pop afterwards, so an IDPopis below 1 means no popis matched this
                ' org unit and date.
                .Datum = txtDatum.Value
                .Sifra_OE = txtSifOE.Text
                If .IDPopis < 1 Then
                    TekstPoraki.Text = resTek.GetStrRob("nemapopis")
                    Exit Sub
                End If
                ' Only a popis whose Zatvoren is exactly "D" can go on; any other value stops with
                ' the "must be closed" message.
                If .Zatvoren <> "D" Then
                    TekstPoraki.Text = resTek.GetStrRob("trebazatv")
                    Exit Sub
                End If
            End With

            ' Broj_dok_k and Broj_dok_v point to up to two documents tied to the popis. A loaded
            ' document with a nonzero Broj_nal stops the whole run before anything changes. One
            ' with Broj_nal 0 is marked for deletion.
            If pop.Broj_dok_k > 0 Then
                With dcos
                    .Sifra_oe = lOE.ToString
                    .Sifra_dok = pop.Sifra_dokK
                    .Broj_dok = pop.Broj_dok_k.ToString
                    If .Podigni(True, PodigniOpcii.Postoecki, rGr) = bFastExecute Then
                        If .Broj_nal <> 0 Then
                            MsgBox("Proknizen dokument za kusok--otvori go")
                            Exit Sub
                        Else
                            bDokrProknizen = True
                        End If
                    End If
                End With
            End If
            ' Same rule for the second document; a zero number, or a document Podigni does not
            ' load, leaves it untouched.
            If pop.Broj_dok_v > 0 Then
                With dva
                    .Sifra_oe = lOE.ToString
                    .Sifra_dok = pop.Sifra_dokV
                    .Broj_dok = pop.Broj_dok_v.ToString
                    If .Podigni(True, PodigniOpcii.Postoecki, rGr) = bFastExecute Then
                        If .Broj_nal <> 0 Then
                            MsgBox("Proknizen dokument za visok--otvori go")
                            Exit Sub
                        Else
                            bDvaProknizen = True
                        End If
                    End If
                End With
            End If
            ' Both deletes and the stored procedure share this transaction, so a failure at any
            ' step leaves the popis and its documents as they were.
            tra = modPrv.cn.BeginTransaction
            bImaGrPopis = True
            If bDokrProknizen Then
                ' If a delete reports failure, the transaction is rolled back here and the
                ' procedure is never run.
                If dcos.Brisi(rGr, tra) = False Then
                    TekstPoraki.Text &= resTek.GetStrRob("nebrise") & " " & dcos.Sifra_dok & "/" & dcos.Broj_dok
                    tra.Rollback()
                    Exit Sub
                End If
            End If
            If bDvaProknizen Then
                If dva.Brisi(rGr, tra) = False Then
                    TekstPoraki.Text &= resTek.GetStrRob("nebrise") & " " & dva.Sifra_dok & "/" & dva.Broj_dok
                    tra.Rollback()
                    Exit Sub
                End If
            End If

            With cm
                .Connection = modPrv.cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniPopis4"
                .Transaction = tra
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@IDPopis", pop.IDPopis))
                ' The procedure's return value comes back through @Greska; 0 is shown as success,
                ' anything else as failure.
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If CInt(.Parameters("@Greska").Value) = 0 Then
                    TekstPoraki.Text &= resTek.GetStrRob("uspesno")
                Else
                    TekstPoraki.Text &= resTek.GetStrRob("neuspesno")
                End If
            End With
            ' Commit runs after either message, as long as ExecuteNonQuery did not throw.
            tra.Commit()
            bImaGrPopis = False
        Catch ex As Exception
            If bImaGrPopis = True Then tra.Rollback()
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            TekstPoraki.Text &= resTek.GetStrRob("neuspesno") & Chr(13) & Chr(10) & ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Puts the fixed code into the org unit field and makes it read-only, so runs cannot target
    ''' another org unit.
    ''' </summary>
    Private Sub PopolniOrg()
        txtSifOE.Text = bFixOe
        txtSifOE.ReadOnly = True
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() _
          {"", "a-lpopis", "a-od-scanpal", _
          "a-art_popis", "a-art_vo_popis", _
          "a-lista_popis", _
          "a-sostart", "a-tekzal", "a-kartart"}
    End Function

End Class

Public Class ObrOtvKnizFin

    Dim TekSifraZa As String

    ''' <summary>
    ''' One FAvtVrski row: the GStav line it points to and the Dolzi and Pobaruva amounts that are
    ''' subtracted from that line when the link is removed.
    ''' </summary>
    Private Structure Vrski
        Dim GStID As Integer
        Dim Dolzi As Decimal
        Dim Pobaruva As Decimal
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
        txtBrDokOd = New NumTextBox(True)
        txtBrDokDo = New NumTextBox(True)
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "OTVORAWE NA A@URIRANI DOKUMENTI OD GLAVNA KNIGA"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        ' The upper bound of the number range sits on the same row as txtBrDokOd, to its right.
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        ' Narrows the message area by 50 pixels.
        TekstPoraki.Width -= 50
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        TekSifraZa = ""
        ' Only the upper bound may be left empty; OtvKniz then treats it as equal to the lower
        ' bound.
        If txtOrgEd.Text = "" Or txtSifDok.Text = "" Or txtBrDokOd.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
            Exit Sub
        Else
            ' ProveriDok repeats the org unit and type check, so on this path it always returns
            ' True.
            If ProveriDok() Then
                OtvKniz()
            End If
        End If
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Private Sub OtvKniz()
        Dim bOk As Boolean
        Dim lBrOd As Integer = Konv.TxtVoInt(txtBrDokOd.Text)
        Dim lBrDo As Integer = Konv.TxtVoInt(txtBrDokDo.Text)
        Dim fin As New BazaFinDok
        Dim lpait As Integer = 0, tip As String = ""
        Dim reader As SqlDataReader, vrski() As Vrski, b() As String, br() As String
        Dim i, kv, red, l As Integer
        Dim cm As SqlCommand
        Dim brv As Integer
        Dim brza As String = Nothing
        Dim dm As SqlTransaction = Nothing

        ' brv holds the last usable index of vrski; after reading it becomes the row count minus
        ' one, and -1 means nothing to process.
        kv = -1 : brv = -1
        red = -1 : i = -1
        l = 20

        cm = New SqlCommand
        ' From 15 with an empty upper bound, only document 15 is processed. From 15 to 12, none
        ' are, because the loop counts upward.
        If lBrDo = 0 Then lBrDo = lBrOd
        For k As Integer = lBrOd To lBrDo
            ' These are reset for each number so values from the previous document cannot carry
            ' over.
            lpait = 0 : tip = "" : brv = -1
            Try

                With fin
                    ' Odnovo clears the object before the keys are set. Only a document found in
                    ' the database supplies AnID and Odnadvor; otherwise tip stays empty and the
                    ' number is skipped.
                    .Odnovo()
                    .Sifra_OE = txtOrgEd.Text
                    .Sifra_Dok = txtSifDok.Text
                    .Broj_dok = k.ToString
                    If .SostObj = SostDataObj.DefiniranOdBaza Then
                        lpait = .AnID
                        tip = .Odnadvor
                    End If
                End With

                ' Only documents whose Odnadvor is "F" are reopened.
                If tip = "F" Then
                    'brisenje na vrski od ovoj dokument
                    'brisenje kod divizija
                    If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
                        brza = "DELETE FROM GstAnDiv WHERE AnID = @AnID"
                    Else
                        brza = ""
                    End If

                    ' The array starts with 31 slots (0 to 30) and grows by 10 when full. The 32nd
                    ' row sets kv to 31, so brv becomes 40 and the array has 41 slots. Afterwards
                    ' it is trimmed to kv; for example, 35 rows leave brv at 34.
                    kv = -1 : brv = 30
                    ReDim vrski(brv)
                    With cm
                        .Connection = modPrv.cn
                        .CommandType = CommandType.Text
                        .CommandText = "SELECT * FROM FAvtVrski WHERE AnID = @AnID"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@AnID", lpait))
                        reader = .ExecuteReader
                    End With

                    With reader
                        While .Read
                            kv = kv + 1
                            If kv > brv Then
                                brv = brv + 10
                                ReDim Preserve vrski(brv)
                            End If
                            vrski(kv).GStID = Konv.ObjVoInt(.Item("GStID"))
                            vrski(kv).Dolzi = Konv.ObjVoDec(.Item("Dolzi"))
                            vrski(kv).Pobaruva = Konv.ObjVoDec(.Item("Pobaruva"))
                        End While
                    End With
                    ' The reader must be closed before cm runs other commands on the same
                    ' connection.
                    reader.Close()
                    ' With no rows, kv stays -1, so brv becomes -1 and the transaction block is
                    ' skipped. Such a document keeps its mark and gets no message.
                    brv = kv : ReDim Preserve vrski(brv)

                    If kv >= 0 Then
                        ' b and br hold the same SQL text for every link; only the parameters
                        ' differ from row to row.
                        ReDim b(brv)
                        ReDim br(brv)
                        For kv = 0 To brv
                            b(kv) = "UPDATE GStav SET Dolzi = Dolzi - @Dolzi" _
                                & ", Pobaruva = Pobaruva - @Pobaruva" _
                                & ", KolkuVrski = KolkuVrski - 1 WHERE GStID = @GStID"
                            br(kv) = "DELETE FROM FAvtVrski WHERE GStID = @GStID AND AnID = @AnID"
                        Next
                    End If

                End If

                ' brv is -1 here for any document that is not "F" or has no link rows.
                If brv > -1 Then
                    dm = modPrv.cn.BeginTransaction
                    bOk = True

                    With cm
                        .Connection = modPrv.cn
                        .CommandType = CommandType.Text
                        .Transaction = dm

                        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
                            If brza.Trim <> "" Then
                                .CommandText = brza
                                .Parameters.Clear()
                                .Parameters.Add(New SqlParameter("@AnID", lpait))
                                .ExecuteNonQuery()
                            End If
                        End If

                        'prvo vrskite se brisat
                        For kv = 0 To brv
                            .CommandText = br(kv)
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@GStID", vrski(kv).GStID))
                            .Parameters.Add(New SqlParameter("@AnID", lpait))
                            .ExecuteNonQuery()
                        Next
                        For kv = 0 To brv
                            .CommandText = b(kv)
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Dolzi", vrski(kv).Dolzi))
                            .Parameters.Add(New SqlParameter("@Pobaruva", vrski(kv).Pobaruva))
                            .Parameters.Add(New SqlParameter("@GStID", vrski(kv).GStID))
                            .ExecuteNonQuery()
                        Next


                        ' Clearing OdNadvor removes the "F" mark, so running the same number again
                        ' finds tip empty and changes nothing.
                        .CommandText = "UPDATE AnFinDok SET OdNadvor = NULL WHERE AnID = @AnID"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@AnID", lpait))
                        .ExecuteNonQuery()
                    End With
                    dm.Commit()
                    ' bOk is True only while the transaction is open, so the Catch block rolls
                    ' back only a transaction that has not been committed.
                    bOk = False
                    TekstPoraki.Text &= vbCrLf & resTek.GetStrRob("otvoren") & " " & UnvFormat.OeDokBroj(txtOrgEd.Text, txtSifDok.Text, k.ToString)
                End If
            Catch ex As Exception
                ' An error affects only the current number: it is reported, shown in a message
                ' box, and the loop moves on to the next number.
                If bOk = True Then dm.Rollback()
                TekstPoraki.Text &= vbCrLf & resTek.GetStrRob("neizmeneto") & " " & UnvFormat.OeDokBroj(txtOrgEd.Text, txtSifDok.Text, k.ToString)
                TekstPoraki.BackColor = Color.Red
                TekstPoraki.ForeColor = Color.Black
                MessageBox.Show(ex.Message)
            End Try
        Next
        ' Appended once after the whole range, whatever happened to each number.
        TekstPoraki.Text &= vbCrLf & resTek.GetStrRob("zavrsi")
    End Sub

    Private Function ProveriDok() As Boolean
        If txtOrgEd.Text = "" Or txtSifDok.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
            Return False
        End If
        Return True
    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Trims the typed code and resets the message background that a failure turns red.
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        TekstPoraki.BackColor = SystemColors.ControlLightLight
    End Sub

End Class
