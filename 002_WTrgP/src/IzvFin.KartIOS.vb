' Builds and displays a financial report for one business partner: either an open-items statement
' (IOS) or a partner card, which may show how items were closed. The partner record is loaded
' first; it supplies the header text block PPom, the filter description LookInPodat and the
' address expression LookIn2. Boolean options are then mapped to the stored procedure names cBaza1
' and cBaza2 and to the report name ProcName. When any "from" date is set, the SqlCommand Smet
' first runs a preceding-turnover procedure to read opening balances through output parameters. It
' is then cleared and set up as the main report command. The command, the balances and the texts
' go to IzvPreglFin in a fixed order: PostTekRep, KarticaIOS, Prikazi, the per-account subreport
' for a plain card, Startuvaj, then Show.
Imports WTrgP.Konv

Partial Public Class IzvFin

    ''' <summary>
    ''' Every date argument is a string, and an empty string means that bound is not applied.
    ''' EkranPrinter "G" builds the detailed partner header, and both "E" and "G" open the report
    ''' window at the end. DaliIos picks an IOS or a card, and KakoZatv picks the closing variant of
    ''' the card.
    ''' </summary>
    Public Shared Sub KartIOS(ByVal EkranPrinter As String, ByVal SifKomint As String, ByVal SifOrgEd As String, ByVal Konto As String, ByVal DaliIos As DaNe, ByVal KupDob As KupuvacDobavuvac, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal KakoZatv As DaNe, ByVal GSifOrgEd As String, ByVal PokojDat As Podreduvanje, ByVal PoKonta As DaNe, ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal Prored As DaNe, ByVal ImeParBaza As String, ByVal PoFaktUpl As String, ByVal Pat As String, ByVal TipNal As String, ByVal Divizija As String, ByVal KoiPat As String, ByVal PoDivizii As DaNe, ByVal GrpPo As GrupirajPo, ByVal PrikPrebPrethProm As DaNe, ByVal IosNaDatum As String)
        Dim LookInPodat As String
        Dim Smet As New SqlClient.SqlCommand
        Dim Dolzi As Decimal
        Dim Pobaruva As Decimal
        Dim DolziNeg As Decimal
        Dim PobaruvaNeg As Decimal
        Dim PlatenoDolzi As Decimal
        Dim PlatenoPobar As Decimal
        Dim LookIn2 As String
        Dim Vnatreweb As IzvPreglFin

        Dim PPom2 As String
        Dim KontoVoLookIn As String
        Dim SifZa As String
        ' When the KartKomint_PrikGot parameter is "D", the SoDokOdDokr variants are used for the
        ' main, preceding-turnover and per-account procedures. The two-database and division
        ' choices still take priority over it.
        Dim IfcKupPot As String = TekParam.ZemiStr("KartKomint_PrikGot")
        Dim KoiFriFri As String
        Dim ProcName As String
        Dim Naslov As String
        ' cBaza1 is the procedure that Smet runs. cBaza2 is passed to the IzvPreglFin constructor,
        ' and it only changes from sp_KartIOS_Komint for a card that shows closing.
        Dim cBaza1 As String = "sp_KartIOS_Komint"
        If IfcKupPot = "D" Then cBaza1 = "sp_KartIOS_Komint_SoDokOdDokr"
        Dim cBaza2 As String = "sp_KartIOS_Komint"

        LookInPodat = ""

        Dim PPom As String = ""
        Dim Komint As New BazaKomint
        Dim DaliKontaLookIn As String = "N"
        ' This parameter value is not read here. It is forwarded unchanged to KarticaIOS.
        Dim ImeEdKupD As String = TekParam.ZemiStr("KartKomint_PrikDat")
        Dim PokojDatum As String = "N"
        Dim Greska As Greski

        LookIn2 = ""
        PPom2 = ""
        KontoVoLookIn = ""
        ' "X" is the default grouping flag and becomes "D" for grouping by divisions. It is only
        ' used through GrpBy, for a plain card.
        Dim PoPogOrg As String = "X"
        Dim LookDatumPrethKomm As String = "N"
        ' "K" always prints the partner's own Ziro/Banka fields. Any other value prints the first
        ' entry of KBankiSite when that array has elements, and falls back to Ziro/Banka
        ' otherwise.
        Dim BankiSite As String = TekParam.ZemiStr("KomBanki_KartIOS")

        Dim TekBazaIfc As New IzvIfcKom
        ' After this normalisation, every later check compares against "". Non-empty values are
        ' parsed with Convert.ToDateTime, so they must be parseable as dates in the current
        ' culture or the call throws.
        DatDokOd = Konv.ObjVoStr(DatDokOd)
        DatDokDo = Konv.ObjVoStr(DatDokDo)
        DatNalOd = Konv.ObjVoStr(DatNalOd)
        DatNalDo = Konv.ObjVoStr(DatNalDo)
        DatDospOd = Konv.ObjVoStr(DatDospOd)
        DatDospDo = Konv.ObjVoStr(DatDospDo)

        ' A missing partner code ends the call with a message before any lookup or database work.
        If SifKomint = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If
        ' PokojDatum is assigned to Vnatreweb.Prored before the report is built.
        If Prored = DaNe.Da Then
            PokojDatum = "D"
        End If
        If GrpPo = GrupirajPo.PoDivizii Then
            PoPogOrg = "D"
        End If
        ' "P" goes to Prikazi; the default "N" is passed when previous turnover is not requested.
        If PrikPrebPrethProm = DaNe.Da Then
            LookDatumPrethKomm = "P"
        End If

        With Komint
            ' If the partner cannot be loaded, a message is shown and nothing is queried or
            ' displayed.
            Dim Erm As Boolean = Komint.Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, Greska)
            If Not Erm Then Msg.Por("NepozKomint") : Exit Sub
            ' Only in "G" mode does PPom start with partner details and labelled date ranges, and
            ' only then is LookInPodat filled. In every other mode PPom holds only the lines added
            ' after the partner block, and LookInPodat stays empty.
            If EkranPrinter = "G" Then
                PPom = Replace(Trim(.Sifra_Kup & " " & .ImeKup), "'", "") & vbNewLine
                PPom = PPom & Replace(Trim(.Adresa.Trim & " " & .Posta.Trim & "  " & .SMesto.Trim), "'", "") & vbNewLine
                PPom = PPom & Replace(modPrv.resOpisi.GetStrRob("fa-tel") & .Telefon.Trim & " " & modPrv.resOpisi.GetStrRob("p-fax") & .Fax.Trim, "'", "") & vbNewLine
                If BankiSite = "K" Then
                    PPom = PPom & Replace(modPrv.resOpisi.GetStrRob("fa-ska_br") & .Ziro.Trim & "  " & .Banka.Trim, "'", "") & vbNewLine
                Else
                    ' The check on UBound keeps index 0 from being read on an empty array. A
                    ' Nothing array fails the first test and short-circuits through AndAlso.
                    If Not .KBankiSite Is Nothing AndAlso UBound(.KBankiSite) >= 0 Then
                        PPom = PPom & Replace(modPrv.resOpisi.GetStrRob("fa-ska_br") & .KBankiSite(0).Smetka.Trim & "  " & .KBankiSite(0).ImeBanka.Trim, "'", "") & vbNewLine
                    Else
                        PPom = PPom & Replace(modPrv.resOpisi.GetStrRob("fa-ska_br") & .Ziro.Trim & "  " & .Banka.Trim, "'", "") & vbNewLine
                    End If
                End If
                If TekParam.Drzava = "SR" Then
                    PPom = PPom & Replace("PIB:" & .Danocen.Trim, "'", "") & vbNewLine
                Else
                    PPom = PPom & Replace(modPrv.resOpisi.GetStrRob("p-EDB") & .Danocen.Trim, "'", "") & vbNewLine
                End If
                ' There are three shapes of range. With both bounds set the line is label, from
                ' date, "p-do", to date. With only the "from" bound set, the "p-do" label is
                ' followed directly by the newline. With only the "to" bound set, the two labels
                ' stand side by side before the date.
                If DatDokOd <> "" Or DatDokDo <> "" Then
                    If DatDokOd <> "" And DatDokDo <> "" Then
                        PPom = PPom & modPrv.resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & modPrv.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbNewLine
                    ElseIf DatDokOd <> "" Then
                        PPom = PPom & modPrv.resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & modPrv.resOpisi.GetStrRob("p-do") & vbNewLine
                    ElseIf DatDokDo <> "" Then
                        PPom = PPom & modPrv.resOpisi.GetStrRob("p-dok_od") & modPrv.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbNewLine
                    End If
                End If
                ' Unlike the document-date line, none of these posting-date lines ends with a
                ' newline. Any text appended to PPom later continues on the same line.
                If DatNalOd <> "" Or DatNalDo <> "" Then
                    If DatNalOd <> "" And DatNalDo <> "" Then
                        PPom = PPom & modPrv.resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & modPrv.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo)
                    ElseIf DatNalOd <> "" Then
                        PPom = PPom & modPrv.resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & modPrv.resOpisi.GetStrRob("p-do")
                    ElseIf DatNalDo <> "" Then
                        PPom = PPom & modPrv.resOpisi.GetStrRob("p-nal_od") & modPrv.resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo)
                    End If
                End If
                'pravam LookIn za elementi od pechatenje
                If SifOrgEd <> "" Then
                    Dim ImeOrgEd As New BazaOrgEd
                    With ImeOrgEd
                        Erm = .Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska)
                        If Erm Then
                            LookInPodat = SifOrgEd & " " & .ImeOE & vbCrLf
                        End If
                    End With
                ElseIf GSifOrgEd <> "" Then
                    Dim oBazaGrOrg As New BazaGrOrg()
                    With oBazaGrOrg
                        Erm = .Podigni(GSifOrgEd, PodigniOpcii.Postoecki, Greska)
                        If Erm Then LookInPodat = GSifOrgEd & " " & .ImeGrOrg & vbCrLf
                    End With
                End If
                ' KontoVoLookIn is set to "D" as soon as an account is given, even when the
                ' account lookup fails. Outside "G" mode it stays empty.
                If Konto <> "" Then
                    KontoVoLookIn = "D"
                    Dim ImeKonto As New BazaAnal
                    With ImeKonto
                        Erm = .Podigni(Konto, PodigniOpcii.Postoecki, Greska)
                        If Erm Then LookInPodat = LookInPodat & Konto & " " & .ImeAnal & vbCrLf
                    End With
                End If
                ' A single salesman takes precedence over a salesman group. The text added has no
                ' trailing line break, so the division description below starts with vbCrLf.
                If Pat <> "" Then
                    Dim ImePat As New BazaPatnici
                    With ImePat
                        Erm = .Podigni(Pat, PodigniOpcii.Postoecki, Greska)
                        If Erm Then LookInPodat = LookInPodat & Pat & " " & .Ime
                    End With
                ElseIf KoiPat <> "" Then
                    Dim kojapat As New BazaGrPat
                    With kojapat
                        Erm = .Podigni(KoiPat, PodigniOpcii.Postoecki, Greska)
                        If Erm Then LookInPodat = LookInPodat & KoiPat & " " & .ImeGrPat
                    End With
                End If
                If Divizija <> "" Then
                    Dim Div As New BazaDivizii
                    With Div
                        Erm = .Podigni(Divizija, PodigniOpcii.Postoecki, Greska)
                        If Erm Then LookInPodat = LookInPodat & vbCrLf & Divizija & " " & .Ime
                    End With
                End If
            End If
            ' LookIn2 is built in every mode as an expression of single-quoted literals joined
            ' with +Chr(13)+. For example, code 001 and name ABC give '001 ABC'+Chr(13)+. Each
            ' part has its apostrophes removed so the quoting stays intact.
            PPom2 = Trim(.Sifra_Kup & " " & .ImeKup)
            LookIn2 = "'" & Replace(PPom2, "'", "") & "'+Chr(13)+"
            ' When DaliAvic is "D", the partner's second name is added as an extra line after the
            ' first.
            If TekParam.DaliAvic = "D" Then
                PPom2 = Trim(.ImeKup2)
                LookIn2 = LookIn2 & "'" & Replace(PPom2, "'", "") & "'+Chr(13)+"
            End If
            PPom2 = Replace(Trim(.Adresa.Trim & " " & .Posta.Trim & "  " & .SMesto.Trim), "'", "")
            LookIn2 = LookIn2 & "'" & PPom2 & "'+Chr(13)+"

            PPom2 = Replace(modPrv.resOpisi.GetStrRob("fa-tel") & .Telefon.Trim & " " & modPrv.resOpisi.GetStrRob("p-fax") & .Fax.Trim, "'", "")
            LookIn2 = LookIn2 & "'" & PPom2 & "'+Chr(13)+"

            If BankiSite = "K" Then
                PPom2 = Replace(modPrv.resOpisi.GetStrRob("fa-ska_br") & .Ziro.Trim & "  " & .Banka.Trim, "'", "")
            Else
                If Not .KBankiSite Is Nothing AndAlso UBound(.KBankiSite) >= 0 Then
                    PPom2 = Replace(modPrv.resOpisi.GetStrRob("fa-ska_br") & .KBankiSite(0).Smetka.Trim & "  " & .KBankiSite(0).ImeBanka.Trim, "'", "")
                Else
                    PPom2 = Replace(modPrv.resOpisi.GetStrRob("fa-ska_br") & .Ziro.Trim & "  " & .Banka.Trim, "'", "")
                End If
            End If
            LookIn2 = LookIn2 & "'" & PPom2 & "'+Chr(13)+"

            If TekParam.Drzava = "SR" Then
                PPom2 = Replace("PIB:" & .Danocen.Trim, "'", "")
            Else
                PPom2 = Replace(modPrv.resOpisi.GetStrRob("p-EDB") & .Danocen.Trim, "'", "")
            End If
            ' The last part has no trailing +Chr(13)+, so the expression ends on a closing quote.
            LookIn2 = LookIn2 & "'" & PPom2 & "'"
        End With
        ' An IOS uses KoiFri "N" and a card uses KoiFri "S". The same value is sent to every
        ' procedure called below.
        If DaliIos = DaNe.Da Then
            'Ios Komint
            KoiFriFri = "N"
            ProcName = "crPrIOSKom"
            ' For an IOS, a partner database name replaces cBaza1 with the two-database procedure.
            ' This overrides the KartKomint_PrikGot choice made above.
            If Not ImeParBaza.Trim = "" Then
                cBaza1 = "sp_KartIOS_Komint_DveBazi"
            End If
            If KupDob = KupuvacDobavuvac.Kupuvac Then
                Naslov = UCase(resOpisi.GetStrRob("rt-ioskup"))
            Else
                Naslov = UCase(resOpisi.GetStrRob("rt-iosdob"))
            End If
        Else
            KoiFriFri = "S"
            'Komint Kartica
            If KakoZatv = DaNe.Ne Then
                ProcName = "crPrKartKom"
                If Not ImeParBaza.Trim = "" Then
                    cBaza1 = "sp_KartIOS_Komint_DveBazi"
                End If
            Else
                ' A card that shows closing uses sp_KartZatv_Komint for both procedure names,
                ' whatever the database or parameter settings. An IOS never reaches this branch,
                ' even when KakoZatv is Da.
                ProcName = "crPrKartKomZatv"
                cBaza1 = "sp_KartZatv_Komint"
                cBaza2 = "sp_KartZatv_Komint"
            End If
            If KupDob = KupuvacDobavuvac.Kupuvac Then
                Naslov = UCase(resOpisi.GetStrRob("rt-kartkup"))
            Else
                Naslov = UCase(resOpisi.GetStrRob("rt-kartdob"))
            End If
            ' This is assigned last, so for a card without closing it overrides the two-database and
            ' IfcKupPot choices of cBaza1. cBaza2 is not changed here.
            If PoDivizii = DaNe.Da AndAlso KakoZatv = DaNe.Ne Then cBaza1 = "sp_KartIOS_Komint_Divizii"
        End If

        ' The document type code and its name are added to the title as a second line. This only
        ' happens when the lookup finds that type.
        If TipNal <> "" Then
            Dim NazivNal As New BazaTipNal
            With NazivNal
                Dim Ex = .Podigni(TipNal, PodigniOpcii.Postoecki, Greska)
                If Ex Then Naslov = Naslov & vbNewLine & TipNal & " " & .ImeNal
            End With
        End If
        ' These plain-text range lines are appended in every mode. In "G" mode, PPom therefore
        ' carries the document range twice, once with resource labels and once in this form.
        If DatDokOd <> "" Or DatDokDo <> "" Then
            If DatDokOd <> "" And DatDokDo <> "" Then
                PPom = PPom & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbNewLine
            ElseIf DatDokOd <> "" Then
                PPom = PPom & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " i natamu" & vbNewLine
            ElseIf DatDokDo <> "" Then
                PPom = PPom & "dokumenti do " & Konv.DateTimeVoDat(DatDokDo) & vbNewLine
            End If
        End If
        ' The sort-order line is only added when DaliAvic is "D". A PokojDat value other than the
        ' three listed adds nothing.
        If TekParam.DaliAvic = "D" Then
            If PokojDat = Podreduvanje.PoDatDok Then
                PPom &= "podr.po dat.dok." & vbNewLine
            ElseIf PokojDat = Podreduvanje.PoDatum Then
                PPom &= "podr.po dat.dosp." & vbNewLine
            ElseIf PokojDat = Podreduvanje.PoDatNal Then
                PPom &= "podr.po dat.nal." & vbNewLine
            End If
        End If
        ' A buyer gets "1" and anything else gets "2", so @Sifra_Za is always sent as a value
        ' below.
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            SifZa = "1"
        Else
            SifZa = "2"
        End If
        If PoKonta = DaNe.Da Then DaliKontaLookIn = "D"
        ' Opening balances are only read when at least one "from" bound is set. Otherwise Dolzi,
        ' Pobaruva and the other totals keep the Decimal default of 0 and are passed to the report
        ' as zero.
        If DatDokOd <> "" Or DatNalOd <> "" Or DatDospOd <> "" Then
            'Preth promet
            With Smet
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                ' The priority is two databases, then divisions, then KartKomint_PrikGot, then the
                ' plain procedure. The per-account subreport below uses the same order. Only the
                ' two-database variant receives @Baza2.
                If ImeParBaza.Trim <> "" Then
                    .CommandText = "sp_Komint_PrethPromet_DveBazi"
                    .Parameters.Add(New SqlClient.SqlParameter("@Baza2", ImeParBaza))

                ElseIf PoDivizii = DaNe.Da Then
                    .CommandText = "sp_Komint_PrethPromet_Divizii"
                ElseIf IfcKupPot = "D" Then
                    .CommandText = "sp_Komint_PrethPromet_SoDokOdDokr"
                Else
                    .CommandText = "sp_Komint_PrethPromet"
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifZa))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", KoiFriFri))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKomint))
                ' Each window runs open-ended up to the day before the matching "from" bound. For
                ' example, a document "from" date on the 10th gives @Datum_Dok_Do on the 9th, so
                ' the totals cover everything before the report period.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
                If DatNalOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
                If DatDokOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", DBNull.Value))

                If DatDospOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDospOd))))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DBNull.Value))
                End If
                If Konto <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
                End If
                If SifOrgEd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SifOrgEd))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                End If
                If GSifOrgEd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
                End If
                If Pat <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
                End If
                If KoiPat <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", DBNull.Value))
                End If
                ' Document type and division are only sent to the single-database procedures.
                ' ObjVoInt converts the codes to integers.
                If ImeParBaza.Trim = "" Then
                    If TipNal <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", ObjVoInt(TipNal)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
                    End If
                    If Divizija <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", ObjVoInt(Divizija)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
                    End If
                End If
                ' The six balances are decimal output parameters with scale 2, initialised to 0.
                ' The procedure fills them when ExecuteNonQuery runs.
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", SqlDbType.Decimal))
                .Parameters.Item("@Dolzi").Value = 0
                .Parameters.Item("@Dolzi").Scale = 2
                .Parameters.Item("@Dolzi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", SqlDbType.Decimal))
                .Parameters.Item("@Pobaruva").Value = 0
                .Parameters.Item("@Pobaruva").Scale = 2
                .Parameters.Item("@Pobaruva").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Plateno_Dolzi", SqlDbType.Decimal))
                .Parameters.Item("@Plateno_Dolzi").Value = 0
                .Parameters.Item("@Plateno_Dolzi").Scale = 2
                .Parameters.Item("@Plateno_Dolzi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Plateno_Pobar", SqlDbType.Decimal))
                .Parameters.Item("@Plateno_Pobar").Value = 0
                .Parameters.Item("@Plateno_Pobar").Scale = 2
                .Parameters.Item("@Plateno_Pobar").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@DolziNeg", SqlDbType.Decimal))
                .Parameters.Item("@DolziNeg").Value = 0
                .Parameters.Item("@DolziNeg").Scale = 2
                .Parameters.Item("@DolziNeg").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@PobaruvaNeg", SqlDbType.Decimal))
                .Parameters.Item("@PobaruvaNeg").Value = 0
                .Parameters.Item("@PobaruvaNeg").Scale = 2
                .Parameters.Item("@PobaruvaNeg").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' Convert.ToDecimal throws on DBNull, so each output has to come back as a number.
                Dolzi = Convert.ToDecimal(.Parameters.Item("@Dolzi").Value)
                Pobaruva = Convert.ToDecimal(.Parameters.Item("@Pobaruva").Value)
                PobaruvaNeg = Convert.ToDecimal(.Parameters.Item("@PobaruvaNeg").Value)
                DolziNeg = Convert.ToDecimal(.Parameters.Item("@DolziNeg").Value)
                ' The paid amounts are only read for an IOS. For a card they stay 0, and they are
                ' later subtracted only in the IOS start call.
                If DaliIos = DaNe.Da Then
                    PlatenoDolzi = Convert.ToDecimal(.Parameters.Item("@Plateno_Dolzi").Value)
                    PlatenoPobar = Convert.ToDecimal(.Parameters.Item("@Plateno_Pobar").Value)
                End If
            End With
        End If
        ' The same command object is reused. Parameters.Clear removes every preceding-turnover
        ' parameter before the main procedure's parameters are added.
        With Smet
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            ' cBaza1 was fixed above. For a plain card with PoDivizii set, it is the divisions
            ' procedure.
            .CommandText = cBaza1
            If Not ImeParBaza.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Baza2", ImeParBaza))
            End If
            If SifZa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifZa))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", KoiFriFri))
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If DatDospOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
            End If
            If DatDospDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The unit code is sent here as an Int32, so a non-numeric SifOrgEd throws. The
                ' preceding-turnover call sent the same code as a string.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            ' The procedures take different parameters. A report without closing gets @Koi_OE and,
            ' for a single database, the type and division codes. A closing card gets @KojaStrana
            ' instead. An IOS with KakoZatv Da gets neither set.
            If KakoZatv = DaNe.Ne Then
                If GSifOrgEd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
                End If
                If ImeParBaza.Trim = "" Then
                    If TipNal <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", ObjVoInt(TipNal)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
                    End If
                    If Divizija <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", ObjVoInt(Divizija)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
                    End If
                End If
            ElseIf DaliIos = DaNe.Ne Then
                If PoFaktUpl <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KojaStrana", PoFaktUpl))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KojaStrana", DBNull.Value))
                End If
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If
            If Pat <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            End If
            If KoiPat <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", DBNull.Value))
            End If

            ' @RetroIos is only added when requested. In any other case the procedure gets no
            ' value for it.
            If IosNaDatum = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@RetroIos", "D"))
            End If
        End With
        ' The report receives the report name, cBaza2, the title, the header PPom and the filter
        ' text LookInPodat. Smet is attached next, in unexecuted form.
        Vnatreweb = New IzvPreglFin(ProcName, cBaza2, Naslov, PPom, LookInPodat)

        Vnatreweb.Text = Naslov
        Vnatreweb.OutPutNa = EkranPrinter
        Vnatreweb.Prored = PokojDatum
        ' The fully configured command is handed over here. This file never executes it directly.
        Vnatreweb.PostTekRep(Smet)
        ' The opening balances go to the report even when they are zero because no "from" bound
        ' was given.
        Vnatreweb.KarticaIOS(Dolzi, Pobaruva, PlatenoDolzi, PlatenoPobar, DolziNeg, PobaruvaNeg, PokojDat, KakoZatv, DaliKontaLookIn, ImeEdKupD, LookIn2, KontoVoLookIn)
        Vnatreweb.Prikazi(LookDatumPrethKomm)
        ' Only a plain card, neither IOS nor closing, gets grouping and the per-account turnover
        ' subreport.
        If DaliIos = DaNe.Ne AndAlso KakoZatv = DaNe.Ne Then
            Vnatreweb.GrpBy(PoPogOrg)
            Dim Prom As New SqlClient.SqlCommand
            With Prom
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()

                ' The procedure is chosen in the same priority order as the preceding-turnover
                ' call, so a card with opening balances and per-account turnover read from the
                ' same source.
                If Not ImeParBaza.Trim = "" Then
                    .CommandText = "sp_Komint_PrometPoKta_DveBazi"
                    .Parameters.Add(New SqlClient.SqlParameter("@Baza2", ImeParBaza))
                ElseIf PoDivizii = DaNe.Da Then
                    .CommandText = "sp_Komint_PrometPoKta_Divizii"
                ElseIf IfcKupPot = "D" Then
                    .CommandText = "sp_Komint_PrometPoKta_SoDokOdDokr"
                Else
                    .CommandText = "sp_Komint_PrometPoKta"
                End If
                If SifZa = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", SifZa))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKomint))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", KoiFriFri))
                If DatDokOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
                End If

                If DatDokDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
                End If

                If DatNalOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
                End If
                If DatNalDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
                End If
                If DatDospOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
                End If
                If DatDospDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
                End If

                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    ' The Int32 conversion matches the main command, so a non-numeric unit code
                    ' fails here as well.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
                End If

                If GSifOrgEd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
                End If
                If Konto = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
                End If

                If Pat <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
                End If
                If KoiPat <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", DBNull.Value))
                End If
                If ImeParBaza.Trim = "" Then
                    If TipNal <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", ObjVoInt(TipNal)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
                    End If
                    If Divizija <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", ObjVoInt(Divizija)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
                    End If
                End If
            End With
            ' The subreport is registered under the plain procedure name, whichever variant was
            ' put in CommandText.
            Vnatreweb.PostSubReport(Prom, "sp_Komint_PrometPoKta")
        End If

        If DaliIos = DaNe.Da Then
            ' An IOS starts with net balances: for example, Dolzi 1000 and PlatenoDolzi 400 give
            ' DolziIos 600. A card passes the raw opening balances under different names.
            Vnatreweb.Startuvaj(New Object() {"DolziIos", Dolzi - PlatenoDolzi, "PobaruvaIos", Pobaruva - PlatenoPobar}, "ios")
        Else
            Vnatreweb.Startuvaj(New Object() {"Dolzi", Dolzi, "Pobaruva", Pobaruva})
        End If
        ' Only "E" and "G" open the report window. Any other EkranPrinter value stops after
        ' Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Vnatreweb.Show()

    End Sub

End Class
