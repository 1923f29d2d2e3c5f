' Loads an existing document by the keys in txtOrgEd, txtSifDok, txtBrDok and, where needed,
' txtOrgEdPr, and rewrites its txtIspratnica value through the stored procedure
' sp_IzmeniBrTrgKniga. Each key box's Validated handler trims its text and calls Dodeli, which
' fills txtIspratnica and the object list from the shared MojDokr record once the first three keys
' are filled. IzvrsiObrabotka checks the keys, runs ProveriDok and then PromKnizDok, and
' afterwards resets MojDokr and clears the text boxes. A Sifra_Za of "3" switches the form to the
' receiving-unit fields and makes txtOrgEdPr required.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient
Public Class ObrZapBrTrgKng
    Inherits ObrOpst
    ''' <summary>
    ''' Document record shared by Dodeli, ZemiListaObj, ProveriDok and IzvrsiObrabotka; Odnovo
    ''' resets it before each fresh load.
    ''' </summary>
    Dim MojDokr As New BazaDokr
    ''' <summary>
    ''' Sifra_Za of the last loaded document type or document; emptied at the start of every run so
    ''' an earlier value cannot leak into ProveriDok.
    ''' </summary>
    Dim TekSifraZa As String

    ''' <summary>
    ''' The base class receives an empty first argument and AktMoznost; the designer controls are
    ''' built only after the base constructor returns.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.new("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Protected Overloads Overrides Function ImeObrabotka() As String
        Return "PROMENA NA BR.TRG. KNIGA"
    End Function
    Protected Overloads Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' KomintIliPrima("K") at the end makes the form start with the customer and object fields
    ''' shown and the receiving-unit fields hidden, until txtSifDok_Validated picks a type.
    ''' </summary>
    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPole("m-brdok", 8, lblBrDok, txtBrDok)
        DodPoleOpis("p-org_ed_prim", 3, lblOrgEdPr, txtOrgEdPr, lblImeOrgEdPr, 10)
        ZavrsiGroup(520)
        NovGroup(grboxEkst)
        DodPole("mp-brojtrg", 13, lblIspratnica, txtIspratnica)
        ZavrsiGroup(520)
        NovContainer(pnlDesen)
        DefContainer()

        KomintIliPrima("K")
    End Sub

    ''' <summary>
    ''' Shrinks the message box by 100 and moves it down 20 to fit under the groups.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()
        Dim txtTekst As OpstTextBox
        Me.Width = grboxOsn.Width + 80
        With TekstPoraki
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
            txtTekst = TekstPoraki
            txtTekst.Height -= 100
            txtTekst.Top += 20
        End With
        ' IsprazniPolinja skips the control with this name, so the result message survives the
        ' clearing at the end of IzvrsiObrabotka.
        TekstPoraki.Name = "tekstporaki"
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overloads Overrides Sub IzvrsiObrabotka()
        TekSifraZa = ""

        ' Only these three keys are checked here; txtOrgEdPr is checked in ProveriDok, and only
        ' for type "3".
        If txtOrgEd.Text = "" Or txtSifDok.Text = "" Or txtBrDok.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
        Else
            If ProveriDok() Then
                PromKnizDok()
            End If
        End If
        ' Runs after success, failure and missing input alike, so the next document always starts
        ' from an empty record and empty boxes while the message text stays.
        MojDokr.Odnovo()
        IsprazniPolinja(Me)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first, so text boxes inside panels and group boxes are cleared
    ''' too; the name check is case-insensitive.
    ''' </summary>
    Private Sub IsprazniPolinja(ByVal roditel As System.Windows.Forms.Control)
        For Each ctrl As System.Windows.Forms.Control In roditel.Controls
            If TypeOf ctrl Is TextBox Then
                If LCase(ctrl.Name) <> "tekstporaki" Then
                    ctrl.Text = ""
                End If
            End If
            IsprazniPolinja(ctrl)
        Next
    End Sub

    Protected Overloads Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Confirms the document type again and quits without a message if it cannot be loaded;
    ''' otherwise sends the keys and the new txtIspratnica value to the stored procedure over the
    ''' connection cn.
    ''' </summary>
    Private Sub PromKnizDok()
        Dim BazaTT As New BazaTipDok, Greska As Greski
        If Not BazaTT.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, Greska) Then
            Exit Sub
        End If
        Dim cmd As New SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniBrTrgKniga"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text))
                .Parameters.Add(New SqlParameter("@Broj_Dok", txtBrDok.Text))
                ' An empty receiving unit is sent as DBNull instead of an empty string.
                .Parameters.Add(New SqlParameter("@Sifra_Prim", IIf(txtOrgEdPr.Text = "", DBNull.Value, txtOrgEdPr.Text)))
                .Parameters.Add(New SqlParameter("@Ispratnica", txtIspratnica.Text))
                .ExecuteNonQuery()
                TekstPoraki.Text = resTek.GetStrRob("uspesno")
            End With
        Catch ex As Exception
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only if the type loads, type "3" has a receiving unit, the document loads, and
    ''' a type "3" document does not have VlIzl "V". Each failure writes its own message, and the
    ''' first two also move focus. Example: type "3" with txtOrgEdPr empty stops at the second check
    ''' with the "vnesi" message and the focus in txtOrgEdPr.
    ''' </summary>
    Private Function ProveriDok() As Boolean
        Dim BazaTT As New BazaTipDok, Greska As Greski, cmd As New SqlCommand, VoBaza As String = ""
        TekstPoraki.Text = ""
        If BazaTT.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, Greska) Then
            TekSifraZa = BazaTT.Sifra_Za
        Else
            TekstPoraki.Text = resTek.GetStrRob("nepostoi") + " " + txtSifDok.Text
            Me.ActiveControl = txtSifDok
            Return False
        End If
        BazaTT = Nothing
        ' For type "3" the document lookup below is called with VoBaza "D"; for other types it
        ' gets an empty string.
        If TekSifraZa = "3" Then
            VoBaza = "D"
        End If
        If TekSifraZa = "3" And txtOrgEdPr.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesi") + " " + resTek.GetStrRob("p-org_ed_prim")
            Me.ActiveControl = txtOrgEdPr
            Return False
        End If
        With MojDokr
            .Odnovo()
            If Not .Podigni(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text, txtOrgEdPr.Text, VoBaza, PodigniOpcii.Postoecki, Greska) Then
                TekstPoraki.Text = resTek.GetStrRob("nepostoi") + " " + txtOrgEd.Text + "-" + txtSifDok.Text + "/" + txtBrDok.Text
                Return False
            Else
                ' The type is read again from the loaded document, so the VlIzl check uses the
                ' document's own Sifra_Za.
                TekSifraZa = .Sifra_Za
                If TekSifraZa = "3" And .VlIzl = "V" Then
                    TekstPoraki.Text = resTek.GetStrRob("nemozeprvl") + .Sifra_prim + "-" + txtSifDok.Text + "/" + txtOrgEd.Text
                    Return False
                End If
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Resets the message box background, then tries to preview the document with the trimmed key.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtOrgEd.Validated
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight
        Dodeli()
    End Sub

    ''' <summary>
    ''' Loads the document as soon as the first three keys are present and shows its txtIspratnica,
    ''' customer code and objects. Here VoBaza is "D" whenever txtOrgEdPr has text, whatever the
    ''' type. If the type or document does not load, the fields keep their previous contents.
    ''' </summary>
    Private Sub Dodeli()
        Dim RecDobra As Boolean = True, VoBaza As String = ""

        Dim BazaTT As New BazaTipDok, Greska As Greski
        If txtOrgEd.Text <> "" And txtSifDok.Text <> "" And txtBrDok.Text <> "" Then
            If Not BazaTT.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, Greska) Then
                Exit Sub
            End If
            ' do ovde doaga samo ako postoi baratanata sifra
            Dim Dokr As BazaDokr = MojDokr
            Dokr.Odnovo()
            If txtOrgEdPr.Text <> "" Then
                VoBaza = "D"
            End If
            ' Comparing with RecDobra (True) means the block runs only on a successful load.
            If Dokr.Podigni(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text, txtOrgEdPr.Text, VoBaza, PodigniOpcii.Postoecki, Greska) = RecDobra Then
                txtSifra_kup.Text = Dokr.Sifra_Kup
                lstObj.BrisiCelaLista()
                txtIspratnica.Text = Dokr.Ispratnica
                If Dokr.Sifra_Kup.Trim <> "" Then
                    ZemiListaObj(Dokr.Sifra_Kup, Dokr.Sifra_Obj)
                End If
                lblImeKup.Text = ""
            End If
            Dokr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills lstObj with the customer's objects only when the customer record has ImaObj "D"; a
    ''' customer that fails to load counts as "N". BrEl counts rows whose code is not "0", and it
    ''' alone decides whether the list is shown. Example: rows "0", "12", "15" give BrEl 2 and a
    ''' visible list, while a lone "0" row gives 0 and a hidden list.
    ''' </summary>
    Private Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String)
        Dim ImaObj As String
        Dim Komint As New BazaKomint, Greska As Greski, BrEl As Integer = 0

        lstObj.BrisiCelaLista()
        If Komint.Podigni(SifKup, PodigniOpcii.Postoecki, Greska) Then
            ImaObj = Komint.ImaObj
        Else
            ImaObj = "N"
        End If

        Dim ImeObj As String
        Dim MyCommand As SqlCommand
        Dim SifObjLista As String
        Dim SqlReader As SqlDataReader = Nothing
        If ImaObj = "D" Then
            MyCommand = New SqlCommand
            Dim SqlZapr1 As String = "SP_PregledKObjekti"
            Dim uspeh As Boolean
            Try
                With MyCommand
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = SqlZapr1
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    SqlReader = .ExecuteReader(CommandBehavior.Default)
                    While SqlReader.Read
                        SifObjLista = SqlReader.Item("Sifra_Obj").ToString
                        ImeObj = SqlReader.Item("ImeObj").ToString

                        lstObj.Dodaj(SifObjLista, ImeObj)
                        If SifObjLista <> "0" Then
                            BrEl += 1
                        End If
                    End While
                    SqlReader.Close()
                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        uspeh = True
                    Else
                        uspeh = False
                    End If

                    ' A nonzero return code discards every row and zeroes BrEl, so the list is
                    ' hidden below. On success the document's own object is preselected.
                    If uspeh Then
                        lstObj.OdberiZapis(SifObj, False)
                    Else
                        lstObj.BrisiCelaLista()
                        BrEl = 0
                    End If
                End With
            Catch ex As Exception
                uspeh = False
                MessageBox.Show(ex.GetBaseException().ToString() + " " + ex.Message)
                ' Closes the reader on error so the shared connection cn can be used again.
                If SqlReader IsNot Nothing AndAlso Not SqlReader.IsClosed Then
                    SqlReader.Close()
                End If
            End Try
        End If
        If BrEl > 0 Then
            ' The selected object code is stored back on MojDokr.
            MojDokr.Sifra_Obj = lstObj.SelektiranaSifra()
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MojDokr.Sifra_Obj = ""
            ' If focus is in the list about to be hidden, a Tab moves it to the next control
            ' first.
            If Me.ActiveControl Is lstObj Then
                SendKeys.Send(vbTab)
            End If
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' A type that loads with Sifra_Za "3" clears the customer code and switches to the
    ''' receiving-unit fields; any other loaded type clears txtOrgEdPr and switches back. An unknown
    ''' code leaves the layout as it was. Dodeli runs in every case.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtSifDok.Validated
        Dim RecDobra As Boolean = True

        txtSifDok.Text = txtSifDok.Text.Trim
        Dim BazaTT As New BazaTipDok, Greska As Greski
        If BazaTT.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, Greska) = RecDobra Then
            'Sifra dokument
            If BazaTT.Sifra_Za = "3" Then
                txtSifra_kup.Text = ""
                KomintIliPrima("P")
            Else
                txtOrgEdPr.Text = ""
                KomintIliPrima("K")
            End If
        End If
        BazaTT = Nothing
        Dodeli()
    End Sub
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        txtBrDok.Text = txtBrDok.Text.Trim
        Dodeli()
    End Sub
    Private Sub txtOrgEdPr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEdPr.Validated
        txtOrgEdPr.Text = txtOrgEdPr.Text.Trim
        Dodeli()
    End Sub
    ''' <summary>
    ''' "K" shows the customer and object fields and hides the receiving-unit ones; any other value
    ''' does the reverse.
    ''' </summary>
    Private Sub KomintIliPrima(ByVal KomPrima As String)
        If KomPrima = "K" Then
            'komitent
            txtOrgEdPr.Visible = False
            lblOrgEdPr.Visible = False
            lblImeOrgEdPr.Visible = False
            txtSifra_kup.Visible = True
            lblSifra_kup.Visible = True
            lblImeKup.Visible = True
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            txtSifra_kup.Visible = False
            lblSifra_kup.Visible = False
            lblImeKup.Visible = False
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
            txtOrgEdPr.Visible = True
            lblOrgEdPr.Visible = True
            lblImeOrgEdPr.Visible = True
        End If

    End Sub

End Class
