''' <summary>
''' Shows the first table of a DataSet in a modal IzvPreglBrz report window, with one shared routine
''' for each report kind. Each routine picks a stored procedure name and a window title from its
''' arguments or from TekParam.Drzava. It renames the first table to that procedure name and passes
''' the same string as the first IzvPreglBrz constructor argument. The form is placed at the
''' screen's top-left corner and given the data through PostTekRep. It is shown only when the table
''' has rows and is always disposed in a Finally block, while exceptions inside the Try appear in a
''' message box.
''' </summary>
Public Class IzvBrz

    Public Shared Sub PredPriemList(ByVal dsSpremen As DataSet, ByVal wTipImport As String)
        Dim myIzvPreglBrz As IzvPreglBrz
        Dim wSqlSelEx, wCommandTextPrePriem, wCommandTextGrp, wSqlComText, wImeIzv, wParams As String

        wCommandTextPrePriem = "spsp_PredPriem"
        wImeIzv = "Predprijem - import"

        ' Only the exact value "D" switches to spsp_Dopuna and the "Dopuna - import" title. Any
        ' other value, including an empty string, keeps the predprijem defaults.
        If wTipImport = "D" Then
            wCommandTextPrePriem = "spsp_Dopuna"
            wImeIzv = "Dopuna - import"
        End If

        wParams = ""
        wCommandTextGrp = ""

        ' dsSpremen must hold at least one table. After the rename, the table name equals the
        ' first constructor argument.
        dsSpremen.Tables(0).TableName = wCommandTextPrePriem

        myIzvPreglBrz = New IzvPreglBrz(wCommandTextPrePriem, wImeIzv, wCommandTextGrp, wParams, 800)

        myIzvPreglBrz.StartPosition = FormStartPosition.Manual
        myIzvPreglBrz.Location = New Point(0, 0)
        myIzvPreglBrz.Text = wImeIzv
        ' PredPriem runs before the data is posted. Both calls sit outside the Try, so an
        ' exception from either goes to the caller rather than to the message box below.
        myIzvPreglBrz.PredPriem()
        myIzvPreglBrz.PostTekRep(dsSpremen)
        Try
            ' With an empty table nothing is shown, but the Finally block still disposes the form.
            If dsSpremen.Tables(0).Rows.Count > 0 Then
                myIzvPreglBrz.Startuvaj()
                myIzvPreglBrz.ShowDialog()
            End If
        Catch myEx As Exception
            MessageBox.Show(myEx.Message)
        Finally
            ' ShowDialog does not dispose a form when it closes, so the form is released here on
            ' every path through the Try.
            myIzvPreglBrz.Dispose()
        End Try


    End Sub

    Public Shared Sub RazlTarDokList(ByVal dsSpremen As DataSet, ByVal wDaliPOsnPren As String)
        Dim myIzvPreglBrz As IzvPreglBrz
        Dim wSqlSelEx, wCommandTextPrePriem, wCommandTextGrp, wSqlComText, wImeIzv, wParams As String

        wCommandTextPrePriem = "spsp_RazlTarDok"
        wImeIzv = "DDV stapki - razlika"

        ' The title depends on the country code. For example, "KS" gives "TVSH - diferenca", "HR"
        ' gives "PDV Stope - razlike", and any unlisted code keeps the default title.
        If TekParam.Drzava = "KS" Then
            wImeIzv = "TVSH - diferenca"
        ElseIf TekParam.Drzava = "SR" OrElse TekParam.Drzava = "HR" OrElse _
                TekParam.Drzava = "CG" OrElse TekParam.Drzava = "BH" Then
            wImeIzv = "PDV Stope - razlike"
        End If

        ' "D" selects spsp_RazlTarDokPOsn, so the table gets that name too. The title is not
        ' affected.
        If wDaliPOsnPren = "D" Then
            wCommandTextPrePriem = "spsp_RazlTarDokPOsn"

        End If

        wParams = ""
        wCommandTextGrp = ""

        dsSpremen.Tables(0).TableName = wCommandTextPrePriem

        myIzvPreglBrz = New IzvPreglBrz(wCommandTextPrePriem, wImeIzv, wCommandTextGrp, wParams, 800)

        myIzvPreglBrz.StartPosition = FormStartPosition.Manual
        myIzvPreglBrz.Location = New Point(0, 0)
        myIzvPreglBrz.Text = wImeIzv
        myIzvPreglBrz.PredPriem()
        myIzvPreglBrz.PostTekRep(dsSpremen)
        Try
            If dsSpremen.Tables(0).Rows.Count > 0 Then
                myIzvPreglBrz.Startuvaj()
                myIzvPreglBrz.ShowDialog()
            End If
        Catch myEx As Exception
            MessageBox.Show(myEx.Message)
        Finally
            myIzvPreglBrz.Dispose()
        End Try
    End Sub

    Public Shared Sub RazlFaktCeniList(ByVal dsSpremen As DataSet)
        Dim myIzvPreglBrz As IzvPreglBrz
        Dim wSqlSelEx, wCommandTextPrePriem, wCommandTextGrp, wSqlComText, wImeIzv, wParams As String

        wCommandTextPrePriem = "spsp_RazlFaktCeniDok"
        wImeIzv = "Fakturni ceni i rabati - razliki"

        If TekParam.Drzava = "KS" Then
            wImeIzv = "çmimi faturë - diferenca"
        ElseIf TekParam.Drzava = "SR" OrElse TekParam.Drzava = "HR" OrElse _
                TekParam.Drzava = "CG" OrElse TekParam.Drzava = "BH" Then
            wImeIzv = "Fakturne cene i rabati - razlike"
        End If

        wParams = ""
        wCommandTextGrp = ""

        dsSpremen.Tables(0).TableName = wCommandTextPrePriem

        ' The flow matches the other routines. Only the procedure name, the title and the last
        ' constructor argument differ.
        myIzvPreglBrz = New IzvPreglBrz(wCommandTextPrePriem, wImeIzv, wCommandTextGrp, wParams, 1000)

        myIzvPreglBrz.StartPosition = FormStartPosition.Manual
        myIzvPreglBrz.Location = New Point(0, 0)
        myIzvPreglBrz.Text = wImeIzv

        myIzvPreglBrz.PredPriem()
        myIzvPreglBrz.PostTekRep(dsSpremen)

        Try
            If dsSpremen.Tables(0).Rows.Count > 0 Then
                myIzvPreglBrz.Startuvaj()
                myIzvPreglBrz.ShowDialog()
            End If
        Catch myEx As Exception
            MessageBox.Show(myEx.Message)
        Finally
            myIzvPreglBrz.Dispose()
        End Try

    End Sub

    Public Shared Sub ImpRezList(ByVal dsSpremen As DataSet, ByVal wImeIzv As String)
        Dim myIzvPreglBrz As IzvPreglBrz
        Dim wSqlSelEx, wCommandTextPrePriem, wCommandTextGrp, wSqlComText, wParams As String

        wCommandTextPrePriem = "spsp_impgenstep"
        ' The argument doubles as an optional procedure name. An empty string keeps
        ' spsp_impgenstep and any other text replaces it, after which the parameter is reused for
        ' the fixed title.
        If wImeIzv <> "" Then wCommandTextPrePriem = wImeIzv

        wImeIzv = "IMPORT ITEMS - ANALYSIS"
        wParams = ""
        wCommandTextGrp = ""

        dsSpremen.Tables(0).TableName = wCommandTextPrePriem

        myIzvPreglBrz = New IzvPreglBrz(wCommandTextPrePriem, wImeIzv, wCommandTextGrp, wParams, 900)

        myIzvPreglBrz.StartPosition = FormStartPosition.Manual
        myIzvPreglBrz.Location = New Point(0, 0)
        myIzvPreglBrz.Text = wImeIzv
        ' Unlike PredPriemList, RazlTarDokList and RazlFaktCeniList, this routine posts the data
        ' without calling PredPriem first.
        myIzvPreglBrz.PostTekRep(dsSpremen)
        Try
            If dsSpremen.Tables(0).Rows.Count > 0 Then
                myIzvPreglBrz.Startuvaj()
                myIzvPreglBrz.ShowDialog()
            End If
        Catch myEx As Exception
            MessageBox.Show(myEx.Message)
        Finally
            myIzvPreglBrz.Dispose()
        End Try

    End Sub

    Public Shared Sub NoviC_Stil_List(ByVal dsSpremen As DataSet, ByVal wImeIzv As String)
        Dim myIzvPreglBrz As IzvPreglBrz
        Dim wSqlSelEx, wCommandTextPrePriem, wCommandTextGrp, wSqlComText, wParams As String

        wCommandTextPrePriem = "spsp_stil_noviceni"
        ' As in ImpRezList, a non-empty argument replaces spsp_stil_noviceni as the table and
        ' procedure name before the parameter is overwritten with the "NEW PRICES" title.
        If wImeIzv <> "" Then wCommandTextPrePriem = wImeIzv

        wImeIzv = "NEW PRICES"
        wParams = ""
        wCommandTextGrp = ""

        dsSpremen.Tables(0).TableName = wCommandTextPrePriem

        myIzvPreglBrz = New IzvPreglBrz(wCommandTextPrePriem, wImeIzv, wCommandTextGrp, wParams, 900)

        myIzvPreglBrz.StartPosition = FormStartPosition.Manual
        myIzvPreglBrz.Location = New Point(0, 0)
        myIzvPreglBrz.Text = wImeIzv
        myIzvPreglBrz.PostTekRep(dsSpremen)
        Try
            If dsSpremen.Tables(0).Rows.Count > 0 Then
                myIzvPreglBrz.Startuvaj()
                myIzvPreglBrz.ShowDialog()
            End If
        Catch myEx As Exception
            MessageBox.Show(myEx.Message)
        Finally
            myIzvPreglBrz.Dispose()
        End Try

    End Sub

End Class
