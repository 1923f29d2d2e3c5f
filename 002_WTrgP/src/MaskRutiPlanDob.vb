' Edits a BazaRutiPlanDob object for one customer code and start date, shown as two key fields
' above a grid with one row per org-unit entry. Data reaches the form when the object raises
' DodeliOdObj or when OdPocetok resets it. It is copied into the local Stavki array and written
' out as grid rows. On acceptance ProveriStavki reads the grid back, rebuilds Stavki and hands it
' to the object, while the two header fields write to the object on Validated. A button fills the
' grid from another stored plan, and those rows reach the object only at the next acceptance.
Imports System.data.sqlclient
Imports System.windows.forms
Imports WTrgP.modPrv
Imports WTrgP.modSQL
Imports System.Text.StringBuilder


Public Class MaskRutiPlanDob
    Inherits MaskOpst

    Private WithEvents MojRutiPlanDob As BazaRutiPlanDob
    Private WithEvents lstRutiPlanDob As WTrgP.NasLstEd

    ''' <summary>
    ''' True while focus last entered one of the grid's editor controls and False after entering a
    ''' header field; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bImaDaOdisNaLin As Integer = 0
    Private GreskaProv As New ErrorProvider

    Dim txtImeOrg As New OpstTextBox
    ''' <summary>
    ''' Editor for the grid's org-unit column; txtImeOrg is passed in and is also the editor of the
    ''' read-only name column.
    ''' </summary>
    Private WithEvents txtSifra_OE As TugaSifra = New TugaSifra("OrgEd", txtImeOrg, GreskaProv, False)
    Private lblDenOdNedela As New Label
    Private lblDodDenOdNedela As New Label
    Private WithEvents txtDenOdNedela As WTrgP.StrTextBox = New StrTextBox(1, "1234567", False, GreskaProv)
    Private lblDatum_Od As New Label
    Private WithEvents txtDatum_Od As WTrgP.DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifra_Kup As TugaSifra = New TugaSifra("Komint", 6, lblImeKup, GreskaProv, False)
    Private txtImeObj As New OpstTextBox
    Private WithEvents txtSifra_Obj As WTrgP.NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private txtCas_Od As WTrgP.NumTextBox = New NumTextBox("0+")
    Private txtCas_Do As WTrgP.NumTextBox = New NumTextBox("0+")
    Private txtDenZaNaracka As WTrgP.StrTextBox = New StrTextBox(1, "1234567 ", True, Nothing)

    Private txtRbr As NumTextBox = New NumTextBox(False)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxDrug As New System.Windows.Forms.GroupBox

    'Kompletot objekt
    Private Stavki() As RutiPlanDob
    Dim sPoraka As String = ""

    ''' <summary>
    ''' Button that loads the rows of another stored plan into the grid through PrevzOdDok.
    ''' </summary>
    Private WithEvents cmdPrevzDrRuta As New Button

    Sub New(ByVal LokObj As BazaRutiPlanDob, ByVal AktMoznost As String)

        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojRutiPlanDob = LokObj
    End Sub


    ''' <summary>
    ''' Builds the layout in a fixed order: header fields first, then the grid between PocniCrtanje
    ''' and ZavrsiCrtanje, and only then its callbacks, focus handlers and Pocni. The column keys
    ''' given to DodajKolona are the same keys ProveriStavki passes to Pole, so renaming one side
    ''' breaks reading the grid back.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        Dim Golemina As Integer = 10
        Dim fN As Font = New Font(TekProm.fontTekNum, Golemina)
        Dim fS As Font = New Font(TekProm.fontTek, Golemina)

        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("meni-", 550, "Tahoma", 9, 840)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)


        DodPoleOpis("komint", 8, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
        DodPole("m-datumod", 8, lblDatum_Od, txtDatum_Od)


        '------------------- grid ---------------------------------------
        lstRutiPlanDob = New NasLstEd("RutiPlan", 15, 125, 800, 270, Nothing, True, fN, fS)

        With lstRutiPlanDob

            .PocniCrtanje()

            .DodajKolona("sifoe", resTek.GetString("m-oe"), txtSifra_OE, 70, False, Nothing)
            .DodajKolona("imeorg", resTek.GetString("m-ime"), txtImeOrg, 200, True, Nothing)
            .DodajKolona("dennedela", resTek.GetString("m-denodnedela"), txtDenOdNedela, 100, False, Nothing)
            ' The two hour columns get exit callbacks that clear values outside 1 to 23.
            .DodajKolona("casod", resTek.GetString("m-cas_od"), txtCas_Od, 100, False, AddressOf txtCas_Od_Izlez)
            .DodajKolona("casdo", resTek.GetString("m-cas_do"), txtCas_Do, 100, False, AddressOf txtCas_Do_Izlez)
            .DodajKolona("dennarac", resTek.GetString("m-den_za_naracka"), txtDenZaNaracka, 100, False, Nothing)

            ' Adds an empty row so the grid starts with a line to type into.
            .DodajRedica()
            .ZavrsiCrtanje()

            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()

            .Pocni()

            .MozeBrisenjeRed = True

        End With

        ZavrsiGroup(624)

        DodLabelaMe("m-doddennedela", lblDodDenOdNedela)


        ' The editor controls bound to the grid columns are also placed on the form itself.
        Me.Controls.AddRange(New Control() {lstRutiPlanDob, _
                                            txtSifra_OE, _
                                            txtImeOrg, _
                                            txtDenOdNedela, _
                                            txtCas_Od, _
                                            txtCas_Do, _
                                            txtDenZaNaracka})

        ' Customer code and start date are both marked as key fields.
        txtSifra_Kup.DelOdKluc = True
        txtDatum_Od.DelOdKluc = True

        With cmdPrevzDrRuta
            .Location = New System.Drawing.Point(650, 50)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-prevzdrrutazaplan")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .TextAlign = Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(CType(Me.cmdPrevzDrRuta, System.Windows.Forms.Control))

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra_Kup.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_Od.Enter, AddressOf Pole_Enter

        AddHandler txtSifra_OE.Enter, AddressOf Pole_Enter1
        AddHandler txtDenOdNedela.Enter, AddressOf Pole_Enter1
        AddHandler txtCas_Od.Enter, AddressOf Pole_Enter1
        AddHandler txtCas_Do.Enter, AddressOf Pole_Enter1
        AddHandler txtDenZaNaracka.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    ''' <summary>
    ''' Shared by every grid editor, so any cell entry switches the form into grid mode.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function txtCas_Od_Izlez() As Boolean
        ' An hour outside 1 to 23 is cleared rather than rejected. The function always returns
        ' True, so leaving the cell is never prevented.
        If Konv.ObjVoInt(txtCas_Od.Text) > 23 OrElse Konv.ObjVoInt(txtCas_Od.Text) < 1 Then
            txtCas_Od.Text = ""
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same rule as txtCas_Od_Izlez: an hour of 0, 24 or more is blanked and leaving the cell is
    ''' still allowed.
    ''' </summary>
    Private Function txtCas_Do_Izlez() As Boolean
        If Konv.ObjVoInt(txtCas_Do.Text) > 23 OrElse Konv.ObjVoInt(txtCas_Do.Text) < 1 Then
            txtCas_Do.Text = ""
        End If
        Return True
    End Function

    ''' <summary>
    ''' Row-change callback set in NacrtajEkran; it calls ForsCepnat on the object and returns True,
    ''' so moving to another row is never blocked.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        MojRutiPlanDob.ForsCepnat()

        Return True
    End Function

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifra_Kup

        ' Places the help label 5 pixels under the grid's bottom edge.
        lblDodDenOdNedela.Top = lstRutiPlanDob.Top + lstRutiPlanDob.Height + 5
        lblDodDenOdNedela.Width = 500
    End Sub


    Protected Overrides Sub OdPocetok()

        ' Resets the object, then refreshes the form directly, because this path calls the same
        ' routine the DodeliOdObj event uses.
        MojRutiPlanDob.Odnovo()

        MojRutiPlanDob_DodeliOdObj()


        If txtSifra_Kup.Visible And txtSifra_Kup.Enabled Then Me.ActiveControl = txtSifra_Kup

    End Sub


    ''' <summary>
    ''' Copies the object's rows into the local Stavki array and redraws the grid. An empty array
    ''' has upper bound -1, so the copy moves nothing and only the trailing blank row is drawn.
    ''' </summary>
    Private Sub MojRutiPlanDob_DodeliOdObj() Handles MojRutiPlanDob.DodeliOdObj

        Dim k As Integer

        Dim I As Integer

        With MojRutiPlanDob
            txtSifra_Kup.Text = .Sifra_Kup
            txtDatum_Od.Value = .Datum_Od

            k = UBound(MojRutiPlanDob.Stavki)
            ReDim Stavki(k)
            Array.Copy(MojRutiPlanDob.Stavki, Stavki, k + 1)

        End With

        With lstRutiPlanDob
            .PocniCrtanje()
            .BrisiLista()

            For I = 0 To k
                Dim sString(5) As String
                sString(0) = Stavki(I).Sifra_OE
                sString(1) = Stavki(I).ImeOrg
                sString(2) = Stavki(I).DenOdNedela
                ' Only the hour is shown, as two 24-hour digits; the date part of Cas_Od and
                ' Cas_Do is not displayed.
                sString(3) = Stavki(I).Cas_Od.ToString("HH")
                sString(4) = Stavki(I).Cas_Do.ToString("HH")
                sString(5) = Stavki(I).DenZaNaracka

                .DodajRedica(sString)
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()

            .PocniBezFokus()
        End With

    End Sub
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Ok As Boolean
        Ok = ProveriStavki()
        Return Ok
    End Function

    ''' <summary>
    ''' Rebuilds Stavki from the grid and always returns True, so acceptance is never refused here.
    ''' Rows with a blank org-unit code are skipped. With zero grid rows the object's Stavki is left
    ''' unchanged.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        Dim k As Integer
        Dim n As Integer
        Dim I As Integer

        n = lstRutiPlanDob.BrojNaRedici
        Dim Iznos As Decimal
        Iznos = 0
        GreskaProv.SetError(lstRutiPlanDob, "")
        oForm.staPrv.Panels(0).Text = ""

        ReDim Stavki(-1)

        If n > 0 Then

            ' Sized to n + 1 slots, one more than the grid can fill; k counts the filled rows and
            ' the array is trimmed to them afterwards.
            ReDim Stavki(n)
            k = -1

            For I = 0 To n - 1

                ' Pole rows are addressed from 1, hence I + 1.
                Dim TugaSifra As String = lstRutiPlanDob.Pole("sifoe", I + 1).Trim

                If TugaSifra <> "" Then
                    k = k + 1

                    Stavki(k).Sifra_OE = TugaSifra
                    Stavki(k).ImeOrg = lstRutiPlanDob.Pole("imeorg", I + 1).Trim
                    Stavki(k).DenOdNedela = lstRutiPlanDob.Pole("dennedela", I + 1).Trim
                    ' The stored time joins the header date with the cell hour. For example, hour
                    ' "07" gives the text "dd.MM.yyyy 07:00:00" in the header date's format before
                    ' conversion. The dates of copied or loaded rows are therefore always replaced
                    ' by the current start date.
                    Stavki(k).Cas_Od = Konv.ObjVoDate(txtDatum_Od.Value.ToString("dd.MM.yyyy") & " " & lstRutiPlanDob.Pole("casod", I + 1) + ":00:00")
                    Stavki(k).Cas_Do = Konv.ObjVoDate(txtDatum_Od.Value.ToString("dd.MM.yyyy") & " " & lstRutiPlanDob.Pole("casdo", I + 1) + ":00:00")
                    Stavki(k).DenZaNaracka = lstRutiPlanDob.Pole("dennarac", I + 1).Trim

                End If

            Next


            ' If every row was blank, k is still -1 and this leaves an empty array.
            ReDim Preserve Stavki(k)

            ' Arrays are reference types, so after this line the form and the object share the
            ' same Stavki array.
            MojRutiPlanDob.Stavki = Stavki

        End If

        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function


    ''' <summary>
    ''' Preview navigation is offered only while the grid is not active.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        Return Not bGridAktiven

    End Function

    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated
        MojRutiPlanDob.Sifra_Kup = txtSifra_Kup.Text
    End Sub

    Private Sub txtDatum_Od_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Od.Validated
        MojRutiPlanDob.Datum_Od = txtDatum_Od.Value
    End Sub

    ''' <summary>Vraca definicija za meniti levo strelka.
    ''' <para>Ke go smeni prikazot dolu levo</para></summary>
    ''' <returns>String vektor so definniciski stiknuvanja</returns>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-katart", "a-pregart"}
    End Function

    Private Sub cmdPrevzDrRuta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzDrRuta.Click
        PrevzOdDok()
    End Sub

    ''' <summary>
    ''' Only allowed when the object's state is neither DefiniranOdBaza nor Nedefiniran. The user
    ''' picks a customer and date, defaulting to today. That plan is loaded with
    ''' PodigniOpcii.Postoecki, and its rows replace the grid contents. Neither Stavki nor the
    ''' object is changed here.
    ''' </summary>
    Sub PrevzOdDok()

        Dim I As Integer

        Dim Greska As Greski
        Dim Kup As String = ""
        Dim DatOd As DateTime = Date.Today

        If MojRutiPlanDob.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : GoTo krajpodprocedurata

        If MojRutiPlanDob.SostObj = SostDataObj.Nedefiniran Then Msg.Por("prvozapnovdok") : GoTo krajpodprocedurata

        'ovde se dodava pomos za prevzemanje na poraki
        If Not Izbor.Opcii("prevz-dok", "komint", Kup, "Komint", 6, _
                "datum", DatOd, 8, True) Then _
                MsgBox("Ne izbra nisto") : Exit Sub

        Dim Rutata As New BazaRutiPlanDob

        With Rutata
            .Sifra_Kup = Kup
            .Datum_Od = DatOd
        End With

        If Not Rutata.Podigni(PodigniOpcii.Postoecki, Greska) Then MsgBox("Rutata ne postoi") : Exit Sub


        With lstRutiPlanDob

            .PocniCrtanje()
            .BrisiLista()

            I = 0

            With Rutata

                ' Uses the same column order and hour format as MojRutiPlanDob_DodeliOdObj, ending
                ' with a blank row.
                For I = 0 To UBound(Rutata.Stavki)
                    Dim Pom(5) As String
                    Pom(0) = .Stavki(I).Sifra_OE
                    Pom(1) = .Stavki(I).ImeOrg
                    Pom(2) = .Stavki(I).DenOdNedela
                    Pom(3) = .Stavki(I).Cas_Od.ToString("HH")
                    Pom(4) = .Stavki(I).Cas_Do.ToString("HH")
                    Pom(5) = .Stavki(I).DenZaNaracka
                    lstRutiPlanDob.DodajRedica(Pom)
                Next I

            End With

            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With

' Shared exit for the two state checks above.
krajpodprocedurata:

    End Sub

End Class
