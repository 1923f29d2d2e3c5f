Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' Writes the payment orders (virmani) of the payer's bank account at NLB printed in a date range
''' into one file for the bank, NLB&lt;date&gt;.txt in the chosen folder. The form follows
''' ObrExportZennovo and the folder default the bank export of PodgOtkLista; sp_ExportNalogNLB
''' selects the orders as sp_PregledVirmani does and returns each record of the file already laid
''' out, so each row is written as one line, its columns joined as they come.
''' </summary>
Public Class ObrExportNalogNLB
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private grpBox As New System.Windows.Forms.GroupBox
    Private lblBanka, lblImeBanka As New Label
    Private txtBanka As New TugaSifra("Banki", 6, lblImeBanka, GreskaProv)
    Private lblDatumOd, lblDatumDo As New Label
    Private txtDatumOd, txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPateka As New Label
    Private txtPatekaExport As New OpstTextBox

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
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 380, fontTekNum, 9, 960)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NadoluTekMe(0.01)
        NovGroup(grpBox)
        DodPoleOpis("m-banka", 6, lblBanka, txtBanka, lblImeBanka, 20)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.1)
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExport)
        txtPatekaExport.Font = New Font(fontTekNum, 9)
        txtPatekaExport.Text = "C:\ExportBanka\"
        ZavrsiGroup(400)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtBanka
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtBanka
    End Sub

    ''' <summary>
    ''' The bank and the folder are required; a missing folder is made, as in PodgOtkLista. A file
    ''' of the same day is replaced. With no order in the range no file is written.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Pateka As String = txtPatekaExport.Text.Trim
        Dim Nalozi As New DataTable

        If txtBanka.Text.Trim = "" Then
            Msg.Por("VnBan")
            Exit Sub
        End If
        If Pateka = "" Then
            TekstPoraki.Text = "MORA DA VNESETE PATEKA ZA EKSPORTOT!!!"
            Exit Sub
        End If

        Try
            Dim cmd As New SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ExportNalogNLB"
                .Parameters.Add(New SqlParameter("@Sifra_Ban_Nal", txtBanka.Text.Trim))
                .Parameters.Add(New SqlParameter("@Dat_Pec_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Dat_Pec_Do", txtDatumDo.Value))
            End With
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(Nalozi)
            If Nalozi.Rows.Count = 0 Then
                TekstPoraki.Text = "Nema nalozi za eksport."
                Exit Sub
            End If

            If Not Directory.Exists(Pateka) Then Directory.CreateDirectory(Pateka)
            Dim ImeFajl As String = Path.Combine(Pateka, "NLB" & Today.ToString("yyyyMMdd") & ".txt")
            Using wtr As New StreamWriter(ImeFajl, False)
                For Each Red As DataRow In Nalozi.Rows
                    Dim Linija As String = ""
                    For Each Pole As Object In Red.ItemArray
                        Linija &= Konv.ObjVoStr(Pole)
                    Next
                    wtr.WriteLine(Linija)
                Next
            End Using
            TekstPoraki.Text = Nalozi.Rows.Count.ToString & " -> " & ImeFajl
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

End Class
