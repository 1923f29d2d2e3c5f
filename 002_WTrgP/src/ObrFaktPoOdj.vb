' Collects a consignor unit or unit group, an invoice type, a checkout date range and an invoice
' date, and passes them to the stored procedure sp_FaktPoOdj. Each row the procedure returns
' becomes one line in the message box inherited from ObrOpst. The base class calls NacrtajEkran
' and DrugoLoad on load, runs IzvrsiObrabotka from the Obrabotka button or F8, and then calls
' NaknPoPotv. The two Validated handlers clear the other field when one is filled, so normally
' only one of unit and group reaches the procedure.
Imports System.Data.SqlClient

''' <summary>
''' Invoices the consignment items that were checked out (odjaveni) in a date range and not yet
''' invoiced ("odjaveni-nefakt" in PodgKonsigIzvCD): one invoice of the chosen type per customer,
''' for one consignor unit or a group of them. The fields follow ObrAvtomOdjava; sp_FaktPoOdj
''' makes the invoices and returns one row per invoice (Sifra_OE, Sifra_Dok, Broj_Dok, ImeKup).
''' </summary>
Public Class ObrFaktPoOdj
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' In VB each name in a list declared As New gets its own new Label, so lblOrgEd and
    ''' lblImeOrgEd are separate controls.
    ''' </summary>
    Private lblOrgEd, lblImeOrgEd As New Label
    ''' <summary>
    ''' WithEvents is needed for the Handles clause of txtOrgEd_Validated; txtGOrgEd is declared the
    ''' same way for its own handler.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblSifDok, lblImeDok As New Label
    Private txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblDatOdj As New Label
    Private txtDatOdjOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatOdjDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatFakt As New Label
    Private txtDatFakt As New DatumTextBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The ErrorProvider shows its icons on the form it is attached to, so it must be set
        ' before the fields are laid out.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.7)
        DodPoleOpisMe("konsignator", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("konsignatori-grp", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("p-odjfakt", 8, lblDatOdj, txtDatOdjOd)
        ' This field shares lblDatOdj with txtDatOdjOd, so the two range dates stand under one
        ' label.
        DodPoleMeDesnoTxt(1, 8, lblDatOdj, txtDatOdjDo)
        DodPoleMe("m-datdok", 8, lblDatFakt, txtDatFakt)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        txtDatOdjOd.Value = PrvDatumGod(Now)
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The base layout sets Me.Height to this value after NacrtajEkran and places the buttons and
    ''' the message box from the bottom; SrediNaEnter resets the height to it again.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The unit and the unit group exclude each other, as in ObrAvtomOdjava.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' This runs only after validation, and a blank unit clears nothing, so erasing the unit
        ' leaves the group as it was.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' A unit or a group and the invoice type are required. Every invoice made is listed.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        ' Counts returned rows so that an empty result can be told apart from a run that made
        ' invoices.
        Dim Kolku As Integer = 0

        ' The checks stop at the first missing value, so only one message shows; a group alone is
        ' enough to pass.
        If txtOrgEd.Text.Trim = "" AndAlso txtGOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Exit Sub
        End If
        If txtSifDok.Text.Trim = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        ' Cleared first because the loop below appends to the text with &=.
        TekstPoraki.Text = ""
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_FaktPoOdj"
                ' A blank field goes as DBNull, not as an empty string; for example unit "5" with
                ' a blank group sends @Sifra_OE = '5' and @Sif_GrOrg = NULL.
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text.Trim = "", DBNull.Value, txtOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(txtGOrgEd.Text.Trim = "", DBNull.Value, txtGOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text.Trim))
                ' Nothing here checks that the start date is not after the end date; the values
                ' reach the procedure as they are.
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOdjOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatOdjDo.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok", txtDatFakt.Value))
                ' The reader holds cn until it is closed, so it is closed after the loop and again
                ' in Catch; an open reader would block later commands on the same connection.
                dr = .ExecuteReader
            End With
            While dr.Read
                Kolku += 1
                TekstPoraki.Text &= UnvFormat.OeDokBroj(Konv.ObjVoStr(dr("Sifra_OE")), Konv.ObjVoStr(dr("Sifra_Dok")), Konv.ObjVoStr(dr("Broj_Dok"))) & _
                                    " " & Konv.ObjVoStr(dr("ImeKup")).Trim & vbCrLf
            End While
            dr.Close()
            ' With no rows the text is replaced by the notice; otherwise the list stays and the
            ' m-obr-zavr text follows its last line.
            If Kolku = 0 Then
                TekstPoraki.Text = "Nema odjaveni nefakturirani stavki."
            Else
                TekstPoraki.Text &= resTek.GetStrRob("m-obr-zavr")
            End If
        Catch ex As Exception
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            ' Appended rather than assigned, so invoices listed before the failure stay visible
            ' above the error.
            TekstPoraki.Text &= "Greska " & ex.Message
        End Try
    End Sub

End Class
