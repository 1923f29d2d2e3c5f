' Exports a date range of customer, document and item data to one XML file in a folder the user
' picks on an ObrOpst parameter form. IzvrsiObrabotka calls Eksportiraj, which checks the path and
' fills a DataSet from one stored procedure. The procedure gets the two dates and the two TekParam
' values read when the form was created. ZacuvajXML then replaces any earlier CRMDokumenti.xml
' with a MessageIdent header, a Komitenti list and a Dokumenti list in which each document carries
' its own items. Query and write errors are shown in TekstPoraki, not thrown.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' Builds one CRM file from the three result sets of sp_PodatociEksport_Zennovo, used by position: 0
''' customers, 1 documents, 2 document items linked by DokrID.
''' </summary>
Public Class ObrExportZennovo
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblDatumOd, lblDatumDo As New Label
    Private txtDatumOd, txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private dirBrowser As New OpenFileDialog
    Private lblPateka As New Label
    Private WithEvents txtPatekaExport As New OpstTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Private PatekaZaFajlovi As String
    Private grpBox As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The file name is fixed, so every run overwrites the same file in the chosen folder.
    ''' </summary>
    Private bImeFajl As String = "CRMDokumenti.xml"
    ''' <summary>
    ''' These field initializers run once per form instance, so every export made from one open form
    ''' uses the same two values.
    ''' </summary>
    Private bSifDobZennovo As String = TekParam.ZemiStr("SifDobZennovo").Trim
    Private bKojaFirmaZennovo As String = TekParam.ZemiStr("KojaFirmaZennovo").Trim

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 380, fontTekNum, 9, 960)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NadoluTekMe(0.01)

        NovGroup(grpBox)

        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.1)
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExport)

        lblPateka.AutoSize = True

        ' This default folder is also the value Eksportiraj puts back when the path box is left
        ' empty.
        PatekaZaFajlovi = "C:\Zennovo\"
        ' zapis od poleto za prikaz na patekata
        txtPatekaExport.Font = New Font(fontTekNum, 9)
        txtPatekaExport.Text = PatekaZaFajlovi
        With txtPatekaExport
            ' After DodPole has placed the path box, it is moved 100 pixels left and made 15
            ' pixels taller.
            .Location = New Point(.Location.X - 100, .Location.Y)
            .Height += 15
        End With

        DodPoleDesnoBezLbl(3, cmdBrowFile, lblPateka, 30)

        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        ZavrsiGroup(400)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub ' nacrtaj ekran

    Protected Overrides Sub DrugoLoad()
        ' Focus goes to the start date on load, and NaknPoPotv moves it there again after each
        ' confirm.
        Me.ActiveControl = txtDatumOd
        txtDatumOd.Value = DatVre.PrvDatumGod(Today)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
    End Sub

    Private Sub Eksportiraj()
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        ' The file name is joined to this text with Path.Combine, so a trailing "\" is optional.
        Dim Pateka As String = txtPatekaExport.Text

        ' An empty path stops the run before the query. The folder must already exist: nothing
        ' here or in ZacuvajXML creates it, so a missing folder makes doc.Save throw, and the
        ' second catch shows the message.
        If Pateka = "" Then
            TekstPoraki.Text = "MORA DA VNESETE PATEKA ZA EKSPORTOT!!!"
            txtPatekaExport.Text = "C:\Zennovo\"
            Return
        End If

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodatociEksport_Zennovo"

                .Parameters.Clear()
                ' The supplier code from SifDobZennovo goes to @Kto, and the firm from
                ' KojaFirmaZennovo goes to @Firma and into DistributerID.
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", bSifDobZennovo))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatumDo.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Firma", bKojaFirmaZennovo))
            End With

            da.SelectCommand = cmd
            ' When a DataSet is filled, each result set becomes its own table, in order, named
            ' Table, Table1 and Table2. ZacuvajXML relies on that order by indexing them 0, 1 and
            ' 2.
            da.Fill(ds)
        Catch e As Exception
            ' A failed query returns before ZacuvajXML, so the file already in the folder is left
            ' untouched.
            TekstPoraki.Text = e.Message
            Return
        End Try

        Try
            ZacuvajXML(ds, Path.Combine(Pateka, bImeFajl))
        Catch e2 As Exception
            TekstPoraki.Text = e2.Message
        End Try
    End Sub

    ''' <summary>
    ''' The DataSet must hold at least three tables with the column names read below; a missing
    ''' table or column throws, and Eksportiraj's second catch reports it. The header values come
    ''' from the form's date boxes and bKojaFirmaZennovo, not from the DataSet.
    ''' </summary>
    Public Sub ZacuvajXML(ByVal dsEksport As DataSet, ByVal pateka As String)
        Dim red, red2 As DataRow
        Dim doc As New XmlDocument

        ' brisi ja prethodnata verzija
        If File.Exists(pateka) Then
            ' Once the old file is deleted, an exception later in this method leaves no earlier
            ' copy of the file behind.
            File.Delete(pateka)
        End If

        Dim xmlDeclaration As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "utf-8", "")
        doc.InsertBefore(xmlDeclaration, doc.DocumentElement)

        Dim elemKorenski As XmlElement = doc.CreateElement("TikveshCRM")
        doc.InsertAfter(elemKorenski, xmlDeclaration)

        Dim elemMessageIdent As XmlElement
        Dim elem As XmlElement
        Dim elemKomitent, elemKomitenti, elemDokument, elemDokumenti, elemArtikal, elemArtikli As XmlElement

        elemMessageIdent = doc.CreateElement("MessageIdent")
        elemKorenski.AppendChild(elemMessageIdent)

        elem = doc.CreateElement("DistributerID")
        elem.InnerText = bKojaFirmaZennovo
        elemMessageIdent.AppendChild(elem)

        elem = doc.CreateElement("PeriodOd")
        ' Header dates are formatted as yyyy-MM-dd from the date boxes. The document Datum below
        ' is whatever text Konv.ObjVoStr gives for Datum_Dok.
        elem.InnerText = txtDatumOd.Value.ToString("yyyy-MM-dd")
        elemMessageIdent.AppendChild(elem)

        elem = doc.CreateElement("PeriodDo")
        elem.InnerText = txtDatumDo.Value.ToString("yyyy-MM-dd")
        elemMessageIdent.AppendChild(elem)

        elemKomitenti = doc.CreateElement("Komitenti")
        elemKorenski.AppendChild(elemKomitenti)

        ' Each customer row becomes one Komitent with seven child elements, always in the same
        ' order.
        With dsEksport.Tables(0)
            For Each red In .Rows
                elemKomitent = doc.CreateElement("Komitent")
                elemKomitenti.AppendChild(elemKomitent)
                With red
                    elem = doc.CreateElement("Sifra")
                    elem.InnerText = Konv.ObjVoStr(.Item("Sifra_Kup"))
                    elemKomitent.AppendChild(elem)

                    elem = doc.CreateElement("ObjektSifra")
                    elem.InnerText = Konv.ObjVoStr(.Item("Sifra_Obj"))
                    elemKomitent.AppendChild(elem)

                    elem = doc.CreateElement("Ime")
                    elem.InnerText = Konv.ObjVoStr(.Item("ImeKup"))
                    elemKomitent.AppendChild(elem)

                    elem = doc.CreateElement("ObjektIme")
                    elem.InnerText = Konv.ObjVoStr(.Item("ImeObj"))
                    elemKomitent.AppendChild(elem)

                    elem = doc.CreateElement("Adresa")
                    elem.InnerText = Konv.ObjVoStr(.Item("Adresa"))
                    elemKomitent.AppendChild(elem)

                    elem = doc.CreateElement("Telefon")
                    elem.InnerText = Konv.ObjVoStr(.Item("Telefon"))
                    elemKomitent.AppendChild(elem)

                    elem = doc.CreateElement("Sopstvenik")
                    elem.InnerText = Konv.ObjVoStr(.Item("Sopstvenik"))
                    elemKomitent.AppendChild(elem)
                End With
            Next
        End With

        elemDokumenti = doc.CreateElement("Dokumenti")
        elemKorenski.AppendChild(elemDokumenti)

        With dsEksport.Tables(1)
            For Each red In .Rows
                elemDokument = doc.CreateElement("Dokument")
                elemDokumenti.AppendChild(elemDokument)
                With red
                    elem = doc.CreateElement("Tip")
                    elem.InnerText = Konv.ObjVoStr(.Item("Tip"))
                    elemDokument.AppendChild(elem)

                    elem = doc.CreateElement("Broj")
                    elem.InnerText = Konv.ObjVoStr(.Item("Broj"))
                    elemDokument.AppendChild(elem)

                    elem = doc.CreateElement("Datum")
                    elem.InnerText = Konv.ObjVoStr(.Item("Datum_Dok"))
                    elemDokument.AppendChild(elem)

                    elem = doc.CreateElement("TipProdazba")
                    elem.InnerText = Konv.ObjVoStr(.Item("TipProdazba"))
                    elemDokument.AppendChild(elem)

                    ' These two elements carry the same Sifra_Kup and Sifra_Obj codes that the
                    ' Komitent entries hold as Sifra and ObjektSifra.
                    elem = doc.CreateElement("KomitentSifra")
                    elem.InnerText = Konv.ObjVoStr(.Item("Sifra_Kup"))
                    elemDokument.AppendChild(elem)

                    elem = doc.CreateElement("ObjektSifra")
                    elem.InnerText = Konv.ObjVoStr(.Item("Sifra_Obj"))
                    elemDokument.AppendChild(elem)

                    ' Artikli is appended even when no item row matches, so a document without
                    ' items still gets an empty Artikli element.
                    elemArtikli = doc.CreateElement("Artikli")
                    elemDokument.AppendChild(elemArtikli)

                    ' The filter is built by concatenation, so DokrID 1234 gives the expression
                    ' "DokrID = 1234" with no quotes. Each item row of table 2 with that value
                    ' becomes one Artikal holding its article code and quantity.
                    For Each red2 In dsEksport.Tables(2).Select("DokrID = " + .Item("DokrID").ToString.Trim)
                        elemArtikal = doc.CreateElement("Artikal")
                        elemArtikli.AppendChild(elemArtikal)
                        elem = doc.CreateElement("Sifra")
                        elem.InnerText = Konv.ObjVoStr(red2.Item("Sifra_Art"))
                        elemArtikal.AppendChild(elem)

                        elem = doc.CreateElement("Kolicina")
                        ' A comma is replaced with a dot, so 12,5 is written as 12.5 even when the
                        ' current culture formats decimals with a comma.
                        elem.InnerText = Konv.ObjVoStr(red2.Item("Kolic")).Replace(",", ".")
                        elemArtikal.AppendChild(elem)
                    Next
                End With
            Next
        End With

        ' Save writes the file in the utf-8 encoding named in the declaration.
        doc.Save(pateka)
    End Sub

    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExport.Text
            .FileName = "default"
            .Filter = "folders|*.folder"
            .CheckFileExists = False
            .CheckPathExists = False

            If .ShowDialog() = DialogResult.OK Then
                ' The dummy name "default" lets the user accept a folder without choosing a real
                ' file. Everything from the last backslash onward is cut off and a backslash is
                ' added, so D:\Izvoz\default becomes D:\Izvoz\.
                txtPatekaExport.Text = .FileName.Remove(.FileName.LastIndexOf("\"), .FileName.Length - .FileName.LastIndexOf("\"))
                txtPatekaExport.Text &= "\"
            End If
        End With
    End Sub

End Class
