''' <summary>
''' Builds, fills and runs an IzvPreglAuto report window for a few fixed purposes. Each method
''' follows the same order: create the window, set its caption and output target, prepare it, pass
''' it data through PostTekRep, call Startuvaj, show it if required, then dispose it. The two lookup
''' methods take their rows from a caller's SqlCommand and return the chosen article code and name
''' through ByRef parameters. The price analysis takes a ready DataSet and only displays it.
''' </summary>
Public Class IzvAuto
    Public Shared Sub PrebarDel(ByVal EkranPrinter As String, ByVal cmdSpremen As SqlClient.SqlCommand, ByRef wNajdenArtikl As String, ByRef wNajdenoIme As String, ByVal wPoKoloni As Boolean)
        Dim RptName As String = IzvPreglOpst.ImeRptKojStoGoNema()
        Dim cmdText As String = cmdSpremen.CommandText
        Dim WhereCon As String = ""
        Dim WhereConEx As String = ""
        Dim RepForm As String = "Prebaraj artikl"

        Dim Rep As New IzvPreglAuto(RptName, cmdText, RepForm, WhereCon, WhereConEx, Nothing, Nothing)
        Rep.Text = RepForm
        Rep.OutPutNa = EkranPrinter
        Rep.NajdenArtikl = ""
        ' This preparation call is the only step where PrebarDel differs from ListaAvto.
        Rep.Auto_Prebar()
        Rep.PostTekRep(cmdSpremen)
        Rep.Startuvaj()

        ' The code is cleared up front, so it stays empty unless the window is shown with "G";
        ' wNajdenoIme keeps the caller's value in that case.
        wNajdenArtikl = ""
        If EkranPrinter = "G" Then
            Rep.ShowDialog()
            wNajdenArtikl = Rep.NajdenArtikl
            wNajdenoIme = Rep.NajdenoIme
        End If
        ' Dispose runs on both paths, so the found values must be read before this line.
        Rep.Dispose()

    End Sub

    Public Shared Sub ListaAvto(ByVal EkranPrinter As String, ByVal cmdSpremen As SqlClient.SqlCommand, ByRef wNajdenArtikl As String, ByRef wNajdenoIme As String)
        Dim RptName As String = IzvPreglOpst.ImeRptKojStoGoNema()
        Dim cmdText As String = cmdSpremen.CommandText
        Dim WhereCon As String = ""
        Dim WhereConEx As String = ""
        Dim RepForm As String = "Prebaraj artikl"

        Dim Rep As New IzvPreglAuto(RptName, cmdText, RepForm, WhereCon, WhereConEx, Nothing, Nothing)
        Rep.Text = RepForm
        Rep.OutPutNa = EkranPrinter
        Rep.NajdenArtikl = ""
        ' Uses Art_Za_Kup_Prebar where PrebarDel uses Auto_Prebar; the rest is identical.
        Rep.Art_Za_Kup_Prebar()
        Rep.PostTekRep(cmdSpremen)
        Rep.Startuvaj()

        wNajdenArtikl = ""
        If EkranPrinter = "G" Then
            Rep.ShowDialog()
            wNajdenArtikl = Rep.NajdenArtikl
            wNajdenoIme = Rep.NajdenoIme
        End If
        Rep.Dispose()

    End Sub

    Public Shared Sub AnalizaProdCeni(ByVal dsSpremen As DataSet)
        Dim RptName As String = IzvPreglOpst.ImeRptKojStoGoNema()
        Dim cmdText As String = "spsp_AnalizaProdCeni"
        Dim WhereCon As String = ""
        Dim WhereConEx As String = ""
        Dim RepForm As String = "Analiza na proda`ni ceni"
        Dim Rep As New IzvPreglAuto(RptName, cmdText, RepForm, WhereCon, WhereConEx, Nothing, Nothing)
        Rep.Text = RepForm

        ' Output is fixed to "G", so this window is always shown modally and returns nothing.
        Rep.OutPutNa = "G"
        ' The first table is renamed to the procedure name also passed as cmdText; a DataSet with
        ' no tables fails here.
        dsSpremen.Tables(0).TableName = cmdText
        Rep.PostTekRep(dsSpremen)
        Rep.Startuvaj()
        Rep.ShowDialog()
        Rep.Dispose()
    End Sub

End Class
