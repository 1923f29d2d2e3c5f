' Lets the user pick two codes and stores the next document number for that pair. IzvrsiObrabotka
' checks both inputs and asks ZemiBrDok for the highest existing Broj_Dok in AnFinDok. It then
' writes that value plus one into the matching BrDok row over the shared connection cn, reports
' the outcome in TekstPoraki and clears the inputs. The two TugaSifra inputs are built before
' InitializeComponent and share GreskaProv, which NacrtajEkran binds to this form.
Imports System.Data.SqlClient
Public Class ObrSledenBrDok
    Inherits ObrOpst

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    ''' <summary>
    ''' bSifOe and bSifDok hold the untrimmed text captured at the start of IzvrsiObrabotka and are
    ''' passed as the SQL parameters, although the empty checks trim the text.
    ''' </summary>
    Dim bSifOe As String
    Dim bSifDok As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtSifra_Oe = New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
        txtSifra_Dok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call 

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "ZAPI[I SLEDEN BROJ NA DOKUMENT"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

#Region "Sozdavane na Kontroli na Ekran Generator"

        ' This binds the shared error provider to this form so both code inputs can show their
        ' errors on it.
        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOrg, _
                        30)
        DodPoleOpisMe("m-SifDok", 3, lblSifra_Dok, txtSifra_Dok, _
                                lblImeDok, 30)

        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
#End Region

    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Height = 50
        Me.ActiveControl = txtSifra_Oe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 420
    End Function


    Protected Overrides Sub IzvrsiObrabotka()
        bSifOe = txtSifra_Oe.Text
        bSifDok = txtSifra_Dok.Text

        ' Both exits here return before the fields are cleared, so the user keeps what they typed.
        If txtSifra_Oe.Text.Trim = "" Then
            MessageBox.Show("Vnesete Organizaciona edinica")
            Exit Sub
        End If
        If txtSifra_Dok.Text.Trim = "" Then
            MessageBox.Show("Vnesete {ifra na dokument")
            Exit Sub
        End If

        Dim BrDok As Int32
        BrDok = ZemiBrDok(bSifOe, bSifDok)
        ' ZemiBrDok returns 0 both when it finds no number and when it fails, so either case takes
        ' the Else branch. A found maximum of 57 writes 58.
        If BrDok > 0 Then
            BrDok += 1

            Try
                Dim RepCmd As New SqlCommand


                With RepCmd
                    .Connection = cn
                    .CommandType = CommandType.Text
                    .CommandText = "Update BrDok Set Broj_Dok = @BrojDok Where Sifra_Oe = @SifraOe And Sifra_Dok = @SifraDok"
                    .Parameters.AddWithValue("@BrojDok", BrDok)
                    .Parameters.AddWithValue("@SifraOe", bSifOe)
                    .Parameters.AddWithValue("@SifraDok", bSifDok)
                    .ExecuteNonQuery()
                    TekstPoraki.Text = "Zapi{ano sleden broj na dokument za " & txtSifra_Oe.Text & "-" & txtSifra_Dok.Text & "    Broj " & CStr(BrDok) & "."
                End With

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        Else
            TekstPoraki.Text = "Nema finansiski dokumenti za " & txtSifra_Oe.Text & "-" & txtSifra_Dok.Text & "."

        End If
        ' Every path past validation resets both codes and their name labels, including when the
        ' update throws.
        txtSifra_Oe.Text = ""
        lblImeOrg.Text = ""
        txtSifra_Dok.Text = ""
        lblImeDok.Text = ""
        Me.ActiveControl = txtSifra_Oe
    End Sub

    ''' <summary>
    ''' Because it is Shared, this runs without a form instance. RacnoBroj starts at 0 and the Catch
    ''' has no Return, so any error yields 0.
    ''' </summary>
    Public Shared Function ZemiBrDok(ByVal SifraOe As String, ByVal SifraDok As String) As Int32
        Dim RacnoBroj As Int32
        Dim dr As SqlDataReader
        Dim RepCmd As New SqlCommand
        ' Otvoren makes the Catch close the reader only if ExecuteReader actually opened it.
        Dim Otvoren As Boolean = False

        Try

            With RepCmd
                .Connection = cn
                ' For codes from 801 through 814 inclusive, every number counts. For other codes,
                ' only numbers below 1000000 are considered. For example, "805" has no cap, while
                ' "120" does.
                If ObjVoDec(SifraDok) >= 801D And ObjVoDec(SifraDok) <= 814D Then
                    .CommandText = "SELECT Max(Broj_Dok) as Broj_Dok FROM AnFinDok WHERE Sifra_Oe = @SifraOe AND Sifra_dok = @SifraDok"
                Else
                    .CommandText = "SELECT Max(Broj_Dok) as Broj_Dok FROM AnFinDok WHERE Sifra_Oe = @SifraOe AND Sifra_dok = @SifraDok" & _
                                   " And Broj_Dok < 1000000 "
                End If
                .Parameters.AddWithValue("@SifraOe", SifraOe)
                .Parameters.AddWithValue("@SifraDok", SifraDok)
                .CommandType = CommandType.Text
                dr = .ExecuteReader()
                Otvoren = True
            End With

            ' An aggregate Max query returns one row even when no rows match.
            If dr.Read Then
                RacnoBroj = ObjVoInt(dr("Broj_Dok"))
            End If
            dr.Close()
            Otvoren = False
            Return RacnoBroj

        Catch ex As Exception
            If Otvoren = True Then
                dr.Close()
            End If
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString())
        End Try

    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Oe
    End Sub

    ''' <summary>
    ''' BlanPolinja clears only the two code inputs and leaves their name labels unchanged.
    ''' </summary>
    Private Sub BlanPolinja()
        txtSifra_Oe.Text = ""
        txtSifra_Dok.Text = ""
    End Sub

    ''' <summary>
    ''' The body is empty, so the function returns Nothing.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

    End Function
End Class
