''' <summary>
''' Moves a matching source document into a new target document, using the target organisational
''' unit and document type given by a swap mapping. It can also prepare a payment entry that closes
''' the source invoice. Pred_Fisc_Obr checks the settings and mapping, then calls PostoiAnFinDok,
''' SpremiUplata and PrevzemiDokrOd to build objects in memory. Saving the new document, deleting
''' the source and saving the payment then happen in one SQL transaction on the shared connection
''' cn. On success the ByRef key parameters are changed to the new document's keys.
''' </summary>
Public Class SrvSwap_N_Go

 Public Shared Function Pred_Fisc_Obr(ByRef wSifOe As String _
       , ByRef wSifDok As String, ByRef wBrDok As String) As Boolean
  Dim rMapSw As BazaTenokMapSwap.SwapStru
  Dim rDokr As BazaDokr
  ' Returning True here means nothing needs to be done: the feature is off, or this document type
  ' is not the configured one. Only a failed mapping lookup or a later failure returns False.
  If TekParam.FiscSwapTipD <= 0 Then Return True
  If Konv.ObjVoInt(wSifDok) <> TekParam.FiscSwapTipD Then Return True

  Dim OK As Boolean = BazaTenokMapSwap.DajMapSwap(wSifOe, wSifDok, rMapSw)
  If (Not OK) Then
   MsgBox("Greska pri podiganje na konfiguracija")
   Return False
  End If

  ' A missing mapping, or a mapping whose target unit or document type is not positive, also lets
  ' the caller continue unchanged.
  If (Not rMapSw.ImaPodatok) Then Return True
  Dim iOE As Integer = rMapSw.Map_Sifra_OE
  Dim iDok As Integer = rMapSw.Map_Sifra_Dok
  Dim iUplDok As Integer = rMapSw.Map_Upl_Dok
  If iOE <= 0 OrElse iDok <= 0 Then Return True

  Dim nDokr As BazaDokr
  Dim nAnFinFak As BazaFinDok, nAnFinUpl As BazaFinDok
  Dim RowFinZatv() As FinZatv
  Dim Fdbk As Greski
  Dim F, FD As Greski

  ' From here on, the function returns False unless the transaction commits.
  Pred_Fisc_Obr = False

  rDokr = New BazaDokr
  With rDokr
   .forsNov = True : .Sifra_oe = iOE.ToString : .Sifra_dok = iDok.ToString
   .Broj_dok = .SledenBroj().ToString
   ' SledenBroj supplies the next free number. The object must then be in the definiranNov state,
   ' otherwise the target number cannot be used.
   If .sostobj <> SostDataObj.definiranNov Then
    MsgBox("Greska pri proverka na " + UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok))
    Exit Function
   End If

   OK = PostoiAnFinDok(wSifOe, wSifDok, wBrDok, nAnFinFak)
   If Not OK Then
    MsgBox("Dokumentot ne e proknizen " + UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok))
    Exit Function
   End If

   If iUplDok > 0 Then
    OK = SpremiUplata(nAnFinFak, wSifOe, iUplDok.ToString, nAnFinUpl)
    If Not OK Then
     MsgBox("Greska pri spremanje na uplatata")
     Exit Function
    End If
    ReDim RowFinZatv(0)
    ' Closing is added only when the invoice has no paid amounts yet. For example, Dolzi 1000,
    ' Pobaruva 0 and both paid fields 0 give one row for AnID with IznZaZatv 1000. Otherwise the
    ' payment gets an empty closing list.
    If nAnFinFak.PlatDolzi = 0 AndAlso nAnFinFak.PlatPobar = 0 Then
     With RowFinZatv(0)
      .AnID = nAnFinFak.AnID : .IznZaZatv = nAnFinFak.Dolzi + nAnFinFak.Pobaruva
     End With
    Else
     ReDim RowFinZatv(-1)
    End If
    nAnFinUpl.StavkiZatv = RowFinZatv
   End If

   OK = PrevzemiDokrOd(rDokr, wSifOe, wSifDok, wBrDok, nDokr)
   If Not OK Then Exit Function

   ' A source document with Broj_nal 0 is refused.
   If nDokr.Broj_nal = 0 Then
    MsgBox("Dokumentot ne e proknizen (dokr) " + UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok))
    Exit Function
   End If

   .Datum_dok = Today : .Ispratnica = UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok)
   ' The new document points back to the source through Ispratnica, and DogBr holds the source
   ' date as a DDMMGG string.
   .DogBr = DatVre.DatVreString_DDMMGG(nDokr.Datum_dok)

   Dim sFdbk As String = ""
   Dim Pco As Boolean = True
   Dim tmpTra As SqlClient.SqlTransaction
   Try
    tmpTra = cn.BeginTransaction
    ' The steps run in a fixed order: save the new document, delete the source, then save the
    ' payment. The first failure skips the remaining steps and rolls back all of them.
    OK = .Zacuvaj(F, tmpTra)
    If Not OK Then
     sFdbk = "Greska vo formiranje na " + UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_dok, .Broj_dok) : Pco = False
    End If
    If Pco Then
     OK = nDokr.Brisi(FD, tmpTra)
     If Not OK Then sFdbk = "Greska vo brisenje na " + UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok) : Pco = False
    End If
    If Pco AndAlso iUplDok > 0 Then
     OK = nAnFinUpl.Zacuvaj(Fdbk, tmpTra)
     If Not OK Then sFdbk = "Greska vo vnes na uplata " + UnvFormat.OeDokBroj(nAnFinUpl.Sifra_OE, nAnFinUpl.Sifra_Dok, nAnFinUpl.Broj_dok) : Pco = False
    End If
    If Pco Then
     tmpTra.Commit() : Pred_Fisc_Obr = True
     ' The caller's variables now identify the new document instead of the source.
     wSifOe = .Sifra_oe : wSifDok = .Sifra_dok : wBrDok = .Broj_dok
     Exit Try
    Else
     Pco = False
     tmpTra.Rollback() : MsgBox(sFdbk)
    End If
   Catch x As Exception
    ' Errors from the rollback itself are ignored, so the original exception message is still
    ' shown.
    Try : tmpTra.Rollback() : Catch y As Exception : End Try
    MsgBox(x.Message)
   End Try

  End With
 End Function

 Private Shared Function PrevzemiDokrOd(ByVal VoDokr As BazaDokr, ByVal wSifOe As String _
          , ByVal wSifDok As String, ByVal wBrDok As String, ByRef wStarDokr As BazaDokr) As Boolean
  ' Setting the three key fields is expected to load the stored record, which is checked through
  ' the definiranOdBaza state. The loaded record is then copied into VoDokr.
  wStarDokr = New BazaDokr
  With wStarDokr
   .Sifra_oe = wSifOe : .Sifra_dok = wSifDok : .Broj_dok = wBrDok
   If .SostObj <> SostDataObj.definiranOdBaza Then
    MsgBox("Greska vo podiganje na " + UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrDok))
    Return False
   End If
   VoDokr.KopirajOdDrugObj(wStarDokr, True, True, True, True, True, True, "D", True, False)
   PrevzemiDokrOd = True
  End With
 End Function
 Private Shared Function PostoiAnFinDok(ByVal wSifOe As String, ByVal wSifDok As String _
  , ByVal wBrDok As String, ByRef wAnFinDok As BazaFinDok) As Boolean
  ' If the record is not found, the function ends with its default value of False and shows no
  ' message.
  wAnFinDok = New BazaFinDok
  With wAnFinDok
   .Sifra_OE = wSifOe : .Sifra_Dok = wSifDok : .Broj_dok = wBrDok
   If .SostObj <> SostDataObj.definiranOdBaza Then
    Exit Function
   End If
   PostoiAnFinDok = True
  End With
 End Function
 Private Shared Function SpremiUplata(ByVal wAnFinFaktura As BazaFinDok _
            , ByVal wSifOeUpl As String, ByVal wSifDokUpl As String _
            , ByRef wAnFinUpl As BazaFinDok) As Boolean
  wAnFinUpl = New BazaFinDok
  With wAnFinUpl
   .Sifra_OE = wSifOeUpl : .Sifra_Dok = wSifDokUpl : .Broj_dok = .SledenBroj
   If .SostObj <> SostDataObj.definiranNov Then
    MsgBox("Greska pri formiranje na " + UnvFormat.OeDokBroj(.Sifra_OE, .Sifra_Dok, .Broj_dok))
    Exit Function
   End If
   ' The payment takes its account, customer and amount (the invoice's Dolzi) from the invoice.
   ' Its Brojdok text references the invoice, and its date is today.
   .Broj_Nal = 1 : .Kto = wAnFinFaktura.Kto
   .Brojdok = UnvFormat.OeDokBroj(wAnFinFaktura.Sifra_OE, wAnFinFaktura.Sifra_Dok, wAnFinFaktura.Broj_dok)
   .IznosPoNovo = wAnFinFaktura.Dolzi : .Rok = 0 : .Sifra_Kup = wAnFinFaktura.Sifra_Kup
   .Datum_Dok = Today
   SpremiUplata = True
  End With
 End Function

End Class
