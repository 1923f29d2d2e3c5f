''' <summary>
''' Form that gathers a document date range, a partner code, an object and a document number range,
''' then runs one of two reports through IzvFin. The KojIzv property switches modes: "NAPL" calls
''' PreglNaplata and leaves out the object list and number range, while any other value calls
''' ProdVrat. NacrtajEkran reads sKojIzv, so its value at that moment decides which fields are
''' placed. When the partner code is validated, that partner's objects are loaded into lstObj for
''' the object filter.
''' </summary>
Public Class PodgProdVrat
    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Trimmed partner code whose objects were last loaded; txtSifraOd_Validated compares against
    ''' it so the object list is rebuilt only when the code really changes.
    ''' </summary>
    Dim bBeseKom As String
    Dim sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ' In "NAPL" mode the report title is empty.
        If sKojIzv = "NAPL" Then
            Return ""
        Else
            Return "PRODADENO/VRATENO PO DOKUMENTI"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ' The object list and the number range are placed only outside "NAPL" mode, so in that
        ' mode IzvrsiPrikaz never reads them.
        If sKojIzv <> "NAPL" Then
            DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
            NadoluTekMe(0.5)
            DodPoleMe("broj", 6, lblBrOd, txtBrOd)
            DodPoleMeDesnoTxt(1, 6, lblBrOd, txtBrDo)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)
        lblImeSifraOd.Left = lblSifra.Left
        lstObj.Height = 370
        lstObj.Visible = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sDatumOd, sDatumDo, sSifraObj As String
        sDatumOd = ""
        sDatumDo = ""
        sSifraObj = ""
        ' An empty selection or "0" both mean no object filter and leave sSifraObj empty, so "0"
        ' is never sent as an object code.
        If Not lstObj.SelektiranaSifra = "" AndAlso lstObj.SelektiranaSifra <> "0" Then sSifraObj = lstObj.SelektiranaSifra
        ' With chSite checked, both dates stay empty and the report gets no date bounds.
        If chSite.Checked = False Then
            sDatumOd = Convert.ToString(txtOd.Value)
            sDatumDo = Convert.ToString(txtDo.Value)
        End If
        If sKojIzv = "NAPL" Then
            IzvFin.PreglNaplata(KadeIzv, txtSifraOd.Text, sDatumOd, sDatumDo)
        Else
            IzvFin.ProdVrat(KadeIzv, sDatumOd, sDatumDo, txtSifraOd.Text.Trim, sSifraObj, txtBrOd.Text.Trim, txtBrDo.Text.Trim)
        End If
    End Sub

    Private Sub txtSifraOd_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.TextChanged
        txtSifraOd.Text = Trim(txtSifraOd.Text)
    End Sub

    Private Sub txtSifraDo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSifraDo.Validating
        txtSifraDo.Text = Trim(txtSifraDo.Text)
    End Sub

    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        Dim sSifKomInt As String
        sSifKomInt = txtSifraOd.Text.Trim
        ' The list is cleared and reloaded only outside "NAPL" and only when the trimmed code
        ' differs from bBeseKom. A blank code is still stored, which leaves the list empty.
        If sKojIzv <> "NAPL" AndAlso bBeseKom <> sSifKomInt Then
            lstObj.BrisiCelaLista()
            bBeseKom = sSifKomInt
            If sSifKomInt <> "" Then
                ' The same code is copied into txtSifraDo before the partner's objects are loaded
                ' into lstObj.
                txtSifraDo.Text = sSifKomInt
                UnvKomObj.KomObjZemi(sSifKomInt, lstObj)
                bBeseKom = txtSifraOd.Text.Trim
            End If
        End If
        ' If no objects were loaded, focus skips the empty list and moves to the first document
        ' number.
        If sKojIzv <> "NAPL" AndAlso lstObj.Items.Count < 1 Then txtBrOd.Focus()
    End Sub

    Public Property KojIzv As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        Dim sArrm() As String
        ' ReDim(10) gives eleven slots, 0 to 10. Slot 0 stays empty, 1 to 7 hold "a-" keys and 8
        ' to 10 hold "h-" keys.
        ReDim sArrm(10)
        sArrm(0) = ""
        sArrm(1) = "a-pregorg"
        sArrm(2) = "a-pregart"
        sArrm(3) = "a-kartart"
        sArrm(4) = "a-pregtipdok"
        sArrm(5) = "a-analmatdok"
        sArrm(6) = "a-ispfakt"
        sArrm(7) = "a-kalk"

        sArrm(8) = "h-F8p"
        sArrm(9) = "h-F11"
        sArrm(10) = "h-F12"
        Return sArrm
    End Function
End Class
