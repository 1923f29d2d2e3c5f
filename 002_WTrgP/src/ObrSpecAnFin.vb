Imports System.Data.SqlClient

''' <summary>
''' Forms a specification of the analytic financial documents of one type in a date range and
''' prints it through IzvFin.SpecAnFin (report crSpecAnFin, procedure sp_PredloziSpecAnFinDok).
''' sp_SpecAnFin gives the documents their specification number and returns it in
''' @Broj_SpecFin. With a number typed in, the existing specification is printed again.
''' </summary>
Public Class ObrSpecAnFin
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblSifDok, lblImeDok As New Label
    Private txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
    Private lblDatOd As New Label
    Private txtDatOd As New DatumTextBox
    Private lblDatDo As New Label
    Private txtDatDo As New DatumTextBox
    Private lblBrSpec As New Label
    Private txtBrSpec As New NumTextBox(True)
    Private lblKopii As New Label
    Private txtKopii As New NumTextBox(True)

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
        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)
        NadoluTekMe(0.5)
        DodPoleMe("broj", 8, lblBrSpec, txtBrSpec)
        DodPoleMe("p-br_kopii", 3, lblKopii, txtKopii)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        txtDatOd.Value = DatVre.PrvDatumGod(Today)
        txtKopii.Text = "1"
        Me.ActiveControl = txtSifDok
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    ''' <summary>
    ''' Without a number, the type is required and a new specification is formed; a result of 0
    ''' means no document was free to specify. The specification goes to the printer in the given
    ''' copies, or to the screen when the copies are 0.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim BrSpec As Integer = Konv.TxtVoInt(txtBrSpec.Text)
        Dim Kopii As Integer = Konv.TxtVoInt(txtKopii.Text)

        If BrSpec <= 0 Then
            If txtSifDok.Text.Trim = "" Then
                Msg.Por("VnTipDok")
                Exit Sub
            End If
            Try
                Dim cmd As New SqlCommand
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_SpecAnFin"
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text.Trim))
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", txtDatOd.Value))
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", txtDatDo.Value))
                    .Parameters.Add(New SqlParameter("@Broj_SpecFin", SqlDbType.Int))
                    .Parameters("@Broj_SpecFin").Direction = ParameterDirection.Output
                    .ExecuteNonQuery()
                    BrSpec = Konv.ObjVoInt(.Parameters("@Broj_SpecFin").Value)
                End With
            Catch ex As Exception
                TekstPoraki.Text = "Greska " & ex.Message
                Exit Sub
            End Try
            If BrSpec <= 0 Then
                TekstPoraki.Text = "Nema dokumenti za specifikacija."
                Exit Sub
            End If
        End If

        TekstPoraki.Text = resTek.GetStrRob("broj") & " " & BrSpec.ToString
        If Kopii > 0 Then
            IzvFin.SpecAnFin("P", BrSpec, Kopii)
        Else
            IzvFin.SpecAnFin("E", BrSpec, 1)
        End If
    End Sub

    ''' <summary>
    ''' The number is cleared, so the next run forms a new specification unless one is typed.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        txtBrSpec.Text = ""
        Me.ActiveControl = txtSifDok
    End Sub

End Class
