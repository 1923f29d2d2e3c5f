''' <summary>
''' A data-entry form for one BazaKatSpecTipMat record. The constructor binds the record, and a Kluc
''' key control tied to the navigation buttons, to the form. NacrtajEkran lays out the fields. The
''' record's DodeliOdObj event copies its values into the text boxes, and each Validated handler
''' writes one box back. OdPocetok resets the record and refreshes the screen.
''' </summary>
Public Class MaskKatSpecTipMat
    ''' <summary>
    ''' WithEvents is what lets the Handles clause on MoiTipMat_DodeliOdObj receive the record's
    ''' event.
    ''' </summary>
    Private WithEvents MoiTipMat As BazaKatSpecTipMat

    Public Sub New(ByVal LokObj As BazaKatSpecTipMat, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MoiTipMat = LokObj
        ' Runs after InitializeComponent and replaces whatever txtSifra it created. The key is
        ' bound to MoiTipMat and to the first, previous, next and last buttons.
        Me.txtSifra = New Kluc("KatSpecTipMat", 4, MoiTipMat, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(Me.grboxOsn)
        DodPole("Sifra", 5, Me.lblSifra, Me.txtSifra)
        DodPole("Ime", 30, Me.lblIme, Me.txtIme)
        DodPoleOpis("m-param1", 5, Me.lblParam1, Me.txtParam1, Me.lblOpisParam1, 15)
        DodPoleOpis("m-param2", 5, Me.lblParam2, Me.txtParam2, Me.lblOpisParam2, 15)
        ' When PakNarSys is "D", these lines overwrite the description labels that DodPoleOpis
        ' just set, adding a kgr unit.
        If TekParam.PakNarSys = "D" Then
            Me.lblOpisParam1.Text = resTek.GetStrRob("kutija") & " (kgr)"
            Me.lblOpisParam2.Text = resTek.GetStrRob("stiropor") & " (kgr)"
        End If
        DodPole("m-aktiven", 2, Me.lblAkt, Me.txtAkt)
        DodPole("povratna", 2, Me.lblPovr, Me.txtPovr)
        DodPole("m-tip", 2, Me.lblTip, Me.txtTip, Me.lblOpTip, "op-vid-mat")
        NadoluTek()
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiTipMat.Odnovo()
        MoiTipMat_DodeliOdObj()
        ' Focus goes to the key box only when it can take it.
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If
    End Sub

    ''' <summary>
    ''' Called both by the record's event and directly from OdPocetok. The decimal parameters pass
    ''' through Konv.ObjVoStr for display.
    ''' </summary>
    Private Sub MoiTipMat_DodeliOdObj() Handles MoiTipMat.DodeliOdObj
        With MoiTipMat
            Me.txtSifra.Text = CStr(.Sifra)
            Me.txtIme.Text = .Ime.Trim
            Me.txtAkt.Text = .Aktiven
            Me.txtPovr.Text = .Povratna
            Me.txtTip.Text = .Tip
            Me.txtParam1.Text = Konv.ObjVoStr(.Param1)
            Me.txtParam2.Text = Konv.ObjVoStr(.Param2)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiTipMat.Ime = txtIme.Text.Trim
    End Sub

    Private Sub txtAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAkt.Validated
        MoiTipMat.Aktiven = txtAkt.Text
    End Sub

    Private Sub txtPovr_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPovr.Validated
        MoiTipMat.Povratna = txtPovr.Text
    End Sub

    Private Sub txtParam1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParam1.Validated
        ' Validated fires only once focus leaves the box, so a typed value reaches the record only
        ' then, converted by Konv.TxtVoDec.
        MoiTipMat.Param1 = Konv.TxtVoDec(txtParam1.Text)
    End Sub

    Private Sub txtParam2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParam2.Validated
        MoiTipMat.Param2 = Konv.TxtVoDec(txtParam2.Text)
    End Sub

    Private Sub txtTip_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip.Validated
        MoiTipMat.Tip = txtTip.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' RetVal(9) gives ten entries, indexes 0 to 9.
        Dim RetVal(9) As String
        RetVal(0) = " "
        RetVal(1) = "a-vid-mat-pak"
        RetVal(2) = "a-def-mat-pak"
        RetVal(3) = " "
        RetVal(4) = "a-proizv_spec_pak"
        RetVal(5) = "a-mes_evid_pak"
        RetVal(6) = "a-god_evid_pak"
        RetVal(7) = "h-F8p"
        RetVal(8) = "h-F11"
        RetVal(9) = "h-F12"
        Return RetVal
    End Function

End Class
