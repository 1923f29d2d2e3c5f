' Helpers that read business-partner data: the partner's name, its pricing code with two annex
' values and a discount, the count of prices defined for it, and its list of Obj entries. The name
' and pricing lookups go through BazaKomint.Podigni. The Obj list and the price count call the
' stored procedures SP_PregledKObjekti and SP_ImaCenZaKom on the shared connection cn. Each lookup
' falls back to an empty string, zero or an empty list instead of raising an error, and database
' failures are shown in a message box.
Imports System.Data.SqlClient
Imports System.Windows.Forms


Public Class UnvKomObj

    Public Shared Function KomDajIme(ByVal SifKup As String) As String
        ' A blank or all-space code returns "" without touching the database.
        If SifKup.Trim = "" Then Return ""

        Dim GlavKomb As New BazaKomint

        Dim G As Greski
        If Not GlavKomb.Podigni(SifKup, PodigniOpcii.Postoecki, G) Then
            ' A partner that is not found also yields "", so callers cannot tell it apart from a
            ' blank code.
            Return ""
        End If

        Return GlavKomb.ImeKup
    End Function


    'na Komint Prodazba
    Public Shared Sub KomObjZemi(ByVal SifKup As String, ByVal lstObj As OpstSifComboBox)
        Dim GlavKomb As New BazaKomint

        ' Cleared before the lookup so that a missing partner, or an ImaObj flag other than "D",
        ' leaves the combo box empty.
        lstObj.BrisiCelaLista()

        Dim G As Greski
        If GlavKomb.Podigni(SifKup, PodigniOpcii.Postoecki, G) Then
            If GlavKomb.ImaObj = "D" Then
                CistoObjZemi(SifKup, lstObj)
            End If
        End If
    End Sub

    Private Shared Sub CistoObjZemi(ByVal SifKup As String, ByVal lstObj As OpstSifComboBox)

        Dim KojSif As String
        Dim KojNaziv As String


        Dim KolkuObj As Integer = 0

        Dim cmdPodigni As New SqlCommand
        Dim SQLstr As String = "SP_PregledKObjekti"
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
                    ' Sifra_Obj becomes the key and ImeObj the shown text of each added item.
                    KojSif = rdrPodigni.Item("Sifra_Obj").ToString
                    KojNaziv = rdrPodigni.Item("ImeObj").ToString

                    lstObj.Dodaj(KojSif, KojNaziv)

                    If KojSif <> "0" Then KolkuObj += 1

                End While
                rdrPodigni.Close()
                ' The return value is set only after the reader is closed.
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Uspeshno = True
                Else
                    Uspeshno = False
                    ' A nonzero return value removes any items already added from the reader,
                    ' leaving an empty list.
                    lstObj.BrisiCelaLista()
                End If


            End With

        Catch SQXcp As Exception

            'GREŠKA VO KOMUNIKACIJA SO SQL SERVER
            Uspeshno = False
            MessageBox.Show(SQXcp.GetBaseException.ToString & " " & SQXcp.Message)
            ' The reader is Nothing when the failure came before ExecuteReader, so it is checked
            ' before closing.
            If Not rdrPodigni Is Nothing AndAlso Not rdrPodigni.IsClosed() Then rdrPodigni.Close()


        End Try


    End Sub

    Public Shared Function CenKolkuZaKom(ByVal SifKup As String) As Integer
        Dim KolPar As Integer = 0

        Dim cmdCenZaKomint As New SqlCommand

        Dim SQLstr As String = "SP_ImaCenZaKom"

        Dim Uspeshno As Boolean

        'Kreiraj SQL Command
        Try
            With cmdCenZaKomint
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQLstr
                .Connection = cn

                .Parameters.Clear()

                'Dodadi parametri
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                ' This output parameter receives the count, and it is read only when the
                ' procedure's return value is 0.
                .Parameters.Add(New SqlParameter("@KolkuCeni", SqlDbType.Int))
                .Parameters("@KolkuCeni").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()


                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Uspeshno = True
                Else
                    Uspeshno = False
                End If

                If Uspeshno = True Then
                    KolPar = ObjVoInt(cmdCenZaKomint.Parameters("@KolkuCeni").Value)
                End If

            End With

        Catch SQXcp As Exception

            'GREŠKA VO KOMUNIKACIJA SO SQL SERVER
            Uspeshno = False
            MessageBox.Show(SQXcp.GetBaseException.ToString & " " & SQXcp.Message)

        End Try


        ' Returns 0 when the procedure reports an error, when the call throws, or when the partner
        ' has no prices.
        Return KolPar


    End Function


    Public Shared Function KomDajKojaCena_i_Aneksi(ByVal SifKup As String, ByRef Aneks1 As String, ByRef Aneks2 As String, ByRef Rabat As Decimal) As String
        ' For a blank code the method returns before the ByRef outputs are reset, so Aneks1,
        ' Aneks2 and Rabat keep whatever the caller passed in.
        If SifKup.Trim = "" Then Return ""
        Dim GlavKomb As New BazaKomint

        ' Reset here so that a partner that cannot be loaded gives "", "" and 0 alongside the ""
        ' result.
        Aneks1 = ""
        Aneks2 = ""
        Rabat = 0


        Dim G As Greski
        With GlavKomb
            If .Podigni(SifKup, PodigniOpcii.Postoecki, G) Then
                Aneks1 = .Aneks1
                Aneks2 = .Aneks2
                ' Rabat is taken from the partner's UcesKom value.
                Rabat = .UcesKom


                Return .KojaCenaKom
            End If
        End With


        Return ""
    End Function
End Class
