''' <summary>
''' Collects filters (organizational group, subgroup, group, supplier, article range, margin group)
''' and two percentage limits, then runs the stored procedure sp_PromCena_SemaNaMarza with them.
''' NacrtajEkran lays out the fields in two panels. DrugoLoad and NaknPoPotv fill the limit boxes
''' from the MinZgol and MaksZgol fields. IzvrsiObrabotka refuses to run without a filter and sends
''' empty filters as NULL. If the procedure returns a non-NULL output value, IzvrsiObrabotka passes
''' it, with the same filters, to IzvMater.NesprovPromC.
''' </summary>
Public Class ObrPromCenaSemaMarza

    ''' <summary>
    ''' Read once per instance when the field initializers run. DrugoLoad replaces an empty value
    ''' with -7 or 7 and stores it back here, so NaknPoPotv later restores the same defaults.
    ''' </summary>
    Private MinZgol As String = TekParam.ZemiStr("MinZgol_ProdC")
    Private MaksZgol As String = TekParam.ZemiStr("MaxZgol_ProdC")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtGrpMarza = New TugaSifra("GrpMarza", 4, lblImeGrpMarza, GreskaProv, True)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)
        DodPoleOpisMe("Grupa", 3, lblSifGr, txtSifGr, lblImeGr, 20)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("m-dobavuvac", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("p-art_od", 6, lblSifArtOd, txtSifArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("m-semamarza", 3, lblGrpMarza, txtGrpMarza, lblImeGrpMarza, 10)
        NadoluTekMe(0.5)
        DodPoleMe("minzgol-prodC", 5, lblMinZgol, txtMinZgol)
        DodPoleMe("maxzgol-prodC", 5, lblMaxZgol, txtMaxZgol)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGOrgEd
        ' Fallback limits apply only when the stored parameter is an empty string. A stored value
        ' is copied to the box unchanged, without validation.
        If MinZgol = "" Then MinZgol = "-7"
        If MaksZgol = "" Then MaksZgol = "7"
        txtMinZgol.Text = MinZgol
        txtMaxZgol.Text = MaksZgol
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim cmdSem As SqlClient.SqlCommand, ImeDat As String

        ' txtGOrgEd is not part of this check, so an organizational group alone is not enough and
        ' the message still appears.
        If txtSifPodgr.Text = "" AndAlso txtSifGr.Text = "" AndAlso txtKto.Text = "" AndAlso txtGrpMarza.Text = "" _
        AndAlso txtSifArtOd.Text = "" AndAlso txtSifArtDo.Text = "" Then
            MessageBox.Show("Vnesete nekoj filter - izbrana opcija za promena na ceni na site artikli")
            Exit Sub
        End If

        cmdSem = New SqlClient.SqlCommand
        With cmdSem
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PromCena_SemaNaMarza"
            .Parameters.Clear()
            ' IIf evaluates both branches and returns Object, so an empty box becomes DBNull.Value
            ' and the procedure receives SQL NULL instead of an empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(txtGOrgEd.Text = "", DBNull.Value, txtGOrgEd.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(txtSifPodgr.Text = "", DBNull.Value, txtSifPodgr.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(txtSifGr.Text = "", DBNull.Value, txtSifGr.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(txtKto.Text = "", DBNull.Value, txtKto.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(txtSifArtOd.Text = "", DBNull.Value, txtSifArtOd.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(txtSifArtDo.Text = "", DBNull.Value, txtSifArtDo.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Marza", IIf(txtGrpMarza.Text = "", DBNull.Value, txtGrpMarza.Text)))
            ' Both limits go as raw text, never null-checked. txtMaxZgol feeds @MaxZgolProc and
            ' txtMinZgol feeds @MaxNamalProc.
            .Parameters.Add(New SqlClient.SqlParameter("@MaxZgolProc", txtMaxZgol.Text))
            .Parameters.Add(New SqlClient.SqlParameter("@MaxNamalProc", txtMinZgol.Text))
            ' This overload sets only the name and SqlDbType.DateTime. The value stays unset until
            ' the procedure writes it as the output.
            .Parameters.Add(New SqlClient.SqlParameter("@PocDatVreProbl", SqlDbType.DateTime))
            .Parameters.Item("@PocDatVreProbl").Direction = ParameterDirection.Output

            ' Runs on the shared modPrv.cn connection, which must already be open, because nothing
            ' here opens it.
            .ExecuteNonQuery()

            ' The follow-up runs only when the procedure writes a non-NULL value. Convert.ToString
            ' formats the DateTime with the current culture before it is passed on as ImeDat.
            If Not .Parameters("@PocDatVreProbl").Value Is DBNull.Value Then
                ImeDat = Convert.ToString(.Parameters("@PocDatVreProbl").Value)
                IzvMater.NesprovPromC("G", txtGOrgEd.Text, ImeDat, "", txtSifArtOd.Text, txtSifArtDo.Text, txtSifGr.Text, txtSifPodgr.Text, txtKto.Text, txtGrpMarza.Text)
            End If
        End With

        ' Set after every run that passed the filter check, whether or not the follow-up call
        ' happened.
        TekstPoraki.Text = "Postapkata zavrsi"
    End Sub

    ''' <summary>
    ''' Restores focus and the two limits to the values held in the fields, so edited limits do not
    ''' carry over. The filter boxes are left as they were.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
        txtMinZgol.Text = MinZgol
        txtMaxZgol.Text = MaksZgol
    End Sub

    ''' <summary>
    ''' The array begins with an empty string and contains this form's own key,
    ''' a-grppromcenasemamarza, among the other entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return (New String() {"", _
            "a-cengrorg1", _
           "a-grppromcenasemamarza", _
           "a-gotovsurovorg", _
           "a-sostav", _
           "a-gsostav", _
           "a-raskn-norm", _
           "a-raskn-norm-prom", _
           "a-raskn-promet", _
           "-", _
           "a-ceni_po_grorged", _
           "a-pr_sostav", _
           "a-art_beznorm", _
           "a-pregl_norm_gorged", _
           "a-nerask_stavki", _
           "-", _
           "a-kontr_art_kaf"})

    End Function

End Class
