' Builds a parameter form on the ObrOpst hooks for one bulk stock-level change. NacrtajEkran
' places the unit, subgroup, Komint, article-range and three level fields; IzvrsiObrabotka reads
' the three levels, checks the unit and that some level is set, and sends every field in one
' sp_PromOptZalPoOe call over the shared connection. Results go only to TekstPoraki and the fields
' stay filled.
Imports System.Data.SqlClient

''' <summary>
''' Sets the minimum, maximum and optimal stock (table OptZalPoOe, kept one article at a time by
''' MaskOptZalOe) for one unit and every article that passes the filters. The fields follow
''' ObrMMOZalPoOrg; sp_PromOptZalPoOe does the change.
''' </summary>
Public Class ObrPromOptZalPoOe
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblSifPodgr, lblImePodgr As New Label
    Private txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Private lblKomint, lblImeKup As New Label
    Private txtKomint As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private lblSifArtOd, lblImeArtOd As New Label
    Private txtSifArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblSifArtDo, lblImeArtDo As New Label
    Private txtSifArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblMinZal As New Label
    Private txtMinZal As New NumTextBox("+0")
    Private lblMaxZal As New Label
    Private txtMaxZal As New NumTextBox("+0")
    Private lblOptZal As New Label
    Private txtOptZal As New NumTextBox("+0")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The error provider is bound before the fields are placed; only the unit field was built with
    ''' it, the others with Nothing.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("m-oe", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)
        DodPoleOpisMe("m-dobavuvac", 6, lblKomint, txtKomint, lblImeKup, 20)
        DodPoleOpisMe("p-art_od", 6, lblSifArtOd, txtSifArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 15)
        NadoluTekMe(0.5)
        DodPoleMe("p-min", 8, lblMinZal, txtMinZal)
        DodPoleMe("p-max", 8, lblMaxZal, txtMaxZal)
        DodPoleMe("p-opt", 8, lblOptZal, txtOptZal)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function

    ''' <summary>
    ''' The unit is required and at least one level must be above 0. As in ObrMMOZalPoOrg, a level
    ''' of 0 goes as NULL, which the procedure leaves as it is; blank filters go as DBNull.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        ' All three are read first because both the stop test and the parameters below use them.
        Dim MinZal As Decimal = Konv.TxtVoDec(txtMinZal.Text)
        Dim MaxZal As Decimal = Konv.TxtVoDec(txtMaxZal.Text)
        Dim OptZal As Decimal = Konv.TxtVoDec(txtOptZal.Text)

        ' Unlike ObrPromCenaProc, no article filter is required; with the unit alone, all four
        ' filters go as DBNull.
        If txtOrgEd.Text.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        ' Negative levels count like 0: entering -3 in every field stops here.
        If MinZal <= 0 AndAlso MaxZal <= 0 AndAlso OptZal <= 0 Then
            TekstPoraki.Text = "Nema promena."
            Exit Sub
        End If

        Try
            Dim cmd As New SqlCommand
            With cmd
                .Connection = cn
                ' No CommandTimeout is set, so the SqlCommand default of 30 seconds applies to the
                ' whole bulk change.
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromOptZalPoOe"
                .Parameters.Clear()
                ' The unit goes as a number converted by Konv.ObjVoInt, while ObrProvSostCena
                ' sends its unit as trimmed text.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(txtOrgEd.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(txtSifPodgr.Text = "", DBNull.Value, txtSifPodgr.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(txtKomint.Text = "", DBNull.Value, txtKomint.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(txtSifArtOd.Text = "", DBNull.Value, txtSifArtOd.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(txtSifArtDo.Text = "", DBNull.Value, txtSifArtDo.Text)))
                ' Example: min 5, max 0, opt -2 sends @MinZal 5 with @MaxZal and @OptZal as NULL,
                ' so only the minimum is set.
                .Parameters.Add(New SqlParameter("@MinZal", IIf(MinZal <= 0, DBNull.Value, MinZal)))
                .Parameters.Add(New SqlParameter("@MaxZal", IIf(MaxZal <= 0, DBNull.Value, MaxZal)))
                .Parameters.Add(New SqlParameter("@OptZal", IIf(OptZal <= 0, DBNull.Value, OptZal)))
                .ExecuteNonQuery()
            End With
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            ' On failure the entered values stay, so the same change can be resent after the cause
            ' is removed.
            TekstPoraki.Text = "Greska " & ex.Message
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

End Class
