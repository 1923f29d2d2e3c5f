' Supports a form that edits the document held in MojDokRabNal. It checks entered quantities
' against stock so the document cannot drive stock negative, and validates SSCC codes before they
' are accepted. It also fills the document's lines from an existing order and pricing lookups,
' loads lines from a chosen fixed record, and reads weights from two scale ports. All database
' calls go through the shared connection cn as stored procedures. MapArtDok and MapArtIma are
' shared state. MapArtNapolni fills them from document lines and MapArtPrazni clears them.
' ProvNegZal reads them through MapArtNetoIzlez, so it only nets earlier quantities when
' MapArtNapolni has run with a non-empty line set.
Imports System.Data.SqlClient
Imports WTrgP.ProvMinusJako

Partial Public Class MaskDokRabNal : Inherits WTrgP.MaskOpst

#Region "Deklaracii"

#End Region

#Region "Cita sifri"

    ''' <summary>
    ''' Returns True only when sp_DajKatStatusBezProd's return value is 0, and only then overwrites
    ''' the two ByRef arguments with its output code and name. On any exception it shows the error,
    ''' returns False and leaves both arguments as the caller passed them.
    ''' </summary>
    Private Function NajdiStatusBezDozvProd(ByRef wSif_KatStatus As String, ByRef wImeStatus As String) As Boolean
        Dim PomStatus As Boolean = False
        Dim myCommand As New SqlClient.SqlCommand
        Try
            With myCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKatStatusBezProd"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_KatStatus", SqlDbType.Int))
                .Parameters("@Sifra_KatStatus").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@ImeKatStatus", SqlDbType.VarChar, 30))
                .Parameters("@ImeKatStatus").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                PomStatus = Convert.ToInt32(.Parameters("@Greska").Value) = 0
                If PomStatus Then
                    wSif_KatStatus = ObjVoStr(myCommand.Parameters("@Sifra_KatStatus").Value)
                    wImeStatus = ObjVoStr(myCommand.Parameters("@ImeKatStatus").Value)
                End If
            End With
        Catch ex As Exception
            PomStatus = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return PomStatus
    End Function

#End Region

    ''' <summary>
    ''' Builds the list command filtered by the document's Sifra_oe and hands it to the selection
    ''' dialog unexecuted. The chosen values are read back after the dialog closes.
    ''' </summary>
    Private Sub cmdPrikRabN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikRabN.Click
        Dim myCommand As New SqlCommand

        Try

            With myCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglRabNalozi_Kratok"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OEPrim", MojDokRabNal.Sifra_oe))
            End With
            Dim frmSelektRabNalGen2 As New frmSelektRabNalGen(myCommand, "", "")
            frmSelektRabNalGen2.ShowDialog()
            Dim SelOE As String = frmSelektRabNalGen2.OdbranOE.Trim
            Dim SelBR As String = frmSelektRabNalGen2.OdbranBroj.Trim
            Dim SelRN As String = frmSelektRabNalGen2.OdbranRabNalId.Trim
            frmSelektRabNalGen2.Close()
            ' An empty OE means nothing was chosen. The form closes only if no fixed record was
            ' set before; otherwise the current one stays as it is.
            If SelOE = "" Then
                If bFixOeNal = "" Then
                    Close()
                    Exit Sub
                End If
            Else
                ' The selection becomes the current fixed OE, number and id before it is
                ' displayed. Its lines are then taken over by the numeric id and the number.
                bFixOeNal = SelOE
                bFixBrojNal = SelBR
                bFixRabNalId = SelRN
                PrikaziFixRabNal()
                CistoPrevzemiPoRabNalId(ObjVoInt(SelRN), SelBR)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#Region "MapArt"

    ''' <summary>
    ''' Rebuilds the per-article map from the given lines. Every line's quantity is multiplied by
    ''' the sign of mZnak and passed to DodajKolic under VoKolicPreth. The map is cleared instead
    ''' when Napolni is False, when the strict check is not required, or when acStavki is Nothing or
    ''' empty.
    ''' </summary>
    Public Sub MapArtNapolni(ByVal Napolni As Boolean, ByVal acStavki As Stavr(), _
                    ByVal mZnak As Integer, ByVal wSifOe As String, ByVal wSifZa As String)
        If Not Napolni Then
            MapArtPrazni()
            Exit Sub
        End If
        If Not TrebaJakaKontrolaMinus(wSifOe, wSifZa) Then
            MapArtPrazni()
            Exit Sub
        End If

        Dim lBroj As Integer
        If acStavki Is Nothing Then
            lBroj = 0
        Else
            lBroj = acStavki.Length
        End If
        If lBroj <= 0 Then
            MapArtPrazni()
            Exit Sub
        End If

        MapArtDok = New Hashtable
        MapArtIma = True
        ' The sign is normalised to ±1, with zero counted as positive. For example, mZnak = -5 and
        ' STKolic = 3 give -3; mZnak = 0 and STKolic = 3 give +3.
        If mZnak < 0 Then
            mZnak = -1
        Else
            mZnak = 1
        End If
        Dim i As Integer
        For i = 0 To lBroj - 1
                DodajKolic(MapArtDok, acStavki(i).STSifra_Art, _
                    mZnak * acStavki(i).STKolic, VoKojaKolic.VoKolicPreth)
        Next
    End Sub

    ''' <summary>
    ''' Clears the flag and the map together, so that MapArtNetoIzlez falls back to 0.
    ''' </summary>
    Private Sub MapArtPrazni()
        MapArtIma = False
        MapArtDok = Nothing
    End Sub

    ''' <summary>
    ''' Returns 0 whenever no map was built. Otherwise the article and map are delegated to the
    ''' shared ProvMinusJako routine of the same name.
    ''' </summary>
    Private Function MapArtNetoIzlez(ByVal wArt As String) As Decimal
        If Not MapArtIma Then
            Return 0
        End If
        Return ProvMinusJako.MapArtNetoIzlez(wArt, MapArtDok)
    End Function

