' Collects an organizational unit code, a section ID, an X value, from–to ranges for Y, Z and
' (only when TekParam.Whm_4Dimenzija is True) W, and two one-character flags, and passes them to
' stored procedure sp_WHM_GenerLokacPoSolsalix. IzvrsiObrabotka runs the checks in a fixed order:
' all required fields are filled, then the section is confirmed for the unit through
' sp_PodigniWhmSekciiZaOrged, then no range starts above its end. Both database calls use the
' inherited connection cn, and their errors are appended to TekstPoraki instead of being thrown.
' Afterwards the range fields are cleared while the unit and section stay filled.
Option Strict On
Imports System.Data.SqlClient
Partial Public Class ObrGenerLokPoSolsalix
    Inherits ObrOpst

    ''' <summary>
    ''' Shared by txtOrgEd through its constructor; its ContainerControl is only set once
    ''' NacrtajEkran runs.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)

        lblID = New Label
        txtID = New OpstTextBox

        lblLokX = New Label
        txtLokX = New OpstTextBox

        lblLokY = New Label
        txtLokY = New NumTextBox

        lblLokY_Do = New Label
        txtLokY_Do = New NumTextBox

        lblLokZ = New Label
        txtLokZ = New NumTextBox

        lblLokZ_Do = New Label
        txtLokZ_Do = New NumTextBox

        lblLokW = New Label
        txtLokW = New NumTextBox

        lblLokW_Do = New Label
        txtLokW_Do = New NumTextBox

        lblDaNe = New Label

        lblLokac_DaliPovekeArt = New Label
        txtlokac_DaliPovekeArt = New StrTextBox(1, "ND", False, Nothing)

        lblLokac_DaliPovekeLot = New Label
        txtLokac_DaliPovekeLot = New StrTextBox(1, "ND", False, Nothing)

        InitializeComponent()

    End Sub

#Region "Override Functions"

    Protected Overrides Function ImeObrabotka() As String

        Return ""

    End Function

    Protected Overrides Function ImaDodOpc() As Boolean

        Return True

    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Always True, so comparing TekParam.Whm_4Dimenzija with it draws the W row only when that
        ' setting is True. This matches the height change in DrugoLoad and the W check in
        ' ProveriPomaloPogolemo.
        Dim DaliE4DimenzijaZal As Boolean = True
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promcena", 650, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("sekcija", 10, lblID, txtID)
        txtID.FontLatinSet()
        DodPoleMe("x-koord", 5, lblLokX, txtLokX)
        txtLokX.FontLatinSet()
        NadoluTekMe(1.0)
        DodPoleMe("y-koord", 5, lblLokY, txtLokY)
        ' The end-of-range box goes on the same row as the start box and reuses lblLokY instead of
        ' getting its own label.
        DodPoleMeDesnoTxt(1, 5, lblLokY, txtLokY_Do)

        NadoluTekMe(1.0)
        DodPoleMe("z-koord", 5, lblLokZ, txtLokZ)
        DodPoleMeDesnoTxt(1, 5, lblLokZ, txtLokZ_Do)

        If TekParam.Whm_4Dimenzija = DaliE4DimenzijaZal Then
            NadoluTekMe(1.0)
            DodPoleMe("w-koord", 5, lblLokW, txtLokW)
            DodPoleMeDesnoTxt(1, 5, lblLokW, txtLokW_Do)
        End If

        DodPoleMe("m-lokacpovart", 2, lblLokac_DaliPovekeArt, txtlokac_DaliPovekeArt, lblDaNe, "m-dod-dane")

        DodPoleMe("m-lokacpovlot", 2, lblLokac_DaliPovekeLot, txtLokac_DaliPovekeLot, lblDaNe, "m-dod-dane")

        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)
        DefContainer()
  End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        ' The section text is capped at 15 characters and X at 4.
        txtID.MaxLength = 15

        txtLokX.MaxLength = 4

        ' The extra 50 pixels make room for the W row drawn in NacrtajEkran, and the message area
        ' gives up the same height so the total layout stays balanced.
        If TekParam.Whm_4Dimenzija = True Then
            Me.Height = Me.Height + 50
            TekstPoraki.Height = TekstPoraki.Height - 50
        End If


    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 600

    End Function

    Protected Overrides Sub IzvrsiObrabotka()


        Dim ProvBlank As Boolean = ProveriBlanko()
        If Not ProvBlank Then
            Msg.Por("VnSitePolinja")
          Else

            ' Reached only when every required field is filled, so the section lookup never runs
            ' with an empty unit or section.
            Dim ProvOrg As Boolean = ProveriOrgEdSolsalix()
            If Not ProvOrg Then
                Msg.Por("NemaOrgSolsalix")
            Else
                Dim KojaLokacija As String = ""
                Dim ProvPomPogolemo As Boolean = ProveriPomaloPogolemo(KojaLokacija)
      ' ProveriPomaloPogolemo reports only the last axis that failed, so the message and focus go
      ' to that axis's end box. Any value other than "y" or "z" is handled as W.
      If Not ProvPomPogolemo Then
                    If KojaLokacija = "y" Then
                        Msg.Por("Y1pomY2")
                        txtLokY_Do.Focus()
                    ElseIf KojaLokacija = "z" Then
                        Msg.Por("Z1pomZ2")
                        txtLokZ_Do.Focus()
                    Else
                        Msg.Por("W1pomW2")
                        txtLokW_Do.Focus()
                    End If

      Else
                    Dim SpravenProcSqlCmd As New SqlCommand 'snimen proc
                    Try
                        With SpravenProcSqlCmd
                            .Connection = cn
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_WHM_GenerLokacPoSolsalix"

                            .Parameters.Clear()

                            .Parameters.Add(New SqlParameter("@Sifra_oe", Konv.ObjVoInt(txtOrgEd.Text)))
                            .Parameters.Add(New SqlParameter("@Solsalix_ID", txtID.Text.Trim))
                            .Parameters.Add(New SqlParameter("@Lokac_X", txtLokX.Text.Trim))
                            .Parameters.Add(New SqlParameter("@Poc_Y", Konv.ObjVoInt(txtLokY.Text)))
                            .Parameters.Add(New SqlParameter("@Poc_Z", Konv.ObjVoInt(txtLokZ.Text)))
                            ' The W values are sent on every call, even when the four-dimension
                            ' setting is off and the W boxes were never shown.
                            .Parameters.Add(New SqlParameter("@Poc_W", Konv.ObjVoInt(txtLokW.Text)))
                            .Parameters.Add(New SqlParameter("@Kr_Y", Konv.ObjVoInt(txtLokY_Do.Text)))
                            .Parameters.Add(New SqlParameter("@Kr_Z", Konv.ObjVoInt(txtLokZ_Do.Text)))
                            .Parameters.Add(New SqlParameter("@Kr_W", Konv.ObjVoInt(txtLokW_Do.Text)))
                            .Parameters.Add(New SqlParameter("@Lokac_DaliPovekeArt", txtlokac_DaliPovekeArt.Text))
                            .Parameters.Add(New SqlParameter("@Lokac_DaliPovekeLot", txtLokac_DaliPovekeLot.Text))


                            .ExecuteNonQuery()

                        End With

                    Catch ex As Exception
                        ' A failure is only shown in TekstPoraki, and execution still falls
                        ' through to BlanPolinja.
                        TekstPoraki.Text &= ex.Message
                    End Try

                    ' Clears the coordinate fields but keeps the unit, the section and both flags,
                    ' so several ranges can be generated for the same section one after another.
                    Call BlanPolinja()

      End If
  End If
 End If

    End Sub

 Protected Overrides Sub NaknPoPotv()

        ' After confirmation, focus returns to X, the first field that BlanPolinja clears.
        Me.ActiveControl = txtLokX
    End Sub

#End Region

#Region "Db Function"

    ''' <summary>
    ''' True only when the procedure returns a section for this unit whose trimmed Solsalix_ID equals
    ''' the trimmed section text. Any error gives False and appends its message to TekstPoraki.
    ''' </summary>
    Private Function ProveriOrgEdSolsalix() As Boolean

        Dim PostSite As Boolean = False
        Dim Solsalix_ID As String = ""

        Dim SqlCmd As New SqlClient.SqlCommand
        Dim SqlDr As SqlClient.SqlDataReader

        Try

            With SqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniWhmSekciiZaOrged"

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(txtOrgEd.Text)))


            End With


            SqlDr = SqlCmd.ExecuteReader

            While SqlDr.Read


                ' The stored value is trimmed and compared with the trimmed section text, which
                ' txtID_Validated has already upper-cased when focus left that box.
                Solsalix_ID = Konv.ObjVoStr(SqlDr("Solsalix_ID")).Trim

                If Solsalix_ID = txtID.Text.Trim Then
                    PostSite = True
                    Exit While
                End If

            End While

            SqlDr.Close()

        Catch ex As Exception
            ' If ExecuteReader itself throws, SqlDr was never assigned, hence the check for
            ' Nothing before closing it.
            If SqlDr IsNot Nothing Then SqlDr.Close()
            PostSite = False
            TekstPoraki.Text &= ex.Message
        End Try


        Return PostSite
    End Function

#End Region

#Region "PomocniF-ii"

    Private Function ProveriBlanko() As Boolean

        Dim VnesSite As Boolean = False

        ' Each empty branch stops the chain at the first blank field, so VnesSite becomes True
        ' only when all seven fields are non-empty. The W boxes and both flags are not required,
        ' and text made only of spaces counts as filled.
        If txtOrgEd.Text = "" Then
        ElseIf txtID.Text = "" Then
        ElseIf txtLokX.Text = "" Then
        ElseIf txtLokY.Text = "" Then
        ElseIf txtLokY_Do.Text = "" Then
        ElseIf txtLokZ.Text = "" Then
        ElseIf txtLokZ_Do.Text = "" Then
        Else
            VnesSite = True
        End If

        Return VnesSite

    End Function

    Private Function ProveriPomaloPogolemo(ByRef KoePole As String) As Boolean

        Dim DaliE4DimenzijaZal As Boolean = True
        Dim PostPogolemo As Boolean = True
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim Z1 As Integer
        Dim Z2 As Integer
        Dim W1 As Integer
        Dim W2 As Integer

        Y1 = Konv.ObjVoInt(txtLokY.Text)
        Y2 = Konv.ObjVoInt(txtLokY_Do.Text)

        Z1 = Konv.ObjVoInt(txtLokZ.Text)
        Z2 = Konv.ObjVoInt(txtLokZ_Do.Text)

        W1 = Konv.ObjVoInt(txtLokW.Text)
        W2 = Konv.ObjVoInt(txtLokW_Do.Text)



        ' The checks do not short-circuit, so a later failure overwrites KoePole. For example,
        ' with Y 5 to 3 and Z 4 to 2, both checks fail and KoePole ends as "z". Equal start and
        ' end values pass.
        If Y1 > Y2 Then
            PostPogolemo = False
            KoePole = "y"
        End If

        If Z1 > Z2 Then
            PostPogolemo = False
            KoePole = "z"
        End If


        ' W is compared only when the W row is shown, so values left in hidden W boxes cannot
        ' block the generation.
        If TekParam.Whm_4Dimenzija = DaliE4DimenzijaZal Then
            If W1 > W2 Then
                PostPogolemo = False
                KoePole = "w"
            End If
        End If

        Return PostPogolemo

    End Function

    Private Sub BlanPolinja()
        txtLokX.Text = ""
        txtLokY.Text = ""

        txtLokY_Do.Text = ""
        txtLokZ.Text = ""

        txtLokZ_Do.Text = ""
        txtLokW.Text = ""
        txtLokW_Do.Text = ""

    End Sub

#End Region

#Region "Events"

    Private Sub txtID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtID.Validated

        ' Upper-casing here means the trimmed comparison in ProveriOrgEdSolsalix and the
        ' @Solsalix_ID parameter both see the upper-case form.
        txtID.Text = txtID.Text.ToUpper

    End Sub

#End Region

End Class
