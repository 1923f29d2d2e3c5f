' A form that sets the Aktiven status of users in a code range, from one KartKor user to another,
' through the stored procedure sp_PromAkt_KartKorJalvarex. When the confirmation box holds "D",
' IzvrsiObrabotka checks both range ends and the status and calls PromeniAktiven. It then clears
' every input with BlanPolinja. The procedure reports how many rows it changed through an output
' parameter, and that count is shown in TekstPoraki.
Imports System.Data.SqlClient

Public Class ObrPromKartKorJalvarex

    Private bKorisnikOd As String
    Private bKorisnikDo As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' Both range ends are code fields looked up against KartKor, each with its own name label.
        txtSifra_Kor_Od = New TugaSifra("KartKor", 8, lblImeKor_Od, GreskaProv)
        txtSifra_Kor_Do = New TugaSifra("KartKor", 8, lblImeKor_Do, GreskaProv)

        txtAktiven = New StrTextBox(1, "ND", False, Nothing)

        txtAkcija = New StrTextBox(1, "DN", False, GreskaProv)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "GRUPNA PROMENA NA PODATOCI ZA KORISNICI"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.5)
        DodPoleOpisMe("m-korisnik_od", 6, lblSifra_Kor_Od, txtSifra_Kor_Od, lblImeKor_Od, 30)
        DodPoleOpisMe("m-korisnik_do", 6, lblSifra_Kor_Do, txtSifra_Kor_Do, lblImeKor_Do, 30)
        DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblAktDaNe, "p-da_ne")

        DodPoleMe("m-zapocni", 2, lblAkcija, txtAkcija)

        ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim FontText As Font = New Font(TekProm.fontTekNum, 11)
        TekstPoraki.Height = 50
        Me.ActiveControl = txtSifra_Kor_Od
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' Checks run in order: start code, end code, status. The first empty one shows a message
        ' and stops.
        If txtAkcija.Text = "D" Then
            Dim pAktiven As String
            pAktiven = txtAktiven.Text
            bKorisnikOd = txtSifra_Kor_Od.Text
            bKorisnikDo = txtSifra_Kor_Do.Text
            If bKorisnikOd = "" Then
                MessageBox.Show("Vnesete Korisnik Od")
                Exit Sub
            End If
            If bKorisnikDo = "" Then
                MessageBox.Show("Vnesete Korisnik Do")
                Exit Sub
            End If
            If txtAktiven.Text = "" Then
                MessageBox.Show("Vnesete Aktiven ili Neaktiven korisnik")
                Exit Sub
            End If
            ' Clearing follows the call even when the update failed, because PromeniAktiven
            ' catches its own exceptions. The blanked confirmation means the next run needs a
            ' fresh "D".
            PromeniAktiven(bKorisnikOd, bKorisnikDo, pAktiven)
            Me.ActiveControl = txtSifra_Kor_Od
            BlanPolinja()
        End If
    End Sub

    Private Sub PromeniAktiven(ByVal pSifra_Kor_Od As String, ByVal pSifra_Kor_Do As String, ByVal pAktiven As String)
        TekstPoraki.Text = " "

        Try
            Dim objKomanda As New SqlClient.SqlCommand()
            Dim KolkuUpdate As Int32
            With objKomanda
                ' Set SQLCommand object properties.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromAkt_KartKorJalvarex"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", pSifra_Kor_Od))
                .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", pSifra_Kor_Do))
                .Parameters.Add(New SqlParameter("@Aktiven", pAktiven))
                .Parameters.Add(New SqlParameter("@KolkuZapisi", SqlDbType.Int))
                .Parameters("@KolkuZapisi").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                KolkuUpdate = Konv.ObjVoInt(.Parameters("@KolkuZapisi").Value)

                TekstPoraki.Text = "Izmenet status na " & Konv.ObjVoStr(KolkuUpdate) & " korisnici od " & pSifra_Kor_Od & " do " & pSifra_Kor_Do & " Aktiven= " & pAktiven & ""
            End With
        Catch Exc As Exception
            MessageBox.Show(Exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only refocuses the start code, since IzvrsiObrabotka has already cleared the fields.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Kor_Od
    End Sub

    Private Sub BlanPolinja()
        txtSifra_Kor_Od.Text = ""
        txtSifra_Kor_Do.Text = ""
        txtAktiven.Text = ""
        txtAkcija.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
    End Function

End Class
