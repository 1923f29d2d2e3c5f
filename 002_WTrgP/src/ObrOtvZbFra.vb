' Deletes a collective document identified by organisational unit, document type and number, but
' only if it loads without errors and has no positive Broj_nal. IzvrsiObrabotka validates the
' three fields and then passes them to CistoOtvoriDok, which loads the document through
' BazaDokrZb, checks it, deletes it, and reports each outcome through resTek message keys in
' TekstPoraki. Any keystroke in the three inputs clears the last message, and DefMeniLevo builds
' the side menu from TekParam.PosebniMaski.
Imports WTrgP.JavuvacBaza
Imports WTrgP.FormVariables
Imports WTrgP.TekstoviPoruki
Imports WTrgP.TugiModuli
Public Class ObrOtvZbFra
    Inherits ObrOpst

    Private bGridAktiven As Boolean = False

    Private WithEvents txtSifDok As TugaSifra
    Private WithEvents txtSifOe As TugaSifra
    Private WithEvents txtBrDok As NumTextBox
    Private GreskaProv As New ErrorProvider

    Protected PorakaCekajPredl As JaviPor


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' The Dim label fields declared further down are initialised before this constructor body
        ' runs, so lblImeOe and lblImeDok are not Nothing when they are passed here.
        txtSifOe = New TugaSifra("OrgEd", 3, Me.lblImeOe, GreskaProv)
        txtSifDok = New TugaSifra("TipDok", 3, Me.lblImeDok, GreskaProv)
        txtBrDok = New NumTextBox(True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim lblObjasni As New Label
    Dim grboxOsn As New GroupBox

    Dim lblSifOe As New Label
    Dim lblSifDok As New Label
    Dim lblBrojDok As New Label

    Dim lblImeOe As New Label
    Dim lblImeDok As New Label
    Dim lblBrDok As New Label

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodLabelaMe("otv-zbfra", Me.lblObjasni)
        Me.lblObjasni.Height = 100

        NadoluTekMe(3)


        DodPoleOpisMe("p-OE", 3, Me.lblSifOe, Me.txtSifOe, Me.lblImeOe, 30)
        DodPoleOpisMe("m-SifDok", 3, Me.lblSifDok, Me.txtSifDok, Me.lblImeDok, 30)
        DodPoleMe("m-brdok", 8, Me.lblBrDok, Me.txtBrDok)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The widening is applied once, after the base form has set its size.
        Me.Width = Me.Width + 180

        Me.TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        DefKontrola()

    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = Me.txtSifOe
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        ' With Telnevex masks the side menu has only three entries and leaves out this screen's
        ' own a-otvzbfra entry.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            Return New String() {"a-zb-mark-prev", _
                                    "a-pregl-obicdokr", _
                                    "a-zatv-den-isp"
                                    }
        Else
            Return New String() {"a-zb-mark-prev", _
                                    "a-zb-prev-form", _
                                    "-", _
                                    "a-pregl-zbdok", _
                                    "a-pregl-obicdokr", _
                                    "a-KontrZbDok", _
                                    "a-zatv-den-isp", _
                                    "-", _
                                    "a-otvzbfra"
                                    }
        End If
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim vBrDok As Integer

        ' Focus goes back to the organisational-unit field before any check, so it lands there
        ' whichever way the method exits.
        DefKontrola()

        vBrDok = Konv.TxtVoInt(txtBrDok.Text)

        ' A document number that converts to 0 counts as missing, so document 0 cannot be deleted
        ' from this screen.
        If txtSifOe.Text = "" _
            OrElse txtSifDok.Text = "" _
            OrElse vBrDok = 0 Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
            Exit Sub
        End If

        CistoOtvoriDok(txtSifOe.Text, txtSifDok.Text, vBrDok)

    End Sub

    Private Sub CistoOtvoriDok(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As Integer)
        TekstPoraki.Text = ""
        Dim vGreski As Greski
        Dim bbDokrZb As New BazaDokrZb
        Dim bbGreski As Greski

        ' The unit and type are read from the text boxes rather than from wSifOe/wSifDok; the only
        ' caller passes those same box values. The number is passed as its decimal string.
        If Not bbDokrZb.Podigni(Me.txtSifOe.Text, Me.txtSifDok.Text, wBrDok.ToString, PodigniOpcii.Postoecki, vGreski) Then
            TekstPoraki.Text = resTek.GetStrRob("nema-takov-dok")
            Exit Sub
        End If

        ' A load can succeed and still leave a message in vGreski. Any non-empty Poraka stops the
        ' deletion.
        If vGreski.Poraka <> "" Then
            TekstPoraki.Text = resTek.GetStrRob("greska-pri-prevz-baza")
            Exit Sub
        End If

        ' A document with a positive Broj_nal is refused and never reaches Brisi.
        If bbDokrZb.Broj_nal > 0 Then
            TekstPoraki.Text = resTek.GetStrRob("dok-veke-azur")
            Exit Sub
        End If

        Try
            ' Brisi's Boolean result picks between the izbrisano and neizbrisano messages. An
            ' exception is shown in a message box instead.
            If bbDokrZb.Brisi(bbGreski) Then
                TekstPoraki.Text = resTek.GetStrRob("izbrisano")
                Exit Sub
            Else
                TekstPoraki.Text = resTek.GetStrRob("neizbrisano")
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Clearing on every keystroke keeps a result message from the previous document from sitting
    ''' beside new input.
    ''' </summary>
    Private Sub Me_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSifOe.KeyPress, txtSifDok.KeyPress, txtBrDok.KeyPress
        TekstPoraki.Text = ""
    End Sub
End Class
