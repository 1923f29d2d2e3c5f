' Shows and edits a BazaPodOperac object identified by two codes, an operation and a
' sub-operation, plus a name. The controls write to the object in their Validated handlers. The
' DodeliOdObj handler copies back only the name. OdPocetok resets the object, refreshes the name
' and then empties both code boxes. Pressing F12 in the sub-operation box opens a picker dialog,
' puts the first word of the choice into the box and sends Enter.
Partial Public Class MaskPodOperac
    Private WithEvents MojPodOperac As BazaPodOperac

    Sub New(ByVal LokObj As BazaPodOperac, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojPodOperac = LokObj
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-gr", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPoleOpis("operacija", 6, lblOperac, txtOperac, lblImePodOperac, 30)
        DodPole("podoperacija", 6, lblPodOperac, txtPodOperac)
        DodPole("Ime", 30, lblIme, txtIme)
        NadoluTek(1)
        ZavrsiGroup(624)
        txtOperac.DelOdKluc = True
        txtPodOperac.DelOdKluc = True
    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOperac
    End Sub
    Protected Overrides Sub OdPocetok()
        With MojPodOperac
            .Odnovo()
            MojPodOperac_DodeliOdObj()
            If txtOperac.Visible And txtOperac.Enabled Then
                Me.ActiveControl = txtOperac
            End If
            ' The code boxes are cleared explicitly because MojPodOperac_DodeliOdObj fills only
            ' the name, so codes from the previous entry would otherwise stay on screen.
            txtPodOperac.Text = ""
            txtOperac.Text = ""
        End With
    End Sub
    Private Sub MojPodOperac_DodeliOdObj() Handles MojPodOperac.DodeliOdObj
        With MojPodOperac
            txtIme.Text = .ImePodOper
        End With
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 350
    End Function
    Protected Overrides Sub CistPregled()
        IzvMater.PreglPodOperac("G")
    End Sub
    Private Sub txtOperac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOperac.Validated
        MojPodOperac.Sif_Oper = txtOperac.Text.Trim
    End Sub
    Private Sub txtPodOperac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodOperac.Validated
        ' Only text that Konv.ObjVoInt turns into a non-zero number is stored. Anything giving 0
        ' empties the box and leaves Sif_PodOper as it was.
        If Konv.ObjVoInt(txtPodOperac.Text) <> 0 Then
            MojPodOperac.Sif_PodOper = txtPodOperac.Text.Trim
        Else
            txtPodOperac.Text = ""
        End If
    End Sub

    Private Sub txtPodOperac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPodOperac.KeyDown
        Dim I As Integer
        Dim Probna As String
        If e.KeyCode = Keys.F12 Then
            ' The picker gets the current operation text, so it is opened in the context of the
            ' operation typed so far.
            Dim frmMat As New frmMatic("PodOperac", txtOperac.Text, "S")
            frmMat.ShowDialog()
            Probna = frmMat.Odbrano
            frmMat.Dispose()
            If Probna <> "" Then
                ' Keeps the text before the first space, so "12 abc" becomes "12". A leading space
                ' gives index 0, so nothing is cut and Trim alone applies.
                I = Probna.IndexOf(" ")
                If I > 0 Then
                    Probna = Probna.Substring(0, I)
                End If
                txtPodOperac.Text = Probna.Trim
                ' Queues an Enter keystroke, so the form handles the picked code as if the user
                ' had pressed Enter in the box.
                SendKeys.Send(Chr(13))
            End If
        End If
    End Sub


    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' The name is stored exactly as typed, without trimming.
        MojPodOperac.ImePodOper = txtIme.Text
    End Sub

End Class
