' Deletes one document through the stored procedure sp_BrisiDokument, keyed by org unit, document
' type and document number. Before the call it loads the keys into a BazaDokr and reads Broj_nal.
' A document that already has an order number is refused with the "dok-e-azuriran" message. The
' procedure reports its outcome through the output parameter @Uspeh, and the form shows
' "izbrisano" or "nebrise" accordingly.
Imports System.Data.SqlClient
Public Class ObrBrisiDok
    Inherits ObrOpst

    Dim GreskaProv As New ErrorProvider

    Private lblSifOE As New Label, lblSifraDok As New Label, lblBrDok As New Label
    Private lblImeOE As New Label, lblImeDok As New Label

    Private WithEvents txtSifraOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv, False)
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, False)
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private bFixOe As String = ""

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

                OpstiPodatociForma("meni-opopis", 380, fontTekNum, 9, 880)

                SetirajParamForma(TipoviMaski.Gusta)
                NovContainer(pnlLev)

                NovBezGroup()

                DodPoleOpisMe("m-oe", 3, lblSifOE, Me.txtSifraOE, lblImeOE, 30)
                DodPoleOpisMe("m-SifDok", 3, lblSifraDok, Me.txtSifraDok, lblImeDok, 30)

                DodPoleMe("m-brdok", 8, Me.lblBrDok, Me.txtBrDok)

                ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(fontTekNum, 9)
        Me.ActiveControl = txtSifraOE
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' Broj_nal is read only after all three keys have been assigned to the BazaDokr object.
        Dim Dr As New BazaDokr
        Dim iNalog As Integer = 0
        Dim Uspeh As Integer = 0
        With Dr
            .Sifra_oe = txtSifraOE.Text.Trim
            .Sifra_dok = txtSifraDok.Text.Trim
            .Broj_dok = txtBrDok.Text.Trim
            iNalog = .Broj_nal
        End With
        ' For example, a Broj_nal of 12 shows the message and never calls the procedure, while 0
        ' goes on to deletion.
        If iNalog > 0 Then
            Msg.Por("dok-e-azuriran")
            Exit Sub
        End If
        Dim BrisiDok As New SqlCommand
        Try
            With BrisiDok
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiDokument"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(txtSifraOE.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(txtSifraDok.Text)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(txtBrDok.Text)))
                ' The output parameter is declared with its type and direction before
                ' ExecuteNonQuery, and its value is read only afterwards.
                .Parameters.Add(New SqlParameter("@Uspeh", SqlDbType.Int))
                .Parameters("@Uspeh").Direction = ParameterDirection.Output
                BrisiDok.ExecuteNonQuery()
                Uspeh = Konv.ObjVoInt(BrisiDok.Parameters("@Uspeh").Value)
            End With
            ' Only a value of exactly 1 counts as deleted; any other value shows the same text as
            ' a refusal.
            If Uspeh = 1 Then
                TekstPoraki.Text = resTek.GetStrRob("izbrisano")
            Else
                TekstPoraki.Text = resTek.GetStrRob("nebrise")
            End If
        Catch ex As Exception
            ' The exception text is not shown, so a database error looks the same to the user as a
            ' refusal from the procedure.
            TekstPoraki.Text = resTek.GetStrRob("nebrise")
        End Try
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The menu key array starts with an empty string, followed by the list-related keys.
        Return New String() {"", "a-lpopis", "a-od-scanpal", "a-art_popis", "a-art_vo_popis", "a-lista_popis", _
                             "a-sostart", "a-tekzal", "a-kartart"}
    End Function

End Class
