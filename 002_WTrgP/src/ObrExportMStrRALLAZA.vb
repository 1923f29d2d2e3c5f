' Exports a fixed set of datasets from the database into tab-separated .D text files, optionally
' limited to the date range typed on the form. The user ticks which datasets to export, and
' IzvrsiObrabotka then runs each ticked export in its own fixed order, adding a success or failure
' line to the status text after each one. Every ExportX function pairs with a PodigniX function
' that fills a DataSet from a stored procedure over the shared connection cn. It writes that
' dataset's first table through DataSetToTxtSoTab into the folder from the PatekaExport setting,
' then copies the file into a per-run folder built from the PatekaSigma setting plus a minute
' timestamp. Six of the exports also pass the two form dates to their procedures and append to an
' existing file instead of replacing it.
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class ObrExportMStrRALLAZA
    Inherits ObrOpst


#Region " Konstruktor "
    ''' <summary>
    ''' Hands an empty first argument and the caller's option string to the ObrOpst base
    ''' constructor, then builds the designer controls; txtDatumOd, the check boxes and TekstPoraki,
    ''' which every other method uses, exist only after InitializeComponent has run.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' Required by the Windows Form Designer
        InitializeComponent()
    End Sub
#End Region

    Protected Overrides Function ImeObrabotka() As String
        ' Fixed processing title returned to the base class.
        ImeObrabotka = "EXPORT RALLAZA"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        ' Always answers False to the base class; this form has no other override that reacts to
        ' it.
        Return False
    End Function
    ''' <summary>
    ''' Lays out the form with base-class helpers: the left panel gets an ungrouped block with the
    ''' from and to date fields, then a check-box group with one box per export; the right panel is
    ''' opened and defined last. Each box here matches one branch in IzvrsiObrabotka and one default
    ''' in DrugoLoad, so adding an export means touching all three places.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovBezGroup()
        ' These two date fields feed @Datum_Od and @Datum_Do in the six date-ranged Podigni
        ' functions; the other exports ignore them.
        DodPoleMe("m-datod", 8, Me.lblDatumOd, txtDatumOd)
        DodPoleMe("m-datdo", 8, Me.lblDatumDo, txtDatumDo)
        ZavrsiNovBezGroup()

        ' The order of the boxes is only their display order; IzvrsiObrabotka runs the exports in
        ' its own sequence, for example exchange rates before articles.
        NovGroupCheckBox(grboxOpcii, pnlLev, "m-eksport")
        DodPoleCheckBox("m-promocii", chPromocii)
        DodPoleCheckBox("meni-art", chArtikli)
        DodPoleCheckBox("m-dobavuvaci", chDobav)
        DodPoleCheckBox("m-brvlez", chBrojVlez)
        DodPoleCheckBox("m-regulacii", chRegul)
        DodPoleCheckBox("m-devizni_fra", chDevNar)
        DodPoleCheckBox("p-zaliha", chZaliha)
        DodPoleCheckBox("m-naracki", chNaracki)
        DodPoleCheckBox("p-prodazba", chProdazba)
        DodPoleCheckBox("m-valuten_kurs", chValKurs)
        DodPoleCheckBox("nabavni_ceni", chNabCeni)

        ZavrsiGroupCheckBox(390)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    ''' <summary>
    ''' Folder that receives the copies. IzvrsiObrabotka overwrites it at the start of every run
    ''' before any export reads it, so this literal is never the copy target in the code shown.
    ''' </summary>
    Dim wPatekaSigma As String = "C:\Sigma\Mstr"
    ''' <summary>
    ''' Read once, when the form object is created, from TekOpc.TimeOutPogolem. A later change to
    ''' that option does not reach this form. Every Podigni function uses it as the command timeout
    ''' in seconds.
    ''' </summary>
    Dim wSqlTimeout As Integer = TekOpc.TimeOutPogolem
    ''' <summary>
    ''' Folder where the .D files are written first; DrugoLoad replaces this literal with the
    ''' PatekaExport setting.
    ''' </summary>
    Dim wPatekaExport As String = "C:\Sigma"
    Protected Overrides Sub DrugoLoad()
        ' Puts the cursor in the start date so the user can type the range at once.
        Me.ActiveControl = txtDatumOd
        ' Every export builds its file path from this value with a backslash and a file name, so
        ' the setting must be a folder path without a trailing backslash to give a single
        ' separator.
        wPatekaExport = Zemi.ZemiKonfig("PatekaExport")
        ' All eleven boxes start ticked, so a run with no changes produces all thirteen files,
        ' because promotions and regulations each write two.
        Me.chPromocii.Checked = True
        Me.chArtikli.Checked = True
        Me.chDobav.Checked = True
        Me.chBrojVlez.Checked = True
        Me.chRegul.Checked = True
        Me.chDevNar.Checked = True
        Me.chZaliha.Checked = True
        Me.chNaracki.Checked = True
        Me.chProdazba.Checked = True
        Me.chValKurs.Checked = True
        Me.chNabCeni.Checked = True
    End Sub
    ''' <summary>
    ''' After confirmation, focus goes back to the start date, ready for the next range.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed height value handed to the base class for this form.
        Return 600
    End Function
    ''' <summary>
    ''' Runs the ticked exports one after another on the UI thread and keeps a running log in
    ''' TekstPoraki: a start line, an attempt line and a result line per export, and a closing line.
    ''' When an export returns False, only its failure line is logged and the sequence moves on to
    ''' the next ticked export. Exceptions raised outside the Podigni try blocks, such as from
    ''' File.Copy, are not caught in this method and stop the remaining exports.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        ' Builds the per-run copy folder by appending the ddMMyyyyHHmm stamp directly to the
        ' configured path with no separator. A setting ending in \M becomes \M followed by twelve
        ' digits for day, month, year, hour and minute. Two runs in the same clock minute
        ' therefore share one folder.
        wPatekaSigma = Zemi.ZemiKonfig("PatekaSigma") & Now.ToString("ddMMyyyyHHmm")
        ' DoEvents lets the form repaint the status text between long database calls, since all
        ' the work runs on the UI thread. It also processes any pending user input while the run
        ' is in progress.
        System.Windows.Forms.Application.DoEvents()

        TekstPoraki.Text = "Zapo~nuvam......."
        ' Promotions produce two files in sequence, PROMO.D and then PROMO_PROD.D. The second is
        ' attempted even when the first failed.
        If chPromocii.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Promocii......"
            System.Windows.Forms.Application.DoEvents()
            If ExportPromo() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Promo"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Promo"
            End If
            System.Windows.Forms.Application.DoEvents()
            TekstPoraki.Text &= vbCrLf & "Eksport Promocii Stavki......"
            System.Windows.Forms.Application.DoEvents()
            If ExportPromoStavki() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Promocii Stavki"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Promocii Stavki"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        ' Each remaining block follows one pattern: it logs an attempt line, flushes the UI, runs
        ' a single export and logs that export's result.
        If chDobav.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Dobavuvaci......"
            System.Windows.Forms.Application.DoEvents()
            If ExportDobav() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Dobavuvaci"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Dobavuvaci"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        If chBrojVlez.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Brojac Vlezovi......"
            System.Windows.Forms.Application.DoEvents()
            If ExportBrDenoviVlez() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Brojac Vlezovi"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Brojac Vlezovi"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        ' Exchange rates run before the articles and date-ranged exports; no export reads
        ' another's output, so this order only affects the order of files and log lines.
        If chValKurs.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Valuten Kurs......"
            System.Windows.Forms.Application.DoEvents()
            If ExportValutenKurs() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Valuten Kurs"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Valuten Kurs"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        If chArtikli.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Artikli......"
            System.Windows.Forms.Application.DoEvents()
            If ExportArtikli() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Artikli"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Artikli"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        If chDevNar.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Devizni Fakturi......"
            System.Windows.Forms.Application.DoEvents()
            If ExportDevNaracki() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Devizni Fakturi"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Devizni Fakturi"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        ' Regulations also produce two files. REGUL.D comes from a procedure without parameters,
        ' and DEMARQUE.D is limited to the form's date range. The second is attempted whatever the
        ' first returned.
        If chRegul.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Regulacii......"
            System.Windows.Forms.Application.DoEvents()
            If ExportRegulacii() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Regulacii"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Regulacii"
            End If
            System.Windows.Forms.Application.DoEvents()

            TekstPoraki.Text &= vbCrLf & "Eksport Regulacii Stavki......"
            System.Windows.Forms.Application.DoEvents()
            If ExportProdRegul() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Regulacii Stavki"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Regulacii Stavki"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        If chProdazba.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Prodazba......"
            System.Windows.Forms.Application.DoEvents()
            If ExportProdazba() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Prodazba"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Prodazba"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        If chZaliha.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Zaliha......"
            System.Windows.Forms.Application.DoEvents()
            If ExportZaliha() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Zaliha"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Zaliha"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        If chNaracki.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Naracki......"
            System.Windows.Forms.Application.DoEvents()
            If ExportNaracki() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Naracki"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Naracki"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        If chNabCeni.Checked Then
            TekstPoraki.Text &= vbCrLf & "Eksport Nabavni Ceni......"
            System.Windows.Forms.Application.DoEvents()
            If ExportNabavniCeni() Then
                TekstPoraki.Text &= vbCrLf & "Uspe{en Eksport Nabavni Ceni"
            Else
                TekstPoraki.Text &= vbCrLf & "Neuspe{en Eksport Nabavni Ceni"
            End If
            System.Windows.Forms.Application.DoEvents()
        End If


        ' Written whatever the individual results were, so the success and failure lines above,
        ' not this line, show which files were produced.
        TekstPoraki.Text &= vbCrLf & ".......Zavr{en Eksport"
        System.Windows.Forms.Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Fills the promotions dataset. On success it writes the first table to PROMO.D in the export
    ''' folder, replacing any earlier file, and copies it into the per-run folder. True means the
    ''' fill succeeded and the copy finished; errors raised while writing the file show only in
    ''' DataSetToTxtSoTab's own message box. When the fill fails, no file is written or copied.
    ''' </summary>
    Private Function ExportPromo() As Boolean
        Dim dsPromo As New DataSet
        If PodigniPromo(dsPromo) Then
            ' Append is False here, so the file holds only this run's rows.
            DataSetToTxtSoTab(dsPromo.Tables(0), wPatekaExport & "\PROMO.D", False)
            Dim wFile As New FileInfo(wPatekaExport & "\PROMO.D")
            ' The first export of a run creates the stamped folder; later exports find it and copy
            ' straight in. CreateDirectory also creates any missing parent folders.
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            ' File.Copy without an overwrite argument raises an error when the target already
            ' exists, as happens for two runs in the same minute. Nothing inside this function
            ' catches it.
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern as ExportPromo for the promotion items, written to PROMO_PROD.D and replaced on
    ''' every run.
    ''' </summary>
    Private Function ExportPromoStavki() As Boolean
        Dim dsPromoStavki As New DataSet
        If PodigniPromoStavki(dsPromoStavki) Then
            DataSetToTxtSoTab(dsPromoStavki.Tables(0), wPatekaExport & "\PROMO_PROD.D", False)
            Dim wFile As New FileInfo(wPatekaExport & "\PROMO_PROD.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern for suppliers: FOUR.D, replaced on every run.
    ''' </summary>
    Private Function ExportDobav() As Boolean
        Dim dsDobav As New DataSet
        If PodigniDobav(dsDobav) Then
            DataSetToTxtSoTab(dsDobav.Tables(0), wPatekaExport & "\FOUR.D", False)
            Dim wFile As New FileInfo(wPatekaExport & "\FOUR.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern for articles: PROD_MAG.D, replaced on every run.
    ''' </summary>
    Private Function ExportArtikli() As Boolean
        Dim dsArtikli As New DataSet
        If PodigniArtikli(dsArtikli) Then
            DataSetToTxtSoTab(dsArtikli.Tables(0), wPatekaExport & "\PROD_MAG.D", False)
            Dim wFile As New FileInfo(wPatekaExport & "\PROD_MAG.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern for the visitor count data: VISITOR.D, replaced on every run.
    ''' </summary>
    Private Function ExportBrDenoviVlez() As Boolean
        Dim dsBrDenoviVlez As New DataSet
        If PodigniBrDenoviVlez(dsBrDenoviVlez) Then
            DataSetToTxtSoTab(dsBrDenoviVlez.Tables(0), wPatekaExport & "\VISITOR.D", False)
            Dim wFile As New FileInfo(wPatekaExport & "\VISITOR.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Exports the date-ranged dataset to INVOICE_ORDER.D with Append set to True. This run's rows
    ''' are added after whatever the file already holds in the export folder, and the whole
    ''' accumulated file is then copied into the per-run folder. The copy can therefore contain rows
    ''' from earlier runs as well.
    ''' </summary>
    Private Function ExportDevNaracki() As Boolean
        Dim dsDevNaracki As New DataSet
        If PodigniDevNaracki(dsDevNaracki) Then
            DataSetToTxtSoTab(dsDevNaracki.Tables(0), wPatekaExport & "\INVOICE_ORDER.D", True)
            Dim wFile As New FileInfo(wPatekaExport & "\INVOICE_ORDER.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern for regulations: REGUL.D, replaced on every run, from a procedure without
    ''' parameters.
    ''' </summary>
    Private Function ExportRegulacii() As Boolean
        Dim dsRegulacii As New DataSet
        If PodigniRegulacii(dsRegulacii) Then
            DataSetToTxtSoTab(dsRegulacii.Tables(0), wPatekaExport & "\REGUL.D", False)
            Dim wFile As New FileInfo(wPatekaExport & "\REGUL.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Date-ranged regulation items go to DEMARQUE.D in append mode. As with INVOICE_ORDER.D, the
    ''' copied file holds every row accumulated in the export folder, not just this run's rows.
    ''' </summary>
    Private Function ExportProdRegul() As Boolean
        Dim dsProdRegul As New DataSet
        If PodigniProdRegul(dsProdRegul) Then
            DataSetToTxtSoTab(dsProdRegul.Tables(0), wPatekaExport & "\DEMARQUE.D", True)
            Dim wFile As New FileInfo(wPatekaExport & "\DEMARQUE.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Date-ranged sales go to SALES.D in append mode, so each run adds its rows to the existing
    ''' file before the copy.
    ''' </summary>
    Private Function ExportProdazba() As Boolean
        Dim dsProdazba As New DataSet
        If PodigniProdazba(dsProdazba) Then
            DataSetToTxtSoTab(dsProdazba.Tables(0), wPatekaExport & "\SALES.D", True)
            Dim wFile As New FileInfo(wPatekaExport & "\SALES.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Date-ranged stock goes to STOCK.D in append mode; running the same range twice leaves its
    ''' rows in the file twice.
    ''' </summary>
    Private Function ExportZaliha() As Boolean
        Dim dsZaliha As New DataSet
        If PodigniZaliha(dsZaliha) Then
            DataSetToTxtSoTab(dsZaliha.Tables(0), wPatekaExport & "\STOCK.D", True)
            Dim wFile As New FileInfo(wPatekaExport & "\STOCK.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Date-ranged orders go to PURCHASE_ORDERS.D in append mode before the copy.
    ''' </summary>
    Private Function ExportNaracki() As Boolean
        Dim dsNaracki As New DataSet
        If PodigniNaracki(dsNaracki) Then
            DataSetToTxtSoTab(dsNaracki.Tables(0), wPatekaExport & "\PURCHASE_ORDERS.D", True)
            Dim wFile As New FileInfo(wPatekaExport & "\PURCHASE_ORDERS.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same pattern for exchange rates: EXCHANGE_RATE.D, replaced on every run, from a procedure
    ''' without parameters.
    ''' </summary>
    Private Function ExportValutenKurs() As Boolean
        Dim dsValutenKurs As New DataSet
        If PodigniValutenKurs(dsValutenKurs) Then
            DataSetToTxtSoTab(dsValutenKurs.Tables(0), wPatekaExport & "\EXCHANGE_RATE.D", False)
            Dim wFile As New FileInfo(wPatekaExport & "\EXCHANGE_RATE.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Date-ranged purchase prices go to PURCHASE_PRICES.D in append mode before the copy.
    ''' </summary>
    Private Function ExportNabavniCeni() As Boolean
        Dim dsNabCeni As New DataSet
        If PodigniNabavniCeni(dsNabCeni) Then
            DataSetToTxtSoTab(dsNabCeni.Tables(0), wPatekaExport & "\PURCHASE_PRICES.D", True)
            Dim wFile As New FileInfo(wPatekaExport & "\PURCHASE_PRICES.D")
            If Not System.IO.Directory.Exists(wPatekaSigma) Then
                System.IO.Directory.CreateDirectory(wPatekaSigma)
            End If
            System.IO.File.Copy(wFile.FullName, wPatekaSigma & "\" & wFile.Name)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes each row of the table as one line of tab-separated values. With Append False an
    ''' existing file is deleted and written fresh; with Append True new lines go at its end; a
    ''' missing file is created in either mode. Any error opening or writing the file is shown in a
    ''' message box and not rethrown, so the calling export carries on to its copy step.
    ''' </summary>
    Private Function DataSetToTxtSoTab(ByVal dsZaTxt As DataTable, ByVal sPateka As String, ByVal Append As Boolean) As Boolean
        Try
            Dim dsRow As DataRow
            ' Code page 1251 is the Windows Cyrillic code page. Characters it cannot encode are
            ' replaced during writing, and whatever reads the files must decode them with the same
            ' code page.
            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1251)
            Dim fs As StreamWriter
            If File.Exists(sPateka) Then
                If Append = False Then
                    File.Delete(sPateka)
                    fs = New StreamWriter(sPateka, False, enc)
                Else
                    fs = New StreamWriter(sPateka, True, enc)
                End If
            Else
                fs = New StreamWriter(sPateka, False, enc)
            End If
            Dim rowStr As String
            Dim value As Object
            ' One-based counter of the rows written so far, compared with the table's row count
            ' below.
            Dim row As Integer = 0


            ' An empty table writes nothing. With Append False the result is an empty file; with
            ' Append True the existing content stays unchanged.
            For Each dsRow In dsZaTxt.Rows
                rowStr = ""
                row += 1
                For Each value In dsRow.ItemArray
                    ' Each value is converted with ToString and trimmed, so DBNull becomes an
                    ' empty field and spaces around text disappear. For example, " A ", 5 and "B"
                    ' build "A<tab>5<tab>B<tab>"; the Trim before writing strips the trailing tab
                    ' and leaves "A<tab>5<tab>B".
                    rowStr = rowStr & value.ToString.Trim & ControlChars.Tab
                Next
                If row < dsZaTxt.Rows.Count Then
                    ' WriteLine ends every line, including the last, with the writer's default
                    ' line terminator.
                    fs.WriteLine(rowStr.Trim)
                Else
                    fs.WriteLine(rowStr.Trim)
                End If
            Next
            Try
                ' Flush and Close push the buffered text to disk and release the file. A failure
                ' here gets its own message box so that it does not reach the outer handler.
                fs.Flush()
                fs.Close()
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        Catch ex As Exception
            ' Covers failures to delete, open or write the file, such as a locked file or a
            ' missing export folder.
            MsgBox(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Runs the stored procedure with no parameters on the shared connection cn and fills dsPromo.
    ''' SqlDataAdapter.Fill opens a closed connection for the call and closes it again afterwards,
    ''' and leaves an already open connection open. Returns True only if the fill raised no error. A
    ''' SQL, timeout or connection error is shown in a message box and returns False, and the caller
    ''' then skips the file entirely.
    ''' </summary>
    Private Function PodigniPromo(ByRef dsPromo As DataSet) As Boolean
        Dim dsPromoCommand As New SqlCommand
        Dim dsPromoAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try

            With dsPromoCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniPromoSigma"
                ' Clearing is harmless on a new command and keeps this block the same shape as the
                ' date-ranged ones.
                .Parameters.Clear()
            End With

            dsPromoAdapter.SelectCommand = dsPromoCommand
            ' Fill adds the result set as the dataset's first table, which is the only table the
            ' Export functions read.
            dsPromoAdapter.Fill(dsPromo)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsPromo : " & ex.Message)
        End Try
        Return uspeh
    End Function
    ''' <summary>
    ''' Same fill pattern for the promotion items, with no parameters.
    ''' </summary>
    Private Function PodigniPromoStavki(ByRef dsPromoStavki As DataSet) As Boolean
        Dim dsPromoStavkiCommand As New SqlCommand
        Dim dsPromoStavkiAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try

            With dsPromoStavkiCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniStavkiPromoSigma"
                .Parameters.Clear()
            End With

            dsPromoStavkiAdapter.SelectCommand = dsPromoStavkiCommand
            dsPromoStavkiAdapter.Fill(dsPromoStavki)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsPromoStavki : " & ex.Message)
        End Try
        Return uspeh
    End Function
    ''' <summary>
    ''' Same fill pattern for suppliers, with no parameters.
    ''' </summary>
    Private Function PodigniDobav(ByRef dsDobav As DataSet) As Boolean
        Dim dsDobavCommand As New SqlCommand
        Dim dsDobavAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try

            With dsDobavCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDobavSigma"
                .Parameters.Clear()
            End With

            dsDobavAdapter.SelectCommand = dsDobavCommand
            dsDobavAdapter.Fill(dsDobav)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsDobav : " & ex.Message)
        End Try
        Return uspeh
    End Function
    ''' <summary>
    ''' Same fill pattern for articles, with no parameters.
    ''' </summary>
    Private Function PodigniArtikli(ByRef dsArtikli As DataSet) As Boolean
        Dim dsArtikliCommand As New SqlCommand
        Dim dsArtikliAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsArtikliCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniArtikliSigma"
                .Parameters.Clear()
            End With

            dsArtikliAdapter.SelectCommand = dsArtikliCommand
            dsArtikliAdapter.Fill(dsArtikli)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsArtikli : " & ex.Message)
        End Try
        Return uspeh
    End Function
    ''' <summary>
    ''' Same fill pattern for the visitor count data, with no parameters.
    ''' </summary>
    Private Function PodigniBrDenoviVlez(ByRef dsBrDenoviVlez As DataSet) As Boolean
        Dim dsBrDenoviVlezCommand As New SqlCommand
        Dim dsBrDenoviVlezAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsBrDenoviVlezCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniBrVlezoviDenSigma"
                .Parameters.Clear()
            End With

            dsBrDenoviVlezAdapter.SelectCommand = dsBrDenoviVlezCommand
            dsBrDenoviVlezAdapter.Fill(dsBrDenoviVlez)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsBrDenoviVlez : " & ex.Message)
        End Try
        Return uspeh
    End Function
    Private Function PodigniDevNaracki(ByRef dsDevNaracki As DataSet) As Boolean
        Dim dsDevNarackiCommand As New SqlCommand
        Dim dsDevNarackiAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsDevNarackiCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDevNarackiSigma"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DenaNazad", DBNull.Value))
                ' The dates are read from the fields when the run starts each export, and no check
                ' here ensures the start is not after the end.
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))

            End With

            dsDevNarackiAdapter.SelectCommand = dsDevNarackiCommand
            dsDevNarackiAdapter.Fill(dsDevNaracki)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsDevNaracki : " & ex.Message)
        End Try
        Return uspeh
    End Function
    ''' <summary>
    ''' Same fill pattern for regulations, with no parameters.
    ''' </summary>
    Private Function PodigniRegulacii(ByRef dsRegulacii As DataSet) As Boolean
        Dim dsRegulaciiCommand As New SqlCommand
        Dim dsRegulaciiAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsRegulaciiCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniRegulaciiSigma"
                .Parameters.Clear()
            End With

            dsRegulaciiAdapter.SelectCommand = dsRegulaciiCommand
            dsRegulaciiAdapter.Fill(dsRegulacii)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsRegulacii : " & ex.Message)
        End Try
        Return uspeh
    End Function
    ''' <summary>
    ''' Date-ranged fill for regulation items, with the same three parameters as PodigniDevNaracki.
    ''' </summary>
    Private Function PodigniProdRegul(ByRef dsProdRegul As DataSet) As Boolean
        Dim dsProdRegulCommand As New SqlCommand
        Dim dsProdRegulAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsProdRegulCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniProdRegulSigma"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DenaNazad", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With

            dsProdRegulAdapter.SelectCommand = dsProdRegulCommand
            dsProdRegulAdapter.Fill(dsProdRegul)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsProdRegul : " & ex.Message)
        End Try
        Return uspeh
    End Function
    Private Function PodigniProdazba(ByRef dsProdazba As DataSet) As Boolean
        Dim dsProdazbaCommand As New SqlCommand
        Dim dsProdazbaAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsProdazbaCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniProdazbaSigma"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DenaNazad", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))

            End With

            dsProdazbaAdapter.SelectCommand = dsProdazbaCommand
            dsProdazbaAdapter.Fill(dsProdazba)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsProdazba : " & ex.Message)
        End Try
        Return uspeh
    End Function
    Private Function PodigniZaliha(ByRef dsZaliha As DataSet) As Boolean
        Dim dsZalihaCommand As New SqlCommand
        Dim dsZalihaAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsZalihaCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniZalihaSigma"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DenaNazad", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With

            dsZalihaAdapter.SelectCommand = dsZalihaCommand
            dsZalihaAdapter.Fill(dsZaliha)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsZaliha : " & ex.Message)
        End Try
        Return uspeh
    End Function
    Private Function PodigniNaracki(ByRef dsNaracki As DataSet) As Boolean
        Dim dsNarackiCommand As New SqlCommand
        Dim dsNarackiAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsNarackiCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniNarackiSigma"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DenaNazad", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With

            dsNarackiAdapter.SelectCommand = dsNarackiCommand
            dsNarackiAdapter.Fill(dsNaracki)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsNaracki : " & ex.Message)
        End Try
        Return uspeh
    End Function
    ''' <summary>
    ''' Same fill pattern for exchange rates, with no parameters.
    ''' </summary>
    Private Function PodigniValutenKurs(ByRef dsValutenKurs As DataSet) As Boolean
        Dim dsValutenKursCommand As New SqlCommand
        Dim dsValutenKursAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try

            With dsValutenKursCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniValutenKursSigma"
                .Parameters.Clear()
            End With

            dsValutenKursAdapter.SelectCommand = dsValutenKursCommand
            dsValutenKursAdapter.Fill(dsValutenKurs)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsValutenKurs : " & ex.Message)
        End Try
        Return uspeh
    End Function
    Private Function PodigniNabavniCeni(ByRef dsNabCeni As DataSet) As Boolean
        Dim dsNabCeniCommand As New SqlCommand
        Dim dsNabCeniAdapter As New SqlDataAdapter
        Dim uspeh As Boolean = False

        Try
            With dsNabCeniCommand
                .Connection = cn
                .CommandTimeout = wSqlTimeout
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniNabavniCeniSigma"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DenaNazad", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))

            End With

            dsNabCeniAdapter.SelectCommand = dsNabCeniCommand
            dsNabCeniAdapter.Fill(dsNabCeni)
            uspeh = True
        Catch ex As Exception
            uspeh = False
            MsgBox("Greska dsNabCeni : " & ex.Message)
        End Try
        Return uspeh
    End Function

End Class
