' Breaks the products listed in lstStavki2 down into their raw components and fills lstStavki with
' one priced row per component. The click handler passes each product row to Presm_1_PoRastur,
' which reads the product's recipe through the sp_PodigniSostav stored procedure. On one path it
' prices the components itself by spreading the product's total value; on the other it hands them
' to Merge_Surov_Vo_Grid_Rast, which only adds up quantities. The flag bPresmNabCRasur picks the
' path, and the handler looks prices up itself only when that flag is not "D". All three methods
' grow one shared component array passed ByRef.
Imports System.Data.SqlClient

Partial Public Class MaskZapPrerab
    Inherits MaskOpst

    ''' <summary>
    ''' Holds "D" when component prices come from the location in bPresmNCRast_ProdOdOE and magazine
    ''' prices are then derived from the document prices.
    ''' </summary>
    Dim bNabFifoOEProiz$

    ''' <summary>
    ''' With bPresmNabCRasur set to "D", Presm_1_PoRastur prices the components by splitting the
    ''' product's value. bPresmNCRast_ProdOdOE is the location code used for the price lookup when
    ''' bNabFifoOEProiz is "D".
    ''' </summary>
    Dim bPresmNabCRasur$, bPresmNCRast_ProdOdOE$

    ''' <summary>
    ''' Say whether the product side's magazine price and document price include tax; they drive the
    ''' gross/net conversions in the split.
    ''' </summary>
    Public WithEvents chkMagSoDanokProiz, chkSoDanokProiz As New OpstCheckBox

    Private WithEvents lstStavki, lstStavki2 As NasLstEd

    ''' <summary>
    ''' The same tax switches for the component side, read only when the handler looks up prices
    ''' itself.
    ''' </summary>
    Public WithEvents chkMagSoDanokTros, chkSoDanokTros As New OpstCheckBox

    ''' <summary>
    ''' One component line with its quantity, both prices, tariff code and tax percent POsn; the
    ''' merge path fills only Sifra_Sur and Kolic.
    ''' </summary>
    Private Structure rSostav
        Dim Sifra_Sur, ImeArt, EdMera As String
        Dim Kolic, DokCena, MagCena As Decimal
        Dim Sifra_Tar As String
        Dim POsn As Decimal
    End Structure

    Private Sub cmdRasturnica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRasturnica.Click

        Dim NabCKatNeto As String = TekParam.ZemiStr("NabCKatArtBezDDV"), i As Integer
        Dim rSoviOpt() As rSostav
        Dim wSifArt As String

        ' Collects the components of every product row into rSoviOpt; rows with an empty article
        ' code are skipped.
        For i = 1 To lstStavki2.BrojNaRedici

            With lstStavki2

                wSifArt = .Pole("sifart", i).Trim
                Dim wKolicProizvod As Decimal = Konv.TxtVoDec(.Pole("kolic", i))
                Dim wBrSer As String = .Pole("kontrser", i).Trim
                Dim wCenaNabProiz As Decimal = Konv.TxtVoDec(.Pole("cena", i))
                ' The price passed on must include tax, so a net price is grossed up: 100 at 18
                ' percent becomes 118.
                If chkSoDanokProiz.Checked = False Then
                    wCenaNabProiz = Math.Round(wCenaNabProiz * (1 + (Konv.TxtVoDec(.Pole("posn", i)) / 100)), 6)
                End If

                If Not wSifArt = "" Then
                    Presm_1_PoRastur(rSoviOpt, wSifArt, wKolicProizvod, wCenaNabProiz)
                End If

            End With

        Next

        ' -1 keeps the fill loop from running when no product had a recipe and rSoviOpt stayed
        ' unassigned.
        Dim wPoslJdS As Integer = -1

        If Not rSoviOpt Is Nothing Then
            wPoslJdS = UBound(rSoviOpt)
        End If

        Dim rCenaSur, rPosn As Decimal
        Dim rSifraTar, rImeArt, rEdMera, iNCKNDS As String
        Dim rMagCena, rDokCena As Decimal

        Dim iNab As String
        Dim wKalk As Decimal
        Dim naso As Boolean

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        For i = 0 To wPoslJdS

            wSifArt = rSoviOpt(i).Sifra_Sur

            ' On the split path the prices were already set per component; otherwise they are
            ' looked up for the production location and converted to the component checkboxes' tax
            ' modes.
            If bPresmNabCRasur = "D" Then
                rDokCena = rSoviOpt(i).DokCena
                rMagCena = rSoviOpt(i).MagCena
                rSifraTar = rSoviOpt(i).Sifra_Tar
                rPosn = rSoviOpt(i).POsn
                rEdMera = rSoviOpt(i).EdMera
                rImeArt = rSoviOpt(i).ImeArt

            Else

                'Presmetka spored stavki od tarifa na sifra

                naso = UnvMater.NajdiCeniITar(txtSifOEProiz.Text, wSifArt, rCenaSur, rSifraTar, rPosn, rImeArt, rEdMera, iNab, rDokCena)

                ' iNCKNDS records whether the catalogue price includes tax ("D") or not ("N"), the
                ' opposite of the NabCKatArtBezDDV setting.
                If NabCKatNeto = "D" Then
                    iNCKNDS = "N"
                Else
                    iNCKNDS = "D"
                End If

                'ova malku vazi za cenite da bidat trgovskite , no u sustina ja rashodvame po Katalo{isvata cena za da ja stavime 
                '''' kolonata vo dokumentot , dodeka vo magacinot  e site vo nabavnata 
                If MojRabNal.SamoNabCNaVlezOEProiz = "D" Then
                    ' With this setting the magazine price also starts from the catalogue price
                    ' and carries the catalogue's tax flag.
                    rCenaSur = rDokCena
                    iNab = iNCKNDS
                End If

                If naso Then

                    'Presmetka  na danoci

                    If chkSoDanokTros.Checked = True AndAlso iNCKNDS = "N" Then
                        ' The document price changes only when its tax mode differs from the
                        ' checkbox: 100 at 18 percent becomes 118, and 118 becomes 100.
                        rDokCena = rDokCena * (1 + (rPosn / 100))

                    ElseIf chkSoDanokTros.Checked = False AndAlso iNCKNDS = "D" Then
                        rDokCena = rDokCena / (1 + (rPosn / 100))

                    End If

                    ' The magazine price follows the same rule, starting from rCenaSur and its
                    ' flag iNab.
                    If chkMagSoDanokTros.Checked = True AndAlso iNab = "N" Then
                        rMagCena = rCenaSur * (1 + (rPosn / 100))

                    ElseIf chkMagSoDanokTros.Checked = False AndAlso iNab = "D" Then
                        rMagCena = rCenaSur / (1 + (rPosn / 100))
                    Else
                        rMagCena = rCenaSur
                    End If

                End If

            End If

            ' Quantity is rounded to four places; the fourth column is a fixed "0", and the
            ' quantity, prices, tariff and percent fill the sixth to tenth columns.
            wKalk = Math.Round(rSoviOpt(i).Kolic, 4)
            Dim red() As String = {wSifArt, rImeArt, rEdMera, "0", "", Convert.ToString(wKalk), Convert.ToString(rDokCena), Convert.ToString(rMagCena), rSifraTar, Convert.ToString(rPosn), "", "", "", "", "", "", "", "", ""}

            lstStavki.DodajRedica(red)

        Next

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanje()
        lstStavki.Pocni()

        'Prikazi gi sumite na ramniste
        PrikSumi(lstStavki, lblDokVr, lblMagVr, chkSoDanokProiz.Checked, chkMagSoDanokProiz.Checked, True)
        ' Totals and the difference are refreshed only after the list has been fully rebuilt.
        PrikRazl()

    End Sub

    ''' <summary>
    ''' wKolicProizvod is the product quantity and wNabCArt its unit price including tax; the
    ''' components are appended to acrSostav, either priced or merged.
    ''' </summary>
    Private Sub Presm_1_PoRastur(ByRef acrSostav() As rSostav, ByVal wSifArt As String, ByRef wKolicProizvod As Decimal, ByVal wNabCArt As Decimal)

        Dim i As Integer      'Counter
        Dim dbReadKoma As New SqlCommand
        Dim dr As SqlDataReader
        Dim rSostav() As rSostav
        Dim wKolicSurovProiz, wKolicPario As Decimal
        Dim wSifSurov As String
        Dim wPoslJdS As Integer = -1
        Dim wCenaKalk, wCenaBezDDV, wCenaMag, wPosn As Decimal
        Dim wSifTar, wNGrpTar, wEdMera, wImeArt, wSifOE As String
        Dim naso As Boolean
        Dim rVkupnaVred, wVkupnaNabC As Decimal

        With dbReadKoma

            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            ' The result rows give, per component, Za_Kolku as the batch size and Ima_kolic as the
            ' amount per batch.
            .CommandText = "sp_PodigniSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))

        End With

        dr = dbReadKoma.ExecuteReader

        While dr.Read

            wKolicPario = Konv.ObjVoDec(dr.Item("Za_Kolku"))
            ' A batch size of zero or less counts as one, which avoids division by zero.
            If wKolicPario <= 0 Then
                wKolicPario = 1
            End If

            wSifSurov = Convert.ToString(dr.Item("Sifra_Sur"))
            wKolicSurovProiz = Convert.ToDecimal(dr.Item("Ima_kolic"))

            wPoslJdS = wPoslJdS + 1
            ReDim Preserve rSostav(wPoslJdS)
            rSostav(wPoslJdS).Sifra_Sur = wSifSurov
            ' Stores the amount per single product unit: 5 per batch of 2 gives 2.5.
            rSostav(wPoslJdS).Kolic = wKolicSurovProiz / wKolicPario

        End While
        dr.Close()

        ' A product with no recipe shows a message and adds nothing to acrSostav.
        If wPoslJdS < 0 Then
            Msg.Kazi("nema-sostav", " " & wSifArt)
            Exit Sub
        End If

        wCenaKalk = Decimal.Zero
        If bPresmNabCRasur = "D" Then

            'Trgovska za site

            rVkupnaVred = Decimal.Zero

            For i = 0 To wPoslJdS

                If bNabFifoOEProiz = "D" Then
                    wSifOE = bPresmNCRast_ProdOdOE
                Else
                    wSifOE = txtSifOEProiz.Text
                End If

                naso = UnvMater.NajdiCeniITar(wSifOE, rSostav(i).Sifra_Sur, wCenaBezDDV, wSifTar, wPosn, wImeArt, wEdMera, wNGrpTar)
                ' The quantity is scaled to the product amount even when the price lookup fails;
                ' such a component keeps zero prices.
                rSostav(i).Kolic = rSostav(i).Kolic * wKolicProizvod

                If naso Then

                    ' The magazine price is brought to chkMagSoDanokProiz's tax mode, starting
                    ' from the price's own flag wNGrpTar.
                    If chkMagSoDanokProiz.Checked = True AndAlso wNGrpTar = "N" Then
                        wCenaMag = wCenaBezDDV * (1 + (wPosn / 100))

                    ElseIf chkMagSoDanokProiz.Checked = False AndAlso wNGrpTar = "D" Then
                        wCenaMag = wCenaBezDDV / (1 + (wPosn / 100))
                    Else
                        wCenaMag = wCenaBezDDV
                    End If

                    rSostav(i).Sifra_Tar = wSifTar
                    rSostav(i).POsn = wPosn
                    rSostav(i).MagCena = wCenaMag
                    rSostav(i).DokCena = Decimal.Zero
                    rSostav(i).ImeArt = wImeArt
                    rSostav(i).EdMera = wEdMera

                    ' rVkupnaVred sums values with tax, so it is comparable with the taxed product
                    ' total.
                    If chkMagSoDanokProiz.Checked = True Then
                        rVkupnaVred = rVkupnaVred + (wCenaMag * rSostav(i).Kolic)
                    Else
                        rVkupnaVred = rVkupnaVred + ((wCenaMag * (1 + (wPosn / 100))) * rSostav(i).Kolic)
                    End If

                End If

            Next i

            ' When no component has a positive value, DokCena stays zero and the magazine prices
            ' stay as looked up.
            If rVkupnaVred > 0 Then

                wVkupnaNabC = wNabCArt * wKolicProizvod

                For i = 0 To wPoslJdS
                    If chkMagSoDanokProiz.Checked = True Then
                        ' Spreads the product's total value over the components in proportion to
                        ' each component's taxed value, expressed as a unit price.
                        ' Example: components worth 60 and 40 and a product total of 50 get 30 and
                        ' 20.
                        rSostav(i).DokCena = Math.Round(((rSostav(i).MagCena * wVkupnaNabC) / rVkupnaVred), 2)
                    Else
                        ' With net magazine prices the share is taken from net values and then
                        ' grossed up: net 10 at 18 percent, total 11.8 and product total 23.6 give
                        ' 23.6.
                        rSostav(i).DokCena = Math.Round((((rSostav(i).MagCena * wVkupnaNabC) / rVkupnaVred) * (1 + (rSostav(i).POsn / 100))), 2)
                    End If


                    ' DokCena holds a price with tax here; it is made net when the document is
                    ' without tax, rounded to four places.
                    If chkSoDanokProiz.Checked = False Then
                        rSostav(i).DokCena = Math.Round(rSostav(i).DokCena / (1 + (rSostav(i).POsn / 100)), 4)
                    End If

                    If rSostav(i).DokCena < 0 Then
                        rSostav(i).DokCena = Decimal.Zero
                    End If


                    'FiFo ako e vo DDV rashodi po MPC ili STKCena ako e bez DDV !!!!!!!
                    If bNabFifoOEProiz = "D" Then
                        If chkSoDanokProiz.Checked = chkMagSoDanokProiz.Checked Then
                            rSostav(i).MagCena = rSostav(i).DokCena
                        ElseIf chkMagSoDanokProiz.Checked = True Then
                            rSostav(i).MagCena = Math.Round(rSostav(i).DokCena * (1 + (rSostav(i).POsn / 100)), TekParam.ZaokrPcena)
                        Else
                            rSostav(i).MagCena = Math.Round(rSostav(i).DokCena / (1 + (rSostav(i).POsn / 100)), TekParam.ZaokrPcena)
                        End If
                    End If

                Next


            End If

            ' Appends the priced components without merging, so a component used by two products
            ' appears twice.
            Dim wposlA As Integer = -1
            If Not acrSostav Is Nothing Then
                wposlA = UBound(acrSostav)
            End If

            ' For an unassigned array, bound -1 yields an empty array, so the loop can extend it.
            ReDim Preserve acrSostav(wposlA)

            For i = 0 To wPoslJdS

                wposlA = wposlA + 1

                ReDim Preserve acrSostav(wposlA)

                acrSostav(wposlA) = rSostav(i)

            Next

        Else

            ' Only codes and quantities are kept on this path; the handler looks up prices later.
            For i = 0 To wPoslJdS

                wSifSurov = rSostav(i).Sifra_Sur
                wKolicSurovProiz = rSostav(i).Kolic

                Merge_Surov_Vo_Grid_Rast(acrSostav, wKolicProizvod, wSifSurov, wKolicSurovProiz)

            Next

        End If

    End Sub

    ''' <summary>
    ''' Adds product quantity times per-unit amount to the entry with the same code, or appends a
    ''' new entry. Example: an entry at 1.5 plus a product of 4 needing 0.5 each ends at 3.5.
    ''' </summary>
    Private Sub Merge_Surov_Vo_Grid_Rast(ByRef actSostav() As rSostav, ByVal wKolicProizvod As Decimal, ByVal wSifSur As String, ByVal wKolicSurov As Decimal)

        Dim wPoslJds As Integer = -1
        Dim i As Integer

        If Not actSostav Is Nothing Then
            wPoslJds = UBound(actSostav)
        End If

        Dim naso As Boolean

        ' Linear search; on a match the loop exits with i at the found index, which is reused
        ' below.
        For i = 0 To wPoslJds
            If actSostav(i).Sifra_Sur = wSifSur Then
                naso = True
                Exit For
            End If
        Next

        If Not naso Then

            ReDim Preserve actSostav(wPoslJds + 1)
            wPoslJds = wPoslJds + 1

            With actSostav(wPoslJds)
                .Sifra_Sur = wSifSur
                .Kolic = wKolicProizvod * wKolicSurov
            End With

        Else
            wPoslJds = i
            With actSostav(wPoslJds)
                .Kolic = .Kolic + (wKolicProizvod * wKolicSurov)
            End With
        End If

    End Sub

End Class
