' Collects the options for a comparison of POS transactions: a date, one of four view options and
' an optional description picked from a list. DrugoLoad sets the defaults, repositions the list
' and fills it from the database through PolniProdMes. IzvrsiPrikaz then turns the chosen option
' into a one-letter code and calls IzvPOS.SporedbaTransakcii with the date, that code and the list
' text.
#Region " Imports "
Imports System.Data.SqlClient
Imports System.Drawing
#End Region

Public Class PodgIzvPosTrans
    Inherits PodgOpst

#Region " Deklaracii "

    Private GreskaProv As New ErrorProvider
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private lblOrgEd As New Label
    Private txtDatumOd As New DatumTextBox( _
        DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDo As New DatumTextBox( _
        DatumTextBox.OgranicuvanjaDatum.Nema)
    Private optKajNas As New OpstRadioButton
    Private optBanka As New OpstRadioButton
    Private optSlozeni As New OpstRadioButton
    Private optZbirno As New OpstRadioButton
    Private grboxIzvestaj As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' DropDownList style means the user can only pick one of the items that PolniProdMes loaded.
    ''' </summary>
    Private WithEvents cmbOrgEd As New OpstComboBox(ComboBoxStyle.DropDownList, True)
    Private WithEvents lstNaracki As NasLstEd
    Private grboxOsn As New System.Windows.Forms.GroupBox

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        Me.InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPOREDBA NA TRANSAKCII"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim rnFont As New System.Drawing.Font(fontTekNum, 10)
        Dim rFont As New Font(fontTek, 10)

        Me.OpstiPodatociForma("meni-kart_art", _
            380, fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)


        Me.NovContainer(pnlLev)

        Me.NovBezGroup()

        Me.NovGroup(grboxOsn)
        Me.DodPole("m-datod", 8, lblDatumOd, txtDatumOd)

        Me.NadoluTekMe(0.1)
        Me.ZavrsiGroup(390)

        Me.NovGroupRadio(grboxIzvestaj, pnlLev, _
            "p-prik")
        Me.DodPoleRadio("a-razliki-banka", optBanka)
        Me.DodPoleRadio("a-razliki-kaj-nas", optKajNas)
        Me.DodPoleRadio("a-slozeni", optSlozeni)
        Me.DodPoleRadio("p-zbirno", optZbirno)


        Me.NadoluTek(0.3)
        ' The description list sits inside the radio group, so it is laid out with the options.
        ' DrugoLoad later moves and widens it.
        Me.DodPole("m-opis", 7, lblOrgEd, cmbOrgEd)
        Me.NadoluTek(0.5)

        Me.ZavrsiGroupRadio(390)

        Me.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatumOd
        ' The bank option and screen output are selected at load, so a view code exists even if
        ' the user changes nothing.
        optBanka.Checked = True
        Me.btnEkran.Checked = True

        ' The combo is shifted 110 pixels left and widened to 320, with its label cut to 50.
        ' BringToFront keeps it drawn above any control it now overlaps.
        cmbOrgEd.BringToFront()
        cmbOrgEd.Left -= 110
        cmbOrgEd.Width = 320
        lblOrgEd.Width = 50

        PolniProdMes()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form's height is fixed at 580 instead of being computed.
        Return 580%
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sVid As String
        ' Each option maps to a code: optBanka "B", optKajNas "N", optSlozeni "O", optZbirno "Z".
        ' Only the first checked option in this order is used.
        If optBanka.Checked Then
            sVid = "B"
        ElseIf optKajNas.Checked Then
            sVid = "N"
        ElseIf optSlozeni.Checked Then
            sVid = "O"
        ElseIf optZbirno.Checked Then
            sVid = "Z"
        End If
        IzvPOS.SporedbaTransakcii(KadeIzv, txtDatumOd.Value, _
            sVid, Konv.ObjVoStr(cmbOrgEd.Text))
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The left menu has a single empty entry.
        DefMeniLevo = New String() {""}
    End Function

    ''' <summary>
    ''' Loads the descriptions returned by sp_DajPOSOpisProdMes into cmbOrgEd. It uses the shared
    ''' connection cn and runs the procedure with no parameters.
    ''' </summary>
    Private Sub PolniProdMes()
        Dim dr As SqlDataReader
        Dim cmd As New SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajPOSOpisProdMes"
                .Parameters.Clear()
                dr = .ExecuteReader
            End With
            ' The list is rebuilt from scratch with a blank first item, so the user can leave the
            ' description empty.
            cmbOrgEd.Items.Clear()
            cmbOrgEd.Items.Add("")
            While dr.Read
                ' Rows whose OpisProdMes is DBNull are skipped rather than added as text.
                If Not dr("OpisProdMes") Is DBNull.Value Then
                    cmbOrgEd.Items.Add(Konv.ObjVoStr( _
                        dr("OpisProdMes")))
                End If
            End While
            dr.Close()
        Catch ex As Exception
            Try
                dr.Close()
            Catch ex1 As Exception
            End Try
        End Try
    End Sub
End Class
