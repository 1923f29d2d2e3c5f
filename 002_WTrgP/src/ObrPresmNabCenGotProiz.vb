' Runs the stored procedure sp_PresmNabCenaGotProiz for a unit code and a range of document
' numbers. IzvrsiObrabotka passes the trimmed texts of the unit field and the from/to number boxes
' to the Shared PresmNabCenaGotProiz. That function limits the range width, builds the command and
' returns a Boolean, which the form turns into a success or failure message. Because it is Shared
' and accepts an optional transaction, other callers can run it inside their own transaction.
Partial Public Class ObrPresmNabCenGotProiz
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblBrDok As New System.Windows.Forms.Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private lblOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, Me.lblImeOrgEd, GreskaProv, True)
    Private grboxOtv As New System.Windows.Forms.GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' The form height comes from TocnaVisina, which is 500 here.
        Me.OpstiPodatociForma("meni-azurdok", TocnaVisina(), TekProm.fontTekNum, 9, 880)

        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        Me.NovContainer(Me.pnlLev)
        DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        DodPoleMe("p-br_rabnal", 5, Me.lblBrDok, txtBrDok)
        ' The upper-bound box sits to the right of the lower-bound box and shares its lblBrDok
        ' caption.
        DodPoleMeDesnoTxt(1, 5, lblBrDok, Me.txtBrDokDo)

        Me.ZavrsiNovBezGroup()
        Me.NovContainer(Me.pnlDesen)

        Me.DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtOrgEd
        TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Try
            ' Passing Nothing means the procedure runs outside any transaction.
            If PresmNabCenaGotProiz(txtOrgEd.Text.Trim, Me.txtBrDok.Text.Trim, Me.txtBrDokDo.Text.Trim, Nothing) Then
                TekstPoraki.BackColor = Color.White
                TekstPoraki.Text = resTek.GetStrRob("uspesno")
            Else
                TekstPoraki.Text = resTek.GetStrRob("neuspesno")
                TekstPoraki.BackColor = Color.Red
            End If
        Catch ex As Exception
            ' Exceptions thrown inside the function's own Try become False. This handler therefore
            ' sees errors raised before that Try, such as in the two integer conversions, and
            ' shows their full text.
            TekstPoraki.Text = ex.ToString
            TekstPoraki.BackColor = Color.Red
        End Try
    End Sub

    Public Shared Function PresmNabCenaGotProiz(ByVal Sifra_OE As String, ByVal BrojRabN_Od As String, ByVal BrojRabN_Do As String, Optional ByVal Trans As SqlClient.SqlTransaction = Nothing) As Boolean
        Dim Cmd As New SqlClient.SqlCommand
        ' Limit on how far apart the two document numbers may be.
        Dim MaxRabNal As Integer = 50
        Dim BrojRabN_OdInt, BrojRabN_DoInt As Integer

        BrojRabN_OdInt = Konv.ObjVoInt(BrojRabN_Od)
        BrojRabN_DoInt = Konv.ObjVoInt(BrojRabN_Do)

        Try
            ' The range check uses the absolute difference, so reversed bounds are checked too.
            ' For example, 100 to 170 differs by 70, which exceeds 50, so the call returns False;
            ' 170 to 100 is rejected the same way. A blank upper bound skips the check.
            If BrojRabN_Do.Trim <> "" AndAlso Math.Abs(BrojRabN_DoInt - BrojRabN_OdInt) > MaxRabNal Then
                Msg.Por("max-nalozi", ": " & Konv.ObjVoStr(MaxRabNal))
                Return False
            End If

            With Cmd
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PresmNabCenaGotProiz"
                ' The command joins the caller's transaction only when one is supplied.
                If Not Trans Is Nothing Then .Transaction = Trans
                ' The unit code is sent as an integer, converted from its trimmed text.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeRab", Konv.ObjVoInt(Sifra_OE.Trim)))
                .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Od", BrojRabN_OdInt))
                ' When the upper bound is blank, the procedure gets no @BrojRabN_Do parameter at
                ' all.
                If BrojRabN_Do.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Do", BrojRabN_DoInt))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@SamoPregl", "N"))
                .ExecuteNonQuery()
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
