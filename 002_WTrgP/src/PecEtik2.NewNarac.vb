' Builds one label record for each copy to be printed from the lines of a single order, then
' passes them to the shared print routine. The constructor checks the three order keys and runs
' the order-lines stored procedure on the open connection. As it reads the rows, it appends
' entries to the KojTekstEtiketa array. PecatiOpst is called only after the array, the target form
' and the label file name have been set.
Imports WTrgP.DB
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class PecEtik2
    Inherits Form
#Region "VARIABLES"

#End Region
#Region "CONSTR."

    Public Sub New(ByVal VoForma As EkranOpst, ByVal OrgEd As String, ByVal SifraNar As String, ByVal BrojNar As String, ByVal LMarg As Integer, ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal KolicPoDok As DaNe, ByVal SifArtKakoBarKod As DaNe)

        SifArt_Barkod = TekParam.ZemiStr("MagStEtik_SifArt_Barkod")
        bStampacCombo = ""
        Dim cmdNarac As SqlClient.SqlCommand
        Dim tekSqlNarac As String = "sp_Pregled_Narac_Art"
        Dim rNarac As SqlClient.SqlDataReader
        bVoForm = VoForma
        bImeFajl = sKojaEtiketa
        ' Each missing key shows a message and leaves the constructor early, so no query runs and
        ' nothing is printed.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If SifraNar = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojNar = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        cmdNarac = New SqlClient.SqlCommand
        With cmdNarac
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = tekSqlNarac
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Konv.ObjVoInt(SifraNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            ' The same number is passed as both range bounds, which narrows the query to one
            ' order.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
        End With
        rNarac = cmdNarac.ExecuteReader
        ' Holds the index of the last filled entry. It stays -1 when no label is built, and that
        ' decides whether printing runs.
        Dim brojac As Integer = -1
        Dim trebamKol As Decimal
        While rNarac.Read()
            ' The copy count starts from the absolute quantity, raised to at least 1. For example,
            ' a quantity of -2.5 gives 2.5 and 0.4 gives 1. KolicPoDok Ne forces the count to 1,
            ' and the result is then multiplied by brEtik. A count of 2.5 with brEtik 2 gives 5
            ' labels, while 2.5 with brEtik 1 runs the loop only twice.
            trebamKol = Math.Abs(Konv.ObjVoDec(rNarac.Item("Kolic")))
            If trebamKol < 1 Then
                trebamKol = 1
            End If
            If KolicPoDok = DaNe.Ne Then
                trebamKol = 1
            End If
            trebamKol = trebamKol * brEtik
            For i As Decimal = 1 To trebamKol Step 1
                brojac += 1
                ' The array grows by one slot per label, and earlier entries are kept.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(brojac)
                Else
                    ReDim Preserve KojTekstEtiketa(brojac)
                End If
                Dim j As Integer = brojac
                KojTekstEtiketa(j).bSif_art = Konv.ObjVoStr(rNarac.Item("Sifra_Art")).Trim
                If SifArtKakoBarKod = DaNe.Da Then
                    KojTekstEtiketa(j).bSif_bar = KojTekstEtiketa(j).bSif_art
                Else
                    KojTekstEtiketa(j).bSif_bar = Konv.ObjVoStr(rNarac.Item("Nomen")).Trim
                End If
                KojTekstEtiketa(j).bImeart = UCase(Konv.ObjVoStr(rNarac.Item("ImeArt"))).Trim
                KojTekstEtiketa(j).bImeArt2 = UCase(Konv.ObjVoStr(rNarac.Item("ImeArt2"))).Trim
                KojTekstEtiketa(j).bDDVProc = Konv.ObjVoDouble(rNarac.Item("POsn"))
                If PecCeni = DaNe.Da Then
                    KojTekstEtiketa(j).bCena = Konv.ObjVoDouble(rNarac.Item("DokCena"))
                    ' DanDokCena D means DokCena already includes tax. For example, 118 with POsn
                    ' 18 gives 100.00 without tax and 118.00 with tax. Otherwise 100 becomes
                    ' 118.00 with tax.
                    If Konv.ObjVoStr(rNarac.Item("DanDokCena")) = "D" Then
                        KojTekstEtiketa(j).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")) / (1 + KojTekstEtiketa(j).bDDVProc / 100), 2)
                        KojTekstEtiketa(j).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")), 2)
                    Else
                        KojTekstEtiketa(j).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")), 2)
                        KojTekstEtiketa(j).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")) * (1 + KojTekstEtiketa(j).bDDVProc / 100), 2)
                    End If
                    KojTekstEtiketa(j).bCenaPak = Math.Round(KojTekstEtiketa(j).bCenaSoDDV * KojTekstEtiketa(j).bImaKomerc, 2)
                Else
                    KojTekstEtiketa(j).bCena = 0
                End If
                ' This check runs after each label, so a stop request on the form exits both loops
                ' at once. Labels that were already built are still printed.
                If bVoForm.SakaPrekin Then
                    GoTo l1
                End If
            Next
        End While
l1:
        ' The reader is closed before printing, on both the normal path and the stop path.
        rNarac.Close()
        ' Printing runs only if at least one label was built.
        If brojac >= 0 Then
            PecatiOpst(1)
        End If
    End Sub
#End Region
#Region "INIT PARAMETRI & DEFAULTS"

#End Region
#Region "VBCode Generated Parameters"

#End Region
End Class
