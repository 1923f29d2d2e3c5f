' Keeps one header over one or two linked BazaDokr documents, MojDokrTros and MojDokrProiz, and
' holds both in step under the restrictions that PostaviTip stores in bOgr. Key setters cascade.
' Setting the Tros org unit or doc type looks up its settings and copies it to the Proiz side when
' bOgr says both sides share it. It also clears the document number, and a complete key triggers a
' load through SebePodigni and PodigniDodatno. Saving writes MojDokrTros first and then, with two
' documents, MojDokrProiz under the same number and transaction. Before item arrays are assigned,
' PopolniDokr copies the header fields into each document. PostaviTip should be called first,
' since nearly every reset, load, check and save reads bOgr.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient

Public Class BazaDGen
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised by SrediBroj only when a non-empty document number is cleared.
    ''' </summary>
    Public Event SmenetBroj()
    ''' <summary>
    ''' Raised after every SebePodigni load attempt, whether or not anything was found.
    ''' </summary>
    Public Event DodeliOdObj()
    ''' <summary>
    ''' Raised by ProveriParamSporedTipdok when a Tros doc type is rejected and cleared;
    ''' SmenetTipDokProiz is the same for the Proiz side.
    ''' </summary>
    Public Event SmenetTipDokTros()
    Public Event SmenetTipDokProiz()
    ''' <summary>
    ''' SledenEden reads the last stored number for an org unit and doc type through this object.
    ''' </summary>
    Private WithEvents MojBrDok As New BazaBrDok
    Private WithEvents MojNalog As New BazaNalozi
    ''' <summary>
    ''' Restrictions set by PostaviTip: which codes are fixed to exactly one value, whether Tros and
    ''' Proiz share org unit, doc type and receiver, whether a second document exists (DaliDvaDok),
    ''' and whether the document is a prenosnica.
    ''' </summary>
    Private bOgr As MaskDGen.DGenDefStru
    ''' <summary>
    ''' Tros and Proiz halves of the key; the number in bBrojDokDok is shared by both documents.
    ''' </summary>
    Private bSifraOeTros As String
    Private bSifraOeProiz As String
    Private bBrojDokDok As String
    Private bSifraDokTros As String
    Private bSifraDokProiz As String
    Private bSifraPrimTros As String
    Private bSifraPrimProiz As String
    Private bIdentif_Br As String
    Private bIspratnica As String
    Private bOpis As String
    Private bSifra_Prev As String
    Private bSifra_Kor As String
    Private bDatum_Dok As Date
    Private bRok As Integer
    Private bVlIzlez1 As String
    Private bBroj_Nal As Integer
    Private bSMST As String
    Private bObrazec As String
    Private bBlokiran As String
    Private bLikvid As String
    Private bPTrosok As Decimal
    Private bDaliFisc As String
    Private bSifra_Kup As String
    Private bSifra_Obj As String
    Private bKto As String
    Private bTekstPosle As String
    Private bTekstPred As String
    Private bSoDanok As Boolean = False
    ''' <summary>
    ''' Always saved, loaded and deleted; MojDokrProiz takes part only when bOgr.DaliDvaDok is True.
    ''' </summary>
    Public MojDokrTros As New BazaDokr
    Public MojDokrProiz As New BazaDokr
    ''' <summary>
    ''' The price-with-tax flags start from the org unit's CeniSoDanok and are overwritten by a
    ''' loaded document's own flags in Podigni_1_Dokr.
    ''' </summary>
    Private bOEDanCenaTros As String
    Private bOEDanCenaProiz As String
    Private bImaDanokTipdTros As String
    Private bImaDanokTipdProiz As String
    Private bSifra_Za_Tros As String
    Private bSifra_Za_Proiz As String
    Private bZnak As Integer
    Private bAmbDali As String
    Private bVlIzl As String
    Private bDaliRokKontr As String
    Private bDanCenaTros As String
    Private bDanCenaProiz As String
    Private bDanMagCenaTros As String
    Private bDanMagCenaProiz As String
    Private bNabavni As String
    Private bPreduprNeg As String
    ''' <summary>
    ''' Copied into both documents by PopolniDokr; they are cleared only in DrugoReset.
    ''' </summary>
    Public bRealOe As String
    Public bRealDok As String
    Public bRealBroj As String
    Public bRealNacinZatv As String
    Public bRealOper As String
    Private bOePrva As String
    Private bOeVtora As String
    Private bDaliZbirenMag As String
    ''' <summary>
    ''' Stores the restrictions and then calls SebesiReset(True), so the resets that follow already
    ''' see the new bOgr.
    ''' </summary>
    Public Sub PostaviTip(ByVal wOgranic As MaskDGen.DGenDefStru)
        bOgr = wOgranic
        SebesiReset(True)
    End Sub
    Public Overrides Function InternoIme() As String
        InternoIme = "DGen"
    End Function
    ''' <summary>
    ''' Goes through the property setters rather than the fields, so lookups, validation and the
    ''' Tros-to-Proiz copies all run. The Tros org unit is kept from before unless bOgr fixes it to
    ''' exactly one value. If Proiz neither shares the org unit nor has a single allowed one, it
    ''' stays empty.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifraOeProiz = ""
        bSifraDokTros = ""
        bSifraDokProiz = ""
        bBrojDokDok = ""
        If bOgr.DaliOrgEd1 = MaskDGen.DGenOgranic.TocnoEden Then
            Sifra_OeTros = bOgr.OrgEd1(0).Trim
        Else
            ' The setter trims its value, which would fail on Nothing, so an unset org unit is
            ' passed as an empty string.
            If bSifraOeTros Is Nothing Then
                Sifra_OeTros = ""
            Else
                Sifra_OeTros = bSifraOeTros
            End If
        End If
        ' Tros is assigned first so that the shared-value copy below reads the new Tros code.
        If bOgr.IstiOrg = True Then
            Sifra_OeProiz = Sifra_OeTros
        ElseIf bOgr.DaliOrgEd2 = MaskDGen.DGenOgranic.TocnoEden Then
            Sifra_OeProiz = bOgr.OrgEd2(0).Trim
        End If
        If bOgr.DaliTipDok1 = MaskDGen.DGenOgranic.TocnoEden Then
            Sifra_Dok_Tros = bOgr.TipDok1(0).Trim
        End If
        If bOgr.IstiTipDok = True Then
            Sifra_Dok_Proiz = Sifra_Dok_Tros
        ElseIf bOgr.DaliTipDok2 = MaskDGen.DGenOgranic.TocnoEden Then
            Sifra_Dok_Proiz = bOgr.TipDok2(0).Trim
        End If
    End Sub
    ''' <summary>
    ''' Stores the code straight into the field, skipping the org unit lookup and cascades of the
    ''' Sifra_OeTros setter.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifraOeTros = Sifra
    End Sub
    ''' <summary>
    ''' SifraPrimTros's setter already copies into SifraPrimProiz, so the branch below only
    ''' overrides that when the receiver is shared or fixed. Both setters call ObrabCepnat once the
    ''' header is not Nedefiniran. The date resets to today, and MojDokrProiz is reset only when two
    ''' documents are in use.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifraPrimTros = ""
        bSifraPrimProiz = ""
        If bOgr.DaliPrima1 = MaskDGen.DGenOgranic.TocnoEden Then
            SifraPrimTros = bOgr.Prima1(0).Trim
        End If
        If bOgr.IstiPrima = True Then
            SifraPrimProiz = SifraPrimTros
        ElseIf bOgr.DaliPrima2 = MaskDGen.DGenOgranic.TocnoEden Then
            SifraPrimProiz = bOgr.Prima2(0).Trim
        End If
        bBroj_Nal = 0
        bBlokiran = ""
        bLikvid = ""
        bKto = ""
        bSMST = ""
        bIdentif_Br = ""
        bIspratnica = ""
        bOpis = ""
        bSifra_Prev = ""
        bDatum_Dok = Date.Today
        bRok = 0
        bPTrosok = 0
        bSifra_Kor = ""
        bSifra_Kup = ""
        bSifra_Obj = ""
        bTekstPosle = ""
        bTekstPred = ""
        bRealOe = ""
        bRealDok = ""
        bRealBroj = ""
        bRealNacinZatv = ""
        bRealOper = ""
        bSoDanok = False
        If Not MojDokrTros Is Nothing Then
            MojDokrTros.Odnovo()
        End If
        If bOgr.DaliDvaDok = True Then
            If Not MojDokrProiz Is Nothing Then
                MojDokrProiz.Odnovo()
            End If
        End If
    End Sub
    Protected Overrides Sub DodatnoRaise()
    End Sub
    ''' <summary>
    ''' With SebePodigni True the key comes from this object's own Tros fields; otherwise
    ''' ParamKluc_OdParam is used, which adds no parameters.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniDokr"
            .Parameters.Clear()
            If SebePodigni = True Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' The header itself has no columns to write: the command gets SP_ZacuvajNisto and no
    ''' parameters, and the real writes happen in DodatnoNovIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd, True)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd, False)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
    ''' <summary>
    ''' Only clears the parameter list; DaliDokrId does not affect it.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub
    ''' <summary>
    ''' Calls VratiPrethSostojba on each object already saved in this pass so that its in-memory
    ''' state matches the rolled-back data. Nothing means nothing had been saved yet.
    ''' </summary>
    Private Sub VratiSostZacuvaniObj(ByVal acPametiSostojba() As BazaOpstObj)
        If acPametiSostojba Is Nothing Then Exit Sub
        Dim I As Integer
        For I = 0 To UBound(acPametiSostojba)
            acPametiSostojba(I).VratiPrethSostojba()
        Next
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function
    ''' <summary>
    ''' Order matters: Tros is saved first so that its number can be handed to Proiz through
    ''' PostaviBrojDokAkoMoras, and both documents end up with the same number, e.g. 105. acPSDok
    ''' collects each document saved so far. A failure on Tros therefore restores nothing, while a
    ''' failure on Proiz restores Tros. Both saves use the caller's transaction.
    ''' </summary>
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim acPSDok() As BazaOpstObj, Greska As Greski
        Greska.Poraka = ""
        MojDokrTros.PovekeObidi = True
        If Not MojDokrTros.Zacuvaj(Greska, MojCmd.Transaction) Then
            ' Only the first error of the whole operation is kept in PrvaGreska; later ones do not
            ' overwrite it.
            If PrvaGreska.Poraka = "" Then PrvaGreska = Greska
            VratiSostZacuvaniObj(acPSDok)
            Return False
        End If
        UnvPole.DodajElementBaza(acPSDok, MojDokrTros)
        If bOgr.DaliDvaDok = True Then
            MojDokrProiz.PovekeObidi = False
            MojDokrProiz.PostaviBrojDokAkoMoras(MojDokrTros.Broj_dok)
            If Not MojDokrProiz.Zacuvaj(Greska, MojCmd.Transaction) Then
                If PrvaGreska.Poraka = "" Then PrvaGreska = Greska
                VratiSostZacuvaniObj(acPSDok)
                Return False
            End If
            UnvPole.DodajElementBaza(acPSDok, MojDokrProiz)
        End If
        Return True
    End Function
    ''' <summary>
    ''' A gate checked before edits and deletes; it always passes here.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return True
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) = True Then
            If DodatnoNovIzm(MojCmd) = False Then Return False
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Deletes only documents that were loaded from the database, Tros before Proiz, and stops at
    ''' the first failure. Unlike saving, it restores no in-memory state.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim Greska As Greski
        If DodBrs(MojCmd) = False Then Return False
        If MojDokrTros.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not MojDokrTros.Brisi(Greska, MojCmd.Transaction) Then
                If PrvaGreska.Poraka = "" Then PrvaGreska = Greska
                Return False
            End If
        End If
        If bOgr.DaliDvaDok = True Then
            If MojDokrProiz.SostObj = SostDataObj.DefiniranOdBaza Then
                If Not MojDokrProiz.Brisi(Greska, MojCmd.Transaction) Then
                    If PrvaGreska.Poraka = "" Then PrvaGreska = Greska
                    Return False
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' The codes are converted with Convert.ToInt16 and the number with Convert.ToInt32. An empty
    ''' or non-numeric value throws FormatException, and an org unit or doc type over 32767 throws
    ''' OverflowException. For "12", "3" and "105" the parameters are 12, 3 and 105. Sifra_Prim is
    ''' always DBNull; only Imadodatna depends on DaliPrenosnica.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifraOeTros)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", Convert.ToInt16(bSifraDokTros)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(bBrojDokDok)))
            If bOgr.DaliPrenosnica = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", "D"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
            End If
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
    End Sub
    ''' <summary>
    ''' Proiz is read only when the Tros document exists; otherwise it is reset so that no stale
    ''' Proiz data sits under a missing Tros. The header fields are taken from Tros alone, and the
    ''' Proiz receiver is copied only when two documents are in use.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim DaliImaDokrTros As Boolean, DaliImaDokrProiz As Boolean
        ' The price flags are passed ByRef and are overwritten only when the document is found, so
        ' the org unit defaults stay otherwise.
        DaliImaDokrTros = Podigni_1_Dokr(cnTek, MojDokrTros, bSifraOeTros, bSifraDokTros, bDanCenaTros, bDanMagCenaTros)
        If DaliImaDokrTros = True Then
            DodeliOdDokrVoMeneTros()
        End If
        If DaliImaDokrTros = True Then
            DaliImaDokrProiz = Podigni_1_Dokr(cnTek, MojDokrProiz, bSifraOeProiz, bSifraDokProiz, bDanCenaProiz, bDanMagCenaProiz)
            If DaliImaDokrProiz = True Then
                If bOgr.DaliDvaDok Then
                    bSifraPrimProiz = MojDokrProiz.Sifra_prim
                End If
            End If
        Else
            MojDokrProiz.Odnovo()
        End If
    End Sub
    ''' <summary>
    ''' Pulls the shared header fields from the Tros document into this object's fields. Identif_Br
    ''' goes through its property, which calls ObrabCepnat when the value differs.
    ''' </summary>
    Private Sub DodeliOdDokrVoMeneTros()
        With MojDokrTros
            bSifra_Kup = .Sifra_Kup
            bSifra_Obj = .Sifra_Obj
            bSifraPrimTros = .Sifra_prim
            Identif_Br = .Identif_Br
            bIspratnica = .Ispratnica
            bOpis = .Opis
            bSifra_Prev = .Sifra_Prev
            bSifra_Kor = .Sifra_Kor
            bDatum_Dok = .Datum_dok
            bRok = .Rok
            bBroj_Nal = .Broj_nal
            bBlokiran = .Blokiran
            bLikvid = .Likvid
            bKto = .Kto
            bPTrosok = .PTrosok
            bSMST = .SMST
            bTekstPosle = .TekstPosle
            bTekstPred = .TekstPred
        End With
    End Sub
    ''' <summary>
    ''' Resets the document and assigns its org unit, doc type and number with ForsNov False.
    ''' Whether the document exists is read from SostObj straight after the number is set, with no
    ''' explicit load call here. Returns True only for DefiniranOdBaza.
    ''' </summary>
    Private Function Podigni_1_Dokr(ByVal cnTek As SqlConnection, ByVal MojDokrOpst As BazaDokr, ByVal wSifOe As String, ByVal wSifDok As String, ByRef wDanCena As String, ByRef wDanMagCena As String) As Boolean
        With MojDokrOpst
            .Odnovo()
            .ForsNov = False
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = bBrojDokDok
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                wDanCena = .DanDokCena
                wDanMagCena = .DanMagCena
            End If
        End With
        Return MojDokrOpst.SostObj = SostDataObj.DefiniranOdBaza
    End Function
    ''' <summary>
    ''' A new header fails if either document it would create already exists, with a message such as
    ''' "12-3/105 " plus the "postoi" resource text. For a prenosnica each document needs a
    ''' receiver; Proiz is checked only when Tros had one, so at most one message is set.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim DaliPostoi As Boolean = False, StoOd As String
        Dim KoeImenp As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim ImeNas As String = modPrv.resTek.GetStrRob("pole")
        StoOd = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran-Isprat"
            Return False
        End If
        ' StoOd is set to an empty string just above, so this branch does not run.
        If StoOd <> "" Then
            NasaGreska.Poraka = KoeImenp & ImeNas & StoOd
            Return False
        End If
        If eSostojba = SostDataObj.DefiniranNov Then
            If MojDokrTros.SostObj = SostDataObj.DefiniranOdBaza Then
                NasaGreska.Poraka = bSifraOeTros & "-" & bSifraDokTros & "/" & bBrojDokDok & " " & modPrv.resTek.GetStrRob("postoi")
                Return False
            End If
        End If
        If bOgr.DaliDvaDok = True Then
            If eSostojba = SostDataObj.DefiniranNov Then
                If MojDokrProiz.SostObj = SostDataObj.DefiniranOdBaza Then
                    NasaGreska.Poraka = bSifraOeProiz & "-" & bSifraDokProiz & "/" & bBrojDokDok & " " & modPrv.resTek.GetStrRob("postoi")
                    Return False
                End If
            End If
        End If
        If bOgr.DaliPrenosnica Then
            If MojDokrTros.Sifra_prim.Trim = "" Then
                NasaGreska.Poraka = bSifraOeTros & "-" & bSifraDokTros & "/" & bBrojDokDok & " nema Prima ORG.ED"
            ElseIf bOgr.DaliDvaDok Then
                If MojDokrProiz.Sifra_prim.Trim = "" Then
                    NasaGreska.Poraka = bSifraOeProiz & "-" & bSifraDokProiz & "/" & bBrojDokDok & " nema Prima ORG.ED"
                End If
            End If
        End If
        ' The result depends on the message text, so a message already in NasaGreska on entry also
        ' returns False.
        If NasaGreska.Poraka <> "" Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies the header into one document before its items are assigned. "T" selects the Tros
    ''' fields and any other value the Proiz fields. ForsNov and the DefiniranNov state follow this
    ''' header's own state. Totals, tax amounts and margin are zeroed, to be recomputed by
    ''' NajdiSmestiZbirovi.
    ''' </summary>
    Private Sub PopolniDokr(ByVal MojDokrOpst As BazaDokr, ByVal TipDokr As String)
        With MojDokrOpst
            If SostObj = SostDataObj.DefiniranNov Then
                .ForsNov = True
            Else
                .ForsNov = False
            End If
            If TipDokr = "T" Then
                .Sifra_oe = bSifraOeTros
                .Sifra_dok = bSifraDokTros
            Else
                .Sifra_oe = bSifraOeProiz
                .Sifra_dok = bSifraDokProiz
            End If
            ' The number is passed through PostaviBrojDokAkoMoras, the same call DodatnoNovIzm
            ' uses to align Proiz with Tros.
            .PostaviBrojDokAkoMoras(bBrojDokDok)
            If SostObj = SostDataObj.DefiniranNov Then
                .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                .Blokiran = ""
            End If
            ' A receiver and Imadodatna "D" are set only for a prenosnica; other documents get
            ' both blanked.
            If bOgr.DaliPrenosnica Then
                If TipDokr = "T" Then
                    .Sifra_prim = bSifraPrimTros
                    .Imadodatna = "D"
                Else
                    .Sifra_prim = bSifraPrimProiz
                    .Imadodatna = "D"
                End If
            Else
                .Sifra_prim = ""
                .Imadodatna = ""
            End If
            .Sifra_Kup = bSifra_Kup
            .Sifra_Obj = bSifra_Obj
            .Kto = bKto
            .Broj_nal = 0
            .Identif_Br = bIdentif_Br
            .Ispratnica = bIspratnica
            .Opis = bOpis
            .Sifra_Prev = bSifra_Prev
            .Likvid = bLikvid
            .Sifra_Kor = bSifra_Kor
            .Datum_dok = bDatum_Dok
            .Rok = bRok
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Sifra_Pat = ""
            .SerBr = ""
            .TekstPosle = bTekstPosle
            .TekstPred = bTekstPred
            If TipDokr = "T" Then
                .DanDokCena = bDanCenaTros
                ' A doc type with ImaDanok "N" overrides the org unit flag: Kod_Danok becomes "C"
                ' and DanDokCena "N". Otherwise the flag loaded or looked up earlier stays.
                If TipdImaDanokTros = "N" Then
                    .Kod_Danok = "C"
                    .DanDokCena = "N"
                Else
                    .Kod_Danok = ""
                End If
                .DanMagCena = bDanMagCenaTros
            Else
                .DanDokCena = bDanCenaProiz
                If TipdImaDanokProiz = "N" Then
                    .Kod_Danok = "C"
                    .DanDokCena = "N"
                Else
                    .Kod_Danok = ""
                End If
                .DanMagCena = bDanMagCenaProiz
            End If
            .Toc200 = 0
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0 : .Danok1 = 0 : .Danok2 = 0 : .Pdanok1 = 0 : .Pdanok2 = 0
            .PTrosok = bPTrosok
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = bTekstPosle
            .TekstPred = bTekstPred
            .RealOe = bRealOe
            .RealDok = bRealDok
            .RealBroj = bRealBroj
            .RealNacinZatv = bRealNacinZatv
            .RealOper = bRealOper
        End With
    End Sub
    ''' <summary>
    ''' For "105" this returns "Isprat. 105".
    ''' </summary>
    Private Function OpisIsprat(ByVal wBroj_Dok As String) As String
        Return "Isprat. " & wBroj_Dok
    End Function
    ''' <summary>
    ''' Reads nothing from the reader; the header's values come from the documents loaded in
    ''' PodigniDodatno.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
    End Sub
    ''' <summary>
    ''' Requires the Tros org unit and doc type, the Proiz doc type only when two documents are in
    ''' use, and the number only when GledajBroj is True. The Proiz org unit is never checked.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifraOeTros = "" OrElse bSifraDokTros = "" OrElse (bOgr.DaliDvaDok AndAlso bSifraDokProiz = "") Then
            Return False
        End If
        If GledajBroj = True AndAlso bBrojDokDok = "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Loads with PostoiNepostoi, raises DodeliOdObj either way, and returns whatever Podigni
    ''' returned.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim ImaGreska As Boolean, Greska As Greski
        ImaGreska = Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)
        RaiseEvent DodeliOdObj()
        Return ImaGreska
    End Function 'SebePodigni
    ''' <summary>
    ''' Marks the header Nedefiniran and calls MojRaise on every call, while SmenetBroj is raised
    ''' only if a number was actually cleared.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrojDokDok <> "" Then
            bBrojDokDok = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub
    ''' <summary>
    ''' Returns "" when the key is incomplete. With two documents the larger candidate wins, so one
    ''' number is free in both: if Tros last used 41 and Proiz 57, the candidates are "42" and "58"
    ''' and "58" is returned. CInt throws if a candidate is not numeric.
    ''' </summary>
    Public Function SledenBroj() As String
        If KompletenKluc(False) = False Then Return ""
        Dim StrBroj As String, StrBr2 As String
        StrBroj = SledenEden(bSifraOeTros, bSifraDokTros)
        If bOgr.DaliDvaDok = True Then
            StrBr2 = SledenEden(bSifraOeProiz, bSifraDokProiz)
            If CInt(StrBr2) > CInt(StrBroj) Then
                StrBroj = StrBr2
            End If
        End If
        Return StrBroj
    End Function
    ''' <summary>
    ''' Takes the last stored number plus one, converted through Konv.TxtVoInt, or "1" when no
    ''' record exists for that org unit and doc type.
    ''' </summary>
    Private Function SledenEden(ByVal wSifOe As String, ByVal wSifDok As String) As String
        Dim StrBroj As String, Greska As Greski
        With MojBrDok
            .Sifra_OE = wSifOe
            .Sifra_Dok = wSifDok
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                StrBroj = CStr(Konv.TxtVoInt(.Broj_Dok) + 1)
            Else
                StrBroj = "1"
            End If
        End With
        Return StrBroj
    End Function
    ''' <summary>
    ''' An empty code passes, and a code that is not found also passes with no settings changed. "T"
    ''' loads all the Tros settings, including the sign (1 for "+", otherwise -1); any other value
    ''' loads only the Proiz tax flag and Sifra_Za. A type with Sifra_Za "3" is allowed only when
    ''' DaliPrenosnica is True, and any other type only when it is False.
    ''' </summary>
    Public Function ProveriParamSporedTipdok(ByRef wSifDok As String, ByVal wKoj As String) As Boolean
        If wSifDok.Trim = "" Then
            Return True
        End If
        Dim MojTipDok As New BazaTipDok, Greska As Greski
        If MojTipDok.Podigni(wSifDok, PodigniOpcii.Postoecki, Greska) Then
            If wKoj = "T" Then
                bVlIzlez1 = MojTipDok.Vl_Izl
                bObrazec = MojTipDok.Obrazec
                bImaDanokTipdTros = MojTipDok.ImaDanok
                bSifra_Za_Tros = MojTipDok.Sifra_Za
                If MojTipDok.Plus_Minus = "+" Then bZnak = 1 Else bZnak = -1
                bAmbDali = MojTipDok.AmbDali
                bVlIzl = MojTipDok.Vl_Izl
                bDaliFisc = MojTipDok.DaliFisc
            Else
                bImaDanokTipdProiz = MojTipDok.ImaDanok
                bSifra_Za_Proiz = MojTipDok.Sifra_Za
            End If
            If MojTipDok.Sifra_Za = "3" Then
                If bOgr.DaliPrenosnica = False Then
                    MsgBox("Tipot na dokument ne moze da e prenosnica")
                    ' wSifDok is ByRef, and the setters pass their backing field, so a rejected
                    ' code is erased from this object before the change event fires. The setters
                    ' ignore the False result.
                    wSifDok = ""
                    If wKoj = "T" Then
                        RaiseEvent SmenetTipDokTros()
                    Else
                        RaiseEvent SmenetTipDokProiz()
                    End If
                    Return False
                End If
            ElseIf bOgr.DaliPrenosnica = True Then
                MsgBox("Tipot na dokument mora da e prenosnica")
                wSifDok = ""
                If wKoj = "T" Then
                    RaiseEvent SmenetTipDokTros()
                Else
                    RaiseEvent SmenetTipDokProiz()
                End If
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Trims the value, so Nothing throws. An empty code skips the lookup, and an unknown code
    ''' keeps the earlier org unit settings. Because SrediBroj clears the number, the
    ''' KompletenKluc(True) check that follows sees an empty number.
    ''' </summary>
    Public Property Sifra_OeTros() As String
        Get
            Return bSifraOeTros
        End Get
        Set(ByVal Value As String)
            Dim Greska As Greski
            bSifraOeTros = Value.Trim
            Dim MOj As BazaOrgEd
            MOj = New BazaOrgEd
            If bSifraOeTros <> "" Then
                If MOj.Podigni(bSifraOeTros, PodigniOpcii.Postoecki, Greska) = True Then
                    bOEDanCenaTros = MOj.CeniSoDanok
                    bDanCenaTros = bOEDanCenaTros
                    bDanMagCenaTros = bOEDanCenaTros
                    bNabavni = MOj.Nabavni
                    bPreduprNeg = MOj.PreduprNeg
                    bDaliRokKontr = MOj.DaliRokKontr
                    bOePrva = MOj.OePrva
                    bOeVtora = MOj.OeVtora
                    bDaliZbirenMag = MOj.DaliZbirenMag
                End If
            End If
            If bOgr.IstiOrg = True Then
                Sifra_OeProiz = bSifraOeTros
            End If
            SrediBroj()
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the Tros setter, this one neither clears the number nor triggers a load; it only
    ''' refreshes the Proiz price flags when the org unit is found.
    ''' </summary>
    Public Property Sifra_OeProiz() As String
        Get
            Return bSifraOeProiz
        End Get
        Set(ByVal Value As String)
            Dim Greska As Greski
            bSifraOeProiz = Value.Trim
            Dim MojOe As BazaOrgEd
            MojOe = New BazaOrgEd
            If MojOe.Podigni(bSifraOeProiz, PodigniOpcii.Postoecki, Greska) = True Then
                bOEDanCenaProiz = MojOe.CeniSoDanok
                bDanCenaProiz = bOEDanCenaProiz
                bDanMagCenaProiz = bOEDanCenaProiz
            End If
        End Set
    End Property
    ''' <summary>
    ''' Validation may clear the code before it is copied to Proiz, so a rejected Tros type also
    ''' blanks a shared Proiz type. The value is not trimmed.
    ''' </summary>
    Public Property Sifra_Dok_Tros() As String
        Get
            Return bSifraDokTros
        End Get
        Set(ByVal Value As String)
            bSifraDokTros = Value
            ProveriParamSporedTipdok(bSifraDokTros, "T")
            If bOgr.IstiTipDok = True Then
                Sifra_Dok_Proiz = bSifraDokTros
            End If
            SrediBroj()
        End Set
    End Property
    Public Property Sifra_Dok_Proiz() As String
        Get
            Return bSifraDokProiz
        End Get
        Set(ByVal Value As String)
            bSifraDokProiz = Value
            ProveriParamSporedTipdok(bSifraDokProiz, "P")
        End Set
    End Property
    ''' <summary>
    ''' Always copies the receiver into SifraPrimProiz; DrugoReset then overrides that where the
    ''' receiver is not shared.
    ''' </summary>
    Public Property SifraPrimTros() As String
        Get
            Return bSifraPrimTros
        End Get
        Set(ByVal Value As String)
            bSifraPrimTros = Value.Trim
            Dim Greska As Greski, Prim As New BazaOrgEd
            If Prim.Podigni(bSifraPrimTros, PodigniOpcii.Postoecki, Greska) = True Then
                With Prim
                End With
            End If
            SifraPrimProiz = bSifraPrimTros
            If SostObj <> SostDataObj.Nedefiniran Then
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SifraPrimProiz() As String
        Get
            Return bSifraPrimProiz
        End Get
        Set(ByVal Value As String)
            bSifraPrimProiz = Value.Trim
            Dim Greska As Greski, Prim As New BazaOrgEd
            If Prim.Podigni(bSifraPrimProiz, PodigniOpcii.Postoecki, Greska) = True Then
                With Prim
                End With
            End If
            If SostObj <> SostDataObj.Nedefiniran Then
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Trims the number and loads as soon as the key is complete; setting a number does not raise
    ''' SmenetBroj.
    ''' </summary>
    Public Property BrojDokDok() As String
        Get
            Return bBrojDokDok
        End Get
        Set(ByVal Value As String)
            bBrojDokDok = Value.Trim
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The untrimmed value is compared with the stored trimmed one, so assigning " A" over "A"
    ''' still calls ObrabCepnat although the stored value stays "A". Ispratnica and Opis behave the
    ''' same way.
    ''' </summary>
    Public Property Identif_Br() As String
        Get
            Return bIdentif_Br
        End Get
        Set(ByVal Value As String)
            If Value <> bIdentif_Br Then
                bIdentif_Br = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Ispratnica() As String
        Get
            Return bIspratnica
        End Get
        Set(ByVal Value As String)
            If Value <> bIspratnica Then
                bIspratnica = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored without trimming; like the setters below, it calls ObrabCepnat only when the value
    ''' differs.
    ''' </summary>
    Public Property Sifra_Prev() As String
        Get
            Return bSifra_Prev
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Prev Then
                bSifra_Prev = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Kor() As String
        Get
            Return bSifra_Kor
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kor Then
                bSifra_Kor = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Datum_Dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Rok() As Integer
        Get
            Return bRok
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRok Then
                bRok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Filled from the Tros doc type in ProveriParamSporedTipdok.
    ''' </summary>
    Public ReadOnly Property VlIzlez1() As String
        Get
            Return bVlIzlez1
        End Get
    End Property
    ''' <summary>
    ''' SMST, Broj_Nal and Blokiran come only from a loaded Tros document, via
    ''' DodeliOdDokrVoMeneTros.
    ''' </summary>
    Public ReadOnly Property SMST() As String
        Get
            Return bSMST
        End Get
    End Property
    Public ReadOnly Property Broj_Nal() As Integer
        Get
            Return bBroj_Nal
        End Get
    End Property
    Public ReadOnly Property Blokiran() As String
        Get
            Return bBlokiran
        End Get
    End Property
    Public ReadOnly Property Obrazec() As String
        Get
            Return bObrazec
        End Get
    End Property
    
    ''' <summary>
    ''' Filled by the Sifra_OeTros lookup when the org unit is found.
    ''' </summary>
    Public ReadOnly Property DaliZbirenMag() As String
        Get
            Return bDaliZbirenMag
        End Get
    End Property
    Public ReadOnly Property OePrva() As String
        Get
            Return bOePrva
        End Get
    End Property
    Public ReadOnly Property OeVtora() As String
        Get
            Return bOeVtora
        End Get
    End Property
    ''' <summary>
    ''' Read by PopolniDokr to decide Kod_Danok for each side.
    ''' </summary>
    Public ReadOnly Property TipdImaDanokTros() As String
        Get
            Return bImaDanokTipdTros
        End Get
    End Property
    Public ReadOnly Property TipdImaDanokProiz() As String
        Get
            Return bImaDanokTipdProiz
        End Get
    End Property
    Public ReadOnly Property Sifra_Za_Tros() As String
        Get
            Return bSifra_Za_Tros
        End Get
    End Property
    Public ReadOnly Property Sifra_Za_Proiz() As String
        Get
            Return bSifra_Za_Proiz
        End Get
    End Property
    Public Property TekstPosle() As String
        Get
            Return bTekstPosle
        End Get
        Set(ByVal Value As String)
            If Value <> bTekstPosle Then
                bTekstPosle = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property TekstPred() As String
        Get
            Return bTekstPred
        End Get
        Set(ByVal Value As String)
            If Value <> bTekstPred Then
                bTekstPred = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Obj() As String
        Get
            Return bSifra_Obj
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Obj Then
                bSifra_Obj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike most editable setters, it does not call ObrabCepnat.
    ''' </summary>
    Public Property Kto() As String
        Get
            Return bKto
        End Get
        Set(ByVal Value As String)
            If Value <> bKto Then
                bKto = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Order matters: PopolniDokr sets the header and price flags first, and PostaviVlIzl stamps
    ''' those flags onto each item. NajdiSmestiZbirovi then totals with the same flags. Assigning
    ''' items before PopolniDokr would stamp and total with stale settings.
    ''' </summary>
    Public Property MatTrosStavki() As Stavr()
        Get
            Return MojDokrTros.Stavki
        End Get
        Set(ByVal Value As Stavr())
            Dim MojDokrOpst As BazaDokr
            PopolniDokr(MojDokrTros, "T")
            MojDokrOpst = MojDokrTros
            MojDokrOpst.Stavki = Value
            PostaviVlIzl(MojDokrTros)
            MojDokrOpst.NajdiSmestiZbirovi(MojDokrOpst.DanDokCena, MojDokrOpst.DanMagCena, MojDokrOpst.Kod_Danok)
        End Set
    End Property
    ''' <summary>
    ''' Same sequence as MatTrosStavki, applied to MojDokrProiz.
    ''' </summary>
    Public Property MatProizStavki() As Stavr()
        Get
            Return MojDokrProiz.Stavki
        End Get
        Set(ByVal Value As Stavr())
            Dim MojDokrOpst As BazaDokr
            PopolniDokr(MojDokrProiz, "P")
            MojDokrOpst = MojDokrProiz
            MojDokrOpst.Stavki = Value
            PostaviVlIzl(MojDokrProiz)
            MojDokrOpst.NajdiSmestiZbirovi(MojDokrOpst.DanDokCena, MojDokrOpst.DanMagCena, MojDokrOpst.Kod_Danok)
        End Set
    End Property
    ''' <summary>
    ''' Copies the document's VlIzl and price flags into every element of the array from Stavki. An
    ''' empty array (UBound -1) skips the loop, but a Nothing array makes UBound throw.
    ''' </summary>
    Private Sub PostaviVlIzl(ByVal MojDokrOpst As BazaDokr)
        If MojDokrOpst Is Nothing Then Exit Sub
        Dim UBsk As Integer, I As Integer
        Dim Sk() As Stavr
        Sk = MojDokrOpst.Stavki
        UBsk = UBound(Sk)
        Dim StVlIzl As String, wDanCena As String, wDanMagCena As String
        Dim J As Integer
        With MojDokrOpst
            StVlIzl = .VlIzl
            wDanCena = .DanDokCena
            wDanMagCena = .DanMagCena
        End With
        For I = 0 To UBsk
            J = I
            Sk(J).STVlIzl = StVlIzl
            Sk(J).STDanDokCena = wDanCena
            Sk(J).STDanMagCena = wDanMagCena
        Next
    End Sub
    ''' <summary>
    ''' Like Kto, it does not call ObrabCepnat.
    ''' </summary>
    Public Property Likvid() As String
        Get
            Return bLikvid
        End Get
        Set(ByVal Value As String)
            If Value <> bLikvid Then
                bLikvid = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Fixed values, the same for every document: 2 decimals per item line, 0 for the document
    ''' total and 2 for the internal total.
    ''' </summary>
    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get
            Return 2
        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDok() As Integer
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDokInterna() As Integer
        Get
            Return 2
        End Get
    End Property
    Public ReadOnly Property GranDanok() As Integer
        Get
            Return 15
        End Get
    End Property
    Public ReadOnly Property SoDanok() As Boolean
        Get
            Return bSoDanok
        End Get
    End Property
    Public ReadOnly Property OEDanCenaTros() As String
        Get
            Return bOEDanCenaTros
        End Get
    End Property
    Public ReadOnly Property OEDanCenaProiz() As String
        Get
            Return bOEDanCenaProiz
        End Get
    End Property
    Public ReadOnly Property DanCenaTros() As String
        Get
            Return bDanCenaTros
        End Get
    End Property
    Public ReadOnly Property DanCenaProiz() As String
        Get
            Return bDanCenaProiz
        End Get
    End Property
    Public ReadOnly Property DanMagCenaTros() As String
        Get
            Return bDanMagCenaTros
        End Get
    End Property
    Public ReadOnly Property DanMagCenaProiz() As String
        Get
            Return bDanMagCenaProiz
        End Get
    End Property
    Public Property RealOe() As String
        Get
            Return bRealOe
        End Get
        Set(ByVal Value As String)
            bRealOe = Value
        End Set
    End Property
    ''' <summary>
    ''' The Real values are write-only here and reach the documents only through PopolniDokr.
    ''' </summary>
    Public WriteOnly Property RealDok() As String
        Set(ByVal Value As String)
            bRealDok = Value
        End Set
    End Property
    Public WriteOnly Property RealBroj() As String
        Set(ByVal Value As String)
            bRealBroj = Value
        End Set
    End Property
    Public WriteOnly Property RealOper() As String
        Set(ByVal Value As String)
            bRealOper = Value
        End Set
    End Property
    Public WriteOnly Property RealNacinZatv() As String
        Set(ByVal Value As String)
            bRealNacinZatv = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes the field directly, so ObrabCepnat is not called, unlike assigning Datum_Dok.
    ''' </summary>
    Public Sub DenesenDatumStavi()
        bDatum_Dok = Date.Today
    End Sub
    ''' <summary>
    ''' Copies only into the Tros document and then pulls its header fields back into this object;
    ''' the Proiz document is untouched.
    ''' </summary>
    Public Sub KopirajOdDrugNar(ByVal DrugObj As BazaNaracki, ByVal DaliStavki _
            As Boolean, ByVal DaliIdentif As Boolean, ByVal DaliKomint As Boolean, _
            ByVal DaliZbirni As Boolean, ByVal DaliDan As Boolean, ByVal DaliUslugi As Boolean, _
        ByVal DaliTekCeni As Boolean, _
        ByVal DaliCistKomint As Boolean, ByVal DaliRabatStav As Boolean, _
        ByVal wNacinZatv As String, ByVal wDaliPakuv As Boolean, ByVal DaliKasa As Boolean)
        MojDokrTros.KopirajOdDrugNar(DrugObj, DaliStavki, DaliIdentif, DaliKomint, _
                DaliZbirni, DaliDan, DaliUslugi, DaliTekCeni, DaliCistKomint, DaliRabatStav, wNacinZatv, wDaliPakuv, DaliKasa, "", "")
        DodeliOdDokrVoMeneTros()
    End Sub
    Public ReadOnly Property AmbDali() As String
        Get
            Return bAmbDali
        End Get
    End Property
    Public ReadOnly Property Znak() As Integer
        Get
            Return bZnak
        End Get
    End Property
    Public ReadOnly Property VlIzl() As String
        Get
            Return bVlIzl
        End Get
    End Property
    ''' <summary>
    ''' Only the Tros document carries these items.
    ''' </summary>
    Public Property KatAmbStavki() As BazaDokr.KatAmbStav()
        Get
            Return MojDokrTros.KatAmbStavki
        End Get
        Set(ByVal Value As BazaDokr.KatAmbStav())
            MojDokrTros.KatAmbStavki = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' The assigned value is ignored; only the Sifra_OeTros lookup sets bNabavni.
    ''' </summary>
    Public Property Nabavni() As String
        Get
            Return bNabavni
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
    Public ReadOnly Property PreduprNeg() As String
        Get
            Return bPreduprNeg
        End Get
    End Property
    Public ReadOnly Property DaliRokKontr() As String
        Get
            Return bDaliRokKontr
        End Get
    End Property
    Public Property PTrosok() As Decimal
        Get
            Return bPTrosok
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPTrosok Then
                bPTrosok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Comes from the Tros doc type only.
    ''' </summary>
    Public ReadOnly Property DaliFisc() As String
        Get
            Return bDaliFisc
        End Get
    End Property

End Class
