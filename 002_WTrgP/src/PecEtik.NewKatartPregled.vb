' Builds one label text entry for each requested copy of each row returned by the
' sp_Katart_Pregled stored procedure, then prints them. The constructor turns its filter strings
' into procedure parameters, reads the rows over the shared connection cn, and appends entries to
' the KojTekstEtiketa array. Each entry's text is built from the caption fields NslProizvod,
' NslModel, NslProizvoditel, NslUvoznik and NslStandard, plus sImePret, sAdresa and sMesto.
' bVoForm is stored before reading starts because its SakaPrekin flag is checked during the read
' loop, and PecatiOpst(1) is called only after the reader is closed.
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form








#Region "128B"

#End Region


    ''' <summary>
    ''' Any filter passed as an empty string is sent to the procedure as NULL, and brEtik sets how
    ''' many copies are made of each row.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Komint As String, ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String, ByVal DatDodOd As String, ByVal DatDodDo As String, ByVal DatIzmOd As String, ByVal DatIzmDo As String)
        MyBase.New()
        Dim SQuery As String
        SQuery = "sp_Katart_Pregled"
        bVoForm = VoForma
        bKojaEtiketa = sKojaEtiketa
        iiiBrEtik = brEtik
        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand
        With cmd
            ' cn must already be open, since ExecuteReader throws on a closed connection.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SQuery
            .Parameters.Clear()
            ' VB's <> treats Nothing as equal to an empty string, so a Nothing filter is also sent
            ' as DBNull.Value.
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
            If DatDodOd <> "" Then
                ' Convert.ToDateTime parses with the current culture, and text it cannot parse
                ' throws a FormatException before the procedure runs.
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
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", "SIFRA"))

        End With
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader
        Dim ik As Integer
        Dim iBrKop As Integer
        bKojaEtiketa = sKojaEtiketa
        iiiBrEtik = brEtik

        ' ik holds the last filled index across all rows. With brEtik = 3 and two rows, the first
        ' row fills entries 0 to 2 and the second fills 3 to 5, giving six entries. With no rows,
        ' or with brEtik of zero or less, ik stays -1.
        ik = -1
        Do While dr.Read
            For iBrKop = 1 To iiiBrEtik
                ik = ik + 1
                If KojTekstEtiketa Is Nothing Then
                    ' The array grows by one element per copy, so each copy is a separate entry
                    ' with the same text.
                    ReDim KojTekstEtiketa(ik)
                Else
                    ReDim Preserve KojTekstEtiketa(ik)
                End If
                With KojTekstEtiketa(ik)
                    ' A blank caption drops its whole line. Later lines are prefixed with vbCrLf,
                    ' so when NslProizvod is blank the text begins with a line break.
                    If NslProizvod.Trim <> "" Then
                        .bImeart = NslProizvod & " " & UCase(Konv.ObjVoStr(dr!Ime_Podg)).Trim
                    End If
                    If NslModel.Trim <> "" Then
                        .bImeart = .bImeart & vbCrLf & NslModel & " " & Konv.ObjVoStr(dr!Sifra_Art) & "  " & UCase(Konv.ObjVoStr(dr!Imeart)).Trim
                    End If
                    If NslProizvoditel.Trim <> "" Then
                        .bImeart = .bImeart & vbCrLf & NslProizvoditel & " " & UCase(Konv.ObjVoStr(dr!ImeKup)).Trim
                    End If
                    If NslUvoznik.Trim <> "" Then
                        .bImeart = .bImeart & vbCrLf & NslUvoznik & " " & UCase(sImePret).Trim & " " & UCase(sAdresa).Trim & ", " & UCase(sMesto).Trim
                    End If
                    If NslStandard.Trim <> "" Then
                        .bImeart = .bImeart & vbCrLf & NslStandard & " " & UCase(Konv.ObjVoStr(dr!Alt_Ime2)).Trim
                    End If
                    ' The Nom column is appended to bSif_bar after a line break, and only when
                    ' PecBarKodDek is exactly D.
                    If PecBarKodDek = "D" Then
                        .bSif_bar = .bSif_bar & vbCrLf & Konv.ObjVoStr(dr!Nom).Trim
                    End If
                End With
                ' Checked after each copy. Exit Do leaves the copy loop and the read loop; the
                ' entries built so far are still printed below.
                If bVoForm.SakaPrekin Then Exit Do
            Next
        Loop
        dr.Close()
        ' PecatiOpst runs only when at least one entry exists, and this includes the case where
        ' reading stopped early through SakaPrekin.
        If ik >= 0 Then Call PecatiOpst(1)
    End Sub
End Class
