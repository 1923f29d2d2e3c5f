Option Strict Off
Option Explicit On
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    Dim pd As New System.Drawing.Printing.PrintDocument
    Dim ProcitajKonfig As New Zemi








#Region "128B"

#End Region
















    Dim bGoleminaFont As Integer = 9
    Dim bOffYPredCovecki As Integer = 2
    Dim bPecIme As String = DaNe.Da
    Dim bPecBarKod As String = DaNe.Da
    Dim bPecDekl As String = DaNe.Da

    ''' <summary>
    ''' A jagged table with 103 rows of seven integers each. The first integer in every row equals
    ''' the row index, so aSiteCode(n)(0) is n for every row. Keep that true if rows are added or
    ''' reordered.
    ''' </summary>
    Dim aSiteCode()() As Integer = New Integer()() { _
        New Integer() {0, 1, 2, 4, 2, 8, 2}, _
        New Integer() {1, 1, 2, 5, 2, 8, 2}, _
        New Integer() {2, 1, 2, 5, 2, 9, 2}, _
        New Integer() {3, 1, 1, 4, 1, 7, 2}, _
        New Integer() {4, 1, 1, 4, 1, 8, 2}, _
        New Integer() {5, 1, 1, 5, 1, 8, 2}, _
        New Integer() {6, 1, 1, 4, 2, 8, 1}, _
        New Integer() {7, 1, 1, 4, 2, 9, 1}, _
        New Integer() {8, 1, 1, 5, 2, 9, 1}, _
        New Integer() {9, 1, 2, 5, 1, 8, 1}, _
        New Integer() {10, 1, 2, 5, 1, 9, 1}, _
        New Integer() {11, 1, 2, 6, 1, 9, 1}, _
        New Integer() {12, 1, 1, 3, 2, 7, 3}, _
        New Integer() {13, 1, 1, 4, 2, 7, 3}, _
        New Integer() {14, 1, 1, 4, 2, 8, 3}, _
        New Integer() {15, 1, 1, 3, 3, 8, 2}, _
        New Integer() {16, 1, 1, 4, 3, 8, 2}, _
        New Integer() {17, 1, 1, 4, 3, 9, 2}, _
        New Integer() {18, 1, 2, 5, 3, 10, 1}, _
        New Integer() {19, 1, 2, 5, 1, 7, 3}, _
        New Integer() {20, 1, 2, 5, 1, 8, 3}, _
        New Integer() {21, 1, 2, 4, 3, 9, 1}, _
        New Integer() {22, 1, 2, 5, 3, 9, 1}, _
        New Integer() {23, 1, 3, 5, 2, 8, 3}, _
        New Integer() {24, 1, 3, 5, 1, 8, 2}, _
        New Integer() {25, 1, 3, 6, 1, 8, 2}, _
        New Integer() {26, 1, 3, 6, 1, 9, 2}, _
        New Integer() {27, 1, 3, 5, 2, 9, 1}, _
        New Integer() {28, 1, 3, 6, 2, 9, 1}, _
        New Integer() {29, 1, 3, 6, 2, 10, 1}, _
        New Integer() {30, 1, 2, 4, 2, 7, 2}, _
        New Integer() {31, 1, 2, 4, 2, 9, 2}, _
        New Integer() {32, 1, 2, 6, 2, 9, 2}, _
        New Integer() {33, 1, 1, 3, 1, 7, 2}, _
        New Integer() {34, 1, 1, 5, 1, 7, 2}, _
        New Integer() {35, 1, 1, 5, 1, 9, 2}, _
        New Integer() {36, 1, 1, 3, 2, 8, 1}, _
        New Integer() {37, 1, 1, 5, 2, 8, 1}, _
        New Integer() {38, 1, 1, 5, 2, 10, 1}, _
        New Integer() {39, 1, 2, 4, 1, 8, 1}, _
        New Integer() {40, 1, 2, 6, 1, 8, 1}, _
        New Integer() {41, 1, 2, 6, 1, 10, 1}, _
        New Integer() {42, 1, 1, 3, 2, 6, 3}, _
        New Integer() {43, 1, 1, 3, 2, 8, 3}, _
        New Integer() {44, 1, 1, 5, 2, 8, 3}, _
        New Integer() {45, 1, 1, 3, 3, 7, 2}, _
        New Integer() {46, 1, 1, 3, 3, 9, 2}, _
        New Integer() {47, 1, 1, 5, 3, 9, 2}, _
        New Integer() {48, 1, 3, 5, 3, 9, 2}, _
        New Integer() {49, 1, 2, 4, 1, 8, 3}, _
        New Integer() {50, 1, 2, 6, 1, 8, 3}, _
        New Integer() {51, 1, 2, 4, 3, 8, 1}, _
        New Integer() {52, 1, 2, 4, 3, 10, 1}, _
        New Integer() {53, 1, 2, 4, 3, 8, 3}, _
        New Integer() {54, 1, 3, 5, 1, 7, 2}, _
        New Integer() {55, 1, 3, 5, 1, 9, 2}, _
        New Integer() {56, 1, 3, 7, 1, 9, 2}, _
        New Integer() {57, 1, 3, 5, 2, 8, 1}, _
        New Integer() {58, 1, 3, 5, 2, 10, 1}, _
        New Integer() {59, 1, 3, 7, 2, 10, 1}, _
        New Integer() {60, 1, 3, 5, 4, 10, 1}, _
        New Integer() {61, 1, 2, 5, 1, 10, 1}, _
        New Integer() {62, 1, 4, 8, 1, 10, 1}, _
        New Integer() {63, 1, 1, 3, 1, 6, 2}, _
        New Integer() {64, 1, 1, 3, 1, 8, 2}, _
        New Integer() {65, 1, 1, 4, 1, 6, 2}, _
        New Integer() {66, 1, 1, 4, 1, 9, 2}, _
        New Integer() {67, 1, 1, 6, 1, 8, 2}, _
        New Integer() {68, 1, 1, 6, 1, 9, 2}, _
        New Integer() {69, 1, 1, 3, 2, 7, 1}, _
        New Integer() {70, 1, 1, 3, 2, 9, 1}, _
        New Integer() {71, 1, 1, 4, 2, 7, 1}, _
        New Integer() {72, 1, 1, 4, 2, 10, 1}, _
        New Integer() {73, 1, 1, 6, 2, 9, 1}, _
        New Integer() {74, 1, 1, 6, 2, 10, 1}, _
        New Integer() {75, 1, 2, 7, 1, 10, 1}, _
        New Integer() {76, 1, 2, 5, 1, 7, 1}, _
        New Integer() {77, 1, 4, 6, 3, 10, 1}, _
        New Integer() {78, 1, 2, 7, 1, 9, 1}, _
        New Integer() {79, 1, 1, 5, 4, 10, 1}, _
        New Integer() {80, 1, 1, 3, 1, 6, 4}, _
        New Integer() {81, 1, 1, 4, 1, 6, 4}, _
        New Integer() {82, 1, 1, 4, 1, 7, 4}, _
        New Integer() {83, 1, 1, 3, 4, 9, 1}, _
        New Integer() {84, 1, 1, 4, 4, 9, 1}, _
        New Integer() {85, 1, 1, 4, 4, 10, 1}, _
        New Integer() {86, 1, 4, 6, 1, 9, 1}, _
        New Integer() {87, 1, 4, 7, 1, 9, 1}, _
        New Integer() {88, 1, 4, 7, 1, 10, 1}, _
        New Integer() {89, 1, 2, 4, 2, 7, 4}, _
        New Integer() {90, 1, 2, 4, 4, 9, 2}, _
        New Integer() {91, 1, 4, 6, 2, 9, 2}, _
        New Integer() {92, 1, 1, 3, 1, 5, 4}, _
        New Integer() {93, 1, 1, 3, 1, 7, 4}, _
        New Integer() {94, 1, 1, 5, 1, 7, 4}, _
        New Integer() {95, 1, 1, 3, 4, 8, 1}, _
        New Integer() {96, 1, 1, 3, 4, 10, 1}, _
        New Integer() {97, 1, 4, 6, 1, 8, 1}, _
        New Integer() {98, 1, 4, 6, 1, 10, 1}, _
        New Integer() {99, 1, 1, 3, 3, 7, 4}, _
        New Integer() {100, 1, 1, 3, 4, 8, 3}, _
        New Integer() {101, 1, 3, 5, 1, 7, 4}, _
        New Integer() {102, 1, 4, 6, 1, 8, 3}}

    ''' <summary>
    ''' Three tables of ten entries each, indexed by a digit from 0 to 9. Every entry is exactly
    ''' seven characters of "0" and "1".
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Ten entries, indexed by a digit from 0 to 9. Each entry is six characters, each either "O"
    ''' or "E".
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' Fonts are created once per form and shared by every label the form prints.
    ''' </summary>
    Dim fKirGol As New Font(TekProm.fontTek, 16.0F, FontStyle.Regular)
    Dim fLatMal As New Font(TekProm.fontTekNum, 8.0F, FontStyle.Regular)
    Dim fLatGol As New Font("Arial Narrow", 42.0F, FontStyle.Bold)
    Dim fLatMid As New Font("Arial Narrow", 21.0F, FontStyle.Bold)


    ''' <summary>
    ''' Loads the selected articles and builds one text entry per copy of each article, then prints
    ''' only if at least one entry was built. Every filter argument is optional. Passing an empty
    ''' string, or Nothing, leaves that filter out of the query.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Komint As String, ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String, ByVal DatDodOd As String, ByVal DatDodDo As String, ByVal DatIzmOd As String, ByVal DatIzmDo As String)
        MyBase.New()
        Dim SQuery As String
        ' Stored procedure that returns the articles to print. The filters are sent as named
        ' parameters.
        SQuery = "sp_Katart_Pregled"
        bVoForm = VoForma
        bKojaEtiketa = sKojaEtiketa
        iiiBrEtik = brEtik
        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand
        With cmd
            ' cn must already be open. ExecuteReader throws if the connection is closed.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SQuery
            .Parameters.Clear()
            ' VB string comparison treats Nothing the same as "". So a missing argument and an
            ' empty one both send DBNull rather than an empty string.
            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Od", ArtOd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Od", DBNull.Value))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Do", ArtDo))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Do", DBNull.Value))
            End If
            If Podg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            End If
            If Gr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            End If
            If Tarifa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
            End If
            ' Non-empty date text is parsed with the current culture. Text that cannot be parsed,
            ' including text made only of spaces, throws FormatException before the query runs.
            If DatDodOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", Convert.ToDateTime(DatDodOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", DBNull.Value))
            End If
            If DatDodDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", Convert.ToDateTime(DatDodDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", DBNull.Value))
            End If

            If DatIzmOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", Convert.ToDateTime(DatIzmOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", DBNull.Value))
            End If
            If DatIzmDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", Convert.ToDateTime(DatIzmDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", DBNull.Value))
            End If
            If Komint <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komint))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            End If
            If Brand <> "" Then
                ' Brand is sent as a 16-bit integer, not as text, unlike the other codes.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            End If
            ' Always sent with the same fixed value, whatever filters are given.
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", "SIFRA"))

        End With
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader
        Dim ik As Integer
        Dim iBrKop As Integer
        bKojaEtiketa = sKojaEtiketa
        iiiBrEtik = brEtik

        ' Starts at -1 so the first entry gets index 0. If no rows come back, or brEtik is 0 or
        ' less, ik stays at -1 and nothing is printed.
        ik = -1
        Do While dr.Read
            ' Each article is repeated brEtik times. Every copy gets its own element and its own
            ' freshly built text.
            For iBrKop = 1 To iiiBrEtik
                ik = ik + 1
                ' The array grows by one element per copy. Preserve keeps the entries already
                ' filled in for earlier copies and earlier articles.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(ik)
                Else
                    ReDim Preserve KojTekstEtiketa(ik)
                End If
                With KojTekstEtiketa(ik)
                    ' Only the product line is assigned without a leading line break. If
                    ' NslProizvod is blank, the text starts with vbCrLf and the first printed line
                    ' is empty.
                    If NslProizvod.Trim <> "" Then
                        .bImeart = NslProizvod & " " & UCase(Konv.ObjVoStr(dr!Ime_Podg)).Trim
                    End If
                    If NslModel.Trim <> "" Then
                        ' The model line shows the article code, two spaces, then the upper-cased
                        ' article name.
                        .bImeart = .bImeart & vbCrLf & NslModel & " " & Konv.ObjVoStr(dr!Sifra_Art) & "  " & UCase(Konv.ObjVoStr(dr!Imeart)).Trim
                    End If
                    If NslProizvoditel.Trim <> "" Then
                        .bImeart = .bImeart & vbCrLf & NslProizvoditel & " " & UCase(Konv.ObjVoStr(dr!ImeKup)).Trim
                    End If
                    If NslUvoznik.Trim <> "" Then
                        ' Importer details come from the company configuration, not from the
                        ' article row, so they are the same on every label.
                        .bImeart = .bImeart & vbCrLf & NslUvoznik & " " & UCase(sImePret).Trim & " " & UCase(sAdresa).Trim & ", " & UCase(sMesto).Trim
                    End If
                    If NslStandard.Trim <> "" Then
                        .bImeart = .bImeart & vbCrLf & NslStandard & " " & UCase(Konv.ObjVoStr(dr!Alt_Ime2)).Trim
                    End If
                    ' Appended with a leading vbCrLf, so the barcode number always follows a line
                    ' break in bSif_bar.
                    If PecBarKodDek = "D" Then
                        .bSif_bar = .bSif_bar & vbCrLf & Konv.ObjVoStr(dr!Nom).Trim
                    End If
                End With
                ' Checked after each copy. Exit For leaves only the copy loop, so the read loop
                ' goes on to the next article.
                If bVoForm.SakaPrekin Then Exit For
            Next
        Loop
        ' Closed before printing so the connection is no longer held by an open reader while the
        ' labels are printed.
        dr.Close()
        ' PecatiOpst runs only when at least one entry exists, so an empty selection prints
        ' nothing.
        If ik >= 0 Then Call PecatiOpst(1)
    End Sub
End Class
