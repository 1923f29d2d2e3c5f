' A form for choosing an old customer code (with an optional object) and a new customer code (with
' an optional object), and, once the user confirms, passing the pair to stored procedure
' sp_Promeni_Sifra_Eden_Komint inside a transaction on the shared connection cn. NacrtajEkran lays
' out the fields and DrugoLoad sizes the form and focuses the first code box. Validating either
' code box fills the matching object combo through SP_PregledKObjekti, and hides the combo when no
' object code other than "0" comes back. IzvrsiObrabotka checks the inputs, calls PromeniKup and
' then clears the form. The shared Javi helpers write progress text into a message textbox.
Option Strict On

Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports vb = Microsoft.VisualBasic

Public Class ObrPromSifEdenKup
    Inherits ObrOpst

    ''' <summary>
    ''' One error provider is shared by all three input boxes built in the constructor; its
    ''' container is set to the form in NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New GroupBox
    Private PorakaCekajPec As JaviPor

    Private lblSifKupOd As New Label
    Private lblImeKupOd As New Label
    Private WithEvents txtSifKupOd As TugaSifra
    Private lblSifra_ObjOd As New Label
    Private WithEvents lstObjOd As OpstSifComboBox
    Private lblSifKupNova As New Label
    Private lblImeKupNova As New Label
    Private WithEvents txtSifKupNova As TugaSifra
    Private lblSifra_ObjNova As New Label
    Private WithEvents lstObjNova As OpstSifComboBox
    Private lblPocni As New Label
    Private lblPocniOpis As New Label
    Private WithEvents txtPocni As StrTextBox

    ''' <summary>
    ''' The custom controls are created here, before InitializeComponent runs. Each customer code
    ''' box is handed the label that shows the customer name and the shared error provider.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        txtSifKupOd = New TugaSifra("Komint", 6, lblImeKupOd, GreskaProv)
        lstObjOd = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
        txtSifKupNova = New TugaSifra("Komint", 6, lblImeKupNova, GreskaProv)
        lstObjNova = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
        txtPocni = New StrTextBox(2, "DANE", False, GreskaProv)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False   'Da ima dodatni kopcinja na formata
    End Function

    ''' <summary>
    ''' Fields are added in display order: a group holding the old customer and object rows, then
    ''' the new customer and object rows, closed at width 624; after that the confirmation field;
    ''' then the right container.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim Tmpfont As Font
        Dim TmpfontNum As New Font(TekProm.fontTekNum, 10)

        Tmpfont = New Font(TekProm.fontTek, 10)
        ' ErrorProvider needs its ContainerControl set to the form before it can show icons beside
        ' the form's controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 1280)

        'Params for the whole form 
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Levo container vo koj ke bidat site indexirani kontroli
        NovContainer(pnlLev)


        NovGroup(grboxOsn)

        DodPoleOpis("p-kom_od", 7, lblSifKupOd, txtSifKupOd, lblImeKupOd, 20)
        DodPole("m-obj", 30, lblSifra_ObjOd, lstObjOd)
        NadoluTekMe(0.3)
        DodPoleOpis("p-kom_nov", 7, lblSifKupNova, txtSifKupNova, lblImeKupNova, 20)
        DodPole("m-obj", 30, lblSifra_ObjNova, lstObjNova)
        ZavrsiGroup(624)

        NadoluTekMe(0.3)
        DodPoleOpisMe("m-zapocni", 3, lblPocni, txtPocni, lblPocniOpis, 15)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The form width comes from the group box width, fixed when ZavrsiGroup(624) closed the
        ' group, plus 170. It is set here in DrugoLoad, after NacrtajEkran has built the group.
        Me.Width = grboxOsn.Width + 170
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        PorakaCekajPec = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
        lblPocniOpis.Text = "(DA/NE)"
        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 580
    End Function

    ''' <summary>
    ''' The checks run in order and each failure stops at its own message. For example, old "100200"
    ''' and new "100200" with both object lists blank is rejected as identical. The same customer
    ''' with objects "1" and "2" passes, so a record can move between objects of one customer.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim SifKupOd As String
        Dim SifKupNova As String
        Dim SifObjOd As String
        Dim SifObjNova As String

        ' The comparison is exact and case-sensitive, so "da" or a blank field only writes the
        ' refusal text and leaves the database untouched.
        If txtPocni.Text <> "DA" Then
            TekstPoraki.Text = "NE E NAPRAVEN PRENOS"
            Exit Sub
        End If

        SifKupOd = txtSifKupOd.Text.Trim
        SifKupNova = txtSifKupNova.Text.Trim
        SifObjOd = lstObjOd.SelektiranaSifra.Trim
        SifObjNova = lstObjNova.SelektiranaSifra.Trim

        If SifKupOd = "" Then
            MessageBox.Show("Vnesete Komintent")
            Exit Sub
        End If

        If SifKupNova = "" Then
            MessageBox.Show("Vnesete Nov Komintent")
            Exit Sub
        End If

        ' The pair is rejected only when both the customer codes and the object codes match.
        If SifKupOd = SifKupNova AndAlso SifObjOd = SifObjNova Then
            MessageBox.Show("Komintent = Nov Komintent")
            Exit Sub
        End If

        Dim Dolzina As Integer
        Dolzina = SifKupNova.Length
        ' Only the new code's length is checked: "12345" (length 5) and "12345678" (length 8) are
        ' rejected, while six or seven characters pass. The old code is only checked for being
        ' non-empty.
        If Dolzina < 6 OrElse Dolzina > 7 Then
            MessageBox.Show("Gresna sifra na komintent" & SifKupNova & ", dolzina " & Dolzina.ToString)
            Exit Sub
        End If

        ' The message helpers call DoEvents, so the form keeps handling clicks during the call;
        ' disabling the button keeps the transfer from being started again meanwhile.
        cmdObrabotka.Enabled = False
        ' Clears the message box so PromeniKup's appended lines start on an empty box.
        JaviPoraka("", False, TekstPoraki)

        ' The Boolean result is not used here; PromeniKup reports the outcome itself by adding it
        ' to the same message line.
        PromeniKup(txtSifKupOd.Text.Trim, txtSifKupNova.Text.Trim, SifObjOd, SifObjNova, TekstPoraki)

        ' The form is reset whether the call succeeded or not.
        txtSifKupOd.Text = ""
        lblImeKupOd.Text = ""
        lstObjOd.BrisiCelaLista()
        txtSifKupNova.Text = ""
        lblImeKupNova.Text = ""
        lstObjNova.BrisiCelaLista()
        txtPocni.Text = ""
        cmdObrabotka.Enabled = True

    End Sub

    ''' <summary>
    ''' The text is shown through Msg.Kazi with the EkranOpst.PrefixNeKod prefix; the Dodaj argument
    ''' plays no part.
    ''' </summary>
    Private Sub JaviGreska(ByVal wPor As String, ByVal Dodaj As Boolean)
        Msg.Kazi(EkranOpst.PrefixNeKod & wPor)
    End Sub

    ''' <summary>
    ''' Writes through CistoJavi, resets the background colour and scrolls to the caret. Any
    ''' exception from ScrollToCaret is caught, so the message still stands.
    ''' </summary>
    Public Shared Sub JaviPoraka(ByVal wPor As String, ByVal Dodaj As Boolean, ByVal wTxtPor As OpstTextBox)
        CistoJavi(wPor, Dodaj, wTxtPor)
        wTxtPor.BackColor = System.Drawing.SystemColors.ControlLightLight
        Try
            wTxtPor.ScrollToCaret()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends to the current last line with a single space and no line break. PromeniKup uses it
    ''' to add " Uspesno " or " Ne Uspesno " after its "old -&gt; new" line.
    ''' </summary>
    Public Shared Sub JaviPorakaIstRed(ByVal wPor As String, ByVal wTxtPor As OpstTextBox)
        '30.12.2013
        wTxtPor.Text = wTxtPor.Text & " " & wPor
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' With Dodaj False the box is cleared first, so no leading newline is added. With Dodaj True,
    ''' text "A" plus message "B" gives "A", a newline, then "B". An empty message with Dodaj False
    ''' just empties the box. DoEvents repaints it at once.
    ''' </summary>
    Public Shared Sub CistoJavi(ByVal wPor As String, ByVal Dodaj As Boolean, ByVal wTxtPor As OpstTextBox)
        If Dodaj = False Then
            wTxtPor.Text = ""
        End If
        If wTxtPor.Text <> "" Then
            wTxtPor.Text = wTxtPor.Text & vbNewLine
        End If
        wTxtPor.Text = wTxtPor.Text & wPor
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Leaving either customer code box after it has passed validation clears the message area.
    ''' </summary>
    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKupOd.Validated, txtSifKupNova.Validated
        JaviPoraka("", False, TekstPoraki)
    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = txtSifKupOd
    End Sub

    ''' <summary>
    ''' Writes "old -&gt; new" as a new line, then runs the procedure in a transaction on cn.
    ''' Success means the RETURN value is 0. The transaction is committed whenever ExecuteNonQuery
    ''' does not throw, whatever that value is. An exception rolls back and is shown in a message
    ''' box, and the result counts as failure. For example, "100200" to "300400" with return 0
    ''' leaves "100200 -&gt; 300400  Uspesno ".
    ''' </summary>
    Public Shared Function PromeniKup(ByVal wSifKup As String, ByVal wSifKupNov As String, ByVal wSifObjOd As String, ByVal wSifObjNov As String, ByVal wTxtPor As OpstTextBox) As Boolean
        Dim cmdBrisi As System.Data.SqlClient.SqlCommand
        Dim strSql As String
        Dim tran As SqlTransaction = Nothing
        Dim Uspesno As Boolean = False

        JaviPoraka(wSifKup & " -> " & wSifKupNov, True, wTxtPor)

        cmdBrisi = New System.Data.SqlClient.SqlCommand

        strSql = "sp_Promeni_Sifra_Eden_Komint"

        Try
            tran = cn.BeginTransaction()
            With cmdBrisi
                .CommandType = CommandType.StoredProcedure
                .CommandText = strSql
                .Connection = cn
                .Transaction = tran
                .CommandTimeout = TekOpc.TimeOutGolem
                .Parameters.Clear()
                ' These fixed "D"/"N" flags are sent on every call, and this form offers no way to
                ' change them.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dali_SpoiKomint", "D"))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@BrisiStarKomint", "N"))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SifKupStar", wSifKup))
                ' A blank object code is sent as DBNull. IIf returns Object, which fits the
                ' SqlParameter(name, value) overload under Option Strict.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SifraObjStar", IIf(wSifObjOd = "", System.DBNull.Value, wSifObjOd)))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SifKupNov", wSifKupNov))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SifraObjNov", IIf(wSifObjNov = "", System.DBNull.Value, wSifObjNov)))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PromeniDok", "D"))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PromeniNar", "D"))
                ' Marked as ReturnValue, this parameter receives the procedure's RETURN code
                ' instead of being sent, and its name is only used to look it up.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Uspesno = True
                Else
                    Uspesno = False
                End If

                tran.Commit()
            End With
        Catch ex As Exception
            ' Errors from the rollback are caught so that the original exception's message is the
            ' one shown.
            Try
                tran.Rollback()
            Catch ex2 As Exception
            End Try
            MsgBox(ex.Message)
        End Try

        If Uspesno = True Then
            JaviPorakaIstRed(" Uspesno ", wTxtPor)
        Else
            JaviPorakaIstRed(" Ne Uspesno ", wTxtPor)
        End If

        Return Uspesno

    End Function

    ''' <summary>
    ''' The left menu is a one-element array holding an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim s(0) As String
        DefMeniLevo = s
        s(0) = ""
    End Function

    ''' <summary>
    ''' Entering the code box shows the object combo again, since an earlier lookup may have hidden
    ''' it.
    ''' </summary>
    Private Sub txtSifKupOd_Enter(sender As System.Object, e As System.EventArgs) Handles txtSifKupOd.Enter
        lblSifra_ObjOd.Visible = True
        lstObjOd.Visible = True
    End Sub

    ''' <summary>
    ''' Runs only for non-blank text. The object code passed is always "", so no object is
    ''' preselected.
    ''' </summary>
    Private Sub txtSifKupOd_Validated(sender As System.Object, e As System.EventArgs) Handles txtSifKupOd.Validated
        Dim SifObj As String
        If txtSifKupOd.Text.Trim() <> "" Then
            SifObj = ""
            ZemiListaObjOd(txtSifKupOd.Text, SifObj)
        End If
    End Sub

    Private Sub txtSifKupNova_Enter(sender As System.Object, e As System.EventArgs) Handles txtSifKupNova.Enter
        lblSifra_ObjNova.Visible = True
        lstObjNova.Visible = True
    End Sub

    Private Sub txtSifKupNova_Validated(sender As System.Object, e As System.EventArgs) Handles txtSifKupNova.Validated
        Dim SifObj As String
        If txtSifKupNova.Text.Trim() <> "" Then
            SifObj = ""
            ZemiListaObjNova(txtSifKupNova.Text, SifObj)
        End If
    End Sub

    ''' <summary>
    ''' Fills the old-side combo. The customer is loaded through BazaKomint, and objects are queried
    ''' only when its ImaObj is "D". Rows whose code is not "0" are counted. For example, rows "0",
    ''' "5" and "7" give BrObj 2 and the combo stays visible; a single "0" row gives 0 and the combo
    ''' is hidden even though it holds an entry.
    ''' </summary>
    Private Sub ZemiListaObjOd(ByVal SifKup As String, ByVal SifObj As String)
        Dim SasaImaObj As String
        Dim prodKup As New BazaKomint
        Dim Greski As Greski
        Dim BrObj As Integer = 0

        lstObjOd.BrisiCelaLista()
        ' A customer that cannot be loaded is handled like one without objects, so its combo ends
        ' up hidden.
        If prodKup.Podigni(SifKup, PodigniOpcii.Postoecki, Greski) Then
            SasaImaObj = prodKup.ImaObj
        Else
            SasaImaObj = "N"
        End If
        If SasaImaObj = "D" Then
            Dim cmdDaliImaObj As New System.Data.SqlClient.SqlCommand
            Dim strSql As String = "SP_PregledKObjekti"
            Dim sname2 As String
            Dim sifra As String
            Dim ok As Boolean
            Dim rdrObjekti As SqlDataReader
            Try
                With cmdDaliImaObj
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = strSql
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    ' CommandBehavior.Default leaves the shared connection cn open after the
                    ' reader is closed.
                    rdrObjekti = .ExecuteReader(CommandBehavior.Default)
                    While rdrObjekti.Read()
                        sifra = rdrObjekti("Sifra_Obj").ToString
                        sname2 = rdrObjekti("ImeObj").ToString
                        lstObjOd.Dodaj(sifra, sname2)
                        If sifra <> "0" Then
                            BrObj = BrObj + 1
                        End If
                    End While
                    rdrObjekti.Close()
                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        ok = True
                    Else
                        ok = False
                    End If

                    ' A nonzero return code empties the list and zeroes the count, so the combo is
                    ' then hidden below.
                    If ok = True Then
                        lstObjOd.OdberiZapis(SifObj, False)
                    Else
                        lstObjOd.BrisiCelaLista()
                        BrObj = 0
                    End If
                End With

            Catch ex As Exception
                ok = False
                MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If rdrObjekti IsNot Nothing AndAlso rdrObjekti.IsClosed = False Then
                    rdrObjekti.Close()
                End If
            End Try
        End If
        ' If the combo has focus, a Tab keystroke moves focus on before the combo is hidden.
        If BrObj <= 0 Then
            If Me.ActiveControl Is lstObjOd Then
                SendKeys.Send(vbTab)
            End If
            lstObjOd.Visible = False
            lblSifra_ObjOd.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The same lookup as ZemiListaObjOd, applied to the new-side combo and label; keep the two in
    ''' step when changing either.
    ''' </summary>
    Private Sub ZemiListaObjNova(ByVal SifKup As String, ByVal SifObj As String)
        Dim SasaImaObj As String
        Dim prodKup As New BazaKomint
        Dim Greski As Greski
        Dim BrObj As Integer = 0

        lstObjNova.BrisiCelaLista()
        If prodKup.Podigni(SifKup, PodigniOpcii.Postoecki, Greski) Then
            SasaImaObj = prodKup.ImaObj
        Else
            SasaImaObj = "N"
        End If
        If SasaImaObj = "D" Then
            Dim cmdDaliImaObj As New System.Data.SqlClient.SqlCommand
            Dim strSql As String = "SP_PregledKObjekti"
            Dim sname2 As String
            Dim sifra As String
            Dim ok As Boolean
            Dim rdrObjekti As SqlDataReader
            Try
                With cmdDaliImaObj
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = strSql
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    rdrObjekti = .ExecuteReader(CommandBehavior.Default)
                    While rdrObjekti.Read()
                        sifra = rdrObjekti("Sifra_Obj").ToString
                        sname2 = rdrObjekti("ImeObj").ToString
                        lstObjNova.Dodaj(sifra, sname2)
                        If sifra <> "0" Then
                            BrObj = BrObj + 1
                        End If
                    End While
                    rdrObjekti.Close()
                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        ok = True
                    Else
                        ok = False
                    End If

                    If ok = True Then
                        lstObjNova.OdberiZapis(SifObj, False)
                    Else
                        lstObjNova.BrisiCelaLista()
                        BrObj = 0
                    End If
                End With

            Catch ex As Exception
                ok = False
                MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If rdrObjekti IsNot Nothing AndAlso rdrObjekti.IsClosed = False Then
                    rdrObjekti.Close()
                End If
            End Try
        End If
        If BrObj <= 0 Then
            If Me.ActiveControl Is lstObjNova Then
                SendKeys.Send(vbTab)
            End If
            lstObjNova.Visible = False
            lblSifra_ObjNova.Visible = False
        End If
    End Sub

End Class
