''' <summary>
''' Runs one of three actions on the entries chosen by type code, number range and date range. In
''' the closing mode it calls stored procedure sp_ZatvNalozi with status flag "D" and lists each row
''' it returns as an entry that still has a balance and was not closed. In the open mode it calls
''' the same procedure with flag "N" and reads nothing back. In the reopen mode it skips the
''' procedure and passes one type/number pair to SrvGlk.Oslobodi_Nalog. The base form calls
''' NacrtajEkran to lay out the fields, DrugoLoad to fill the defaults and IzvrsiObrabotka to run
''' CistoKnizi.
''' </summary>
Public Class ObrZatvNalog

    Dim sqlTrans As SqlClient.SqlTransaction
    Dim tekReader As SqlClient.SqlDataReader
    Dim iGreska As Int32
    Dim sCmdAzur As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        txtBrNal = New NumTextBox(True)
        txtBrNalDo = New NumTextBox(True)
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
        btnZatv = New OpstRadioButton
        btnOtv = New OpstRadioButton
        btnZatvOtv = New OpstRadioButton
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.2)
        DodPoleOpisMe("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPoleMe("m-brnal", 7, lblBrNal, txtBrNal)
        ' The second number field sits to the right of the first and shares the label lblBrNal, so
        ' the two fields form a from/to pair; the date fields below follow the same pattern.
        DodPoleMeDesnoTxt(1, 7, lblBrNal, txtBrNalDo)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)

        ZavrsiNovBezGroup()
        NovGroupRadio(grboxSts, pnlLev, "opcii")

        DodPoleRadio("m-zatvnalog", btnZatv)
        ' The closing option is selected by default, so a run without changes sends "D" and reads
        ' the result rows back.
        btnZatv.Checked = True
        btnZatv.Width += 20
        DodPoleRadio("m-otvnalog", btnOtv)
        btnOtv.Width += 20
        DodPoleRadio("m-otvzafnalog", btnZatvOtv)
        btnZatvOtv.Width += 20
        ZavrsiGroupRadio(240)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.lblDatOd.Text += " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        ' The default range runs from January 1 of the current year to the day before today. Day
        ' and month are both 1, so the order in which the culture reads "01/01" does not matter.
        txtDatOd.Value = System.Convert.ToDateTime("01/01/" & System.Convert.ToString(Year(Today)))
        txtDatDo.Value = Today.AddDays(-1)
        Me.ActiveControl = txtSifNal
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        CistoKnizi()
        Me.ActiveControl = cmdKraj
    End Sub

    Private Sub CistoKnizi()
        Dim BrNal As String
        Dim SifNal As String
        Dim BroenoNaloz As New BazaNalozi
        Dim Csl As New System.Data.SqlClient.SqlCommand
        Dim StsKniz As String
        Dim CslView As System.Data.SqlClient.SqlDataReader
        Dim iBroj As Integer
        Dim iBrojDo As Integer

        ' Only the closing option gives "D". The open and reopen options both give "N".
        If btnZatv.Checked Then
            StsKniz = "D"
        Else
            StsKniz = "N"
        End If
        ' For the "N" modes an empty type code replaces the whole message text and stops the run.
        If StsKniz = "N" Then
            If txtSifNal.Text.Trim = "" Then
                TekstPoraki.Text = resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("m-SifNal")
                Exit Sub
            End If
        End If
        If txtSifNal.Text = "" Or txtBrNal.Text = "" = True Then
            TekstPoraki.Text &= vbCrLf & "Vnesete tip i broj na nalog"
            Exit Sub
        End If
        ' A parsed value of 0 is sent as DBNull in the @Broj_Nal and @Broj_NalDo parameters below.
        iBroj = Konv.TxtVoInt(txtBrNal.Text)
        iBrojDo = Konv.TxtVoInt(txtBrNalDo.Text)
        TekstPoraki.Text = ""
        ' Copying the start number into the end field makes the form show the one entry that is
        ' reopened. The stored procedure is not called in this branch.
        If Me.btnZatvOtv.Checked Then
            Me.txtBrNalDo.Text = Me.txtBrNal.Text
            SrvGlk.Oslobodi_Nalog(Me.txtSifNal.Text, Me.txtBrNal.Text)
            Me.TekstPoraki.Text &= vbCrLf & "Nalogot " & Me.txtSifNal.Text & "/" & Me.txtBrNal.Text & " e otvoren"
        Else
            Try

                With Csl
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZatvNalozi"
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", IIf(txtSifNal.Text = "", DBNull.Value, txtSifNal.Text)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Nal", IIf(iBroj = 0, DBNull.Value, iBroj)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_NalDo", IIf(iBrojDo = 0, DBNull.Value, iBrojDo)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", txtDatOd.Value))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sts_Kniz", StsKniz))

                    ' CslView is set only in the closing mode, and it is read only under the same
                    ' check further down.
                    If btnZatv.Checked Then
                        CslView = .ExecuteReader
                    Else
                        .ExecuteNonQuery()
                    End If
                End With


                If Me.btnZatv.Checked Then
                    With CslView
                        Do While .Read

                            SifNal = Konv.ObjVoStr(CslView("Sifra_Nal"))
                            BrNal = Konv.ObjVoStr(CslView("Broj_Nal"))

                            Me.TekstPoraki.Text &= "Nal " & SifNal & "/" & BrNal & " ima saldo i ne e zatvoren" & vbCrLf

                        Loop
                        ' The reader has to be closed before the connection cn can run another
                        ' command.
                        .Close()
                    End With
                End If
                Me.TekstPoraki.Text &= "Postapkata zavrsi"
            Catch ex As Exception
                ' On any exception the message area turns red and shows the localized failure text
                ' plus the exception message. These colours stay set after the run.
                TekstPoraki.BackColor = Drawing.Color.Red
                TekstPoraki.ForeColor = Drawing.Color.Black
                TekstPoraki.Text &= resTek.GetStrRob("neuspesno") & vbCrLf & ex.Message
            End Try
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-tipnal", "a-nalogotv", "-", "a-nalog", "a-tipdok"}

    End Function

End Class
