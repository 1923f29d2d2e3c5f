''' <summary>
''' A parameter form for a report listing production phases per work order. NacrtajEkran lays out
''' five input fields in pnlLev and leaves pnlDesen empty. When the user enters the work-order box
''' while it holds no number, a stored procedure filtered by the org-unit field fills a selection
''' dialog. The chosen number is then written back into that box. IzvrsiPrikaz passes the field
''' values to IzvMater.PreglRabNalPPFazi, and DrugoLoad and NaknPoPotv put focus on the org-unit
''' field so it is filled before the lookup uses it.
''' </summary>
Public Class PodgRabNalPPFazi
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA PROIZ. FAZI PO RABOTEN NALOG"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("m-oe", 3, lblOrged, txtOrged, lblImeOrged, 10)
        DodPoleMe("m-brnal", 6, lblBrRabNal, txtBrRabNal)
        DodPoleOpisMe("p-proces", 6, lblProc, txtProc, lblImeProc, 10)
        DodPoleOpisMe("p-faza", 6, lblFaza, txtFaza, lblImeFaza, 10)
        DodPoleOpisMe("p-art", 6, lblArt, txtArt, lblImeArt, 10)


        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Private Sub txtBrRabNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter
        ' The lookup opens only when the box is blank or converts to 0, so a number already typed
        ' is never replaced; "" or "0" opens the dialog, while "125" leaves the text as it is.
        If txtBrRabNal.Text.Trim = "" OrElse Konv.ObjVoInt(txtBrRabNal.Text) = 0 Then
            PrasajRabotenNalog()
        End If
    End Sub

    Private Sub PrasajRabotenNalog()
        Dim cmd As New SqlClient.SqlCommand
        Try

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglRabNalozi_Kratok"
                .Parameters.Clear()
                ' The org-unit text is the only filter and is passed untrimmed, so the list
                ' offered depends on txtOrged being filled first.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeRab", txtOrged.Text))
            End With


            Using frm As New frmSelektRabNalGen(cmd, "", "")
            frm.ShowDialog()
            Dim oe As String = frm.OdbranOE.Trim
            Dim br As String = frm.OdbranBroj.Trim
            Dim rabid As String = frm.OdbranRabNalId.Trim
            Dim sifprc As String = frm.OdbranSifProces.Trim
            frm.Close()
            ' An empty chosen number means nothing was picked, so the box keeps its previous text.
            If br = "" Then Return
            Me.txtBrRabNal.Text = br

            ' Queues an Enter keystroke so the new number is handled as if the user had confirmed
            ' it.
            SendKeys.Send(ChrW(13))
            End Using

        Catch ex As Exception
            ' Any failure in the command or the dialog only shows the message, and the box stays
            ' unchanged.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrged
        btnEkran.Checked = True


    End Sub

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.3)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrged
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim ProcZb = ""
        Dim ProcIm As String = ""

        ' Arguments follow the field order of the layout; every field except the phase is trimmed
        ' first.
        IzvMater.PreglRabNalPPFazi(KadeIzv, _
                                   txtOrged.Text.Trim, _
                                   txtBrRabNal.Text.Trim, _
                                   txtProc.Text.Trim, _
                                   txtFaza.Text, _
                                    txtArt.Text.Trim)

    End Sub


End Class
