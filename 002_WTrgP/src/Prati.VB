Option Strict Off
Option Explicit On

Imports WTrgP.ObrabotkaHelper
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal

Partial Public Class ObrPratiWebMatic
	Inherits ObrOpst

	Dim GreskaProv As New ErrorProvider

	Private WebNaracURL As String = "http://localhost:63263/WebShopNaracSrv/WebShopNaracSrv.asmx"
	Private WebNaracOE As String = "1"

	Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		InitializeComponent()
	End Sub

       Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("prazen", 420, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)
		NovBezGroup()
		NadoluTekMe(0.7F)
		ZavrsiNovBezGroup()
		DefContainer()
	End Sub


	Protected Overrides Function ImeObrabotka() As String
		Return ""
	End Function


       Protected Overrides Sub DrugoLoad()
           TekstPoraki.Font = New Font(TekProm.fontTekNum, 12)
           TekstPoraki.Height = 200
       End Sub

       Protected Overrides Function TocnaVisina() As Integer
           Return 420
       End Function

	Protected Overrides Sub IzvrsiObrabotka()
           TekstPoraki.Clear()


           ZemiKonfig()
           TekstPoraki.AppendText(vbCrLf & "URL: " & WebNaracURL)
           TekstPoraki.AppendText(vbCrLf & "OE: " & WebNaracOE)

           PratiGrupi()
           PratiPodGrupi()
           PratiKatArt()
           PratiLanvenex()
           PratiKomint()

       End Sub


       Private Sub PratiGrupi()
           Dim da As New SqlDataAdapter
           Dim cmd As New SqlCommand
           Dim ds As New DataSet
           Dim msg As String = ""


           Try


               With cmd
                   .Connection = cn
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "sp_Matic_Pregled"
                   .CommandTimeout = TekOpc.TimeOutPogolem
                   .Parameters.Clear()
                   .Parameters.Add(New SqlParameter("@Tabela", "GRUPI"))
               End With

               da.SelectCommand = cmd
               da.Fill(ds)


               Dim webn As New WebNarac.WebShopNaracSrv
               webn.Url = WebNaracURL

               If Not webn.PratiYGrupi(ds, msg) Then
                   TekstPoraki.BackColor = Color.Red
                   TekstPoraki.AppendText(vbCrLf & "GRESKA GRUPI: " & msg)
               Else
                   TekstPoraki.AppendText(vbCrLf & "Uspesno Preneseni GRUPI.....OK")

               End If

           Catch ex As Exception
               TekstPoraki.AppendText(ex.Message)
           End Try

       End Sub


       Private Sub PratiPodGrupi()
           Dim da As New SqlDataAdapter
           Dim cmd As New SqlCommand
           Dim ds As New DataSet
           Dim msg As String = ""


           Try

               With cmd
                   .Connection = cn
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "sp_Matic_Pregled"
                   .CommandTimeout = TekOpc.TimeOutPogolem
                   .Parameters.Clear()
                   .Parameters.Add(New SqlParameter("@Tabela", "PODGRUPI"))
               End With

               da.SelectCommand = cmd
               da.Fill(ds)

               Dim webn As New WebNarac.WebShopNaracSrv
               webn.Url = WebNaracURL

               If Not webn.PratiYPodGrupi(ds, msg) Then
                   TekstPoraki.BackColor = Color.Red
                   TekstPoraki.AppendText(vbCrLf & "GRESKA PODGRUPI: " & msg)

               Else
                   TekstPoraki.AppendText(vbCrLf & "Uspesno Preneseni PODGRUPI.....OK")

               End If

           Catch ex As Exception
               TekstPoraki.AppendText(ex.Message)
           End Try

       End Sub


       Private Sub PratiKatArt()
           Dim da As New SqlDataAdapter
           Dim cmd As New SqlCommand
           Dim ds As New DataSet
           Dim msg As String = ""

           Try

               With cmd
                   .Connection = cn
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "sp_DajArtZaWEBNarac"
                   .CommandTimeout = TekOpc.TimeOutPogolem
                   .Parameters.Clear()
               End With

               da.SelectCommand = cmd
               da.Fill(ds)

               Dim webn As New WebNarac.WebShopNaracSrv
               webn.Url = WebNaracURL

               If Not webn.PratiYkatArt(ds, msg) Then
                   TekstPoraki.BackColor = Color.Red
                   TekstPoraki.AppendText(vbCrLf & "GRESKA KATART: " & msg)
               Else
                   TekstPoraki.AppendText(vbCrLf & "Uspesno Preneseni KATART.....OK")
               End If

           Catch ex As Exception
               TekstPoraki.AppendText(ex.Message)
           End Try

       End Sub

       Private Sub PratiKomint()
           Dim da As New SqlDataAdapter
           Dim cmd As New SqlCommand
           Dim ds As New DataSet
           Dim msg As String = ""


           Try


               With cmd
                   .Connection = cn
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "sp_Matic_Pregled"
                   .CommandTimeout = TekOpc.TimeOutPogolem
                   .Parameters.Clear()
                   .Parameters.Add(New SqlParameter("@Tabela", "KOMINT"))
               End With

               da.SelectCommand = cmd
               da.Fill(ds)

               Dim webn As New WebNarac.WebShopNaracSrv
               webn.Url = WebNaracURL

               If Not webn.PratiYKomint(ds, msg) Then
                   TekstPoraki.BackColor = Color.Red
                   TekstPoraki.AppendText(vbCrLf & "GRESKA KOMINT: " & msg)
               Else
                   TekstPoraki.AppendText(vbCrLf & "Uspesno Preneseni KOMINT.....OK")
               End If

           Catch ex As Exception
               TekstPoraki.AppendText(ex.Message)
           End Try

       End Sub

       Private Sub PratiLanvenex()
           Dim da As New SqlDataAdapter
           Dim cmd As New SqlCommand
           Dim ds As New DataSet
           Dim msg As String = ""

           Try

               With cmd
                   .Connection = cn
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "sp_DajLanveNexZaWEBNarac"
                   .CommandTimeout = TekOpc.TimeOutPogolem
                   .Parameters.Clear()
                   .Parameters.Add(New SqlParameter("@Sifra_Oe", WebNaracOE))
               End With

               da.SelectCommand = cmd
               da.Fill(ds)

               Dim webn As New WebNarac.WebShopNaracSrv
               webn.Url = WebNaracURL

               If Not webn.PratiYLanvenex(ds, msg) Then
                   TekstPoraki.BackColor = Color.Red
                   TekstPoraki.AppendText(vbCrLf & "GRESKA LANVENEX: " & msg)
               Else
                   TekstPoraki.AppendText(vbCrLf & "Uspesno Preneseni LANVENEX.....OK")
               End If

           Catch ex As Exception
               TekstPoraki.AppendText(ex.Message)
           End Try

       End Sub


       Private Sub ZemiKonfig()
           Dim ds As New DataSet

           If IO.File.Exists(Application.StartupPath & "/WebNaracKonfig.xml") = True Then
               '// konfiguracijata postoi. Zemi gi parametrite

               ds.ReadXml(Application.StartupPath & "/WebNaracKonfig.xml")

               WebNaracURL = Konv.ObjVoStr(ds.Tables(0).Rows(0)("URL"))
               WebNaracOE = Konv.ObjVoStr(ds.Tables(0).Rows(0)("OE"))

           Else
               ds.Tables.Add("WebNaracki")
               ds.Tables(0).Columns.Add("URL")
               ds.Tables(0).Columns.Add("OE")
               ds.Tables(0).Rows.Add(WebNaracURL, "1")
               ds.WriteXml(Application.StartupPath & "/WebNaracKonfig.xml")

           End If

       End Sub


       Protected Overrides Sub NaknPoPotv()

        End Sub

	Private Sub BlanPolinja()

	End Sub

