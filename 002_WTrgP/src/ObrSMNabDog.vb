' A form that runs the stored procedure sp_sm_obrnabdog and reports its outcome in the TekstPoraki
' box. DrugoLoad can lock the org unit box to a fixed value, and the Validated handler keeps that
' value in place. IzvrsiObrabotka reads the procedure's return value and passes it to KaziUspeh or
' KaziGreska, which set the message text and background colour.
Imports System.Data.SqlClient

Partial Public Class ObrSMNabDog

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Dokr100PoSmetki As String = TekParam.ZemiStr("Dokr_100_Po_Smetki")


    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 10, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        SetFontSizeTxtLbl(10, 9)

        NovGroup(grboxOsn)

        ZavrsiGroup(550)
    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.Width += 200

        ' When a restriction value is set, the org unit is filled in and made read-only, so the
        ' user cannot pick another unit.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            txtOrgEd.ReadOnly = True
        End If

        TekstPoraki.Height = 60
        TekstPoraki.Width = 560
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 12)

        DefKontrola(True)
    End Sub

    Private Sub DefKontrola(ByVal wGore As Boolean)
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    Protected Overrides Function DaliMozePak() As Boolean

        Return False

    End Function
    Private Overloads Sub KaziGreska(ByVal wTekstGreska As String)

        ' Text is appended, not replaced, so messages from repeated runs pile up, while the colour
        ' shows only the latest result.
        TekstPoraki.Text += ControlChars.CrLf + wTekstGreska
        TekstPoraki.BackColor = System.Drawing.Color.Red

    End Sub
    Private Overloads Sub KaziUspeh(ByVal wTekstUspeh As String)

        TekstPoraki.Text += ControlChars.CrLf + wTekstUspeh
        TekstPoraki.BackColor = System.Drawing.Color.YellowGreen

    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Dim MyCommand As New SqlCommand
        Try
            With MyCommand
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure

                ' This replaces the 500 set above, so the timeout actually used is
                ' TekOpc.TimeOutOgromen.
                .CommandTimeout = TekOpc.TimeOutOgromen

                .CommandText = "sp_sm_obrnabdog"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))

                ' The procedure's RETURN value is read here: 0 counts as success and any other
                ' value as failure.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Me.KaziUspeh(resTek.GetStrRob("uspesno"))
                Else
                    Me.KaziGreska(resTek.GetStrRob("neuspesno"))
                End If

            End With
        Catch ex As Exception
            ' Errors such as a lost connection or a timeout are shown as red message text instead
            ' of being thrown.
            KaziGreska(ex.Message)
        End Try

        ' Focus moves to cmdKraj after both success and failure.
        Me.ActiveControl = Me.cmdKraj
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' If the trimmed text differs from the locked value, the value is put back and the unit
        ' name label is refreshed to match.
        If Zemi.OgraniciSamoNaOrgedVns <> "" AndAlso txtOrgEd.Text.Trim <> Zemi.OgraniciSamoNaOrgedVns Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            lblImeOrgEd.Text = BazaOrgEd.ImeDaj(txtOrgEd.Text)
        End If
    End Sub
End Class
