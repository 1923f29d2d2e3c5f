' DodajFinDok saves one BazaFinDok built from the values passed in. MarkPlatenaSmetka loads an
' existing document and refuses it if a BazaKasStav already carries its DokrID. It then gets the
' next nalog number for the configured code and today's date and creates that nalog. Next it fills
' a BazaFinDok through SpremiUpl and a BazaKasStav through SpremiKasa. Both copy account, amount
' and division from the loaded document, and both are saved in one transaction on cn. ParamUpl
' carries the document code, nalog code, nalog number and date that both entries share.
Imports System.Data.SqlClient
Imports System.Web.Services

Public Class SrvFin
    ''' <summary>
    ''' The nalog number is kept as text and converted back to an integer with Konv.TxtVoInt when
    ''' each entry is filled.
    ''' </summary>
    Private Structure ParamUpl
        Dim SifDokUpl As String
        Dim BrojNal As String
        Dim SifNal As String
        Dim DatumUpl As Date
    End Structure

    ''' <summary>
    ''' Broj_Nal is read before Broj_dok is set to SledenBroj and is assigned back afterwards, so
    ''' the saved Broj_Nal is the value held before that assignment. The save runs without a
    ''' transaction, and the Greski detail is not passed on, so only False reaches the caller.
    ''' </summary>
    Public Shared Function DodajFinDok(ByVal wSifOe As String, ByVal wSifDok As String, _
           ByVal wSifKup As String, ByVal wIdBroj As String, ByVal wKto As String, ByVal wDatum As Date, ByVal wIznos As Decimal) As Boolean
        Dim wMojFin As New BazaFinDok
        Dim wGreska As Greski
        Dim wBrNal As Integer

        With wMojFin
            .ForsNov = True
            .Sifra_OE = wSifOe
            .Sifra_Dok = wSifDok
            wBrNal = .Broj_Nal
            .Broj_dok = wMojFin.SledenBroj
            .Broj_Nal = wBrNal
            .Sifra_Kup = wSifKup
            .Datum_Dok = wDatum
            .Kto = wKto
            .Iznos = wIznos
            .Brojdok = wIdBroj
            If Not .Zacuvaj(wGreska) Then Return False
        End With
        Return True
    End Function
    Public Shared Function MarkPlatenaSmetka(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String) As Boolean
        Dim wMojDokr As New BazaDokr
        Dim wMojFinDok As BazaFinDok
        Dim wMojKasStav As BazaKasStav
        Dim wParamUpl As ParamUpl
        Dim wBrNal As String
        Dim wItem As Boolean
        Dim wBrNalKas As String
        Dim wIma As Boolean
        Dim wTrans As SqlTransaction

        Dim wGreskaFD As Greski
        Dim wGreskaKS As Greski

        With wMojDokr
            Try
                .Sifra_oe = wSifOe
                .Sifra_dok = wSifDok
                .Broj_dok = wBrDok
                ' Only a document that is DefiniranOdBaza after setting its key is processed.
                ' Anything else shows a message and returns False.
                If .SostObj <> SostDataObj.DefiniranOdBaza Then
                    MsgBox("Ne postoi dok." & UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok))
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Return False
            End Try

            wBrNalKas = ""
            ' A second call for the same document stops here, once its cash entry exists.
            wIma = PostoiKasaPrimi(.DokrID, wBrNalKas)
            If wIma Then
                MsgBox("Veke postoi kasa-primi za dokumentot")
                Return False
            End If
            With wParamUpl
                .SifDokUpl = "813"
                ' The nalog code comes from the integer setting Sifra_Nal_Blag_Fisc, converted to
                ' text for ParamUpl.
                .SifNal = TekParam.ZemiInt("Sifra_Nal_Blag_Fisc").ToString
                .DatumUpl = Date.Today
                If Daj_Broj_Nal_Blag(.SifNal, .DatumUpl, wBrNal) Then
                    .BrojNal = wBrNal
                Else
                    MsgBox("Ne mozam da najdam broj na blagajnicki nalog")
                    Return False
                End If
            End With
            ' The nalog is created outside the transaction below, so a later rollback does not
            ' remove it.
            SrvGlk.KreirajNalog(wParamUpl.SifNal, wParamUpl.BrojNal, wParamUpl.DatumUpl, False)

            wItem = True
            wMojFinDok = New BazaFinDok
            wItem = SpremiUpl(wMojFinDok, wMojDokr, wParamUpl)
            If Not wItem Then
                MsgBox("Greska vo spremanje na UPLATA")
            End If
            ' Both objects are filled before anything is saved, so no database write happens
            ' unless both preparations return True.
            wMojKasStav = New BazaKasStav
            If wItem Then
                wItem = SpremiKasa(wMojKasStav, wMojDokr, wParamUpl)
            End If

            Try
                If wItem Then
                    ' The transaction starts only after both entries are prepared. Both Zacuvaj
                    ' calls receive it, so the two entries are committed together or not at all.
                    wTrans = cn.BeginTransaction()
                    If Not wMojFinDok.Zacuvaj(wGreskaFD, wTrans) Then
                        wTrans.Rollback()
                        System.Windows.Forms.MessageBox.Show("Ne e vnesena uplata za " & UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok) & vbCrLf & wGreskaFD.Poraka)
                        wItem = False
                    End If
                End If
                If wItem Then
                    If Not wMojKasStav.Zacuvaj(wGreskaKS, wTrans) Then
                        wTrans.Rollback()
                        System.Windows.Forms.MessageBox.Show("Ne e vnesena kasa primi za " & UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok) & vbCrLf & wGreskaKS.Poraka)
                        wItem = False
                    End If
                End If
                If wItem Then
                    wTrans.Commit()
                End If
            Catch ex As Exception
                ' The rollback is wrapped because it can fail itself, for example when a rollback
                ' was already done in one of the branches above. That failure is swallowed so the
                ' original message is still shown.
                Try
                    wTrans.Rollback()
                Catch ex2 As Exception
                End Try
                wItem = False
                MessageBox.Show(ex.Message)
            End Try
            Return wItem
        End With
    End Function
    ''' <summary>
    ''' Odnovo and ForsNov come first so that the entry is saved as new. The amount is the
    ''' document's Toc200, and Broj_Nal is the text number converted, so "57" becomes 57.
    ''' ProveriKonto is turned off for this entry.
    ''' </summary>
    Private Shared Function SpremiKasa(ByRef wMojKasStav As BazaKasStav, ByVal wMojDokr As BazaDokr, ByVal wParamUpl As ParamUpl) As Boolean
        With wMojKasStav
            .Odnovo()
            .ForsNov = True
            .Sifra_Nal = wParamUpl.SifNal
            .P_I = "P"
            .Broj_dok = .SledenBroj
            .Broj_Nal = Konv.TxtVoInt(wParamUpl.BrojNal)
            .Kto = wMojDokr.Kto
            .Iznos = wMojDokr.Toc200
            .Datum_Dok = wParamUpl.DatumUpl
            .Opis = UnvFormat.OeDokBroj(wMojDokr.Sifra_oe, wMojDokr.Sifra_dok, wMojDokr.Broj_dok)
            .Sifra_Div = wMojDokr.Sifra_Div
            .DokrId = wMojDokr.DokrID
            .ProveriKonto = False
        End With
        Return True
    End Function
    ''' <summary>
    ''' Brojdok holds the formatted oe/document/number reference of the source document, linking
    ''' this entry back to it. Kurs is set to zero.
    ''' </summary>
    Private Shared Function SpremiUpl(ByRef wMojFinDok As BazaFinDok, ByVal wMojDokr As BazaDokr, ByVal wParamUpl As ParamUpl) As Boolean
        With wMojFinDok
            .Odnovo()
            .ForsNov = True
            .Sifra_OE = wMojDokr.Sifra_oe
            .Sifra_Dok = wParamUpl.SifDokUpl
            .Broj_dok = .SledenBroj
            .Datum_Dok = wParamUpl.DatumUpl
            .Brojdok = UnvFormat.OeDokBroj(wMojDokr.Sifra_oe, wMojDokr.Sifra_dok, wMojDokr.Broj_dok)
            .Sifra_Nal = wParamUpl.SifNal
            .Broj_Nal = Konv.TxtVoInt(wParamUpl.BrojNal)
            .Kto = wMojDokr.Kto
            .Sifra_Kup = wMojDokr.Sifra_Kup
            .IznosPoNovo = wMojDokr.Toc200
            .Kurs = Decimal.Zero
            .Sifra_pat = wMojDokr.Sifra_Pat
            .Sifra_Div = wMojDokr.Sifra_Div
        End With
        Return True
    End Function
    ''' <summary>
    ''' The result is True when the procedure returns at least one row for the DokrID, and Sifra_Nal
    ''' then holds that row's trimmed value. If the call throws, wImaDat keeps its initial True, so
    ''' MarkPlatenaSmetka treats the document as already having a cash entry and stops.
    ''' </summary>
    Private Shared Function PostoiKasaPrimi(ByVal wDokrID As Integer, ByRef Sifra_Nal As String) As Boolean
        Dim wImaDat As Boolean = True
        Dim wComm As New SqlCommand
        Dim wRead As SqlClient.SqlDataReader

        Try
            With wComm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniKasStavSoDokrID"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", wDokrID))
                wRead = .ExecuteReader
            End With
            Sifra_Nal = ""
            If wRead.Read Then
                Sifra_Nal = Konv.ObjVoStr(wRead.Item("Sifra_Nal")).Trim
                wImaDat = True
            Else
                wImaDat = False
            End If
            wRead.Close()
        Catch ex As Exception
            Try
                wRead.Close()
            Catch ex2 As Exception
            End Try
        End Try
        Return wImaDat
    End Function
    ''' <summary>
    ''' A blank nalog code returns False without a call. The code is sent as an integer, and the
    ''' output number is returned as text through wBrNal, which is only assigned on success.
    ''' </summary>
    Public Shared Function Daj_Broj_Nal_Blag(ByVal wSifNal As String, ByVal wDatumNal As Date, ByRef wBrNal As String) As Boolean
        If wSifNal.Trim = "" Then Return False
        Dim wItem As Boolean = False
        Dim wCommand As New SqlCommand

        Try
            With wCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_Broj_Nal_Blag"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.TxtVoInt(wSifNal)))
                .Parameters.Add(New SqlParameter("@Datum_Nal", wDatumNal))
                .Parameters.Add(New SqlParameter("@Broj_Nal", SqlDbType.Int))
                .Parameters("@Broj_Nal").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wBrNal = .Parameters("@Broj_Nal").Value.ToString
                wItem = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return wItem
    End Function
End Class