#End Region

    ''' <summary>
    ''' True only when all three hold: wSifZa is not "2", the global ZabrMinusFors is "D", and the
    ''' document's PreduprNeg is "D" or "Z". For example, "1"/"D"/"Z" gives True, while wSifZa "2"
    ''' gives False whatever the other values are.
    ''' </summary>
    Private Function TrebaJakaKontrolaMinus(ByVal wSifOe As String, ByVal wSifZa As String) As Boolean
        Dim vrati As Boolean
        vrati = False
        If wSifZa <> "2" Then
            If TekParam.ZabrMinusFors = "D" Then
                If MojDokRabNal.PreduprNeg = "D" OrElse MojDokRabNal.PreduprNeg = "Z" Then
                    vrati = True
                End If
            End If
        End If
        Return vrati
    End Function

    ''' <summary>
    ''' Validates the quantity typed in txtKolic2 for wArt against the stock shown in lblTekSost2.
    ''' Returning True means the entry may proceed. The check is skipped (True) for VlIzl "V", a
    ''' negative document sign, PreduprNeg other than "D"/"Z", a zero quantity or an empty article.
    ''' </summary>
    Private Function ProvNegZal(ByVal wArt As String, ByVal OdIzlezOdRed As Boolean) As Boolean
        If MojDokRabNal.VlIzl = "V" OrElse MojDokRabNal.Znak < 0 Then
            'e vo redov i negativen zn za dok..otkako proverka bese na udar odkako presmetuvanja minus trgoec
            Return True
        End If
        If MojDokRabNal.PreduprNeg <> "D" AndAlso MojDokRabNal.PreduprNeg <> "Z" Then
            Return True
        End If
        Dim myKolic As Decimal
        myKolic = TxtVoDec(txtKolic2.Text)
        If myKolic = 0 OrElse wArt = "" Then
            'ne sakam provera za izlez ili start artikalprazen 
            Return True
        End If
        Dim ZnakDoKol As Integer = 1
        If MojDokRabNal.Znak < 0 Then
            ZnakDoKol = -1
        End If
        Dim myKolMinus, SostNaAr As Decimal

        ' The new quantity minus what the map already nets for the article must not exceed stock
        ' by more than 0.000001. For example, quantity 10, netted 4 and stock 5 give 6 > 5.000001,
        ' so it is rejected. With stock 6 the same entry passes, because 6 > 6.000001 is false. A
        ' result of zero or less is never checked against stock.
        myKolMinus = (ZnakDoKol * myKolic) - MapArtNetoIzlez(wArt)
        SostNaAr = TxtVoDec(lblTekSost2.Text)
        If myKolMinus > 0 Then
            If myKolMinus > SostNaAr + 0.000001 Then
                Beep()
                Msg.Kazi("nedovolna-zaliha")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs two independent stock checks and returns False as soon as either fails. The first is
    ''' the negative-stock check via ProvMinusDokr, under the same ZabrMinusFors/PreduprNeg
    ''' condition used above. The second is the WMS check via ProvMinusDokrWMS.
    ''' </summary>
    Protected Overrides Function DrugoProveriPredBrisenje() As Boolean
        Dim PomSt As Boolean = True
        If TekParam.ZabrMinusFors = "D" Then
            If MojDokRabNal.PreduprNeg = "D" OrElse MojDokRabNal.PreduprNeg = "Z" Then
                PomSt = ProvMinusDokr(MojDokRabNal, False, True, True)
                ' With PreduprNeg "D" a failed check is only a warning that the user may confirm
                ' and continue past. With "Z" there is no prompt and the failure stands.
                If Not PomSt AndAlso MojDokRabNal.PreduprNeg = "D" Then
                    If Msg.Norrelor("prodolzi", DaNe.Ne, True) Then
                        PomSt = True
                    End If
                End If
                If Not PomSt Then
                    Return False
                End If
            End If
        End If

        ' Runs when WHMNov10 is on and LotoviEvid is not "X", whatever the first check did. The
        ' second argument tells it whether the document is newly defined.
        If TekParam.WHMNov10 AndAlso MojDokRabNal.LotoviEvid <> "X" Then
            PomSt = ProvMinusDokrWMS(MojDokRabNal, _
                    MojDokRabNal.SostObj = SostDataObj.DefiniranNov, False, True)
            If Not PomSt Then
                Return False
            End If
        End If
        Return True
    End Function

#Region "Vaga"

    ''' <summary>
    ''' Only a positive weight replaces the quantity; zero or negative readings leave the field
    ''' untouched. "0.###" keeps up to three decimals, for example 2.0 becomes "2" and 1.2346
    ''' becomes "1.235".
    ''' </summary>
    Private Sub ProbajCitajOdVaga1()
        Dim wKol As Decimal
        wKol = MojaVaga.ZemiTezinaOdVagaPort1()
        If wKol > 0 Then
            txtKolic2.Text = wKol.ToString("0.###")
        End If
    End Sub

    ''' <summary>
    ''' Same as the port 1 reader but for the second scale port, writing into the same quantity
    ''' field.
    ''' </summary>
    Private Sub ProbajCitajOdVaga2()
        Dim wKol As Decimal
        wKol = MojaVaga.ZemiTezinaOdVagaPort2()
        If wKol > 0 Then
            txtKolic2.Text = wKol.ToString("0.###")
        End If
    End Sub

    ''' <summary>
    ''' Checking the scale option also turns on automatic label printing.
    ''' </summary>
    Private Sub chCitajVagaF5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chCitajVagaF5.CheckedChanged
        If chCitajVagaF5.Checked = True Then
            chAvtPecEtik.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Unchecking automatic label printing also clears chPecTezEtik.
    ''' </summary>
    Private Sub chAvtPecEtik_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chAvtPecEtik.CheckedChanged
        If Not chAvtPecEtik.Checked Then
            chPecTezEtik.Checked = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Needs a defined document. Asks sp_DajKolicArtZaPotrosok for a quantity by date, RabNalId and
    ''' shift, writes it to txtZaKolic, then recalculates via PresmPoSostav.
    ''' </summary>
    Private Sub cmdPrikKolic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikKolic.Click
        If MojDokRabNal.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("izberete_dokument")
            Exit Sub
        End If

        Dim PomObj As SqlClient.SqlDataReader
        Dim PomCommand As New SqlClient.SqlCommand
        Dim NovaKolic As Decimal
        Try
            With PomCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKolicArtZaPotrosok"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Datum_Dok", txtDatDok.Value))
                .Parameters.Add(New SqlParameter("@RabNalID", MojDokRabNal.RabNalId))
                ' A blank shift is sent as NULL rather than as an empty string.
                If txtSifSmena.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Smena", txtSifSmena.Text.Trim))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Smena", DBNull.Value))
                End If

                PomObj = .ExecuteReader
                With PomObj
                    ' Each row overwrites the value, so the first column of the last row wins.
                    ' With no rows NovaKolic stays 0.
                    While .Read
                        NovaKolic = ObjVoDec(PomObj(0))
                    End While
                    .Close()
                End With
                ' The "#" format rounds to a whole number and prints 0 as an empty string. For
                ' example, 12.6 shows as "13".
                txtZaKolic.Text = NovaKolic.ToString("#")
                PresmPoSostav()
            End With
        Catch ex As Exception
            ' The reader is closed here only if ExecuteReader got far enough to assign it.
            If Not PomObj Is Nothing Then
                PomObj.Close()
            End If
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub cmdPecRabNal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPecRabNal.Click
        ' Printing happens only when both the OE and the number fields are non-blank.
        If txtSifOETros.Text.Trim <> "" AndAlso txtBrRabNal.Text.Trim <> "" Then
            'PecRabNal(Proiz ili troskovni, OE, broj, red, nema meni, redni ili smetki, faktura ili smetka)
            IzvMater.PecRabNal("P", txtSifOETros.Text, txtBrRabNal.Text.Trim, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)
        End If

    End Sub

    ''' <summary>
    ''' Returns False when the SSCC in txtSSCC was already received as input on some document, or
    ''' would leave negative stock. This applies only when bTrosIliProiz is "P"; any other value
    ''' returns True without a query.
    ''' </summary>
    Private Function txtSSCC_Izlez() As Boolean
        'Sega nikogas od 13.04.2005 ne se prodava zaliha.
        'Pa provera kako vlez.
        Try
            If bTrosIliProiz = "P" Then
                Dim myCommand As New SqlClient.SqlCommand
                With myCommand
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PostoiSSCCVoMagStavrKakoVlezZaDok"

                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@SSCC_Oznaka", txtSSCC.Text))
                    ' A DokrID of 0 is sent as NULL.
                    .Parameters.Add(New SqlParameter("@DokrID", IIf(MojDokRabNal.DokrID = 0, DBNull.Value, MojDokRabNal.DokrID)))
                    .Parameters.Add(New SqlParameter("@KolicSost", SqlDbType.Decimal))
                    ' Scale 6 on the decimal outputs keeps fractional quantities from being cut to
                    ' whole numbers.
                    .Parameters.Item("@KolicSost").Scale = 6
                    .Parameters.Item("@KolicSost").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@KolicPreth", SqlDbType.Decimal))
                    .Parameters.Item("@KolicPreth").Scale = 6
                    .Parameters.Item("@KolicPreth").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@Sifra_OE", SqlDbType.SmallInt))
                    .Parameters.Item("@Sifra_OE").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", SqlDbType.SmallInt))
                    .Parameters.Item("@Sifra_Dok").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
                    .Parameters.Item("@Broj_Dok").Direction = ParameterDirection.Output

                    .ExecuteNonQuery()
                    Dim Sostojba As Decimal = ObjVoDec(.Parameters.Item("@KolicSost").Value)
                    Dim PrethKol As Decimal = ObjVoDec(.Parameters.Item("@KolicPreth").Value)
                    Dim SSCC_OE As Integer = ObjVoInt(.Parameters("@Sifra_OE").Value)
                    Dim SSCC_Dok As Integer = ObjVoInt(.Parameters("@Sifra_Dok").Value)
                    Dim SSCC_Broj As Integer = ObjVoInt(.Parameters("@Broj_Dok").Value)
                    ' A positive Broj_Dok means a receiving document exists. Its OE/type/number
                    ' are shown and the SSCC is refused.
                    If SSCC_Broj > 0 Then
                        Msg.Por("ima-priem-sscc", UnvFormat.OeDokBroj(CStr(SSCC_OE), CStr(SSCC_Dok), CStr(SSCC_Broj)))
                        Return False
                    End If
                    If MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
                        '----vo delova od vl/van
                        Dim KolBaza As Decimal
                        KolBaza = TxtVoDec(txtKolic2.Text)
                        ' For documents loaded from the database, the typed quantity minus current
                        ' stock plus the previous quantity must not go below zero. For example, 5
                        ' - 8 + 2 = -1 is refused and "-1" is shown.
                        If KolBaza - Sostojba + PrethKol < 0 Then
                            Msg.Por("ke-dobie-negzal", (KolBaza - Sostojba + PrethKol).ToString())
                            Return False
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

#Region "Prevzemi od narac"

    ''' <summary>
    ''' Only a new, not yet saved document may take over an order. Both loaded and undefined
    ''' documents are refused before the prompt. The OE and type prompts start from the stored
    ''' defaults.
    ''' </summary>
    Private Sub cmdPrezmOdNarac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrezmOdNarac.Click
        Dim wOe As String
        Dim wTip As String
        Dim wBr As String
        wOe = TekParam.ZemiStr("prof_prevz_oe")
        wTip = TekParam.ZemiStr("prof_prevz_dok")
        If MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        End If
        If MojDokRabNal.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("zapnovdok")
            Exit Sub
        End If
        Dim SoPotvrda As Boolean = False 'true ne sakam F1 kako Escape
        If Not Izbor.Opcii("prevz-dok", "OrgEd", wOe, "OrgEd", 3, _
                "tipdok", wTip, "TipNarac", 3, "prevz-dok-broj", wBr, 8 _
                ) Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If
        ' All three prompted values must convert to positive integers; zero or negative stops
        ' here.
        If TxtVoInt(wBr) <= 0 OrElse TxtVoInt(wOe) <= 0 OrElse _
                        TxtVoInt(wTip) <= 0 Then
            MsgBox("Neispraven broj na naracka")
            Exit Sub
        End If
        CistoPrevOdProfra(wOe, wTip, wBr)
    End Sub

    ''' <summary>
    ''' Loads the order and copies it into the document, recording it as the Real* reference and
    ''' taking over its customer. It then prices every copied line and redraws the line grid from
    ''' the document.
    ''' </summary>
    Private Sub CistoPrevOdProfra(ByVal OdOrgEd As String, ByVal OdTipNar As String, _
                    ByVal OdBrojDok As String)
        Dim Greska As Greski
        Dim BazNar As New BazaNaracki
        Dim BazKom As New BazaKomint
        ' If the order cannot be loaded, nothing in the document has been changed yet.
        If Not BazNar.Podigni(OdOrgEd, OdTipNar, OdBrojDok, PodigniOpcii.Postoecki, Greska) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok) & " ne postoi")
            Exit Sub
        End If

        MojDokRabNal.KopirajOdDrugNar( _
          BazNar, True, True, True, False, _
          False, False, False, True, True, _
          "", False, True, "", "")
        MojDokRabNal.RealOe = OdOrgEd
        MojDokRabNal.RealDok = OdTipNar
        MojDokRabNal.RealBroj = OdBrojDok
        MojDokRabNal.Sifra_Kup = BazNar.Sifra_Kup
        Dim OdSifMest As String
        OdSifMest = BazNar.Sifra_Kup
        If MojDokRabNal.Stavki Is Nothing Then
            Exit Sub
        End If

        Dim i As Integer
        Dim SoDanok As Boolean
        SoDanok = False
        If chkSoDanokTros.Checked Then : SoDanok = True : End If
        Dim MagSoDanok As Boolean
        MagSoDanok = False
        If chkMagSoDanokTros.Checked Then : MagSoDanok = True : End If

        Dim uBound As Integer
        If MojDokRabNal.Stavki Is Nothing Then
            uBound = -1
        Else
            uBound = MojDokRabNal.Stavki.GetUpperBound(0)
        End If
        With MojDokRabNal
            For i = 0 To uBound
                Dim myCena As Decimal
                'Prv pogolem prioritet od zadebnCenKats
                If TekParam.NNabMestoKatC = "D" OrElse TrosProsCena = "D" Then
                    If bTrosIliProiz = "T" Then
                        Dim PomCen As Decimal
                        Dim KomProsCen As String
                        Dim Pom_PPrc1 As Decimal
                        Dim Pom_CPrc1, Pom_KPrc2 As String
                        PomCen = 0
                        KomProsCen = Nothing
                        Pom_PPrc1 = 0
                        Pom_CPrc1 = Nothing
                        Pom_KPrc2 = Nothing
                        UnvMater.NajdiNabcKomercSoa(txtSifOETros.Text.Trim, .Stavki(i).STSifra_Art, SoDanok, _
                            PomCen, myCena, KomProsCen, Pom_PPrc1, Pom_CPrc1, Pom_KPrc2)
                        .Stavki(i).STDokCena = myCena
                        GoTo po1
                    End If
                End If
                Dim CeneSoDanok As String
                Dim Marza As Decimal
                Dim Pom_CPrc2, Pom_Tar, PomProsNab, Pom_CVal As String
                Pom_Tar = Nothing
                Pom_CPrc2 = Nothing
                PomProsNab = Nothing
                Pom_CVal = Nothing
                ' The second path takes a price, Marza and a "D"/"N" flag telling whether that
                ' price includes tax. Marza is used as a percentage when converting.
                UnvMater.NajdiCeniITar(txtSifOETros.Text.Trim, .Stavki(i).STSifra_Art, myCena, _
                    Pom_Tar, Marza, Pom_CPrc2, PomProsNab, CeneSoDanok, Pom_CVal, Nothing)

                'e ova do ovde da ne go napravam CenaTos_Dok_SoNiz
                'go napravam samo ova a drugoto ja napravi taa proc
                If SoDanok Then
                    If CeneSoDanok = "D" Then
                        .Stavki(i).STDokCena = myCena
                    Else
                        .Stavki(i).STDokCena = myCena * (1 + Marza / 100)
                    End If
                Else
                    If CeneSoDanok = "N" Then
                        .Stavki(i).STDokCena = myCena
                    Else
                        .Stavki(i).STDokCena = myCena / (1 + Marza / 100)
                    End If
                End If
' Both pricing paths meet here. The warehouse price equals the document price when both checkboxes
' agree. Otherwise it is converted by (1 + STPOsn), with STPOsn used as a fraction, not a
' percentage. For example, 118 with STPOsn 0.18 becomes 100.
po1:
                'e ova do ovde da ne go napravam CenaTos_Dok_SoNiz
                'go napravam samo ova a drugoto ja napravi taa proc
                If SoDanok = MagSoDanok Then
                    .Stavki(i).STMagCena = .Stavki(i).STDokCena
                Else
                    If SoDanok Then
                        .Stavki(i).STMagCena = .Stavki(i).STDokCena / (1 + .Stavki(i).STPOsn)
                    Else
                        If Not SoDanok Then
                            .Stavki(i).STMagCena = .Stavki(i).STDokCena * (1 + .Stavki(i).STPOsn)
                        End If
                    End If
                End If
            Next
        End With

        ' The grid is cleared and refilled between PocniCrtanje and ZavrsiCrtanjeBezFokus.
        lstStavki2.PocniCrtanje()
        lstStavki2.BrisiLista()

        For i = 0 To uBound
            Dim StaviVoRed() As String
            With MojDokRabNal
                ' Column positions must match the grid layout. Article code, name and unit come
                ' first, the quantity is at index 9, the document and warehouse prices are at 11
                ' and 12, and the rest are blank or "0".
                StaviVoRed = New String() _
                {.Stavki(i).STSifra_Art, _
                .Stavki(i).STImeArt, _
                .Stavki(i).STEdMera, _
                "", _
                "", _
                "", _
                "", _
                "", _
                "0", _
                ObjVoStr(.Stavki(i).STKolic), _
                "0", _
                ObjVoStr(.Stavki(i).STDokCena), _
                ObjVoStr(.Stavki(i).STMagCena), _
                "", "", "", "", "", "", "", _
                "", "", "", "", "", "", ""}
            End With
            lstStavki2.DodajRedica(StaviVoRed)
        Next
        ' After the copied lines an empty row is added, and focus goes to the article code field.
        lstStavki2.DodajRedica()

        lstStavki2.ZavrsiCrtanjeBezFokus()
        lstStavki2.PocniBezFokus()
        Me.ActiveControl = txtSifArt2
    End Sub

#End Region

    ''' <summary>
    ''' Applies the same already-received SSCC test as txtSSCC_Izlez, through a different procedure,
    ''' for the given code. It sends no document id and makes no quantity check. Again, only "P"
    ''' runs the query; other values return True.
    ''' </summary>
    Private Function ProveriSSCCVoDokrKakoVlez(ByVal wSSCC_Oznaka As String) As Boolean
        'Sega nikogas od 13.04.2005 ne se prodava zaliha.
        'Pa provera kako vlez.
        Try
            If bTrosIliProiz = "P" Then
                Dim myCommand As New SqlClient.SqlCommand
                With myCommand
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PostoiSSCCVoDokrKakoVlezZaDok"

                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@SSCC_Oznaka", wSSCC_Oznaka))
                    .Parameters.Add(New SqlParameter("@Sifra_OE", SqlDbType.SmallInt))
                    .Parameters.Item("@Sifra_OE").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", SqlDbType.SmallInt))
                    .Parameters.Item("@Sifra_Dok").Direction = ParameterDirection.Output
                    .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))
                    .Parameters.Item("@Broj_Dok").Direction = ParameterDirection.Output

                    .ExecuteNonQuery()
                    Dim SSCC_OE As Integer = ObjVoInt(.Parameters("@Sifra_OE").Value)
                    Dim SSCC_Dok As Integer = ObjVoInt(.Parameters("@Sifra_Dok").Value)
                    Dim SSCC_Broj As Integer = ObjVoInt(.Parameters("@Broj_Dok").Value)
                    If SSCC_Broj > 0 Then
                        Msg.Por("ima-priem-sscc", UnvFormat.OeDokBroj(CStr(SSCC_OE), CStr(SSCC_Dok), CStr(SSCC_Broj)))
                        Return False
                    End If
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Puts the stock for the OE, article and lot into wSostojba. It is reset to 0 first, so no
    ''' rows gives 0 with True. When several rows come back, the last row's Sostojba column is kept.
    ''' </summary>
    Private Function DajZalihaSoMagPelveLin(ByVal wSifra_Oe As String, ByVal wSifra_Art As String, ByVal wLotBr As String, ByRef wSostojba As Decimal) As Boolean
        Dim myDataReader As SqlDataReader
        Dim myCommand As New SqlClient.SqlCommand
        Try
            wSostojba = 0
            With myCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Sostojba_SoMag"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", wSifra_Oe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlParameter("@LotBr", wLotBr))

                myDataReader = .ExecuteReader
                With myDataReader
                    While .Read
                        wSostojba = ObjVoDec(myDataReader("Sostojba"))
                    End While
                    .Close()
                End With
            End With
        Catch ex As Exception
            If Not myDataReader Is Nothing AndAlso Not myDataReader.IsClosed Then
                myDataReader.Close()
            End If
            Return False
        End Try
        Return True
    End Function

End Class
