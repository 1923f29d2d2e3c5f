' Copies a posting-order number (Broj_Nal) from the AnFinDok table onto the matching row of the
' Dokr table. The row is picked by org unit, document type and document number. The inherited
' ObrOpst flow calls NacrtajEkran to build the three input fields and DrugoLoad to set focus, and
' runs IzvrsiObrabotka when the user confirms. IzvrsiObrabotka takes the three inputs, gets the
' order number from ZemiBrojNalog, checks the inputs and calls the shared checks ProvMatFinDok and
' ProvBrojNal. Only after all of that does it issue the UPDATE. Each shared helper opens a reader
' on the shared connection cn, closes it before returning and shows a MsgBox on any exception.
Imports System.Data.SqlClient
Public Class ObrBrisiAnFinDok
    Inherits ObrOpst

    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' These copies of the three inputs are filled at the start of IzvrsiObrabotka and passed to
    ''' every lookup and to the UPDATE.
    ''' </summary>
    Private bSifOe As String
    Private bSifDok As String
    Private bBrojDok As String

    Private lblSifra_Oe As New Label, lblImeOrg As New Label
    ''' <summary>
    ''' lblImeOrg is passed into the lookup box and is cleared together with it after each run.
    ''' </summary>
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private lblSifra_Dok As New Label, lblImeDok As New Label
    Private WithEvents txtSifra_Dok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblBroj_Dok As New Label
    Private WithEvents txtBroj_Dok As New NumTextBox

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '            PROCEDURAL CODE # BEGIN
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Protected Overrides Function ImeObrabotka() As String
        Return "POSTAVI BROJ NA NALOG VO MATERIJALEN DOKUMENT"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The provider is bound to the form before any field that reports through it is added.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 380, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Mala)
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.5)

        DodPoleOpisMe("p-OE", 3, lblSifra_Oe, Me.txtSifra_Oe, lblImeOrg, 30)
        DodPoleOpisMe("m-SifDok", 3, lblSifra_Dok, Me.txtSifra_Dok, lblImeDok, 30)

        DodPoleMe("m-brdok", 5, Me.lblBroj_Dok, txtBroj_Dok)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()

    End Sub


    Protected Overrides Sub DrugoLoad()
        Dim Fnt As New Font(fontTekNum, 11)

        TekstPoraki.Height = 50
        Me.ActiveControl = txtSifra_Oe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' The order of checks is: blank inputs, material document type, order number already set,
    ''' order number found. Any failed check returns without touching the database or clearing the
    ''' fields.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim BrNalog As Integer, SqlCom As SqlCommand

        Dim buFalse As Boolean = True

        bSifOe = txtSifra_Oe.Text
        bSifDok = txtSifra_Dok.Text
        bBrojDok = txtBroj_Dok.Text

        ' The order number is fetched before the blank-field checks, but its result is only tested
        ' at the BrNalog < 1 check below.
        BrNalog = ZemiBrojNalog(bSifOe, bSifDok, bBrojDok)

        If Me.txtSifra_Oe.Text.Trim = "" Then
            MessageBox.Show("Vnesete Organizaciona edinica")
            Exit Sub
        End If
        If Me.txtSifra_Dok.Text.Trim = "" Then
            MessageBox.Show("Vnesete {ifra na dokument")
            Exit Sub
        End If
        If Me.txtBroj_Dok.Text.Trim = "" Then
            MessageBox.Show("Vnesete Broj na dokument")
            Exit Sub
        End If

        ' The document type must have a TIPDOK row flagged DALIMATER = 'D'.
        If Not ProvMatFinDok(bSifDok) Then
            MessageBox.Show("Dokumentot ne e materijalen")
            Exit Sub
        End If

        ' A Dokr row that already holds a non-null Broj_Nal stops the run, so this form never
        ' overwrites an existing order number.
        If ProvBrojNal(bSifOe, bSifDok, bBrojDok) = True Then
            MessageBox.Show("Dokumentot e proknizan vo nalog")
            Exit Sub
        End If

        ' ZemiBrojNalog gives 0 when no AnFinDok row with a non-null Sifra_Nal matches. For
        ' example, unit 1, type 20, number 55 with no such row shows a message in TekstPoraki
        ' instead of a dialog box.
        If BrNalog < 1 Then
            TekstPoraki.Text = "Nema finansiski dokument " & txtSifra_Oe.Text & "-" & txtSifra_Dok.Text & "/" & txtBroj_Dok.Text & "."
            Exit Sub
        End If
        Try
            SqlCom = New SqlCommand
            With SqlCom
                .Connection = cn
                .CommandType = CommandType.Text
                ' Every Dokr row carrying all three keys gets the same order number, and the codes
                ' are sent as integers through Konv.ObjVoInt.
                .CommandText = "Update Dokr Set Broj_Nal = @Broj_Nal WHERE Sifra_Oe = @Sifra_Oe And Sifra_dok = @Sifra_dok And Broj_Dok = @Broj_Dok"
                .Parameters.Add(New SqlParameter("@Broj_Nal", BrNalog))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(bSifOe)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Konv.ObjVoInt(bSifDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(bBrojDok)))
                .ExecuteNonQuery()
                TekstPoraki.Text = "Dokumentot " & txtSifra_Oe.Text & "-" & txtSifra_Dok.Text & "/" & txtBroj_Dok.Text & " e ispraven"
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        ' The fields are cleared after the UPDATE whether it succeeded or threw, and focus returns
        ' to the first field for the next document.
        txtSifra_Oe.Text = ""
        lblImeOrg.Text = ""
        txtSifra_Dok.Text = ""
        lblImeDok.Text = ""
        txtBroj_Dok.Text = ""
        Me.ActiveControl = txtSifra_Oe
    End Sub

    ''' <summary>
    ''' The query filters on DALIMATER = 'D', so any returned row means the type is material. The
    ''' result is whether dr.Read equals buFalse, which holds True. On an exception the function
    ''' shows the error and ends without Return, so it yields False.
    ''' </summary>
    Public Shared Function ProvMatFinDok(ByVal SifraDok As String) As Boolean
        Dim dr As SqlDataReader, sqlCmd As SqlCommand, MozePromena As Boolean = False

        Dim buFalse As Boolean = True, Otvoren As Boolean = False

        sqlCmd = New SqlCommand

        Try
            With sqlCmd
                .Connection = cn
                .CommandText = "SELECT DALIMATER FROM TIPDOK WHERE DALIMATER = 'D' AND Sifra_dok = @Sifra_dok"
                .Parameters.Add(New SqlParameter("@Sifra_dok", Konv.ObjVoInt(SifraDok)))
                .CommandType = CommandType.Text

                dr = .ExecuteReader
                ' Otvoren records that the reader is open, so the Catch block closes it only when
                ' it was actually opened.
                Otvoren = True

                If dr.Read = buFalse Then
                    MozePromena = True
                Else
                    MozePromena = False
                End If

                dr.Close()
                Otvoren = False
                Return MozePromena

            End With
        Catch ex As Exception
            If Otvoren = True Then
                dr.Close()
            End If

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Function

    ''' <summary>
    ''' The result is True when Dokr has a row for the three keys whose Broj_Nal is not null. On an
    ''' exception the function shows the error and yields the default False.
    ''' </summary>
    Public Shared Function ProvBrojNal(ByVal SifraOe As String, ByVal SifraDok As String, ByVal BrojDok As String) As Boolean
        Dim dr As SqlDataReader, sqlCmd As SqlCommand, BuProv As Boolean

        Dim buFalse As Boolean = True, Otvoren As Boolean = False

        BuProv = True
        sqlCmd = New SqlCommand

        Try
            With sqlCmd
                .Connection = cn
                .CommandText = "SELECT Broj_Nal FROM Dokr WHERE Sifra_Oe = @Sifra_Oe And Sifra_dok = @Sifra_dok And Broj_Dok = @Broj_Dok And Broj_Nal Is Not Null "
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(SifraOe)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Konv.ObjVoInt(SifraDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrojDok)))
                .CommandType = CommandType.Text

                dr = .ExecuteReader
                Otvoren = True

                If dr.Read = buFalse Then
                    BuProv = True
                Else
                    BuProv = False
                End If

                dr.Close()
                Otvoren = False
                Return BuProv

            End With
        Catch ex As Exception
            If Otvoren = True Then
                dr.Close()
            End If

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Function

    ''' <summary>
    ''' The result is Broj_Nal from the first AnFinDok row that matches the three keys and has a
    ''' non-null Sifra_Nal. It is 0 when no row matches. On an exception it shows the error and
    ''' yields the default 0.
    ''' </summary>
    Public Shared Function ZemiBrojNalog(ByVal SifraOe As String, ByVal SifraDok As String, ByVal BrojDok As String) As Integer
        Dim BrNal As Integer, dr As SqlDataReader, sqlCmd As SqlCommand

        Dim Otvoren As Boolean = False

        sqlCmd = New SqlCommand

        Try
            With sqlCmd
                .Connection = cn
                .CommandText = "SELECT Broj_Nal FROM AnFinDok WHERE Sifra_Oe = @Sifra_Oe And Sifra_dok = @Sifra_dok And Broj_Dok = @Broj_Dok And Sifra_Nal Is Not Null "
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(SifraOe)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Konv.ObjVoInt(SifraDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrojDok)))
                .CommandType = CommandType.Text

                dr = .ExecuteReader
                Otvoren = True

                If dr.Read Then
                    BrNal = Konv.ObjVoInt(dr("Broj_Nal"))
                Else
                    BrNal = 0
                End If

                dr.Close()
                Otvoren = False
                Return BrNal

            End With
        Catch ex As Exception
            If Otvoren = True Then
                dr.Close()
            End If

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Function

    ''' <summary>
    ''' After confirmation, focus goes back to the org unit field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Oe
    End Sub

    ''' <summary>
    ''' Only the three input boxes are cleared here; the name labels keep their text.
    ''' </summary>
    Private Sub BlanPolinja()
        txtSifra_Oe.Text = ""
        txtSifra_Dok.Text = ""
        txtBroj_Dok.Text = ""
    End Sub

    ''' <summary>
    ''' This form returns Nothing instead of an array of menu keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return Nothing
    End Function
End Class
