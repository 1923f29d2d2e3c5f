' Holds line-item logic for a document entry form. It blocks outgoing items that would push stock
' to or below a minimum, and fills each item's warehouse price from the catalog, converting it to
' or from tax to match the form. It also enforces a configured minimum price, derives unit price
' from a typed line value, and checks that every grid article exists in another document. It can
' apply one markup to every grid row. Grid rows in MojList are 1-based and read through Pole and
' written through Stavi, while document items in bVoForma.MojDokr.Stavki are 0-based.
Imports WTrgP.Baza
Imports WTrgP.modPrv

Partial Public Class MaskDokrStavki
    Inherits System.Windows.Forms.Form

    ''' <summary> Daliop podminzal za status I-minzal, a tipdok=1 </summary>
    Private Function ProvPodMinZal(ByVal wSifArt As String, ByVal wKolic As Decimal) As Boolean
        ' Any other document kind skips the stored-procedure call and falls through to Return
        ' True.
        If bVoForma.MojDokr.VlIzl = "I" AndAlso bVoForma.MojDokr.Sifra_Za = "1" Then
            'ako pravi izlez po naplatnaa od magacin, a naloguva zalihi
            Dim mCmd As New System.Data.SqlClient.SqlCommand
            Dim WWW As String
            WWW = bVoForma.txtSifra_oe.Text
            Try
                With mCmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZalIMinZal"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_GrOrg", bVoForma.OpomPodMinZalGrOE))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                    ' Output parameters are declared with SqlDbType only, so their values exist
                    ' only after ExecuteNonQuery.
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Zaliha", SqlDbType.Decimal))
                    .Parameters("@Zaliha").Direction = ParameterDirection.Output
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@MinZal", SqlDbType.Decimal))
                    .Parameters("@MinZal").Direction = ParameterDirection.Output

                    .ExecuteNonQuery()
                    Dim Min, Zal As Decimal
                    Min = Konv.ObjVoDec(mCmd.Parameters("@MinZal").Value)
                    Zal = Konv.ObjVoDec(mCmd.Parameters("@Zaliha").Value)
                    ' A minimum of zero disables the check. Reaching the minimum exactly is also
                    ' refused: Min 10, Zal 15, wKolic 5 gives 10 <= 10, so the item is rejected.
                    If Min > 0 AndAlso Zal - wKolic <= Min Then
                        Msg.Por("art-podminzal", "Art:" + wSifArt + " Min.Zal:" + Min.ToString)
                        Return False
                    End If
                End With
            Catch ex As System.Exception
                ' Any failure, such as a connection or procedure error, is shown and also rejects
                ' the item.
                MessageBox.Show(ex.GetBaseException().ToString() + " " + ex.Message)
                Return False
            End Try
        End If
        Return True
    End Function
    ''' <summary>
    ''' For each item with a non-blank article, looks up the catalog price, tax rate and price type,
    ''' then stores it in STMagCena. Example: price 118, type "D", rate 18, chkMagSoDanok unchecked
    ''' gives 118 / 1.18 = 100.
    ''' </summary>
    Public Sub PostaviKatCenaM()
        Dim wSifra_MatKat As String
        Dim wCena As Decimal, wSost As Decimal
        Dim wSifra_Art As String
        Dim wTipCena As String
        Dim mVo As Integer

        ' UBound on a Nothing array would throw, so an empty document returns early.
        If bVoForma.MojDokr.Stavki Is Nothing Then Return
        For mVo = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(mVo)
                wSifra_Art = .STSifra_Art
                If wSifra_Art.Trim <> "" Then
                    wCena = .STDokCena
                    ' wCena starts as the item's document price. If the lookup returns False, no
                    ' tax conversion is applied and whatever wCena holds is stored.
                    If UnvMater.NajdiCeniITar(bVoForma.MojDokr.Sifra_oe, wSifra_Art, wCena, wSifra_MatKat, wSost, "", "", wTipCena) Then
                        If wTipCena = "D" And Not bVoForma.chkMagSoDanok.Checked Then
                            wCena = wCena / (1 + wSost / 100)
                        ElseIf wTipCena = "N" And bVoForma.chkMagSoDanok.Checked Then
                            wCena = wCena * (1 + wSost / 100)
                        End If
                    End If
                    .STMagCena = wCena
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Returns False only when the document type is listed and the entered price is below the
    ''' minimum. The minimum is taken for price column MinC_KojaCena and brought to the same
    ''' with/without-tax basis as the entry.
    ''' </summary>
    Private Function KontrMinCena(ByVal wSifra_oe As String, ByVal wSifra_dok As String, _
      ByVal wSifraArt As String, ByVal wCenaVnesol As Decimal, ByVal wSoDanok As Boolean) As Boolean

        If bVoForma.MinC_TipD = "" Then Return True

        ' The list is split on bare commas and matched by exact element. With "10, 20", the
        ' element " 20" does not match "20".
        Dim vvTipd() As String = bVoForma.MinC_TipD.Split(","c)
        If Array.IndexOf(vvTipd, wSifra_dok) < 0 Then Return True 'ne sme da me interesira
        Dim wKojaCena As Integer
        wKojaCena = Konv.TxtVoInt(bVoForma.MinC_KojaCena)
        Dim wProcDanok As Decimal
        Dim wMinCena As Decimal
        wMinCena = NajdiFixcSporedBaza(wSifra_oe, wSifraArt, wKojaCena, wProcDanok)
        ' A missing, zero or negative minimum means no restriction.
        If wMinCena <= 0 Then Return True

        ' wMinCena is passed ByRef and is rewritten in place to the requested tax basis.
        AdjCSoBezDanok(wKojaCena, wMinCena, wSoDanok, wProcDanok)

        If wCenaVnesol < wMinCena Then
            Msg.Kazi("min-cena-e", "." + wMinCena.ToString("0.###"))
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' For price columns 1 to 3, the TekParam flag tells whether the stored price includes tax
    ''' ("D") or not ("N"), and the price is converted only when that differs from the request.
    ''' Column 7 is treated as always including tax, so it is only ever divided. Any other column
    ''' number leaves the price unchanged.
    ''' </summary>
    Private Sub AdjCSoBezDanok(ByVal wKojaCena As Integer, ByRef wCena As Decimal, _
      ByVal wBaramSoDanok As Boolean, ByVal wProcDanok As Decimal)

        If wKojaCena = 1 Then
            If TekParam.Cena1SoDanok = "D" AndAlso Not wBaramSoDanok Then
                wCena = wCena / (1 + wProcDanok / 100)
            ElseIf TekParam.Cena1SoDanok = "N" AndAlso wBaramSoDanok Then
                wCena = wCena * (1 + wProcDanok / 100)
            End If
        ElseIf wKojaCena = 2 Then
            If TekParam.Cena2SoDanok = "D" AndAlso Not wBaramSoDanok Then
                wCena = wCena / (1 + wProcDanok / 100)
            ElseIf TekParam.Cena2SoDanok = "N" AndAlso wBaramSoDanok Then
                wCena = wCena * (1 + wProcDanok / 100)
            End If
        ElseIf wKojaCena = 3 Then
            If TekParam.Cena3SoDanok = "D" AndAlso Not wBaramSoDanok Then
                wCena = wCena / (1 + wProcDanok / 100)
            ElseIf TekParam.Cena3SoDanok = "N" AndAlso wBaramSoDanok Then
                wCena = wCena * (1 + wProcDanok / 100)
            End If
        ElseIf wKojaCena = 7 Then
            If Not wBaramSoDanok Then
                wCena = wCena / (1 + wProcDanok / 100)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remembers the value on entry so the exit handler recalculates only when the user actually
    ''' changed it.
    ''' </summary>
    Private Function txtVredn_Vlez() As Boolean
        bBeseVredn = Konv.TxtVoDec(txtVrednRed.Text)
        Return True
    End Function
    Private Function txtVredn_Izlez() As Boolean
        Dim mVredn As Decimal = Konv.TxtVoDec(txtVrednRed.Text)
        Dim mKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)
        ' Quantity and value must both be positive and the value must differ from the entry value.
        ' Example: value 250, quantity 4 gives 62.5, shown as "62.50".
        If mKolic > 0 AndAlso mVredn > 0 AndAlso mVredn <> bBeseVredn Then
            Dim mCena As Decimal
            mCena = mVredn / mKolic
            txtCena.Text = mCena.ToString("0.00##")
            ' Runs the price field's exit logic as if the user had typed the new price.
            txtCena_Izlez()
        End If
        Return True
    End Function
    ''' <summary>
    ''' Loads the referenced document as an existing one and returns False if it cannot. Each grid
    ''' row's trimmed article must then equal some loaded item's STSifra_Art exactly. The first
    ''' article not found stops the check with a message.
    ''' </summary>
    Public Function ProveriOdPrevz(ByVal wSifOE As String, ByVal wSifDok As String, ByVal wBrDok As String) As Boolean
        Dim wSifArt As String
        Dim mImaGo As Boolean, i As Integer, iStavr As Integer
        Dim wGreski As Greski
        Dim mOper As New BazaNaracki
        If Not mOper.Podigni(wSifOE, wSifDok, wBrDok, PodigniOpcii.Postoecki, wGreski) Then
            Msg.Por("doknepost", UnvFormat.OeDokBroj(wSifOE, wSifDok, wBrDok))
            Return False
        End If


        For i = 1 To MojList.BrojNaRedici
            wSifArt = MojList.Pole("sifra_art", i).Trim
            mImaGo = False
            ' Each grid row scans all loaded items, so the cost grows with rows times items.
            For iStavr = 0 To UBound(mOper.Stavki)
                If wSifArt = mOper.Stavki(iStavr).STSifra_Art Then
                    mImaGo = True
                    Exit For
                End If
            Next
            If Not mImaGo Then
                Msg.Por("artnedok", "art." + wSifArt + ", dok." + UnvFormat.OeDokBroj(wSifOE, wSifDok, wBrDok))
                Return False
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Unlike PostaviKatCenaM, this ignores the lookup's result and applies no tax conversion.
    ''' wCena is reset to 0 for each item, but wGG is shared across items.
    ''' </summary>
    Public Sub ZemiTekCenaPrikMarza()
        Dim iStavr As Integer
        Dim mN As Integer
        Dim wGG As Decimal = 0
        If bVoForma.MojDokr.Stavki Is Nothing Then Return
        mN = bVoForma.MojDokr.Stavki.Length
        For iStavr = 0 To mN - 1
            With bVoForma.MojDokr.Stavki(iStavr)
                Dim wSifra_MatKat As String = "", wTipCena As String = "", wPSoDanok As String = ""
                Dim wCena = 0D, wAtrDokDiv As String = ""
                UnvMater.NajdiCeniITar(bVoForma.MojDokr.Sifra_oe, .STSifra_Art, wCena, wSifra_MatKat, wGG, wTipCena, wPSoDanok, wAtrDokDiv)
                .STMagCena = wCena
            End With
        Next
    End Sub
    ''' <summary>
    ''' Writes the same markup percentage into every row with an article and recalculates its sale
    ''' price. The grid is refreshed once after the loop, then focus returns to the article box.
    ''' </summary>
    Public Sub PresmMarzaSite(ByVal wMarzaProc As Decimal, ByVal wZaokr As Integer)
        Dim wRedica As Integer
        Dim wSifra_Art As String
        With MojList
            For wRedica = 1 To .BrojNaRedici
                wSifra_Art = .Pole("sifra_art", wRedica).Trim
                If wSifra_Art <> "" Then
                    ' For rows with a positive cost, PresmProdCena_Red later overwrites this raw
                    ' percentage with the string from PresmMarzaStr.
                    .Stavi("marza", wRedica, wMarzaProc.ToString)
                    PresmProdCena_Red(wRedica, wZaokr)
                End If
            Next
        End With

        MojList.OsveziOdLista()
        bVoForma.ActiveControl = txtSifraArt
        txtMarza.Text = txtPloviMarza.Text
    End Sub

    ''' <summary>
    ''' Sale price is cost × tax factor × (1 + markup/100), rounded to wZaokr decimals. Example:
    ''' cost 100, rate 18, chkSoDanok unchecked, chkMagSoDanok checked gives factor 1.18. With a
    ''' markup of 20 that is 100 × 1.18 × 1.2 = 141.60.
    ''' </summary>
    Private Sub PresmProdCena_Red(ByVal wRed As Integer, ByVal wZaokr As Integer)
        Dim wMagCena As Decimal
        Dim wPMarzaSum As Decimal
        Dim wProcosn As Decimal
        wProcosn = Konv.ObjVoDec(MojList.Pole("procosn", wRed))
        Dim wDanokMnoz As Decimal
        ' Matching checkbox states need no tax conversion, and any other pair of states changes
        ' the factor by the row's "procosn" rate.
        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            wDanokMnoz = 1
        Else
            If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                wDanokMnoz = 1 / (1 + wProcosn / 100)
            Else
                wDanokMnoz = 1 + wProcosn / 100
            End If
        End If
        Dim wRabat = Konv.ObjVoDec(MojList.Pole("rabat", wRed))
        wMagCena = Konv.ObjVoDec(MojList.Pole("cena", wRed))
        ' With this setting, the row discount and the document's Kasa percentage also scale the
        ' factor. Example: a discount of 10 and Kasa 0 multiply the factor by 0.9.
        If TekParam.OdzemiRabatPaDodajMarza = "D" Then
            wDanokMnoz = wDanokMnoz * (1 - wRabat / 100) * (1 - bVoForma.MojDokr.Kasa / 100)
        End If
        wPMarzaSum = Konv.ObjVoDec(MojList.Pole("marza", wRed))
        ' Rows without a positive cost keep their previous sale price.
        If wMagCena > 0 Then
            Dim wProdCena As Decimal
            wProdCena = Math.Round(wMagCena * wDanokMnoz * (1 + wPMarzaSum / 100), wZaokr)
            MojList.Stavi("pcena", wRed, wProdCena.ToString)
            Dim wMarzaStr = ""
            PresmMarzaStr(wMagCena, wProdCena, wRabat, wProcosn, wMarzaStr)
            MojList.Stavi("marza", wRed, wMarzaStr)
        End If
    End Sub
    Public Structure PodelArtUsl
        Public PodelArt As String
        Public Kolic As Decimal
        Public UcesKol As Decimal
        Public UcesOsn As Decimal
    End Structure
End Class
