''' <summary>
''' Collects the parameters for the "NAGRADUVAWE - KOMERCIJALISTI" report and runs it. It gates the
''' report behind a login check when the form loads. DrugoLoad shows a login dialog through
''' PrijaviSe, which checks the credentials against a stored procedure in NajdiOperPoLogin. On
''' success, DrugoLoad fills the Patnici and GrOrg fields with the operator's codes and sets
''' MozePregled. IzvrsiPrikaz reads MozePregled and either calls IzvFin.NagrPatn with the month,
''' year and item flag, or repeats the refusal message containing wLogin.
''' </summary>
Public Class PodgNagrPatn
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblGodina As New Label
    Private WithEvents txtGodina As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As TugaSifra = New TugaSifra("Patnici", 3, lblImePat, Nothing, True)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblStavki As New Label
    Private chStavki As New OpstCheckBox
    ''' <summary>
    ''' Becomes True only when the login check in DrugoLoad succeeds; IzvrsiPrikaz refuses to run
    ''' the report while it is False.
    ''' </summary>
    Private MozePregled As Boolean = False
    ''' <summary>
    ''' Trimmed login name from the dialog, shown in the refusal messages; it stays empty if the
    ''' dialog was not validated.
    ''' </summary>
    Private wLogin As String
    Private wPass As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "NAGRADUVAWE - KOMERCIJALISTI"
    End Function
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' The order of these DodPole calls sets the top-to-bottom layout of the left panel.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("p-mes_god", 7, lblGodina, txtGodina)
        DodPoleMe("prazen", 15, lblStavki, chStavki)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim wOE As String
        Dim wGOE As String

        Me.ActiveControl = txtPat
        ' Starts unchecked, so IzvrsiPrikaz passes DaNe.Ne unless the user ticks it.
        chStavki.CheckState = CheckState.Unchecked

        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' The MM/yyyy format with an up-down spinner lets the user pick only a month and year; the
        ' day part is never read.
        txtGodina.Format = DateTimePickerFormat.Custom
        txtGodina.CustomFormat = "MM/yyyy"
        txtGodina.ShowUpDown = True
        ' The ByRef arguments receive the operator's OE and group codes only when the lookup
        ' succeeds, otherwise both stay Nothing.
        If PrijaviSe(wOE, wGOE) = True Then
            MozePregled = True
            txtPat.Text = wOE
            txtGOrgEd.Text = wGOE
            ' If the operator is tied to an OE or group, both code fields are locked so the report
            ' can only cover that operator's scope. When both codes are empty, the user may choose
            ' freely.
            If wOE <> "" OrElse wGOE <> "" Then
                Me.ActiveControl = txtGodina
                txtPat.Enabled = False
                txtGOrgEd.Enabled = False
            End If
        Else
            System.Windows.Forms.MessageBox.Show("Ne e dozvolen pregled za korisnikot " + wLogin)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog reports a validated user, the trimmed login and password
    ''' are both non-empty, and NajdiOperPoLogin finds the operator.
    ''' </summary>
    Private Function PrijaviSe(ByRef wSifra_OE As String, ByRef wSifra_GOe As String) As Boolean
        Dim frm As NorrelorOper
        frm = New NorrelorOper

        frm.ShowDialog()
        PrijaviSe = False

        If (frm.KorValidiran) Then
            wLogin = frm.LoginImeSega.Trim
            wPass = frm.PasswordSega.Trim
            If (wLogin <> "" AndAlso wPass <> "") Then

                PrijaviSe = NajdiOperPoLogin(wLogin, wPass, wSifra_OE, wSifra_GOe)
            End If
        End If
        ' The values needed are copied out before the dialog is disposed.
        frm.Dispose()

    End Function

    Private Shared Function NajdiOperPoLogin(ByVal wLogin As String, ByVal wPassword As String, ByRef wSifra_OE As String, ByRef wSifra_GOe As String) As Boolean
        Dim cmdOper As System.Data.SqlClient.SqlCommand
        Dim sProcOper As String
        Dim IntWork As Int32

        cmdOper = New System.Data.SqlClient.SqlCommand
        sProcOper = "sp_PodigniOperSoLozinka"

        With cmdOper
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = sProcOper
            .Connection = cn
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Login_Ime", wLogin))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Lozinka", wPassword))

            ' The output parameters are declared so the procedure can fill them, but @Ime_Oper and
            ' @MaxPopust are not read here.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oper", SqlDbType.SmallInt))
            .Parameters("@Sifra_Oper").Direction = ParameterDirection.Output
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ime_Oper", SqlDbType.Char, 40))
            .Parameters("@Ime_Oper").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", SqlDbType.SmallInt))
            .Parameters("@Sifra_OE").Direction = ParameterDirection.Output
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_GrOrg", SqlDbType.Char, 6))
            .Parameters("@Sif_GrOrg").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@MaxPopust", SqlDbType.Decimal))
            .Parameters("@MaxPopust").Direction = ParameterDirection.Output
            .Parameters("@MaxPopust").Scale = 2

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            ' ReturnValue direction captures the procedure's RETURN status, which decides success
            ' below.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                IntWork = Konv.ObjVoInt(cmdOper.Parameters("@Sifra_Oper").Value)

                If Not IntWork = 0 Then
                    wSifra_OE = Konv.ObjVoStr(cmdOper.Parameters("@Sifra_OE").Value).Trim
                    wSifra_GOe = Konv.ObjVoStr(cmdOper.Parameters("@Sif_GrOrg").Value).Trim
                    NajdiOperPoLogin = True
                Else
                    NajdiOperPoLogin = False
                End If
            Else
                NajdiOperPoLogin = False
            End If
        End With

    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtPat
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.5)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim stavki As DaNe
        ' Defaults to DaNe.Da and switches to DaNe.Ne when the checkbox is clear.
        stavki = DaNe.Da
        If Not chStavki.Checked Then
            stavki = DaNe.Ne
        End If
        If MozePregled = True Then
            ' Only the Year and Month of the picker's value are passed, so month 3 of year Y sends
            ' Y and 3.
            IzvFin.NagrPatn(KadeIzv, txtPat.Text, txtGodina.Value.Year, txtGodina.Value.Month, stavki, txtGOrgEd.Text)
        Else
            System.Windows.Forms.MessageBox.Show("Ne e dozvolen pregled za korisnikot " + wLogin)
        End If
    End Sub


End Class
