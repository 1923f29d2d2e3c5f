' Handles the group promotional price list header on the OTV panel. It fills the controls from a
' header record, checks the name and validity dates against server time and parameter limits, and
' saves the header inside one SQL transaction. Saving starts at PrasajSrediPotvrda_OTV, which
' picks a confirmation by the current TekOperac state. Obraboti_OTV then runs CistaObrab_OTV and
' resets the panel. When an existing header's dates change, its article rows are checked for
' overlap with other price lists before the new dates are written to them in the same transaction.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WTrgP.BazaTenokSMCenArtProd

Partial Public Class ObrSMCenArtProdTab
    Inherits WTrgP.ObrOpst
    Private Structure AkcCeni
        Dim Sifra_Art As String
        Dim AkcCena As Decimal
        Dim IdCen1 As Integer
        Dim Sifra_Art_Orig As String
        Dim Id_Za_Zatv As Integer
        Dim DatumNabC As DateTime
    End Structure
    ''' <summary>
    ''' States of the OTV panel held in bTekOperac_OTV. Only Nov and Izmena lead to a save; Browse
    ''' and Nedef are treated as having nothing to save.
    ''' </summary>
    Private Enum TekOperac
        Nedef
        Nov
        Izmena
        Browse
    End Enum

    ''' <summary>
    ''' Copies a header into the panel. Once the start date is before the server's today, the start
    ''' can no longer be edited, but the end date still can.
    ''' </summary>
    Private Sub Napolni_OTV(ByVal cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen)
        With Me
            .lbltxtIdAkcCen_OTV.Text = cGlavaCen.SmCenArtProdGrupenId.ToString
            .txtImeAkcCen_OTV.Text = cGlavaCen.SmCenProdAkc_Ime
            .txtVaziOd_OTV.Value = cGlavaCen.Vazi_Od
            .txtVaziDo_OTV.Value = cGlavaCen.Vazi_Do
            If .txtVaziOd_OTV.Value < bDenesNaServerot Then
                .txtVaziOd_OTV.Enabled = False
                .txtVaziDo_OTV.Enabled = True
            Else
                .txtVaziOd_OTV.Enabled = True
                .txtVaziDo_OTV.Enabled = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Any state other than Izmena or Nov makes this do nothing.
    ''' </summary>
    Private Sub PrasajSrediPotvrda_OTV()
        If bTekOperac_OTV = TekOperac.Izmena Then
            PrasajPriIzm_OTV()
        ElseIf bTekOperac_OTV = TekOperac.Nov Then
            PrasajPriNov_OTV()
        End If
    End Sub
    ''' <summary>
    ''' A new header with a blank name is ignored without a message, and the confirmation defaults
    ''' to No.
    ''' </summary>
    Private Sub PrasajPriNov_OTV()
        If txtImeAkcCen_OTV.Text.Trim <> "" Then
            If Not Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) Then Exit Sub
            Obraboti_OTV()
        End If
    End Sub
    ''' <summary>
    ''' Puts the panel back to idle: the operation becomes undefined, edit permissions are
    ''' recomputed, and the fields are cleared and made read-only.
    ''' </summary>
    Private Sub Odnovo_OTV(ByVal wDaliFokusArt As Boolean)
        bTekOperac_OTV = TekOperac.Nedef
        SetDaliMozeEditOperac_OTV()
        Iscisti_OTV()
        PostaviReadOnly_OTV(True)
    End Sub
    Private Sub PrasajPriIzm_OTV()
        If Not Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) Then
            Exit Sub
        End If
        Obraboti_OTV()
    End Sub

    ''' <summary>
    ''' A blank name leaves the panel untouched. The processing button is disabled while saving so
    ''' it cannot start a second run. After CistaObrab_OTV returns, whether the save succeeded or
    ''' not, the panel is reset.
    ''' </summary>
    Private Sub Obraboti_OTV()
        If txtImeAkcCen_OTV.Text.Trim = "" Then Exit Sub
        If bTekOperac_OTV = TekOperac.Browse OrElse bTekOperac_OTV = TekOperac.Nedef Then
            Msg.Kazi("nema-promeni")
            Odnovo_OTV(True)
            Exit Sub
        Else
            cmdObrabotka.Enabled = False
            CistaObrab_OTV()
            cmdObrabotka.Enabled = True
        End If
        Odnovo_OTV(True)
    End Sub

    Private Sub Polinja_Pri_Nov_OTV()
        Iscisti_OTV()
    End Sub
    ''' <summary>
    ''' Shows a message and returns False at the first failed rule, checked in this order: end
    ''' before start, blank name, end already past server time, start further ahead than
    ''' SmProdMaxDenoviIdnaAkcija days, or duration reaching SmProdMaxTraenjeDenoviAkcija days. A
    ''' limit of zero or less turns its check off. wImaPromenaDat comes back True only for an
    ''' existing header whose changed dates the user confirmed and whose articles do not overlap.
    ''' </summary>
    Private Shared Function ProverkiPredAz_OTV(ByVal cGlavaDok As BazaTenokSmCenProdGrupen.SMCenProdGrupen, ByRef wImaPromenaDat As Boolean) As Boolean
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If
        If cGlavaDok.SmCenProdAkc_Ime.Trim = "" Then
            Msg.Kazi("ime-cenovnik")
            Return False
        End If
        Dim wSegaVo_SerSQL As DateTime = DatVre.DatumNaServerot(True)
        If cGlavaDok.Vazi_Do < wSegaVo_SerSQL Then
            Msg.Kazi("nema-vns-star-datum")
            Return False
        End If
        If TekParam.SmProdMaxDenoviIdnaAkcija > 0 Then
            If wSegaVo_SerSQL.AddDays(TekParam.SmProdMaxDenoviIdnaAkcija) < cGlavaDok.Vazi_Od Then
                Msg.Kazi("nedozv-idna-akcija")
                Return False
            End If
        End If
        If TekParam.SmProdMaxTraenjeDenoviAkcija > 0 Then
            ' The limit is exclusive. With a limit of 7, a start on day 0 with an end on day 6
            ' passes, but an end on day 7 is rejected.
            If cGlavaDok.Vazi_Od.AddDays(TekParam.SmProdMaxTraenjeDenoviAkcija) <= cGlavaDok.Vazi_Do Then
                Msg.Kazi("nedozv-traenje-akcija")
                Return False
            End If
        End If
        wImaPromenaDat = False
        Dim wDaliImaOstaniDa As String = "D"
        ' Only existing headers (Id above zero) get this check. The lookup must succeed and report
        ' "N" before the user is asked to confirm the changed validity.
        If cGlavaDok.SmCenArtProdGrupenId > 0 AndAlso _
            BazaTenokSMCenArtProd.Obezbedi_Ista_Vaznost_Akcija(cGlavaDok.SmCenArtProdGrupenId, cGlavaDok.Vazi_Od, cGlavaDok.Vazi_Do, wDaliImaOstaniDa) _
        AndAlso wDaliImaOstaniDa = "N" Then
            If Not Msg.Norrelor("akc-smenil-vaznost", DaNe.Ne, True) Then
                Return False
            End If
            If ImaPreklop_Art_OTV(cGlavaDok.SmCenArtProdGrupenId, cGlavaDok) Then
                Return False
            End If
            wImaPromenaDat = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the group list's article rows, gives each the proposed header dates in memory only,
    ''' and asks ImaPreklopuvanje for the first conflicting list id. The first article with a
    ''' positive id shows its code and that id, then returns True. A failed load or no rows gives
    ''' False.
    ''' </summary>
    Private Shared Function ImaPreklop_Art_OTV(ByVal wIdGrupenCenovnik As Integer, ByVal cGlavaDokGrupen As BazaTenokSmCenProdGrupen.SMCenProdGrupen) As Boolean
        Dim cTab_Art() As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim i, wLen As Integer
        Dim wImaPreklop As Boolean = False
        Dim wPrvPreklop As Integer = 0
        Dim wVkPreklopuvanja As Integer = 0
        Dim wStrZaUpd As String
        If BazaTenokSMCenArtProd.PodigniCenGrupenID(wIdGrupenCenovnik, cTab_Art, wStrZaUpd) Then
            If Not cTab_Art Is Nothing Then
                wLen = cTab_Art.Length - 1
                For i = 0 To wLen
                    With cTab_Art(i)
                        .Vazi_Od = cGlavaDokGrupen.Vazi_Od
                        .Vazi_Do = cGlavaDokGrupen.Vazi_Do
                        ' The result depends only on wPrvPreklop; the return value of
                        ' ImaPreklopuvanje alone never ends the loop.
                        If Not BazaTenokSMCenArtProd.ImaPreklopuvanje(cTab_Art(i), wPrvPreklop, wVkPreklopuvanja) OrElse wPrvPreklop > 0 Then
                            If wPrvPreklop > 0 Then
                                Msg.Kazi("preklop-so-cenovnik", ".Art:" & cTab_Art(i).Sifra_Art & " Id:" & wPrvPreklop.ToString)
                                Return True
                            End If
                        End If
                    End With
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds the header as an active promotion and stops if validation fails. An existing Id
    ''' updates the header and, only when dates changed, the articles' validity, so both commit or
    ''' roll back together. Id zero inserts a new header instead.
    ''' </summary>
    Private Sub CistaObrab_OTV()
        Dim wIdLoc As Integer
        Dim cGlavaDok As BazaTenokSmCenProdGrupen.SMCenProdGrupen
        Dim wDaliImaPromenaDat As Boolean
        Dim wTekstTransakcija As String = ""
        Dim cTrans As SqlClient.SqlTransaction

        cGlavaDok.SmCenArtProdGrupenId = Konv.TxtVoInt(lbltxtIdAkcCen_OTV.Text)
        cGlavaDok.SmCenProdAkc_Ime = txtImeAkcCen_OTV.Text.Trim
        cGlavaDok.Vazi_Od = txtVaziOd_OTV.Value
        cGlavaDok.Vazi_Do = txtVaziDo_OTV.Value
        cGlavaDok.TipRedAkc = "A"
        cGlavaDok.Aktiven = "D"

        If Not ProverkiPredAz_OTV(cGlavaDok, wDaliImaPromenaDat) Then Exit Sub
        Try
            cTrans = cn.BeginTransaction

            Dim wBezGreska As Boolean = True
            If cGlavaDok.SmCenArtProdGrupenId > 0 Then
                wBezGreska = BazaTenokSmCenProdGrupen.IzmeniCenGlava(cGlavaDok, cTrans, wTekstTransakcija)
                If wBezGreska Then
                    If wDaliImaPromenaDat AndAlso Not BazaTenokSmCenProdGrupen.SetVaznostArtAkcija(cGlavaDok, cTrans, wTekstTransakcija) Then
                        wBezGreska = False
                    End If
                End If
            Else
                wBezGreska = BazaTenokSmCenProdGrupen.ZacuvajCenProdGlava(cGlavaDok, cTrans, wTekstTransakcija)
            End If

            If Not wBezGreska Then
                cTrans.Rollback()
                If wTekstTransakcija <> "" Then 'zatoa sto vo ovaa ime ima mozna syshtina od QUERI-to
                    MsgBox(wTekstTransakcija)
                End If
                Exit Sub
            Else
                cTrans.Commit()
            End If
        Catch ex As Exception
            ' Rollback errors are swallowed so the original exception message still reaches the
            ' user.
            Try
                cTrans.Rollback()
            Catch t As Exception
            End Try
            If wTekstTransakcija <> "" Then
                MsgBox(wTekstTransakcija)
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prints group price lists filtered by the user's choice. A result of 0 cancels. If the dialog
    ''' returns False, wResult stays 1 and active promotions print.
    ''' </summary>
    Private Sub IzvrsiPrikaz_Otv()
        Dim wResult As Integer = 1
        Dim wOpisna() As String = _
                        {modPrv.resTek.GetStrRob("akt-akcii"), _
                        modPrv.resTek.GetStrRob("izminati-akcii"), _
                        modPrv.resTek.GetStrRob("site-akcii")}
        If Izbor.OpciiGrp("p-pecati", wOpisna, wResult) Then
            If wResult = 0 Then Exit Sub
        End If
        ' Options count from 1 in list order: 3 maps to "S", 2 to "N", and anything else to "A".
        If wResult = 3 Then
            IzvSMR.SMCenProdGrupen("G", "S") 'idna, istadena, site'
        ElseIf wResult = 2 Then
            IzvSMR.SMCenProdGrupen("G", "N")
        Else
            IzvSMR.SMCenProdGrupen("G", "A")
        End If
    End Sub
End Class