End Class


Partial Public Class ObrPratiNarVoDrBaza
	Inherits ObrOpst
	Dim GreskaProv As New ErrorProvider
	Dim lblOrgEd As New Label
	Dim lblImeOrgEd As New Label
	WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
	Dim lblSifNar As New Label
	Dim lblImeNar As New Label
	WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, GreskaProv, True)
	Dim lblBrNarOd As New Label
	WithEvents txtBrNarOd As New NumTextBox(True)
	WithEvents txtBrNarDo As New NumTextBox(True)
	Dim lblDodInf As New Label
	Dim lblDodInfTX As New Label
	Dim lblPrazen As New Label
	Dim PrefVoOrg As String = TekParam.ZemiStr("PrefNarVoOrgDrugaBaza")

	Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		InitializeComponent()
	End Sub

	Protected Overrides Function ImeObrabotka() As String
		Return ""
	End Function

	Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-otvkniz", Me.TocnaVisina, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)
		DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		DodPoleOpisMe("m-SifNar", 3, lblSifNar, txtSifNar, lblImeNar, 20)
		DodPoleMe("m-BrNar", 8, lblBrNarOd, txtBrNarOd)
		DodPoleMeDesnoTxt(1, 8, lblBrNarOd, txtBrNarDo)
		DodPoleMe("prazen", 25, lblDodInf, lblDodInfTX)
		NadoluTekMe(2)
		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
           lblBrNarOd.Text = Me.lblBrNarOd.Text & " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
           TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
		TekstPoraki.Top += 20
		TekstPoraki.Height -= 20
		lblDodInfTX.Height += lblDodInf.Height * 2
		If PrefVoOrg <> "" Then
			lblDodInfTX.Text = "Nara~kite kaj dobav. se prefrlaat vo org.ed. " & PrefVoOrg
		End If
		Me.ActiveControl = txtOrgEd
       End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return 480
	End Function

	Protected Overrides Sub IzvrsiObrabotka()

		If txtBrNarDo.Text = "" Then txtBrNarDo.Text = txtBrNarOd.Text
		If txtOrgEd.Text = "" Or txtSifNar.Text = "" Or txtBrNarOd.Text = "" Then
			TekstPoraki.Text = resTek.GetStrRob("vnesidok")
			Exit Sub
		End If
		TekstPoraki.Text = ""
		PratiNar(txtOrgEd.Text, txtSifNar.Text, txtBrNarOd.Text, txtBrNarDo.Text)

	End Sub

       '***************************************************
       Private Function PratiNar(ByVal SifOe As String, ByVal SifNar As String, ByVal BrNarOd As String, ByVal BrNarDo As String) As Boolean

           Dim Cmd As New SqlCommand
           Dim QUpd As String
           Dim Da As New SqlDataAdapter
           Dim total, totalNep, totveke As Integer
           Dim prenesen As Boolean = False
           Dim ds, dsReturn, dsStanar As New DataSet

           Try

               QUpd = "SELECT "
               If PrefVoOrg = "" Then
                   QUpd &= "Sifra_oe"
               Else
                   QUpd &= PrefVoOrg & " Sifra_oe"
               End If
               QUpd &= ", Sifra_Nar, Broj_Nar, Identif_br, Sifra_kup, Sifra_obj, Datum_Nar, Uces, Kasa, Rok," & _
                   " Sifra_Pat, KojaVal, Kurs, DanDokCena, DanMagCena, TekstPosle, Sifra_Nivo FROM Naracki "
               Dim WBrNar As String = "WHERE (Prenesen IS NULL OR Prenesen<>'D') AND Broj_Nar>=@BrNarOd" & _
                   " AND Broj_Nar<=@BrNarDo AND Sifra_OE = @SifOe AND Sifra_Nar = @SifNar"
               QUpd &= WBrNar & " ORDER BY NarID"

               With Cmd
                   .Connection = cn
                   .CommandType = CommandType.Text
                   .CommandText = QUpd
                   .Parameters.Clear()
                   .Parameters.AddWithValue("@BrNarOd", CDec(BrNarOd))
                   .Parameters.AddWithValue("@BrNarDo", CDec(BrNarDo))
                   .Parameters.AddWithValue("@SifOe", CDec(SifOe))
                   .Parameters.AddWithValue("@SifNar", CDec(SifNar))
               End With

               Da.SelectCommand = Cmd
               Da.Fill(ds)
               If ds.Tables(0).Rows.Count > 0 Then
                   TekstPoraki.Text = "Spremeni " & ds.Tables(0).Rows.Count & " naracki"
               Else
                   TekstPoraki.Text = "Nema neprateni naracki"
                   Return True
               End If
               Application.DoEvents()

               If ds.Tables(0).Rows.Count > 0 Then
                   QUpd = "SELECT "
                   If PrefVoOrg = "" Then
                       QUpd &= "Sifra_oe"
                   Else
                       QUpd &= PrefVoOrg & " Sifra_oe"
                   End If
                   QUpd &= ", Sifra_Nar, Broj_Nar, Rbr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, CenaIznos," & _
                       " Uces, DanDokCena, DanMagCena, ImeMat, EdMera, Paketi, KontrSer" & _
                       " FROM StaNarac WHERE NarID IN (SELECT NarID FROM Naracki " & WBrNar & ") ORDER BY NarID, StaNarID"
                   Cmd.CommandText = QUpd
                   Da.SelectCommand = Cmd
                   Da.Fill(dsStanar)
               Else
                   Return True
               End If
               TekstPoraki.Text &= " i " & dsStanar.Tables(0).Rows.Count & " stavki" & vbCrLf
               Application.DoEvents()

               Dim PratiOut As New WebRefSrv.wTrgSrv
               PratiOut.Timeout = 500000
               Dim Status As String, SifOeNar As String, SifDokNar As String, BrDok As String, OpisNar As String
               TekstPoraki.Text &= "GI PRAKAM NARA^KITE" & vbCrLf
               Application.DoEvents()
               prenesen = PratiOut.PratiNarac(ds, dsStanar, dsReturn)

               TekstPoraki.BackColor = Color.AntiqueWhite
               For jj As Integer = 0 To dsReturn.Tables(0).Rows.Count - 1
                   Status = Konv.ObjVoStr(dsReturn.Tables(0).Rows(jj)("Status"))
                   SifOeNar = SifOe
                   SifDokNar = Konv.ObjVoStr(dsReturn.Tables(0).Rows(jj)("Sifra_Dok"))
                   BrDok = Konv.ObjVoStr(dsReturn.Tables(0).Rows(jj)("Broj_Dok"))
                   OpisNar = Konv.ObjVoStr(dsReturn.Tables(0).Rows(jj)("Opis"))
                   If Status = "N" OrElse Status = "P" Then
                       If Status = "N" Then
                           totalNep += 1
                       Else
                           PrefCentrala.OznaciPratenaNar(SifOeNar, SifDokNar, BrDok)
                           totveke += 1
                       End If
                       TekstPoraki.Text = UnvFormat.OeDokBroj(SifOeNar, SifDokNar, BrDok) & " " & OpisNar & vbCrLf
                   Else
                       PrefCentrala.OznaciPratenaNar(SifOeNar, SifDokNar, BrDok)
                       total += 1
                   End If
                   TekstPoraki.Text &= "Preneseni " & total.ToString & " nar." & vbCrLf
                   If totalNep > 0 Then TekstPoraki.Text &= "Nepreneseni " & totalNep.ToString & " nar." & vbCrLf
                   If totveke > 0 Then TekstPoraki.Text &= "Veke bea preneseni " & totveke.ToString & " nar."
               Next

           Catch ex As Exception
               MessageBox.Show(ex.Message)
           End Try
           Return True

       End Function

       '***************************************************

       Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtOrgEd
	End Sub


End Class
