' Builds and prints warehouse location labels. The constructor maps its filter arguments onto
' parameters of the stored procedure sp_Pecati_Whm_LokEtik and reads the returned rows. Each row
' is copied BrEtik times into the class-level KojTekstEtiketa array, then printing goes through
' PecatiOpst(1). The form, file name and printer name are stored in fields first, for later use in
' the class.
Imports System.Data
Imports System.Data.SqlClient

Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Microsoft.Office.Interop


Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal VoForma As EkranOpst, ByVal OrgEd As Integer, ByVal LokID As String, ByVal LokX As String, ByVal LokY As String, ByVal LokZ As String, ByVal BrEtik As Integer, ByVal ImeFajl As String, ByVal bImePrinter As String, ByVal bIzbraniLokacii As String, ByVal LokW As String)
        MyBase.New()

        Dim i As Integer
        Dim VrednostBarKod As String
        Dim cmd As SqlCommand
        Dim rdr As SqlDataReader

        Dim iIndex As Integer

        Dim bSqlQuery As String


        bSqlQuery = "sp_Pecati_Whm_LokEtik"
        bVoForm = VoForma
        bImeFajl = ImeFajl

        bStampacCombo = bImePrinter

        cmd = New SqlCommand

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = bSqlQuery


            .Parameters.Clear()
            ' An OrgEd of zero means no unit filter, so the procedure receives null instead of 0.
            If OrgEd <> 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_oe", DBNull.Value))
            End If

            ' Empty location parts are sent as DBNull; in VB a Nothing string also equals "" here,
            ' so it becomes null too.
            If LokID = "" Then
                .Parameters.Add(New SqlParameter("@Lokac_ID", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokac_ID", LokID))
            End If

            If LokX = "" Then
                .Parameters.Add(New SqlParameter("@Lokac_X", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokac_X", LokX))
            End If

            If LokY = "" Then
                .Parameters.Add(New SqlParameter("@Lokac_Y", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokac_Y", LokY))
            End If

            If LokZ = "" Then
                .Parameters.Add(New SqlParameter("@Lokac_Z", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokac_Z", LokZ))
            End If

            ' LokW and the selected-locations list are left out entirely when empty, unlike the
            ' parameters above, so the procedure's own defaults apply.
            If LokW <> "" Then
                .Parameters.Add(New SqlParameter("@Lokac_W", LokW))
            End If

            If bIzbraniLokacii.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Lokac_ID_Izbor", bIzbraniLokacii))
            End If

        End With

        rdr = cmd.ExecuteReader()
        VrednostBarKod = ""
        ' Starting at -1 makes the first increment land on index 0, and the value stays -1 when no
        ' row is read.
        iIndex = -1
        i = 0
        While rdr.Read

            ' Counts below 1 become 1, so each row gives at least one label: BrEtik 3 with 2 rows
            ' fills indices 0 to 5.
            If BrEtik < 1 Then
                BrEtik = 1
            End If


            For i = 0 To BrEtik - 1

                iIndex = iIndex + 1


                ' The array grows by one slot per label, and Preserve keeps the entries already
                ' filled.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(0 To iIndex)
                Else
                    ReDim Preserve KojTekstEtiketa(0 To iIndex)
                End If


                With KojTekstEtiketa(iIndex)
                    .bImeart = UCase(Konv.ObjVoStr(rdr("Lokac_Ime"))).Trim

                    .bDeklArt = UCase(Konv.ObjVoStr(rdr("Solsalix_ID"))).Trim


                    ' Joins X, Y, Z and W with single spaces, giving "A 01 02 3"; an empty part
                    ' leaves a doubled space.
                    .bSif_art = Konv.ObjVoStr(rdr("Lokac_X")).Trim


                    VrednostBarKod = Konv.ObjVoStr(rdr("Lokac_Y")).Trim
                    .bSif_art = .bSif_art & " " & VrednostBarKod

                    VrednostBarKod = Konv.ObjVoStr(rdr("Lokac_Z")).Trim
                    .bSif_art = .bSif_art & " " & VrednostBarKod

                    VrednostBarKod = Konv.ObjVoStr(rdr("Lokac_W")).Trim
                    .bSif_art = .bSif_art & " " & VrednostBarKod

                    .bSif_bar = Konv.ObjVoStr(rdr("Lokac_Barkod")).Trim

                    .bOrgEd = Konv.ObjVoInt(rdr("Sifra_Oe"))

                    ' Only a non-empty barcode gets the LK_ prefix, so a blank barcode stays
                    ' blank.
                    If .bSif_bar <> "" Then
                        .bSif_bar = "LK_" & .bSif_bar
                    End If

                End With


            Next

            ' Checked once per row, after all its copies, so a cancel keeps the labels already
            ' built.
            If bVoForm.SakaPrekin Then Exit While
        End While

        rdr.Close()


        ' Prints only when at least one label was built.
        If iIndex >= 0 Then
            PecatiOpst(1)
        End If


    End Sub


End Class
