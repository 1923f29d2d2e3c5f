' Combo box listing codes and names from the code table named in bKojSifrovnik. NapolniPodatoci
' loads the whole list through the sp_podigni_sifrovnik stored procedure, keeps the current
' selection across the reload and records success in bNapolnet. Until that flag is set,
' NajdiPrikazi and PrefrliSeNaGrid replace the list with just the one entry they need to select.
' PrefrliSeNaGrid lets the user pick from a frmMatic dialog, and the Up key moves focus to the
' previous selectable control while the list is closed.
Partial Public Class OpstTugaComboBox
    Inherits OpstSifComboBox

    Private bKojSifrovnik As String
    Private bNapolnet As Boolean

    Private bKarakteristikiSifrovnici As Sifrovnici.KarakteristikiSifrovnici

    Protected Overrides Function VodeckiNuli(ByVal Sifrata As String) As Boolean
        ' Leading zeros follow the table's KarakteristikiSifrovnici setting: always, only when
        ' TekProm.DaliPoIme reports False for the code, or otherwise never.
        If bKarakteristikiSifrovnici.VodeckiNuli = Sifrovnici.KakviVodeckiNuli.VodeckiNuli Then
            Return True
        ElseIf bKarakteristikiSifrovnici.VodeckiNuli = Sifrovnici.KakviVodeckiNuli.VodeckiNuliAkoPocnuvaSoNum Then
            Return If(TekProm.DaliPoIme(Sifrata) = True, False, True)
        End If

        Return False
    End Function

    Protected Overrides Function SirinaSifra() As Integer
        Return Sifrovnici.OdrDolzSifra(bKojSifrovnik)
    End Function

    Protected Overrides Function NapolnetVeke() As Boolean
        Return bNapolnet
    End Function

    Protected Overrides Sub NapolniPodatoci(ByVal ForsPolnenje As Boolean, ByVal UslovnoPolni As Boolean)

        ' Without forcing, a conditional request or an already filled list leaves the current
        ' items untouched.
        If ForsPolnenje = False Then
            If UslovnoPolni Then Return
            If bNapolnet Then Return
        End If

        'Selektirana šifra
        Dim SelSifra As String = SelektiranaSifra()

        Dim Ime, Sifra As String
        Dim Zapis As String   '( SifPod + " " + ImePod )

        Dim myCommand As SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader

        Dim Uspeshnost As Boolean
        Dim SPNaziv As String

        ' The selection is read before the list is cleared so it can be restored afterwards. The
        ' flag drops to False first, so a failed or interrupted load leaves the list marked as not
        ' filled and a later call reloads it.
        bNapolnet = False
        BrisiCelaLista()

        myCommand = New SqlClient.SqlCommand
        SPNaziv = "sp_podigni_sifrovnik"
        Try
            With myCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = SPNaziv
                .Connection = cn
                .Parameters.Clear()

                ' @Tabela names the code table. @Greska must come back as 0 for the load to count
                ' as successful.
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", bKojSifrovnik))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
                myReader = .ExecuteReader(CommandBehavior.Default)

                BeginUpdate()

                'Mora da ima prazno
                Dodaj(" ", "")

                ' Column 0 is taken as the code and column 1 as the name, both trimmed.
                Do While myReader.Read()
                    Sifra = Konv.ObjVoStr(myReader(0)).Trim
                    Ime = Konv.ObjVoStr(myReader(1)).Trim
                    Dodaj(Sifra, Ime)
                Loop
                myReader.Close()

                'citaj ja vrednosta na ret_val (set only after the reader is closed)
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then Uspeshnost = True Else Uspeshnost = False
                If Uspeshnost = False Then
                    BrisiCelaLista()
                    EndUpdate()
                Else
                    'Od Odberi se gubi selektiranata sifra pa zatoa go pravime ova.
                    Dim Greska As Boolean
                    OdberiZapis(SelSifra, Greska)

                    bNapolnet = True

                    EndUpdate()

                End If
            End With
        Catch ex As Exception
            Uspeshnost = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
            If myReader IsNot Nothing AndAlso myReader.IsClosed = False Then myReader.Close()
        End Try
    End Sub

    Public Sub NajdiPrikazi(ByVal SifraPod As String, ByVal ImePod As String)

        'Mora da ima prazno
        If SifraPod = "" Then SifraPod = " "

        ' When the full list has not been loaded, it is replaced by just this entry so OdberiZapis
        ' has something to select. A filled list is searched as it is.
        If bNapolnet = False Then
            Me.BrisiCelaLista()
            Me.Dodaj(SifraPod, ImePod)
        End If

        Dim Greska As Boolean
        OdberiZapis(SifraPod, Greska)
    End Sub

    Protected Overrides Sub PrefrliSeNaGrid()
        Dim Fa As frmMatic
        Dim SifraPodTip As String = "", Odbrano As String
        Dim Ime, Sifra As String   'rezultati dobieni od grid-ot
        Dim Zapis As String   '( SifPod + " " + ImePod )
        Dim PrefrliNaSifPodTip As String = "I"

        'Ovde priprema paket i otvara forma
        Fa = New frmMatic(bKojSifrovnik, SifraPodTip, PrefrliNaSifPodTip)
        Fa.ShowDialog()

        Odbrano = Fa.Odbrano

        ' Focus goes to the control the dialog names as next, before the dialog is closed.
        If Not Fa.NarednaForma Is Nothing Then oForm.ActiveControl = Fa.NarednaForma

        Fa.Close()

        If Odbrano <> "" Then
            Dim p As Integer

            Dim s As Integer = 1
            ' Odbrano is split at its first space: "0012 Ime" gives p = 5, Sifra "0012" and Ime
            ' "Ime". Without a space the code is cut at the table's code width, so with width 4,
            ' "0012ABC" gives Sifra "0012" and Ime "ABC".
            p = InStr(Odbrano, " ")
            If p < 1 Then
                p = Sifrovnici.OdrDolzSifra(bKojSifrovnik) + 1
                s = 0
            End If
            Sifra = Mid(Odbrano, 1, p - 1)
            Ime = Mid(Odbrano, p + s)

            If bNapolnet = False Then
                Me.BrisiCelaLista()
                Me.Dodaj(Sifra, Ime)
            End If

            Dim Greska As Boolean
            OdberiZapis(Sifra, Greska)

        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Up with the list closed moves focus backwards instead of changing the selection. With
        ' the list open, or for any other key, base handling applies.
        Select Case msg.WParam.ToInt32()
            Case Keys.Up
                If Me.DroppedDown = False Then
                    NajdiPrethKontrola()
                    Return True
                End If
        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    Private Sub NajdiPrethKontrola()
        Dim Form As Form = Me.FindForm
        Dim NaredenaKontr As Control = Form.GetNextControl(Me, False)

        ' Walks backwards through the tab order, skipping controls that cannot take focus. If none
        ' is found, focus stays where it is.
        While NaredenaKontr Is Nothing = False AndAlso NaredenaKontr.CanSelect = False
            NaredenaKontr = Form.GetNextControl(NaredenaKontr, False)
        End While

        If NaredenaKontr Is Nothing = False Then
            Form.ActiveControl = NaredenaKontr
        End If
    End Sub

End Class
