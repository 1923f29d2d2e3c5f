' Imports reference lists from a remote web service into local storage, and also provides the
' Enter-key handling for the date boxes, a status helper for a list view, and a call that marks
' financial documents as sent. Each Vnesi method follows the same path. It reads the number in
' txtBrDena, asks wTrgSrv.ZemiPodelbi for one named set, then walks the rows of the first returned
' table. For each row it loads the record with that code through a Baza object, copies the row's
' columns onto it, and saves it with Zacuvaj. Progress is shown on form progress bars and labels,
' and the result is True only when the fetch succeeded and every save succeeded.
Imports System
Imports System.Data.SqlClient
Imports System.Data
Imports System.ServiceProcess
Imports System.Drawing.Printing

Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends dsRezul to the web service to be marked as sent. A False reply from the service shows
    ''' a message and returns False. Any exception also returns False, but without a message, so the
    ''' caller cannot tell the two cases apart from the result alone.
    ''' </summary>
    Private Function OznaciPrateniFinDok(ByVal dsRezul As DataSet) As Boolean
        Dim strMsg As String = ""
        Try
            ' A new service proxy is created on every call, so no connection state is kept between
            ' calls.
            Dim objBaza As New WebRefSrv.wTrgSrv
            If objBaza.OznaciPrateniFinDok(dsRezul, strMsg) = False Then
                MessageBox.Show("Greska vo oznacuvanje prateni Fin.Dok.")
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Copies the "Patnici" set into BazaPatnici one row at a time. The row is keyed by Sifra_Pat
    ''' and carries the address, contact and status columns. Progress is shown on stsDrZaKom and
    ''' lblTekRazl.
    ''' </summary>
    Private Function VnesiPatnik() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaPatnici
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        ' The same number from txtBrDena is passed as the second argument of ZemiPodelbi in every
        ' import in this class, so that one field governs what each request asks for.
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            ' ZemiPodelbi fills dsRez. A False result or an exception returns before any local
            ' record is touched.
            If objIzvozPatnici.ZemiPodelbi("Patnici", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV PATNICI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        ' intBr is reused here: it first held the number from the text box and now holds the row
        ' count. The row count drives both the bar maximum and the "n/total" label; with 40 rows
        ' the label runs from "1/40" to "40/40".
        intBr = dsRez.Tables(0).Rows.Count
        stsDrZaKom.Maximum = intBr
        stsDrZaKom.Value = 0
        Try
            With dsRez.Tables(0)
                ' An empty table skips the loop entirely, RedBroj stays at its default of 0, and
                ' the method returns True.
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    strSifra = .Rows(i).Item("Sifra_Pat").ToString
                    lblTekRazl.Text = "Patnici " & strSifra
                    ' DoEvents lets the label repaint during a long loop, and it also lets other
                    ' form events run while the import is still in progress.
                    Application.DoEvents()
                    ' Podigni with PostoiNepostoi loads the record for this code into objBaza. The
                    ' loop continues whatever it returns, and the fields below are then set from
                    ' the row and saved.
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    ' Each Item lookup requires the service table to have a column with exactly
                    ' this name. A missing column throws, the Catch below handles it, and the
                    ' whole import ends with False.
                    objBaza.Ime = Konv.ObjVoStr(.Rows(i).Item("ImePat"))
                    objBaza.Adresa = Konv.ObjVoStr(.Rows(i).Item("Adresa"))
                    objBaza.Adresa2 = Konv.ObjVoStr(.Rows(i).Item("Adresa2"))
                    objBaza.SMesto = Konv.ObjVoStr(.Rows(i).Item("SMesto"))
                    objBaza.Posta = Konv.ObjVoStr(.Rows(i).Item("Posta"))
                    objBaza.Zemja = Konv.ObjVoStr(.Rows(i).Item("Zemja"))
                    objBaza.Aktiven = Konv.ObjVoStr(.Rows(i).Item("Aktiven"))
                    objBaza.Telefon = Konv.ObjVoStr(.Rows(i).Item("Telefon"))
                    objBaza.Telmobil = Konv.ObjVoStr(.Rows(i).Item("TelMobil"))
                    objBaza.Fax = Konv.ObjVoStr(.Rows(i).Item("Fax"))
                    objBaza.Email = Konv.ObjVoStr(.Rows(i).Item("EMail"))
                    objBaza.LK = Konv.ObjVoStr(.Rows(i).Item("LK"))
                    objBaza.Sopst_mat = Konv.ObjVoStr(.Rows(i).Item("Sopst_Mat"))
                    ' A failed save does not stop the loop. RedBroj counts the failures so that
                    ' the remaining rows are still attempted.
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    ' i + 1 never exceeds Maximum because the loop stops at Count - 1, so the
                    ' bar's range check is never hit.
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' With 40 rows and 2 failed saves, RedBroj is 2 and the method returns False, even
            ' though 38 rows were written.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            ' Rows saved before the exception are not undone; only the return value reports the
            ' failure.
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
    ''' <summary>
    ''' Imports the "DrgPodel1" set into BazaZbBrand. Each row has the key Sifra_Drg1 and the name
    ''' Ime_Drg1. This method reports its progress through lblTekDok and lblStsDok instead of the
    ''' Kom bar and labels.
    ''' </summary>
    Private Function VnesiZbirniBrandovi() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaZbBrand
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            If objIzvozPatnici.ZemiPodelbi("DrgPodel1", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV ZBIRNI BRANDOVI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count

        ' Only the bar's Maximum is set in this method; its Value is not changed, and progress
        ' shows through the lblStsDok text.
        stsDrZaArt.Maximum = intBr
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    strSifra = .Rows(i).Item("Sifra_Drg1").ToString
                    lblTekDok.Text = "zb.brand " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.ImeBrend = Konv.ObjVoStr(.Rows(i).Item("Ime_Drg1"))
                    ' Failures are counted the same way as in VnesiPatnik, so one unsaved row
                    ' makes the result False without stopping the rest.
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    lblStsDok.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
    ''' <summary>
    ''' Imports the "DrgPodel" set into BazaBrand. Each row is keyed by Sifra_Drg and carries a name
    ''' plus a Sifra_Drg1 value. Sifra_Drg1 is the column that VnesiZbirniBrandovi uses as its key.
    ''' </summary>
    Private Function VnesiBrandovi() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaBrand
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            ' The request name "DrgPodel" differs from the one in VnesiZbirniBrandovi only by its
            ' trailing digit, so a typo here would silently fetch the other set.
            If objIzvozPatnici.ZemiPodelbi("DrgPodel", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV BRANDOVI")
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count

        stsDrZaArt.Maximum = intBr
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    strSifra = .Rows(i).Item("Sifra_Drg").ToString
                    lblTekDok.Text = "brand " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.ImeBrend = Konv.ObjVoStr(.Rows(i).Item("Ime"))
                    ' Sifra_Drg1 is stored in Sif_Zbiren, which ties each brand to a record of the
                    ' DrgPodel1 set by its code.
                    objBaza.Sif_Zbiren = Konv.ObjVoStr(.Rows(i).Item("Sifra_Drg1"))

                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    lblStsDok.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' The result follows the same all-rows-saved rule as the other imports.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function

    ''' <summary>
    ''' Writes the message into sub-item index 7, so the item must have at least eight sub-items or
    ''' an index exception is thrown. DoEvents makes the new text visible at once.
    ''' </summary>
    Private Sub PrikaziStatus(ByVal TekItem As ListViewItem, ByVal Poraka As String)
        TekItem.SubItems(7).Text = Poraka
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Both date boxes share MojKeyPress, so Enter moves focus forward in each of them.
    ''' </summary>
    Private Sub txtDatOd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDatOd.KeyPress
        MojKeyPress(sender, e)
    End Sub

    Private Sub txtDatDo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDatDo.KeyPress
        MojKeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Turns Enter (character 13) into a Tab (character 9) through SendKeys, which moves focus to
    ''' the next control in tab order. Setting Handled stops the text box from also processing the
    ''' Enter itself.
    ''' </summary>
    Private Sub MojKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Chr(13) Then
            System.Windows.Forms.SendKeys.Send(Chr(9))
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Imports the "Grad" set into BazaGrad with the key Sifra_Grad and the name ImeGrad, using the
    ''' Kom bar and labels for progress.
    ''' </summary>
    Private Function VnesiGrad() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaGrad
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            If objIzvozPatnici.ZemiPodelbi("Grad", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV GRADOVI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count
        stsDrZaKom.Maximum = intBr
        ' The bar is reset to 0 so that a previous import's position does not carry into this one.
        stsDrZaKom.Value = 0
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    strSifra = .Rows(i).Item("Sifra_Grad").ToString
                    lblTekRazl.Text = "grad " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.ImeGrad = Konv.ObjVoStr(.Rows(i).Item("ImeGrad"))
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' The result follows the same all-rows-saved rule as the other imports.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
    ''' <summary>
    ''' Imports the "GRegion" set into BazaGRegion with the key Sifra_Reg and the name ImeRegion.
    ''' </summary>
    Private Function VnesiGRegion() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaGRegion
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            ' A False reply shows a message naming the set and returns before any local write.
            If objIzvozPatnici.ZemiPodelbi("GRegion", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV Regioni")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count
        stsDrZaKom.Maximum = intBr
        stsDrZaKom.Value = 0
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    strSifra = .Rows(i).Item("Sifra_Reg").ToString
                    lblTekRazl.Text = "Region " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.ImeRegion = Konv.ObjVoStr(.Rows(i).Item("ImeRegion"))
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' The result follows the same all-rows-saved rule as the other imports.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
    ''' <summary>
    ''' Imports the "GTipKup" set into BazaGTipKup. Here the key column is TipKup itself, not a
    ''' Sifra_ column, and the name comes from ImeTipKup.
    ''' </summary>
    Private Function VnesiGTipKup() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaGTipKup
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer
        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            If objIzvozPatnici.ZemiPodelbi("GTipKup", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV Tip Kup.")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count
        stsDrZaKom.Maximum = intBr
        stsDrZaKom.Value = 0
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    ' The code is taken as text through ToString, so a numeric TipKup reaches
                    ' Podigni as a string.
                    strSifra = .Rows(i).Item("TipKup").ToString
                    lblTekRazl.Text = "GTipKup " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.ImeTipKup = Konv.ObjVoStr(.Rows(i).Item("ImeTipKup"))
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' The result follows the same all-rows-saved rule as the other imports.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
    ''' <summary>
    ''' Imports the "Nivo" set into BazaNivo. Unlike the other imports, several of its fields are
    ''' numeric: Prioritet and Rok_dosp are converted with ObjVoInt, and Kasa and Uces with
    ''' ObjVoDec.
    ''' </summary>
    Private Function VnesiNivo() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaNivo
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            If objIzvozPatnici.ZemiPodelbi("Nivo", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV Nivoa")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count
        stsDrZaKom.Maximum = intBr
        stsDrZaKom.Value = 0
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    strSifra = .Rows(i).Item("Sifra_Nivo").ToString
                    lblTekRazl.Text = "Nivo " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.ImeNivo = Konv.ObjVoStr(.Rows(i).Item("ImeNivo"))
                    ' The Konv conversions turn the row objects into typed values before they are
                    ' assigned. If a conversion throws, the whole import stops through the Catch
                    ' below.
                    objBaza.Prioritet = Konv.ObjVoInt(.Rows(i).Item("Prioritet"))
                    objBaza.Rok_Dosp = Konv.ObjVoInt(.Rows(i).Item("Rok_dosp"))
                    objBaza.Kasa = Konv.ObjVoDec(.Rows(i).Item("Kasa"))
                    objBaza.Uces = Konv.ObjVoDec(.Rows(i).Item("Uces"))
                    ' KojaCena is kept as text, unlike the numeric columns around it.
                    objBaza.KojaCena = Konv.ObjVoStr(.Rows(i).Item("KojaCena"))
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' The result follows the same all-rows-saved rule as the other imports.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
    ''' <summary>
    ''' Imports the "KDrugo1" set into BazaKDrugo1, keyed by Sifra_1K with the name from Ime_1K.
    ''' </summary>
    Private Function VnesiKDrugo1() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaKDrugo1
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            If objIzvozPatnici.ZemiPodelbi("KDrugo1", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV PODELBA1")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count
        stsDrZaKom.Maximum = intBr
        stsDrZaKom.Value = 0
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    ' The key and name columns carry the 1K suffix here, and VnesiKDrugo2 uses 2K.
                    ' Mixing the two makes Item throw and ends the import with False.
                    strSifra = .Rows(i).Item("Sifra_1K").ToString
                    lblTekRazl.Text = "pod.1 " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.Ime = Konv.ObjVoStr(.Rows(i).Item("Ime_1K"))
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' The result follows the same all-rows-saved rule as the other imports.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
    ''' <summary>
    ''' Imports the "KDrugo2" set into BazaKDrugo2, keyed by Sifra_2K with the name from Ime_2K,
    ''' following the same fetch, load, overwrite and save loop.
    ''' </summary>
    Private Function VnesiKDrugo2() As Boolean
        Dim strSifra As String
        Dim dsRez As New DataSet
        Dim i As Integer
        Dim RedBroj As Integer
        Dim RedenbrPod As Integer = 0
        Dim objBaza As New BazaKDrugo2
        Dim zatvori As Boolean
        Dim zapisOK As Boolean = False
        Dim Gr As Greski
        Dim intBr As Integer

        Dim objIzvozPatnici As WebRefSrv.wTrgSrv
        intBr = Konv.TxtVoInt(Me.txtBrDena.Text)
        Try
            objIzvozPatnici = New WebRefSrv.wTrgSrv
            If objIzvozPatnici.ZemiPodelbi("KDrugo2", intBr, dsRez) = False Then
                MessageBox.Show("NE DOBIV PODELBA2")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        intBr = dsRez.Tables(0).Rows.Count
        stsDrZaKom.Maximum = intBr
        stsDrZaKom.Value = 0
        Try
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    RedenbrPod = RedenbrPod + 1
                    strSifra = .Rows(i).Item("Sifra_2K").ToString
                    lblTekRazl.Text = "pod.2 " & strSifra
                    Application.DoEvents()
                    zatvori = IIf(objBaza.Podigni(strSifra, PodigniOpcii.PostoiNepostoi, Gr) = True, True, False)
                    objBaza.Ime = Konv.ObjVoStr(.Rows(i).Item("Ime_2K"))
                    ' A failed save is counted in RedBroj and the loop moves on to the next row.
                    If objBaza.Zacuvaj(Gr) = False Then RedBroj = RedBroj + 1
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & intBr.ToString
                Next
            End With
            ' The result is True only when the fetch succeeded and every row was saved.
            zapisOK = (RedBroj = 0)
        Catch ex As Exception
            zapisOK = False
            MsgBox(ex.Message)
        End Try
        Return zapisOK
    End Function
End Class
