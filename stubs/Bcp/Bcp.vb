' Stand-in for SQL Server's bcp: "bcp <table|db..table|##temp> out <file> -c [-C850] -S<server>
' -U<user> -P<password> [-t<sep>]" writes the table's rows to the file in character format
' (fields tab-separated or -t, rows CRLF, code page 850 with -C850). Nothing else of bcp.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Module Bcp
    Function Main(ByVal args As String()) As Integer
        If args.Length < 3 OrElse Not String.Equals(args(1), "out", StringComparison.OrdinalIgnoreCase) Then
            Console.Error.WriteLine("usage: bcp <table> out <file> -c [-C850] -S<server> -U<user> -P<password> [-t<sep>]")
            Return 1
        End If
        Dim Server, Korisnik, Lozinka As String
        Server = "" : Korisnik = "" : Lozinka = ""
        Dim Razdel As String = vbTab
        Dim Kodna As Encoding = Encoding.GetEncoding(850)
        For Each a As String In args.Skip(3)
            If a.StartsWith("-S") Then Server = a.Substring(2)
            If a.StartsWith("-U") Then Korisnik = a.Substring(2)
            If a.StartsWith("-P") Then Lozinka = a.Substring(2)
            If a.StartsWith("-t") Then Razdel = a.Substring(2)
            If a.StartsWith("-C") Then Kodna = Encoding.GetEncoding(CInt(a.Substring(2)))
        Next
        ' db..table names the table in database db; ##temp and plain names are read as they are.
        Dim Tabela As String = args(0)
        Dim Baza As String = ""
        Dim t As Integer = Tabela.IndexOf("..")
        If t > 0 Then
            Baza = Tabela.Substring(0, t)
            Tabela = Tabela.Substring(t + 2)
        End If
        Dim Vrska As String = "Data Source=" & Server & ";User ID=" & Korisnik & ";Password=" & Lozinka & If(Baza <> "", ";Initial Catalog=" & Baza, "")
        Try
            Dim Redovi As Integer = 0
            Using cn As New SqlConnection(Vrska), w As New StreamWriter(args(2), False, Kodna)
                cn.Open()
                Using k As New SqlCommand("SELECT * FROM " & Tabela, cn), r As SqlDataReader = k.ExecuteReader()
                    While r.Read()
                        Dim Polinja(r.FieldCount - 1) As String
                        For i As Integer = 0 To r.FieldCount - 1
                            Polinja(i) = If(r.IsDBNull(i), "", Convert.ToString(r.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                        Next
                        w.Write(String.Join(Razdel, Polinja) & vbCrLf)
                        Redovi += 1
                    End While
                End Using
            End Using
            Console.WriteLine(Redovi & " rows copied.")
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("Error = " & ex.Message)
            Return 1
        End Try
    End Function
End Module
