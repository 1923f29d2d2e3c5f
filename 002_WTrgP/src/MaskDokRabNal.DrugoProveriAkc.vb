' Validates and prepares a work-order document for acceptance, and loads its item rows into an
' on-screen list. DrugoProveriAkc runs checks in a fixed order (shift, inventory date, work-order
' lookup and type, plan price, WHM fields, open order, item rows, lots, negative stock) and
' returns False at the first failure. Only after every check passes are values written to
' MojDokRabNal. The helper checks ProvPlanC and ProvImaSeZaWHM read rows from lstStavki2, and
' ProvImaSeZaWHM may also write into it. DodeliMat turns an item array into text rows for a list.
' It also changes some fields of the items it is given.
Partial Public Class MaskDokRabNal
    Inherits MaskOpst
    ''' <summary>
    ''' Clears and refills lstOpst with one 27-column text row per item that has an article code,
    ''' then adds one empty trailing row. When MatStavki is Nothing, n is -1 and the loop is
    ''' skipped, so the list holds only that empty row.
    ''' </summary>
    Private Sub DodeliMat(ByVal lstOpst As NasLstEd, ByVal MatStavki As Stavr())
        Dim n, i As Integer
        Dim s As String
        Dim DDV, KSerija, Tros As String
        Dim RabKol As Decimal
        Dim redica() As String

        s = "" 'dokumnent-rabnal nema alterinativna kolic

        ' UBound gives the last index, so a one-item array gives n = 0 and the loop runs once.
        If MatStavki Is Nothing Then
            n = -1
        Else : n = UBound(MatStavki)
        End If

        lstOpst.PocniCrtanje()
        lstOpst.BrisiLista()

        For i = 0 To n
            ' za prazen prostor vo datagrid-ot da ne dava del. greska
            If MatStavki(i).STSifra_Art = "" Then
                Continue For
            End If
            ' A tax code of "V" is shown as "D". Every other value, including empty, is shown as
            ' "N".
            DDV = Konv.ObjVoStr(MatStavki(i).STKod_Danok)
            If DDV = "V" Then
                DDV = "D" 'izvezeni
            Else : DDV = "N"
            End If

            Tros = Konv.ObjVoStr(MatStavki(i).STTros)
            ' Only text that starts with "LT" is kept, without that prefix. For example, "LT123"
            ' becomes "123", and "AB123" becomes "".
            If Tros.StartsWith("LT") Then
                Tros = Tros.Substring(2)
            Else : Tros = ""
            End If

            If MatStavki(i).STKontrSer Is Nothing Then
                KSerija = ""
            Else
                KSerija = MatStavki(i).STKontrSer
            End If

            ' In this mode the control-series value moves into the cost column and the series
            ' column is emptied, so the lot is not shown twice.
            If TekParam.Whm = "D" AndAlso ProizLotFormatRL = "D" AndAlso bTrosIliProiz = "T" Then
                Tros = KSerija
                KSerija = "" 'za da nema lot dupli prikazi 
            End If

            'Ne bi trebalo da ima lokacija za proiz
            If TekParam.Whm <> "D" Then
                ' This writes back into the caller's array item, not only into the displayed row.
                MatStavki(i).STLokacija = ""
            End If

            ' Removes the percentage added to the quantity. For example, STKolic 110 with
            ' STKaloProc 10 gives 110 / 1.1 = 100.
            RabKol = MatStavki(i).STKolic / (1 + (MatStavki(i).STKaloProc / 100)) 'de-kaliraj za naos

            ' After the loop, bPoslLot and bPoslRok hold the values of the last non-empty item.
            bPoslLot = KSerija 'provizorno
            MatStavki(i).STRok = Konv.ObjVoStr(MatStavki(i).STRok) 'zatoa sto ne mozi nedefinirano da pecati
            bPoslRok = MatStavki(i).STRok 'provizorno

            ' Column order must match the list's column layout. Columns 18, 19 and 24 to 26 are
            ' left blank, and the last column (STSSCC) is the only one not passed through
            ' Konv.ObjVoStr.
            redica = New String() { _
             Konv.ObjVoStr(MatStavki(i).STSifra_Art), _
             Konv.ObjVoStr(MatStavki(i).STImeArt), _
             Konv.ObjVoStr(MatStavki(i).STSEdmera), _
             Konv.ObjVoStr(MatStavki(i).STSifBoja), _
             Konv.ObjVoStr(MatStavki(i).STimeBoja), _
             Konv.ObjVoStr(MatStavki(i).STSifVelic), _
             Konv.ObjVoStr(MatStavki(i).StImeVelic), _
             Konv.ObjVoStr(MatStavki(i).STAlt_Kolic.ToString), _
             Konv.ObjVoStr(s), _
             Konv.ObjVoStr(RabKol.ToString), _
             Konv.ObjVoStr(MatStavki(i).STKaloProc), _
             Konv.ObjVoStr(MatStavki(i).STDokCena), _
             Konv.ObjVoStr(MatStavki(i).STMagCena), _
             Konv.ObjVoStr(Tros), _
             Konv.ObjVoStr(DDV), _
             Konv.ObjVoStr(MatStavki(i).STPTar), _
             Konv.ObjVoStr(MatStavki(i).STPOsn), _
             "", _
             "", _
             Konv.ObjVoStr(KSerija), _
             Konv.ObjVoStr(MatStavki(i).STRok), _
             Konv.ObjVoStr(MatStavki(i).STLokacija), _
             Konv.ObjVoStr(MatStavki(i).STSifra_KatStatus), _
             "", _
             "", _
             "", _
             MatStavki(i).STSSCC}

            lstOpst.DodajRedica(redica)
        Next

        lstOpst.DodajRedica() 'prazen red za elipsa

        lstOpst.ZavrsiCrtanjeBezFokus()
        lstOpst.PocniBezFokus()
    End Sub
    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojDokRabNal.TekstPosle = SlobTekst.Text ' zatoa sto ne vrakja poraka "duplikat" za sodrzina na teksotov
    End Sub
    ''' <summary>
    ''' Returns False at the first failed check. MojDokRabNal fields are only assigned once the
    ''' work-order lookups and the WHM check have passed.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim sef_dok As BazaRabN
        Dim PomGre As Greski
        Dim OE As String
        Dim SoDan As String
        Dim MagSoDan As String
        Dim brojnal As String
        Dim RabNalId As Integer 'mora da e integer zatoa sto se prakja vo 005
        Dim ok As Boolean

        OE = MojDokRabNal.Sifra_oe

        ' A missing shift is only reported for consumption ("T") and the checks go on. For
        ' production ("P") it stops acceptance.
        If MoraSmena = "D" Then
            If txtSifSmena.Text.Trim = "" AndAlso bTrosIliProiz = "T" Then
                Msg.Por("smena-ne")
            ElseIf txtSifSmena.Text.Trim = "" AndAlso bTrosIliProiz = "P" Then
                Msg.Por("smena-ne")
                Return False
            End If
        End If

        ' Rejects a document dated before the closing date of the last stock count, but only when
        ' that restriction is on.
        If ZabrVnesDokPoPopis = "D" Then
            If txtDatDok.Value < MojDokRabNal.bDat_Zatv_PoslPopis Then
                Msg.Por("DatDokPomalDatPoslPop")
                Return False
            End If
        End If

        ' Reset on every run, so the "D" flag stays only while the production branch keeps setting
        ' it.
        MojDokRabNal.PostaviNabCPoPresm = ""
        If bTrosIliProiz = "P" Then
            If TekParam.RabNalGen = True Then
                ' With generated orders the id comes from bFixRabNalId and no lookup is done.
                ' Otherwise the lookup fills RabNalId and bPoluprDali by reference.
                RabNalId = Konv.TxtVoInt(bFixRabNalId)  'buducki planirani 
            ElseIf BazaRabN.NajdiRabNalIdPoPrima(OE, MojDokRabNal.BrojRabN, RabNalId, bPoluprDali) = False Then
                MsgBox("Ne e otvoren rabotniot nalog")
                Return False
            End If

            ' A production entry needs document kind "2". The consumption branch below needs "1".
            If MojDokRabNal.Sifra_Za <> "2" Then
                MsgBox("Nesoodveten tip na dokument")
                Return False
            End If
            If PrikLinijaBrivalin = "D" Then
                MojDokRabNal.PostaviNabCPoPresm = "D"
                'ako ponudi pred-kalkulirana norm. napolni od nalagoch.stand
            End If

        Else 'rabnal za trosenje
            If TekParam.RabNalGen = True Then
                RabNalId = Konv.TxtVoInt(bFixRabNalId)  'buducki planirani
            ElseIf BazaRabN.NajdiRabNalId(OE, MojDokRabNal.BrojRabN, RabNalId, bPoluprDali) = False Then
                MsgBox("Ne e otvoren rabotniot nalog")
                Return False
            End If

            If MojDokRabNal.Sifra_Za <> "1" Then
                MsgBox("Nesoodveten tip na dokument")
                Return False
            End If
        End If
        If MoraDaImaPlanCena = "D" AndAlso MojDokRabNal.VleciPlanskaC = "D" Then
            If ProvPlanC() = False Then
                Return False
            End If
        End If

        ' The WHM row check is skipped when lot tracking is "X".
        If TekParam.Whm = "D" AndAlso MojDokRabNal.LotoviEvid <> "X" AndAlso ProvImaSeZaWHM() = False Then
            Return False
        End If
        MojDokRabNal.RabNalId = RabNalId

        MojDokRabNal.TipRabStav = bTrosIliProiz

        ' For generated orders bPoluprDali is never filled by a lookup, so the existing PoluprDali
        ' is left as it is.
        If TekParam.RabNalGen = False Then
            MojDokRabNal.PoluprDali = bPoluprDali
        End If

        sef_dok = New BazaRabN
        ' The order is reloaded by id. A load failure and a closed order both block acceptance.
        ' Otherwise its consuming unit is copied to the document.
        If sef_dok.PodigniSoID(RabNalId, PodigniOpcii.Postoecki, PomGre) = True Then
            If sef_dok.DaliZatvoren = "D" Then
                Msg.Por("ZatvNal")
                Return False
            Else
                MojDokRabNal.Sifra_OERab = sef_dok.Sifra_OeTros
            End If
        Else
            MsgBox("Greska - vcituvanje na rab.naog!")
            Return False
        End If

        ' Reset here and set to "D" below only when lot lines are produced.
        MojDokRabNal.AzMagStavr = "N"

        If ProveriStavki(lstStavki2) = False Then Return False

        ' AndAlso binds tighter than OrElse. This reads as (not "X" and WMS version 10 with a
        ' start date set) or tracking "D" or "S".
        If MojDokRabNal.LotoviEvid <> "X" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum OrElse MojDokRabNal.LotoviEvid = "D" OrElse MojDokRabNal.LotoviEvid = "S" Then
            If TekParam.DaliPelveLin <> "D" Then 'zatoa sega ke napolni pri zacuvuvanje
                If bTrosIliProiz = "T" Then
                    ' The fourth argument is True for consumption and False for production. Every
                    ' other argument is the same in both calls.
                    MojDokRabNal.MagStavr = BazaMagStavr.UnvPostaviLotovi(MojDokRabNal.VlIzl, MojDokRabNal.Datum_dok, MojDokRabNal.Stavki, True, "")
                Else
                    MojDokRabNal.MagStavr = BazaMagStavr.UnvPostaviLotovi(MojDokRabNal.VlIzl, MojDokRabNal.Datum_dok, MojDokRabNal.Stavki, False, "")
                End If
            End If
            If Not MojDokRabNal.MagStavr Is Nothing Then
                MojDokRabNal.AzMagStavr = "D"
            End If
        ElseIf TekParam.DaliPelveLin <> "D" Then
            MojDokRabNal.MagStavr = Nothing
        End If


        If chkSoDanokTros.CheckState = CheckState.Checked Then
            SoDan = "D"
        Else
            SoDan = "N"
        End If

        If chkMagSoDanokTros.CheckState = CheckState.Checked Then
            MagSoDan = "D"
        Else
            MagSoDan = "N"
        End If

        ' The two check boxes become "D" or "N" flags before the totals are computed.
        MojDokRabNal.NajdiSmestiZbirovi(SoDan, MagSoDan, "")

        If TekParam.RabNalGen = True Then
            brojnal = bFixBrojNal
        Else
            brojnal = MojDokRabNal.BrojRabN
        End If

        ' In this mode the order number goes to SerBr and the shift text goes to Ispratnica.
        ' Otherwise Ispratnica holds the order number.
        If TekParam.DaliPelveLin = "D" Then
            MojDokRabNal.SerBr = brojnal
            If txtSifSmena.Text.Trim = "" Then
                MojDokRabNal.Ispratnica = ""
            Else : MojDokRabNal.Ispratnica = ("Brigada " + txtSifSmena.Text)
            End If
        Else
            MojDokRabNal.Ispratnica = brojnal
        End If

        If TekParam.ProektRabN = "D" Then
            MojDokRabNal.Broj_Proekt = sef_dok.Sifra_Prj
            MojDokRabNal.Sifra_Div = sef_dok.Sifra_Prj
        End If

        ok = True
        If TekParam.ZabrMinusFors = "D" Then
            ' "D" lets the user accept a negative-stock result after a prompt. "Z" rejects it with
            ' no prompt.
            If MojDokRabNal.PreduprNeg = "D" OrElse MojDokRabNal.PreduprNeg = "Z" Then
                ' The second argument is True only when the document is new.
                ok = ProvMinusJako.ProvMinusDokr(MojDokRabNal, (MojDokRabNal.SostObj = SostDataObj.DefiniranNov), False, True)
                If ok = False AndAlso MojDokRabNal.PreduprNeg = "D" AndAlso Msg.Norrelor("prodolzi", DaNe.Ne, True) Then 'DA
                    ok = True
                End If
                If ok = False Then Return False
            End If
        End If

        ' The WMS stock check runs on its own, even when the earlier negative-stock check is off.
        If TekParam.WHMNov10 AndAlso MojDokRabNal.LotoviEvid <> "X" Then
            ok = ProvMinusJako.ProvMinusDokrWMS(MojDokRabNal, (MojDokRabNal.SostObj = SostDataObj.DefiniranNov), False, True)
            If ok = False Then Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Walks the list rows from 1 to BrojNaRedici and skips rows with an empty article code. Rows
    ''' with smatusl "U" skip the status, date and lot checks.
    ''' </summary>
    Private Function ProvImaSeZaWHM() As Boolean
        Dim iNS As Integer
        Dim smatusl As String = ""
        Dim SifArt As String

        For iNS = 1 To lstStavki2.BrojNaRedici
            SifArt = lstStavki2.Pole("sifart", iNS).Trim
            If SifArt <> "" Then
                smatusl = lstStavki2.Pole("smatusl", iNS)
                ' For consumption, when wSifArtSur is set, every row must use that same article.
                If bTrosIliProiz = "T" AndAlso wSifArtSur <> "" AndAlso wSifArtSur <> SifArt Then
                    Msg.Por("rabnal-ne-artikal", " : " & SifArt)
                    Return False
                End If
                If smatusl <> "U" Then
                    If lstStavki2.Pole("sts", iNS) = "" Then
                        Msg.Por("mora-status", "art. " & SifArt)
                        Return False
                    End If
                    If bTrosIliProiz = "P" Then
                        If lstStavki2.Pole("rokred", iNS) = "" Then
                            Msg.Por("mora-ggmmdd", "art. " & SifArt)
                            Return False
                        ElseIf lstStavki2.Pole("kontrser", iNS) = "" Then
                            lstStavki2.Stavi("kontrser", iNS, lstStavki2.Pole("rokred", iNS))
                        End If
                    Else
                        If lstStavki2.Pole("lot", iNS) = "" Then
                            Msg.Por("mora-lot", "art. " & SifArt)
                            Return False
                        End If
                    End If
                End If
            End If
        Next iNS
        Return True
    End Function
    ''' <summary>
    ''' Every filled row must have a plan price greater than zero, valid for the unit in
    ''' txtSifOETros on the document date. A failed lookup gives the same message as a zero price.
    ''' </summary>
    Private Function ProvPlanC() As Boolean
        Dim iNS As Integer
        Dim PlanC As Decimal
        Dim SifArt As String
        Dim PomStr As String

        For iNS = 1 To lstStavki2.BrojNaRedici
            SifArt = lstStavki2.Pole("sifart", iNS).Trim
            If SifArt <> "" Then
                If UnvMater.NajdiPlanskaCena(txtSifOETros.Text, SifArt, txtDatDok.Value, PlanC, PomStr) Then
                    If PlanC <= 0 Then
                        Msg.Por("nema-cenaplan", "art. " & SifArt)
                        Return False
                    End If
                Else
                    Msg.Por("nema-cenaplan", "art. " & SifArt)
                    Return False
                End If
            End If
        Next iNS
        Return True
    End Function
End Class
