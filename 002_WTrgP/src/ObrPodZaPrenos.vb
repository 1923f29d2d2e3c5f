Imports System.Data.SqlClient

''' <summary>
''' Prepares the data for transfer (podatoci za prenos) to the registers of one unit, for every
''' article at once, and has the register service pick it up. It is the whole-unit form of
''' ObrPromCena.SmeniCenaVoAPT5, which does the same for one article through
''' rk_Podatoci_Za_Prenos_EdenArt; rk_Podatoci_Za_Prenos prepares the data here.
''' </summary>
Public Class ObrPodZaPrenos
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' The unit is required. As in SmeniCenaVoAPT5, a stopped service is started before command
    ''' 201 is sent; a service error is only shown, and the prepared data stays for the next
    ''' pick-up.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        Try
            Dim cmd As New SqlCommand
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen
                .CommandType = CommandType.StoredProcedure
                .CommandText = "rk_Podatoci_Za_Prenos"
                .Parameters.Add(New SqlParameter("@Sifra_oe", Konv.TxtVoInt16(txtOrgEd.Text)))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            TekstPoraki.Text = "Greska " & ex.Message
            Exit Sub
        End Try
        TekstPoraki.Text = resTek.GetStrRob("m-obr-zavr")
        Try
            Dim sc As New System.ServiceProcess.ServiceController
            sc.ServiceName = "IBPosService"
            If sc.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                sc.Start()
            End If
            sc.ExecuteCommand(201)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

End Class
