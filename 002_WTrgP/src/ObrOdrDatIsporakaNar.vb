' A form built on ObrOpst that runs one of two delivery-date operations, chosen by radio buttons.
' The first recalculates delivery dates for a window around today through a stored procedure. The
' second sets a new delivery date for one order, identified by organisational unit, order type and
' order number. While the second option is checked, its detail fields are shown. Leaving any of
' the three key fields looks the order up and shows its date and customer. A separate button opens
' a report of orders for a chosen date range.
Imports System.Data.SqlClient

Public Class ObrOdrDatIsporakaNar
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' One error provider is shared by both code fields. Its container is set when the screen is
    ''' drawn.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' The custom controls are created here, before InitializeComponent and screen drawing use
    ''' them. Each TugaSifra code field receives the label that shows its name and the shared error
    ''' provider.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtSifOe = New WTrgP.TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
        txtSifNar = New WTrgP.TugaSifra("TipNarac", 3, lblImeNar, GreskaProv)
        txtBrojNar = New NumTextBox()
        txtDatumOdIspor = New DatumTextBox()
        grboxOpc = New GroupBox()
        grboxOsn = New GroupBox()
        optOdrDatIspor = New OpstRadioButton()
        optProm1Nar = New OpstRadioButton()
        btnPrik = New Button()
        txtDatumOd = New DatumTextBox()
        txtDatumDo = New DatumTextBox()
        txtDatum = New DatumTextBox()
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function
    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' The form height comes from TocnaVisina, which returns 620.
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        'grupa opcii
        NovGroupRadio(grboxOpc, pnlLev, "opcii")

        DodPoleRadio("m-odrdatispor", optOdrDatIspor)
        ' The recalculation option starts checked, so running the form recalculates dates unless
        ' the user switches options.
        optOdrDatIspor.Checked = True
        optOdrDatIspor.Width += 30
        DodPoleRadio("m-promdatispor", optProm1Nar)
        optProm1Nar.Width += 30

        'oe,datum
        DodPoleOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 18)
        DodPoleOpis("m-SifNar", 3, lblSifNar, txtSifNar, lblImeNar, 30)
        DodPole("p-br_naracka", 3, lblBrojNar, txtBrojNar)
        DodLabela("", lblOpisNar)
        DodPole("datum", 8, lblDat, txtDatum)
        ZavrsiGroupRadio(430)
        'grupa so pocetok i kraj
        NovGroup(grboxOsn)
        ' Places the date-range group 5 pixels below the bottom of the options group.
        grboxOsn.Top = (grboxOpc.Top + grboxOpc.Height) + 5
        DodPole("datum-nar-od", 8, lblDatOd, txtDatumOd)
        DodPole("datum-nar-do", 8, lblDatDo, txtDatumDo)
        DodButton("m-priknarbezdat", 19, btnPrik)
        ZavrsiGroup(430)
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' The detail fields start hidden to match the default option. After that, optProm1Nar's
        ' CheckedChanged handler keeps their visibility in step with that option.
        DetalniPolinjaVidlivi(False)
        lblOpisNar.Font = New Drawing.Font(TekProm.fontTekNum, 9)
        grboxOpc.Height += 10
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        ' Exactly one of the two radio buttons decides which operation runs.
        If optOdrDatIspor.Checked Then
            OdrediDatumIsporaka()
        Else
            SmeniDatumNaIsporaka()
        End If
    End Sub
    Private Sub OdrediDatumIsporaka()
        Try
            Dim cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_OdrediDatIsporakaPoRuti"
                .Parameters.Clear()
                ' The window runs from two days before today to four days after. If today is the
                ' 10th, the procedure gets the 8th and the 14th. Date.Today carries no time of
                ' day.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Date.Today.AddDays(-2)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Date.Today.AddDays(4)))
                .ExecuteNonQuery()
            End With
            ' On success the status line shows a success text. On any exception the user gets a
            ' message box with the error, and the status line shows a failure text.
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            MsgBox(ex.Message)
            TekstPoraki.Text = resTek.GetStrRob("zavr-so-probl")
        End Try
    End Sub
    Private Sub btnPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrik.Click
        ' The range dates are passed as strings, together with the fixed code "G".
        IzvMater.PreglPrikNarBezDat("G", Konv.ObjVoStr(txtDatumOd.Value), Konv.ObjVoStr(txtDatumDo.Value))
    End Sub
    Private Sub optProm1Nar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optProm1Nar.CheckedChanged
        DetalniPolinjaVidlivi(optProm1Nar.Checked)
    End Sub
    Private Sub StaviDodInf()
        lblOpisNar.Text = ""
        Dim rdr As SqlDataReader
        Dim wOpis As String = ""
        Dim wStr As String
        Dim tmpCmd As New SqlCommand
        ' The lookup runs only when all three key fields are non-empty. Otherwise the description
        ' label stays cleared.
        If txtSifOe.Text <> "" AndAlso txtSifNar.Text <> "" AndAlso txtBrojNar.Text <> "" Then
            Try
                With tmpCmd
                    .Connection = cn
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT D.Datum_Nar, D.Sifra_Kup, K.ImeKup FROM Naracki D LEFT OUTER JOIN Komint K ON D.Sifra_Kup=K.Sifra_Kup WHERE D.Sifra_OE=" _
                     & "@Sifra_OE" & " AND D.Sifra_Nar=" & "@Sifra_Nar" & " AND D.Broj_Nar=" & "@Broj_Nar"
                    .Parameters.AddWithValue("@Sifra_OE", txtSifOe.Text)
                    .Parameters.AddWithValue("@Sifra_Nar", txtSifNar.Text)
                    .Parameters.AddWithValue("@Broj_Nar", txtBrojNar.Text)
                    rdr = .ExecuteReader
                End With
                With rdr
                    ' Only the first matching row is used. If no order matches, the description
                    ' stays empty.
                    If .Read Then
                        wOpis = "Datum " & Konv.ObjVoStr(.Item("Datum_Nar"))
                        wStr = Konv.ObjVoStr(.Item("ImeKup"))
                        ' The customer comes from a left join, so a missing customer gives an
                        ' empty name. The customer code and name are added only when that name is
                        ' non-empty.
                        If wStr <> "" Then
                            wOpis &= " Komint. " & Konv.ObjVoStr(.Item("Sifra_Kup")) & " " & wStr
                        End If
                    End If
                    .Close()
                End With
            Catch exp As Exception
                ' On a failed query or read, the reader is closed if it can be. Any error from
                ' that close is ignored, and the label gets whatever description was built before
                ' the failure.
                Try
                    rdr.Close()
                Catch exp1 As Exception
                End Try
            End Try
            ' Removes a midnight time part from the order date text, so only the date shows.
            lblOpisNar.Text = wOpis.Replace("00:00:00", "")
        End If
    End Sub
    Private Sub txtsifoe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
        StaviDodInf()
        ' Validating the organisational unit also resets the status line background.
        TekstPoraki.BackColor = Drawing.SystemColors.ControlLightLight

    End Sub
    Private Sub txtSifNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNar.Validated
        StaviDodInf()
    End Sub
    Private Sub txtBrojNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrojNar.Validated
        StaviDodInf()
    End Sub
    Private Sub SmeniDatumNaIsporaka()
        Try
            Dim cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniDatumIsporaka"
                .Parameters.Clear()
                ' The new date is converted from the date box, while the three order keys go to
                ' the procedure as entered text.
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Isporaka", Konv.ObjVoDate(txtDatum.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", txtSifOe.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", txtSifNar.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", txtBrojNar.Text))
                .ExecuteNonQuery()
            End With
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            MsgBox(ex.Message)
            TekstPoraki.Text = resTek.GetStrRob("zavr-so-probl")
        End Try
    End Sub
    ''' <summary>
    ''' One switch shows or hides every control of the single-order option, including their labels.
    ''' </summary>
    Private Sub DetalniPolinjaVidlivi(ByVal wVidliv As Boolean)
        lblBrojNar.Visible = wVidliv
        lblDatIspor.Visible = wVidliv
        lblImeNar.Visible = wVidliv
        lblImeOe.Visible = wVidliv
        lblOpisNar.Visible = wVidliv
        lblSifNar.Visible = wVidliv
        lblSifOe.Visible = wVidliv
        txtBrojNar.Visible = wVidliv
        txtDatumOdIspor.Visible = wVidliv
        txtSifNar.Visible = wVidliv
        txtSifOe.Visible = wVidliv
        lblDat.Visible = wVidliv
        txtDatum.Visible = wVidliv
    End Sub
End Class
