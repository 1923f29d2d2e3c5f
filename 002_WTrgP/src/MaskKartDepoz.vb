' Edits one WTrgP.BazaKartDepoz record on a form whose number box is filled from the KartDepoz
' table. The constructor stores the object WithEvents, so its DodeliOdObj event fills the controls
' from the object's fields. Each control's Validated handler converts and writes its value back
' into the object. Both DrugoLoad and OdPocetok propose the next number as the table's highest
' Broj_Depoz plus one. OdPocetok does this after the object has been reset and repainted, so the
' proposed number replaces the one that came from the object.
Option Strict Off
Option Explicit On 
Public Class MaskKartDepoz

    Private WithEvents MojKartDepoz As WTrgP.BazaKartDepoz
    Dim KojaFirma As String = TekParam.KojaFirma.Trim
    Dim sPoraka As String = ""

    Public Sub New(ByVal LokObj As WTrgP.BazaKartDepoz, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        MojKartDepoz = LokObj
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-brand", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(WTrgP.TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPole("m-brdepoz", 5, lblBroj_Depoz, txtBroj_Depoz)
        DodPoleOpis("mp-Sifra_dob", 06, lblSifra_Kup, Me.txtSifra_kup, Me.lblImeKup, 30)
        DodPoleOpis("p-korisnik", 8, lblSifra_Kor, Me.txtSifra_Kor, Me.lblImeKor, 30)
        DodPole("datum", 10, lblDatum, Me.txtDatum)
        DodPole("m-primenizn", 10, lblPrimen_Izn, Me.txtPrimen_Izn)
        DodPole("m-vratenizn", 10, lblVraten_Izn, Me.txtVraten_Izn)


        ZavrsiGroup(624)
        ' Moves the finished group 10 pixels down after ZavrsiGroup has placed it.
        grboxOsn.Top += 10

        txtBroj_Depoz.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        txtBroj_Depoz.Text = Konv.ObjVoStr(NajdiSledenBroj_Depoz)
    End Sub
    Protected Overrides Sub OdPocetok()
        MojKartDepoz.Odnovo()
        MojKartDepoz_DodeliOdObj()
        If txtBroj_Depoz.Visible And txtBroj_Depoz.Enabled Then
            ' Runs only when the number box can be edited, and overwrites the number that
            ' DodeliOdObj just copied from the reset object.
            txtBroj_Depoz.Text = Konv.ObjVoStr(NajdiSledenBroj_Depoz)
            Me.ActiveControl = txtBroj_Depoz
        End If
    End Sub

    ''' <summary>
    ''' Reads MAX(Broj_Depoz) and adds one, so a highest stored number of 41 gives 42.
    ''' </summary>
    Private Function NajdiSledenBroj_Depoz() As Integer
        Dim Tmp As Integer
        Try
            Dim cmd As New SqlClient.SqlCommand
            Dim rs As SqlClient.SqlDataReader
            With cmd
                .CommandText = "SELECT MAX(Broj_Depoz) Br FROM KartDepoz"
                .CommandType = CommandType.Text
                ' Uses the form's connection cn, which must already be open for ExecuteReader to
                ' work.
                .Connection = cn
                rs = .ExecuteReader
                ' An aggregate query without GROUP BY returns one row, so Read succeeds even on an
                ' empty table and Br then holds DBNull.
                If rs.Read Then Tmp = Konv.ObjVoInt(rs.Item("Br"))
                Tmp = Tmp + 1
                rs.Close()
            End With
            NajdiSledenBroj_Depoz = Tmp
        Catch ex As Exception
            ' On any failure the message is shown and Tmp is returned as it stands: 0 if the query
            ' failed before the increment.
            MsgBox(ex.Message)
            NajdiSledenBroj_Depoz = Tmp
        End Try
    End Function

    Private Sub MojKartDepoz_DodeliOdObj() Handles MojKartDepoz.DodeliOdObj
        With MojKartDepoz
            txtBroj_Depoz.Text = Konv.ObjVoStr(.Broj_Depoz)
            txtSifra_kup.Text = .Sifra_Kup
            txtSifra_Kor.Text = .Sifra_Kor
            ' The date control is set through Value rather than Text.
            txtDatum.Value = .Datum
            txtPrimen_Izn.Text = Konv.ObjVoStr(.Primen_Izn)
            txtVraten_Izn.Text = Konv.ObjVoStr(.Vraten_Izn)
        End With
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-preggr", "a-podgr", "a-pregpgr"}
    End Function

    Private Sub txtBroj_Depoz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Depoz.Validated
        MojKartDepoz.Broj_Depoz = Konv.ObjVoInt(txtBroj_Depoz.Text)
    End Sub

    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        ' Codes are trimmed before being stored, so padded input is not saved with spaces.
        MojKartDepoz.Sifra_Kup = txtSifra_kup.Text.Trim
    End Sub

    Private Sub txtSifra_Kor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kor.Validated
        MojKartDepoz.Sifra_Kor = txtSifra_Kor.Text.Trim
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojKartDepoz.Datum = txtDatum.Value
    End Sub

    Private Sub txtPrimen_Izn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrimen_Izn.Validated
        ' Amounts are stored as decimals parsed by ObjVoDec, and the box text is left unchanged.
        MojKartDepoz.Primen_Izn = Konv.ObjVoDec(txtPrimen_Izn.Text)
    End Sub

    Private Sub txtVraten_Izn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVraten_Izn.Validated
        MojKartDepoz.Vraten_Izn = Konv.ObjVoDec(txtVraten_Izn.Text)
    End Sub

End Class
