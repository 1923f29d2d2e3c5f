' Fills a code/name combo box with the bank entries of one business partner, read through the
' stored procedure SP_PregledKBanki. KomObjZemi loads the partner with BazaKomint and only queries
' the database when its ImaBanka flag is "D"; otherwise the list stays empty. Each row is keyed by
' RbrBan and shows the ZiroSka, ImeBanka and ImeKor values joined by spaces. The shared connection
' cn must already be open.
Imports System.Data.SqlClient
Imports System.Windows.Forms



Public Class UnvKomBanki

    'na Komint Prodazba
    Public Shared Sub KomObjZemi(ByVal SifKup As String, ByVal lstObj As OpstSifComboBox)
        Dim GlavKomb As New BazaKomint

        ' Clearing first means that a missing partner, or one without the flag, leaves an empty
        ' list rather than the previous partner's entries.
        lstObj.BrisiCelaLista()

        Dim G As Greski
        If GlavKomb.Podigni(SifKup, PodigniOpcii.Postoecki, G) Then
            If GlavKomb.ImaBanka = "D" Then
                CistoObjZemi(SifKup, lstObj)
            End If
        End If
    End Sub

    Private Shared Sub CistoObjZemi(ByVal SifKup As String, ByVal lstObj As OpstSifComboBox)

        Dim KojSif As String
        Dim KojNaziv As String
        Dim ImeBanka As String
        Dim ImeKor As String = ""

        Dim KolkuObj As Integer = 0

        Dim cmdPodigni As New SqlCommand
        Dim SQLstr As String = "SP_PregledKBanki"
        Dim rdrPodigni As SqlDataReader
        Dim Uspeshno As Boolean
        'Kreiraj SQL Command
        Try
            With cmdPodigni
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQLstr
                .Connection = cn

                .Parameters.Clear()

                'Dodadi parametri
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                rdrPodigni = .ExecuteReader(CommandBehavior.Default)

                While rdrPodigni.Read
                    KojSif = rdrPodigni.Item("RbrBan").ToString

                    ImeBanka = rdrPodigni.Item("ImeBanka").ToString
                    ImeKor = rdrPodigni.Item("ImeKor").ToString

                    ' E.g. ZiroSka "300", ImeBanka "B1" and ImeKor "K" give the text "300 B1 K".
                    KojNaziv = rdrPodigni.Item("ZiroSka").ToString & " " & ImeBanka & " " & ImeKor

                    lstObj.Dodaj(KojSif, KojNaziv)

                    If KojSif <> "0" Then KolkuObj += 1
                End While
                rdrPodigni.Close()
                ' The return value is set only after the reader is closed.
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Uspeshno = True
                Else
                    Uspeshno = False
                    ' A nonzero return value discards rows already added in the loop, so the list
                    ' ends up either complete or empty.
                    lstObj.BrisiCelaLista()
                End If


            End With

        Catch SQXcp As Exception

            'GREŠKA VO KOMUNIKACIJA SO SQL SERVER
            Uspeshno = False
            MessageBox.Show(SQXcp.GetBaseException.ToString & " " & SQXcp.Message)
            ' The reader is still Nothing if the failure happened before ExecuteReader, so it is
            ' checked before closing.
            If Not rdrPodigni Is Nothing AndAlso Not rdrPodigni.IsClosed() Then rdrPodigni.Close()

        End Try


    End Sub

End Class
