' Provides a form for one diary activity record: its code, client, current activity and next
' activity, each with a date, type and description. The form binds to a BazaDnevAkt object: the
' object's DodeliOdObj event fills the controls, and each control's Validated handler writes its
' value back. Two parameters, read once when the form is created, control behaviour.
' PromOpisDnevnik = "N" makes descriptions append-only. DozvPromDnevnik = "N" blocks stored
' records that another user added. TipDnevSifra = "S" switches both type fields from free text to
' a code with a description lookup.
Imports WTrgP.ModPrv

Partial Public Class MaskDnevAkt
    Inherits WTrgP.MaskOpst

    Private WithEvents MoiAkt As BazaDnevAkt

    Private WithEvents MoiTipAkt As BazaTipAktivnost

    Private sPoraka As String = ""

    ' 3886 --> 
    Private PromenaOpis As String = TekParam.ZemiStr("PromOpisDnevnik")
    ''' <summary>
    ''' Trimmed descriptions as last loaded from the object; cleared before every reload.
    ''' </summary>
    Private PrethOpis As String = ""
    Private PrethOpisSl As String = ""
    '<--- 3886
    Private DozvPromDnevnik As String = TekParam.ZemiStr("DozvPromDnevnik") '3891

    Public Sub New(ByVal LokObj As BazaDnevAkt, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        Me.InitializeComponent()

        MoiAkt = LokObj

        ' The key field is tied to the record object and the four navigation buttons, so moving
        ' between records goes through it.
        txtSifra = New Kluc("Dnevnik", 9, MoiAkt, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl() = Me

        OpstiPodatociForma("meni-kdr1", 625, TekProm.fontTekNum, 9)


        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn) '3891

        DodPole("Sifra", 7, lblSifra, txtSifra)
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        NadoluTekMe(0.01)
        ZavrsiGroup(624)


        '********************************** Akt

        NovGroup(grboxAkt, "p-tek_akt")


        DodPole("datum", 8, lblDatAkt, txtDatAkt)
        ' Both branches create the same label, but they wire different boxes, so the matching
        ' Validated handler must be chosen the same way.
        If TekParam.TipDnevSifra = "S" Then
            DodPoleOpis("m-tip", 5, lblTipAkt, txtSifTipAkt, lblImeAkt, 10)
        Else
            DodPole("m-tip", 4, lblTipAkt, txtTipAkt)
        End If
        DodPole("m-opis", 38, lblOpisAkt, txtOpisAkt)
        NadoluTekMe(3)
        ZavrsiGroup(624)


        '******************************** Slede aktivnost
        NovGroup(grboxSAkt, "p-sled_akt")


        DodPole("datum", 8, lblDatSAkt, txtDatSAkt)
        DodPoleDesnoTxt(1, 7, lblDatSAkt, chDog)

        If TekParam.TipDnevSifra = "S" Then
            DodPoleOpis("m-tip", 5, lblTipSAkt, txtSifTipSAkt, lblSImeAkt, 10)
        Else
            DodPole("m-tip", 4, lblTipSAkt, txtTipSAkt)
        End If
        DodPole("m-opis", 38, lblOpisSAkt, txtOpisSAkt)
        NadoluTekMe(3)


        ZavrsiGroup(624)   '5491 Dodadeno zbog pogolemk TekProm.fontTekNum 9
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra

        txtOpisAkt.Height = 105
        txtOpisSAkt.Height = 105
        txtOpisAkt.MaxLength = 1000
        txtOpisSAkt.MaxLength = 1000
        ' 5492
        txtOpisAkt.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        txtOpisSAkt.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        txtOpisAkt.TabStop = True
        txtOpisSAkt.TabStop = True


        chDog.TabStop = False
        chDog.Text = resTek.GetStrRob("m-dog") '3808


        ' The label is made as tall as the text box so it can show a multi-line previous
        ' description.
        If PromenaOpis = "N" Then
            lblOpisAkt.Height = txtOpisAkt.Height
            lblOpisSAkt.Height = txtOpisSAkt.Height

        End If
        PrethOpis = "" : PrethOpisSl = ""


    End Sub


    ''' <summary>
    ''' The labels are reset to their captions here because in append-only mode DodeliOdObj puts the
    ''' old descriptions into them.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        lblOpisAkt.Text = resTek.GetStrRob("m-opis")
        lblOpisSAkt.Text = resTek.GetStrRob("m-opis")


        MoiAkt.Odnovo()
        Call MoiAkt_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If


    End Sub
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Copies every object field to its control; the Validated handlers below do the reverse, one
    ''' field at a time.
    ''' </summary>
    Private Sub MoiAkt_DodeliOdObj() Handles MoiAkt.DodeliOdObj

        PrethOpis = "" : PrethOpisSl = "" ' 3886
        With MoiAkt

            txtSifra.Text = Convert.ToString(.Sifra)
            txtDatAkt.Value = ObjVoDate(.DatAkt)
            txtDatSAkt.Value = ObjVoDate(.DatSAkt)
            PrethOpis = ObjVoStr(.OpisAkt).Trim '3886
            PrethOpisSl = ObjVoStr(.OpisSAkt).Trim '3886

            ' In append-only mode the boxes start empty so anything typed is added to, not written
            ' over, the stored text.
            If PromenaOpis = "N" Then
                txtOpisAkt.Text = "" : txtOpisSAkt.Text = "" '3808
                lblOpisAkt.Text = PrethOpis ' 3886
                lblOpisSAkt.Text = PrethOpisSl ' 3886
            Else
                txtOpisAkt.Text = PrethOpis '3886
                txtOpisSAkt.Text = PrethOpisSl '3886

            End If

            If TekParam.TipDnevSifra.Trim = "S" Then '3886
                txtSifTipAkt.Text = ObjVoStr(.TipAkt) '3891
                txtSifTipSAkt.Text = ObjVoStr(.TipSAkt) '3891
            Else
                txtTipAkt.Text = ObjVoStr(.TipAkt) '3891
                txtTipSAkt.Text = ObjVoStr(.TipSAkt) '3891
            End If

            txtKomint.Text = ObjVoStr(.SifraKup)
            ' Only "D" counts as checked; any other stored value, including empty, leaves the box
            ' clear.
            If ObjVoStr(.ImaSlDat) = "D" Then
                chDog.Checked = True

            Else
                chDog.Checked = False

            End If
        End With
        '3891
        ' 5742 4440 5493 5490
        If MoiAkt.SostObj = SostDataObj.DefiniranOdBaza _
        AndAlso DozvPromDnevnik = "N" _
        AndAlso MoiAkt.DodadenOd <> ImeNaUserot.Trim Then
            ' The message is shown and the action cancelled before the user can edit, so another
            ' operator's entry stays unchanged.
            Por("pod-od-drug-oper")
            Ponisti_Akc(True)
            Exit Sub
        End If
    End Sub

    Private Sub txtDatAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatAkt.Validated
        MoiAkt.DatAkt = txtDatAkt.Value


    End Sub

    ''' <summary>
    ''' Worked example: activity date 10th and next date 15th give a checked box and a stored 15th.
    ''' A next date on or before the 10th clears the box and stores the server date instead.
    ''' </summary>
    Private Sub txtDatSAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatSAkt.Validated

        '5918
        If txtDatSAkt.Value > txtDatAkt.Value Then
            chDog.Checked = True
            MoiAkt.DatSAkt = txtDatSAkt.Value

        Else

            chDog.Checked = False
            MoiAkt.DatSAkt = DatumNaServerot(True)

        End If '<-- 5918

        ' Called directly so ImaSlDat follows the box state set just above, without waiting for
        ' the box's own validation.
        chDog_Validated(sender, e) '5918
    End Sub

    Private Sub chDog_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDog.Validated
        If chDog.Checked = True Then    '3808
            ' Flag stored as "D" when checked and as an empty string otherwise, matching the check
            ' done on load.
            MoiAkt.ImaSlDat = "D"
        Else
            MoiAkt.ImaSlDat = ""
        End If

    End Sub

    Private Sub txtTipAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipAkt.Validated
        ' Free-text types are kept in upper case both on screen and in the object.
        txtTipAkt.Text = txtTipAkt.Text.ToUpper '5926
        MoiAkt.TipAkt = txtTipAkt.Text.Trim '5926

    End Sub


    Private Sub txtSifTipAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifTipAkt.Validated
        MoiAkt.TipAkt = txtSifTipAkt.Text.Trim

    End Sub

    Private Sub txtSifTipSAktt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifTipSAkt.Validated
        MoiAkt.TipSAkt = txtSifTipSAkt.Text.Trim
    End Sub

    Private Sub txtTipSAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipSAkt.Validated
        '5918
        MoiAkt.TipSAkt = txtTipSAkt.Text.Trim
        '<--- 5918

    End Sub
    '3886 --->
    Private Sub txtOpisAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisAkt.Validated
        If PromenaOpis = "N" Then
            ' Worked example: stored "Called client" plus typed "  Sent offer " gives "Called
            ' client", a line break, then "Sent offer". With nothing stored, the outer Trim
            ' removes the leading line break, leaving "Sent offer".
            MoiAkt.OpisAkt = (lblOpisAkt.Text & vbCrLf & txtOpisAkt.Text.Trim).Trim
        Else
            MoiAkt.OpisAkt = txtOpisAkt.Text.Trim
        End If
    End Sub
    Private Sub txtOpisSAkt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisSAkt.Validated
        If PromenaOpis = "N" Then
            ' Same append rule as for the current activity description.
            MoiAkt.OpisSAkt = (lblOpisSAkt.Text & vbCrLf & txtOpisSAkt.Text.Trim).Trim
        Else
            MoiAkt.OpisSAkt = txtOpisSAkt.Text.Trim

        End If

    End Sub
    ' <--- 3886

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated

        MoiAkt.SifraKup = txtKomint.Text


    End Sub

    ''' <summary>
    ''' Two menu keys are returned for the form's left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {
                            "a-preg_dnev",
                           "a-kartkup"}

    End Function
    ''' <summary>
    ''' Looks up the typed type code with the existing-only option; Podigni returns success and the
    ''' name goes to lblImeAkt.
    ''' </summary>
    Private Function txtSifTipAkt_Izlez() As Boolean
        Dim Gr As Greski
        Dim IsprVred As Boolean = False


        IsprVred = MoiTipAkt.Podigni(txtSifTipAkt.Text, lblImeAkt.Text, PodigniOpcii.Postoecki, Gr)

        If Not IsprVred Then
        End If

        Return IsprVred
    End Function

End Class
