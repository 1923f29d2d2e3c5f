' A form that lists journal orders not yet posted and posts a balancing entry to a chosen account
' for each ticked order whose balance is within a typed limit. Loading fills the grid from the
' database, and the user ticks rows in the mark column. Running the processing gathers qualifying
' rows into NalZaPopravka and passes them to AzurNalozi, which posts one entry per order through
' SrvGlk.AzStavka. The result text goes to TekstPoraki, and the grid is then reloaded.
Option Explicit On 

Imports System.Data
Imports System.Data.SqlClient

Public Class ObrIzrNal
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Account that takes the balancing entries, read from the current parameters; DrugoLoad uses
    ''' 701000 when it is blank.
    ''' </summary>
    Private KtoZaIzr As String = TekParam.ZemiStr("kto_izramni")


#Region "Deklaracii"
    Private bGridAktiven As Boolean

    ''' <summary>
    ''' Filled by IzvrsiObrabotka with one record per order to correct, then trimmed to the number
    ''' actually selected.
    ''' </summary>
    Dim NalZaPopravka() As Nalozi
#End Region

    Protected Overrides Function ImeObrabotka() As String
        Return "KNI@EWE NA STAVKA ZA IZRAMNUVAWE NA NALOZITE"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()

        Dim fontNum10 As Font = New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 1480)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        DodPoleOpisMe("m-kto", 8, lblAnal, txtAnal, lblImeAnal, 18)
        DodPoleMe("m-izrnalsaldo", 8, lblIznDo, txtIznDo)

        ' Every column is a display column with its own editor text box; the "ok" column holds "+"
        ' for a ticked order and " " otherwise.
        lstNalozi = New NasLstEd("nal", 5, 88, 360, 200, Nothing, True, fontNum10, fontNum10)
        With lstNalozi
            .PocniCrtanje()
            .DodajKolona("ok", " ", txtOk, 20, False, Nothing)
            .DodajKolona("sifnal", resTek.GetStrRob("m-SifNal"), txtSifNal, 110, True, Nothing)
            .DodajKolona("brnal", resTek.GetStrRob("m-brnal"), txtBrNal, 100, True, Nothing)
            .DodajKolona("datnal", resTek.GetStrRob("m-datnal"), txtDatNal, 105, True, Nothing)
            .DodajKolona("vkstav", resTek.GetStrRob("m-stavki"), txtVkStavki, 75, True, Nothing)
            .DodajKolona("dolzi", resTek.GetStrRob("m-dolzi"), txtDolzi, 100, True, Nothing)
            .DodajKolona("pobar", resTek.GetStrRob("m-pobar"), txtPobar, 100, True, Nothing)
            .DodajKolona("saldo", resTek.GetStrRob("p-saldo"), txtSaldo, 100, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()

            .PostaviCallBackRutini( _
                New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed) _
                )
            .Pocni()

        End With

        Me.Controls.AddRange(New Control() {lstNalozi, _
                                txtOk, _
                                txtSifNal, _
                                txtBrNal, _
                                txtDatNal, _
                                txtDolzi, _
                                txtPobar, _
                                txtSaldo _
                                })
        NovContainer(pnlDesen)

        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.Width += 330
        If KtoZaIzr.Trim = "" Then KtoZaIzr = "701000"
        txtAnal.Text = KtoZaIzr
        ' The default limit is 50.00, so by default only orders whose debit and credit differ by
        ' at most 50 are corrected.
        txtIznDo.Text = "50.00"
        PopolniGrid()

        TekstPoraki.Top += 100
        TekstPoraki.Height -= 100
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = txtOk
    End Sub

    Private Sub PopolniGrid()
        ' Loads the orders with debit and credit totals; @SamoNesloz "D" is the filter flag passed
        ' with the other filters left null.
        Dim CmdNal As New SqlClient.SqlCommand
        With CmdNal
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Pregl_Nalozi"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            .Parameters.Add(New SqlParameter("@SamoNesloz", "D"))

            Dim rdr As SqlDataReader = .ExecuteReader

            Dim Dolzi As Decimal
            Dim Pobaruva As Decimal
            Dim Saldo As Decimal

            ' The list is cleared inside a draw cycle, so reloading after processing replaces the
            ' rows instead of adding to them.
            lstNalozi.PocniCrtanje()
            lstNalozi.BrisiLista()
            While rdr.Read
                Dolzi = Konv.ObjVoDec(rdr("Dolzi"))
                Pobaruva = Konv.ObjVoDec(rdr("Pobaruva"))
                ' Balance is debit minus credit. For example, debit 1,000.00 and credit 1,000.30
                ' give -0.30, shown as "-.30" because the # format drops the leading zero.
                Saldo = Dolzi - Pobaruva
                ' Each row starts ticked with "+", so every loaded order is selected until the
                ' user unmarks it.
                Dim Redica() As String = {"+", _
                    Convert.ToString(rdr("Sifra_Nal")), _
                    Convert.ToString(rdr("Broj_Nal")), _
                    Format(Convert.ToDateTime(rdr("Datum_Nal")), "dd/MM/yyyy"), _
                    Konv.ObjVoStr(rdr("Rbrstavki")), _
                    Format(Dolzi, "###,###,###.00"), _
                    Format(Pobaruva, "###,###,###.00"), _
                    Format(Saldo, "###,###,###.00")}

                lstNalozi.DodajRedica(Redica)
            End While
            rdr.Close()
        End With

        ' Appends a row without values after the data, the same call the layout step makes, and
        ' then ends drawing without moving focus.
        lstNalozi.DodajRedica()
        lstNalozi.ZavrsiCrtanjeBezFokus()
        lstNalozi.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Tracks focus: the account and limit fields clear bGridAktiven, and the grid cell editors set
    ''' it.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtAnal.Enter, AddressOf Me.Pole_Enter
        AddHandler txtIznDo.Enter, AddressOf Me.Pole_Enter

        AddHandler txtOk.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDolzi.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtPobar.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtSaldo.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtSifNal.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtBrNal.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDatNal.Enter, AddressOf Me.Pole_Enter1


    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 460
    End Function

    Protected Overrides Sub IzvrsiObrabotka()


        ' Rows in lstNalozi are numbered from 1, while NalZaPopravka is filled from 0.
        Dim iZazn, i, Celo As Integer
        Dim IznDo, Saldo As Decimal
        Dim SaldoPapuden As String

        IznDo = Konv.TxtVoDec(txtIznDo.Text)

        Celo = lstNalozi.BrojNaRedici

        ReDim NalZaPopravka(Celo)
        iZazn = -1
        For i = 1 To Celo
            If lstNalozi.Pole("ok", i) = "+" Then
                Saldo = Konv.TxtVoDec(lstNalozi.Pole("saldo", i))

                ' The comparison uses the absolute value, so a balance of -0.30 or +0.30 both pass
                ' a limit of 50.00.
                If System.Math.Abs(Saldo) <= IznDo Then

                    iZazn = iZazn + 1
                    NalZaPopravka(iZazn).Sifra_Nal = lstNalozi.Pole("sifnal", i)
                    NalZaPopravka(iZazn).Broj_Nal = lstNalozi.Pole("brnal", i)
                    NalZaPopravka(iZazn).Datum_Nal = Konv.TxtVoDate(lstNalozi.Pole("datnal", i))
                    ' One more than the item count shown for the order; it is passed to AzStavka
                    ' as the item number of the new entry.
                    NalZaPopravka(iZazn).VkStavki = Konv.TxtVoInt(lstNalozi.Pole("vkstav", i)) + 1
                    ' The entry carries the negated balance as its debit. With balance -0.30 the
                    ' debit is 0.30, which brings debit up to the credit total. A positive balance
                    ' gives a negative debit.
                    NalZaPopravka(iZazn).Dolzi = Saldo * -1
                End If
            End If
        Next

        ' With no qualifying rows, iZazn stays -1 and this leaves an empty array, so the else
        ' branch reports that there is nothing to process.
        ReDim Preserve NalZaPopravka(iZazn)

        If iZazn >= 0 Then
            SaldoPapuden = ""
            If AzurNalozi(NalZaPopravka, txtAnal.Text, SaldoPapuden) Then
                TekstPoraki.Text = SaldoPapuden & vbCrLf & resTek.GetStrRob("uspesno")
            Else
                TekstPoraki.Text = SaldoPapuden & vbCrLf & resTek.GetStrRob("neuspesno")
            End If
        Else
            TekstPoraki.Text = "NEMA NALOZI ZA RABOTA"
        End If
        PopolniGrid()

    End Sub

    ''' <summary>
    ''' Posts one entry per array element to Konto and appends messages to Poraki. A rejected entry
    ''' adds its code and number to Poraki and the loop goes on. False is returned only when an
    ''' exception stops the loop; otherwise the result is True, followed by a summary of how many
    ''' entries were saved.
    ''' </summary>
    Public Shared Function AzurNalozi(ByVal NaloziZaPopravka() As Nalozi, ByVal Konto As String, ByRef Poraki As String) As Boolean
        Dim i As Integer
        Dim iZazn As Integer

        Dim iMax As Integer
        iMax = UBound(NaloziZaPopravka)
        Try
            For i = 0 To iMax
                Dim resSifNal As String = NaloziZaPopravka(i).Sifra_Nal
                Dim resBrNal As String = NaloziZaPopravka(i).Broj_Nal
                Dim resDatNal As Date = NaloziZaPopravka(i).Datum_Nal
                Dim resVkStavki As Integer = NaloziZaPopravka(i).VkStavki

                'Stavkata
                Dim resKonto As String = Konto
                Dim resDatNalG As Date = NaloziZaPopravka(i).Datum_Nal
                Dim resOpis As String = ""
                Dim resAnal As String = ""
                Dim resDDVID As String = ""
                Dim resOE_PE As String = ""
                Dim resDolzi As String = Convert.ToString(NaloziZaPopravka(i).Dolzi)
                Dim resPobar As String = Convert.ToString(NaloziZaPopravka(i).Pobaruva)
                Dim resOpisNal As String = "izr.nal."
                Dim resAktiven As String = "P"
                Dim resSaldo As String = "S"

                ' Passed by reference to AzStavka, which may set them; their values are not read
                ' afterwards.
                Dim mesto As Integer = 0
                Dim stavka As Integer = 0

                If SrvGlk.AzStavka(resSifNal, resBrNal, _
                                    resDatNal, resVkStavki, resKonto, resDatNalG, resOpis, resAnal, _
                                    resDDVID, resOE_PE, resDolzi, resPobar, resOpisNal, resAktiven, _
                                    resSaldo, mesto, stavka, "", "", "", "", "", "", Nothing, _
                                    "", "", "", "") <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                    Poraki &= " " & resTek.GetStrRob("nevneseno") & " " & NaloziZaPopravka(i).Sifra_Nal & "/" & NaloziZaPopravka(i).Broj_Nal
                Else
                    ' Counts saved entries for the closing summary; an Integer starts at 0.
                    iZazn += 1
                End If
            Next
        Catch e As Exception
            Poraki &= " " & e.Message
            Return False
        End Try
        ' A line break separates the failure notes from the summary only when there are notes.
        If Poraki <> "" Then Poraki &= vbCrLf
        Poraki &= resTek.GetStrRob("vneseno") & " " & resTek.GetStrRob("vo") & " " & iZazn.ToString & " " & resTek.GetStrRob("m-nalozi")
        Return True

    End Function

    ''' <summary>
    ''' Row change callback for the grid; it returns True without checking anything.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True
    End Function

    ''' <summary>
    ''' "+" or "." ticks the current order, and "-" or a blank key clears it. Both move on to the
    ''' next row, and any other key is passed through unchanged.
    ''' </summary>
    Private Sub txtOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOk.KeyPress
        Dim key As String = e.KeyChar
        If key = "+" Or key = "." Then
            txtOk.Text = "+"
            MarkirajDrDok(True, lstNalozi.Pole("sifnal"), lstNalozi.Pole("brnal"))
            e.Handled = True
            lstNalozi.OdiVoNarednaRedica()
        ElseIf key = "-" Or key.Trim = "" Then
            txtOk.Text = " "
            MarkirajDrDok(False, lstNalozi.Pole("sifnal"), lstNalozi.Pole("brnal"))
            e.Handled = True
            lstNalozi.OdiVoNarednaRedica()
        End If
    End Sub

    ''' <summary>
    ''' Applies the mark to every row with the same order code and number, so duplicate rows of one
    ''' order are always ticked or cleared together.
    ''' </summary>
    Private Sub MarkirajDrDok(ByVal Treba As Boolean, ByVal SifNal As String, ByVal BrNal As String)
        Dim i As Integer
        With lstNalozi
            For i = 1 To .BrojNaRedici
                If .Pole("sifnal", i) = SifNal And .Pole("brnal", i) = BrNal Then
                    If Treba Then
                        .Stavi("ok", i, "+")
                    Else
                        .Stavi("ok", i, " ")
                    End If
                End If
            Next

        End With
    End Sub


End Class
