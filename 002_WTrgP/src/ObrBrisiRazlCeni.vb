' Finds price-difference rows (RazlCeni) for one org unit and date range and deletes them once the
' user confirms. The stored procedure sp_DupliRazlCeni takes the range and the unit and returns a
' count in @VkZaBrisenje. The DELETE then selects RDokID values from the global temporary table
' ##TmpRazlCeni. The same command object and connection cn are reused for the procedure, the
' DELETE and the DROP. The temporary table is dropped after both answers, and the drop is tried
' again when any step fails.
Imports System.Data.SqlClient
Public Class ObrBrisiRazlCeni
    Inherits ObrOpst

    Dim GreskaProv As New ErrorProvider

    Private lblOE As New Label, lblImeOE As New Label
    Private txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)

    Private lblDatOd As New Label, lblDatDo As New Label

    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox

    Private iGreska As Integer

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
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

                OpstiPodatociForma("meni-rasknkasa", 380, fontTekNum, 9, 880)

                SetirajParamForma(TipoviMaski.Gusta)
                NovContainer(pnlLev)

                NovBezGroup()

                NadoluTekMe(0.1)

                DodPoleOpisMe("p-OE", 3, lblOE, Me.txtSifOE, lblImeOE, 20)

                DodPoleMe("m-datdok", 8, Me.lblDatOd, txtDatOd)
                ' The to-date box is placed to the right of the from-date on the same row and
                ' reuses lblDatOd; no separate label is added for it.
                DodPoleMeDesnoTxt(1, 8, lblDatOd, Me.txtDatDo)
                ZavrsiNovBezGroup()

                DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(fontTekNum, 10)
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' When the run ends, focus moves to cmdKraj instead of back to the inputs.
        BrisiRazl()
        Me.ActiveControl = cmdKraj
    End Sub

    Private Sub BrisiRazl()
        Dim sParKomanda As New SqlCommand
        Dim iBroj As Integer

        ' Only the org unit is checked for blank; the two date values go to the procedure as they
        ' are.
        If txtSifOE.Text = "" Then
            MsgBox("VNESI Org. edinica")
            Exit Sub
        End If
        Try
            With sParKomanda
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DupliRazlCeni"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                ' The unit code is passed as text here, without the Konv.ObjVoInt conversion used
                ' in the neighbouring forms.
                .Parameters.Add(New SqlParameter("@Sifra_OEZa", txtSifOE.Text))
                .Parameters.Add(New SqlParameter("@VkZaBrisenje", SqlDbType.Int))
                .Parameters("@VkZaBrisenje").Direction = ParameterDirection.Output
                ' The output value starts at 0 before the call.
                .Parameters("@VkZaBrisenje").Value = 0
                .ExecuteNonQuery()
            End With
            iBroj = Konv.ObjVoInt(sParKomanda.Parameters("@VkZaBrisenje").Value)

            ' The count is shown in the confirmation; for example, 7 found rows gives "Najdeni se
            ' 7 zapisi". The DELETE runs only when the confirmation returns True.
            If Msg.Norrelor("dali-brisi", "Najdeni se " & iBroj.ToString & " zapisi", DaNe.Da) = True Then
                With sParKomanda
                    .CommandType = CommandType.Text
                    .CommandText = "DELETE FROM RazlCeni WHERE RDokID IN (SELECT RDokID FROM ##TmpRazlCeni)"
                    .ExecuteNonQuery()
                End With

            End If
            ' The temporary table is dropped whether or not the user confirmed deletion.
            With sParKomanda
                .CommandType = CommandType.Text
                .CommandText = "DROP TABLE ##TmpRazlCeni"
                .ExecuteNonQuery()
            End With
            ' Success replaces the message text and resets the background that an earlier failure
            ' turned red.
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
            TekstPoraki.ResetBackColor()

        Catch ex As Exception
            ' A failure appends to the existing message text instead of replacing it, so messages
            ' from repeated failures pile up.
            TekstPoraki.Text = TekstPoraki.Text & vbCrLf & ex.Message & vbCrLf & resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = Color.Red
            Try
                With sParKomanda
                    .Connection = cn
                    .CommandType = CommandType.Text
                    .CommandText = "DROP TABLE ##TmpRazlCeni"
                    .ExecuteNonQuery()
                End With
            Catch
            End Try
        End Try
    End Sub

End Class
