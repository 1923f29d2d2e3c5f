' Looks up, for one article and one buyer on a given date, the price, discount, base percentage
' and a one-character flag. It does this through a single stored procedure call on the shared
' connection cn. Results come back through the ByRef arguments. The function returns True on
' success, or False after showing the error in a message box.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Public Class UKPresm

    Public Shared Function CenaNajdi(ByVal wSifArt As String, _
                                     ByVal wSifKup As String, _
                                     ByVal wDatum As Date, _
        ByRef wCena As Decimal, _
        ByRef wRabat As Decimal, _
        ByRef wCenaSoDan As String, _
        ByRef wProcOsn As Decimal) As Boolean
        ' za daden daesen artikal i kupuva vo definiran datum ja dava cenata koja vazi vo toj datum
        ' ja vraka i stapkata na danok koj vazi

        ' rezultati se vo ByRef promeniv

        wCena = 0
        ' All outputs are reset first, so a call that fails before the reads below leaves zeros
        ' and an empty flag instead of the caller's old values.
        wRabat = 0
        wCenaSoDan = ""
        wProcOsn = 0

        Dim cmd As New SqlCommand
        ' The procedure name is "uk_Prodc_" followed by TekParam.UKToken, so each token value
        ' selects a different procedure.
        Dim lStrComm As String = "uk_Prodc_" & TekParam.UKToken
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = lStrComm
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Datum_Dok", wDatum))

                ' The price output is declared with four decimal places; the discount and
                ' percentage outputs below are declared with two.
                .Parameters.Add(New SqlParameter("@cenavrati", SqlDbType.Decimal))
                .Parameters("@cenavrati").Direction = ParameterDirection.Output
                .Parameters("@cenavrati").Scale = 4

                .Parameters.Add(New SqlParameter("@rabatvrati", SqlDbType.Decimal))
                .Parameters("@rabatvrati").Direction = ParameterDirection.Output
                .Parameters("@rabatvrati").Scale = 2

                .Parameters.Add(New SqlParameter("@procosnvrati", SqlDbType.Decimal))
                .Parameters("@procosnvrati").Direction = ParameterDirection.Output
                .Parameters("@procosnvrati").Scale = 2

                ' odnosot na kupuvacot koj ja plakja stokata so dds ili bez dds
                .Parameters.Add(New SqlParameter("@DanDokVrati", SqlDbType.Char, 1))
                ' The flag is read back as a single character and returned as a string in
                ' wCenaSoDan.
                .Parameters("@DanDokVrati").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' Output parameters hold values only after ExecuteNonQuery has returned, so these
                ' reads must stay after it.
                wCena = Konv.ObjVoDec(cmd.Parameters("@cenavrati").Value)
                wRabat = Konv.ObjVoDec(cmd.Parameters("@rabatvrati").Value)
                wProcOsn = Konv.ObjVoDec(cmd.Parameters("@procosnvrati").Value)
                wCenaSoDan = Konv.ObjVoStr(cmd.Parameters("@dandokvrati").Value)

                CenaNajdi = True
            End With
        Catch ex As Exception
            ' Any exception ends here. If a conversion above fails partway, the outputs already
            ' assigned keep their new values.
            CenaNajdi = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try

    End Function

End Class
