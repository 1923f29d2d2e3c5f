' Holds PodgVirman handlers that share the connection modPrv.cn. The export runs sp_ExpVirSto for
' a date range and then has bcp write ##TmpSTO to a text file, so bcp reads the table only after
' the procedure has run. Two handlers keep a term in days (txtRok) and a value date (txtDatVal) in
' step with each other. A further handler lists the documents that sp_DokZaNalozi returns for the
' entered filters.
Imports System.Data.SqlClient
Imports KonstantniPromenlivi
Imports TipMaticenPodatok
Imports System.ComponentModel.Container
Imports System.IO
Imports WTrgP.modPrv


Partial Public Class PodgVirman
    Inherits PodgOpst

    Private Structure Dokumenti
        Dim Sifra_kup As String
        Dim EkstBroj As String
        Dim Iznos As String
        Dim Datum As String
        Dim Broj_Dok As String
        Dim Datum_Dok As String
    End Structure
    Structure StavkiIOS
        Dim sPovNal As String
        Dim sPovPrim As String
        Dim dDolzi As Decimal
        Dim dPobaruva As Decimal
    End Structure

#Region " Event handlers "

    Private Sub cmdExportSto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExportSto.Click

        Dim cmdExp As New SqlCommand
        Dim ImeNaFile As String
        Dim komanda As String
        Dim Pom As String
        ' The file-name pieces below are taken by character position from this culture-dependent
        ' string. With a dd.MM.yyyy format, positions 0–1, 3–4 and 8–9 give day, month and the
        ' last two year digits, for example "250324".
        Dim Datum As String = DateTime.Now.ToString
        ' "D" groups the export by client, and any other choice of optGrZbKomint sends "N".
        Dim GrpZb As String = "D"
        Pom = Datum.Substring(0, 2)
        ImeNaFile = ImeNaFile & Pom
        Pom = Datum.Substring(3, 2)
        ImeNaFile = ImeNaFile & Pom
        Pom = Datum.Substring(8, 2)
        ImeNaFile = ImeNaFile & Pom
        If Not optGrZbKomint.Checked Then
            GrpZb = "N"
        End If

        With cmdExp
            .Connection = modPrv.cn
            ' Any error from the drop, such as the table not existing, is swallowed so the export
            ' goes on.
            Try
                .CommandType = CommandType.Text
                .CommandText = "DROP TABLE ##TmpSTO"
                .ExecuteNonQuery()
            Catch
            End Try
            Try
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ExpVirSto"
                ' Clears the parameters so none carry over from an earlier command.
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Datum_od", txtDatDokOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDokDo.Value))
                .Parameters.Add(New SqlParameter("@ZbirnoPoKom", GrpZb))
                .ExecuteNonQuery()
                ' -c writes character data and -C850 selects code page 850. The target file is
                ' PatekaRaskn & "NalSB" & the date digits & ".txt".
                komanda = "bcp ##TmpSTO out " & PatekaRaskn & "NalSB" & ImeNaFile & ".txt" & " -c -C850 " & "-S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                ' The final True makes Shell wait for bcp to exit, so the message appears only
                ' after the file has been written.
                Shell(komanda, AppWinStyle.MinimizedNoFocus, True)
                MessageBox.Show("FORMIRAN E FILE " & PatekaRaskn & "NalSB" & ImeNaFile & ".txt")
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End With
    End Sub


    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        ' Setting txtDatVal fires txtDatVal_ValueChanged, which writes the day difference back.
        ' For example, a term of 30 gives txtDatum + 30 days, and txtRok is then rewritten as
        ' "30".
        txtDatVal.Value = DateAdd(DateInterval.Day, Konv.ObjVoInt(txtRok.Text), txtDatum.Value)
    End Sub
    Private Sub txtDatVal_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatVal.ValueChanged
        ' Whole days between txtDatum and txtDatVal; a value date before txtDatum gives a negative
        ' term.
        txtRok.Text = Konv.ObjVoStr(DateDiff(DateInterval.Day, txtDatum.Value, txtDatVal.Value))
    End Sub

    ''' <summary>
    ''' Runs when any of the seven filter fields loses focus. The list is emptied first, so it ends
    ''' up empty whenever a required filter is blank.
    ''' </summary>
    Private Sub txtDatDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.Validated, txtDatOd.Validated, txtBrDokOd.Validated, txtBrDokDo.Validated, txtSifDok.Validated, txtOrgEd.Validated, txtNivo.Validated
        Dim cmdVirman As New SqlCommand
        Dim dr As SqlDataReader
        Dim za As ListBox
        'polnime lista so dokumenti za formirane nalozi
        lblOpisDok.Items.Clear()
        If txtOrgEd.Text = "" Then Exit Sub
        If txtSifDok.Text = "" Then Exit Sub
        ' At least one end of the document-number range is required; the blank end is sent as
        ' NULL.
        If txtBrDokOd.Text = "" AndAlso txtBrDokDo.Text = "" Then Exit Sub
        With cmdVirman
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_DokZaNalozi"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(txtOrgEd.Text.Trim)))
            .Parameters.Add(New SqlParameter("@Sifra_dok", Konv.TxtVoInt16(txtSifDok.Text.Trim)))
            If Not txtBrDokOd.Text.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Konv.TxtVoInt(txtBrDokOd.Text.Trim)))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
            End If
            If Not txtBrDokDo.Text.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Konv.TxtVoInt(txtBrDokDo.Text.Trim)))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
            End If
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(txtDatOd.Value)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(txtDatDo.Value)))

            If Not txtNivo.Text.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", txtNivo.Text.Trim))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            End If
            ' KomBanSif "D" sends "B", and any other value sends "K".
            If KomBanSif = "D" Then
                .Parameters.Add(New SqlParameter("@BankaOd", "B"))
            Else
                .Parameters.Add(New SqlParameter("@BankaOd", "K"))
            End If
        End With
        dr = cmdVirman.ExecuteReader
        ' Each returned document adds four list lines: a blank separator, client code and name,
        ' amount with the currency caption, and account with bank.
        Do While dr.Read
            za = lblOpisDok

            za.Items.Add("")
            za.Items.Add(Konv.ObjVoStr(dr("Sifra_Kup")).Trim & "  " & Konv.ObjVoStr(dr("ImeKup")).Trim)
            za.Items.Add(Konv.ObjVoStr(dr("Iznos")).Trim & "  " & resTek.GetStrRob("p-den"))
            za.Items.Add(Konv.ObjVoStr(dr("Ziro")).Trim & "  " & Konv.ObjVoStr(dr("Banka")).Trim)
        Loop
        dr.Close()
    End Sub

#End Region

End Class
