''' <summary>
''' Clears the journal assignment from posted documents for one unit, document code and number
''' range, and undoes their journal links in the database. The form collects the keys, limits the
''' range size and calls the shared OtvKniz. OtvKniz handles each number in turn. For each one,
''' ProveriDok first loads the document or its accrual summary and rejects it when its journal is
''' booked or taken. OtvKniz then gathers the financial document and FAvtVrski link rows, builds
''' UPDATE statements that null Broj_nal and related fields, and runs them in one transaction per
''' number before deleting empty GStav lines; all outcomes are appended to the passed message box.
''' </summary>
Public Class ObrOtvKniz

    Public Sub New(ByVal AktMoznost As String)
        ' The base constructor receives an empty first argument and the current option; the
        ' designer controls are created only after it returns.
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Always reports to the base form that this screen has no additional options.
    ''' </summary>
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' Form setup uses the resource key meni-otvkniz, the height from TocnaVisina (480), the
        ' numeric font at size 9 and the value 880.
        OpstiPodatociForma("meni-otvkniz", TocnaVisina, _
                            TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' Fields go into pnlLev in this order: unit with its name label, document code with its
        ' name, the From/To number pair, the receiving unit and a wide info field.
        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        ' txtBrDokDo sits to the right of the From box and reuses lblBrDokOd, so one caption
        ' serves both ends of the range.
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        DodPoleOpisMe("p-org_ed_prim", 3, lblOrgEdPr, txtOrgEdPr, _
                                lblImeOrgEdPr, 10)
        ' lblDodInfTX is not typed into; StaviDodInf fills it with the looked-up document details.
        DodPoleMe("prazen", 25, lblDodInf, lblDodInfTX)
        NadoluTekMe(2)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Appends the resource words for od and do, joined by " - ", so the shared caption names
        ' both range boxes.
        lblBrDokOd.Text = lblBrDokOd.Text & " " & ResTek.GetStrRob("od") & _
                                    " - " & ResTek.GetStrRob("do")
        TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        ' Moving the message box down 20 while cutting its height by 20 keeps its bottom edge in
        ' place.
        TekstPoraki.Top = TekstPoraki.Top + 20
        TekstPoraki.Height = TekstPoraki.Height - 20
        ' The info label grows by twice its caption's height so the longer lookup text from
        ' StaviDodInf fits.
        lblDodInfTX.Height = lblDodInfTX.Height + (lblDodInf.Height * 2)
        ' Entry starts at the unit code, the first key StaviDodInf needs.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed form height, passed to OpstiPodatociForma during layout.
        Return 480
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' An empty To number means a single document, so a From of 12 with a blank To becomes 12
        ' to 12 before any check.
        If txtBrDokDo.Text = "" Then txtBrDokDo.Text = txtBrDokOd.Text
        ' Unit, document code and From are required here; the receiving unit stays optional and is
        ' demanded later by ProveriDok only for Sifra_Za 3 documents.
        If txtOrgEd.Text = "" Or txtSifDok.Text = "" Or _
                    txtBrDokOd.Text = "" Then
            TekstPoraki.Text = ResTek.GetStrRob("vnesidok")
            Exit Sub
        End If
        ' Stops before any database work when the range is wider than the allowed count.
        If Not ProvTipDok() Then Exit Sub
        ' Clears old messages so the lines OtvKniz appends start fresh.
        TekstPoraki.Text = ""
        Dim br1, br2 As Integer
        br1 = Konv.TxtVoInt(txtBrDokOd.Text)
        br2 = Konv.TxtVoInt(txtBrDokDo.Text)
        ' Empty ImaDodatna makes Sifra_Za 3 documents use the D row, True asks for the linked
        ' financial document to be deleted, and the literal 0 means the ByRef TekAnID result is
        ' not kept.
        OtvKniz(txtOrgEd.Text, txtSifDok.Text, br1, br2, _
                txtOrgEdPr.Text, "", TekstPoraki, True, 0)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Puts focus back on the unit code field.
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Handles each number from BrDokOd to BrDokDo and returns VnesLog of the last number only; for
    ''' 5 to 7 where 5 fails and 7 succeeds, the result is True. It returns False at once, skipping
    ''' later numbers and the closing message, when a receiver P row is missing or the financial
    ''' document delete fails. TekAnID gets the financial document's AnID only when BrisiAnFin is
    ''' False.
    ''' </summary>
    Public Shared Function OtvKniz(ByVal Sifra_OE As String, _
                ByVal Sifra_Dok As String, _
                ByVal BrDokOd As Integer, _
                ByVal BrDokDo As Integer, _
                ByVal Sifra_Prim As String, _
                ByVal ImaDodatna As String, _
                ByVal txtZaPoraki As OpstTextBox, _
                ByVal BrisiAnFin As Boolean, _
                ByRef TekAnID As Integer) As Boolean

        Dim VnesLog As Boolean = True
        Dim qrUpd As System.Data.SqlClient.SqlCommand
        Dim DB As System.Data.SqlClient.SqlDataReader
        Dim BrDok As Integer
        Dim Inser As String
        Dim InserPrim As String
        Dim Inser2 As String
        Dim GStID() As Integer
        Dim DolziNal() As Decimal
        Dim PobaruvaNal() As Decimal
        Dim Dev_DolziNal() As Decimal
        Dim Dev_PobaruvaNal() As Decimal
        Dim DaliAF() As String
        Dim DokrlID() As Integer
        Dim DokrzbID() As Integer
        Dim ListaDokrID() As Integer
        Dim DokV() As String
        Dim TekAnID2 As Integer
        Dim BrStav As Integer
        Dim TekSifUsl As Integer
        Dim TipSif As Integer
        Dim MaxTekBroj As Integer
        Dim BrDev As Integer
        Dim Sostojba As Integer
        Dim DokrZbIDTek As Integer
        Dim IdentBr As String
        Dim BazaDokr1 As New BazaDokr
        Dim Dokrl As BazaDokr
        Dim BazaDokr2 As BazaDokr
        Dim BrojNalFin As New BazaFinDok
        Dim IzlOF As New BazaFinDok
        Dim TekTD As BazaTipDok
        Dim GreskCod As Greski
        Dim DaliFinDok As Boolean
        Dim DaliFinDok2 As Boolean
        Dim ImaNal As Boolean
        Dim AzurirajGst As Boolean
        Dim AzStavFAvtKont As Boolean
        Dim AzGstFi As String
        Dim Strana As String
        Dim UslVklDok As String
        Dim SelDokr As String
        Dim Transakcija As System.Data.SqlClient.SqlTransaction
        Dim Dok_V As String = ""
        Dim Dok_GrDok As String = ""
        Dim Dok_DaliAccru As String = "N"
        Dim Dok_KoiP As String = ""
        Dim Dok_VlIz As String = ""
        Dim Dok_Dev As String = ""
        Dim Dok_AnaK As String = ""
        DaliFinDok = False
        DaliFinDok2 = False
        ImaNal = False
        AzurirajGst = False
        ' Parameter daliavtkont set to D switches on the FAvtVrski link collection and the
        ' sp_UpdGStavOtvKniz calls.
        AzStavFAvtKont = (TekParam.ZemiStr("daliavtkont") = "D")
        ' When AzFinDokOEOdPat is D, the financial document is looked up under the document's
        ' Sifra_Pat unit instead of Sifra_OE.
        AzGstFi = TekParam.ZemiStr("AzFinDokOEOdPat")
        TekAnID2 = 0
        TekSifUsl = -1
        TipSif = -1
        MaxTekBroj = 20
        ' BrDev is the current upper bound of ListaDokrID; it starts at 1 (two slots) and carries
        ' over from one number to the next.
        BrDev = 1
        ReDim ListaDokrID(BrDev)
        UslVklDok = ""
        qrUpd = New System.Data.SqlClient.SqlCommand
        TekTD = New BazaTipDok
        With TekTD
            ' Document-type settings are read once for the whole range; if the type is not found,
            ' the Dok_ values keep their defaults and none of the tests for a specific value
            ' match.
            If .Podigni(Sifra_Dok, PodigniOpcii.Postoecki, GreskCod) Then
                ' Dok_V is only a starting value: ProveriDok overwrites it through ByRef with each
                ' loaded row's Sifra_Za, or with 1 for accrual summaries, and that value carries
                ' into the next number's check.
                Dok_V = .Sifra_Za
                Dok_GrDok = .Sif_GrDok
                Dok_DaliAccru = .Dali_Accru
                Dok_KoiP = .Kom_i_Prim
                Dok_VlIz = .Vl_Izl
                Dok_Dev = .Dev
                Dok_AnaK = .AnalKupDob
            End If
        End With
        ' A To of 0 means only BrDokOd; a To below From makes the loop run zero times, and the
        ' method then returns True after the closing message.
        If BrDokDo = 0 Then BrDokDo = BrDokOd
        For BrDok = BrDokOd To BrDokDo
            ' Strana is the number as text; it is used as Broj_dok in lookups and placed directly
            ' into the SQL statements.
            Strana = BrDok.ToString
            IdentBr = ""
            Sostojba = 0
            ' ProveriDok fills BazaDokr1 with the document row, DokrZbIDTek with the accrual
            ' summary id, and IdentBr and Sostojba with the journal code and number used after
            ' commit.
            If ProveriDok(Sifra_OE, Sifra_Dok, Strana, _
                        Dok_V, Sifra_Prim, ImaDodatna, BazaDokr1, _
                        txtZaPoraki, Dok_DaliAccru, DokrZbIDTek, _
                        IdentBr, Sostojba) Then
                ' Per-number state is reset so flags, links and statements from the previous
                ' number do not reach this one.
                DaliFinDok = False
                ImaNal = False
                AzurirajGst = False
                TekAnID2 = 0
                ReDim GStID(0)
                ReDim DolziNal(0)
                ReDim PobaruvaNal(0)
                ReDim Dev_DolziNal(0)
                ReDim Dev_PobaruvaNal(0)
                ReDim DaliAF(0)
                ReDim DokrlID(0)
                ReDim DokrzbID(0)
                TekSifUsl = -1
                TipSif = -1
                BrStav = -1
                MaxTekBroj = 20
                ' ListaDokrID is resized to BrDev, which the previous number may have grown or
                ' trimmed.
                ReDim ListaDokrID(BrDev)
                VnesLog = True

                Try
                    ' Financial-document handling covers every document whose Sifra_Za is not 3,
                    ' and 3 documents only when Dok_KoiP is D and the row's VlIzl is I. Other 3
                    ' documents without ImaDodatna go to the ElseIf branch, which only checks the
                    ' receiver's row.
                    If Dok_V <> "3" _
                                OrElse (Dok_KoiP = "D" AndAlso BazaDokr1.VlIzl = "I") Then
                        With BrojNalFin
                            ' Odnovo resets the object before new keys are set, so a financial
                            ' document found for the previous number is not reused.
                            .Odnovo()
                            If AzGstFi = "D" AndAlso BazaDokr1.Sifra_Pat <> "" Then
                                .Sifra_OE = BazaDokr1.Sifra_Pat
                            Else
                                .Sifra_OE = Sifra_OE
                            End If
                            .Sifra_Dok = Sifra_Dok
                            .Broj_dok = Strana
                            ' A financial document counts as found when SostObj reports
                            ' DefiniranOdBaza. Its AnID is then kept for the link query and the
                            ' procedure call.
                            If .SostObj = SostDataObj.DefiniranOdBaza Then
                                DaliFinDok = True
                                TekAnID2 = .AnID
                                If Not BrisiAnFin Then
                                    TekAnID = TekAnID2
                                End If
                                ' When the financial document's bTDDev is D and bTDTipDok is 1,
                                ' the DevFra rows are cleared as well.
                                If BrojNalFin.bTDDev = "D" AndAlso _
                                              BrojNalFin.bTDTipDok = "1" Then
                                    AzurirajGst = True
                                End If
                            End If
                        End With
                        If Not AzurirajGst AndAlso _
                                    Dok_Dev = "D" AndAlso _
                                    Dok_VlIz = "I" AndAlso _
                                    Dok_AnaK = "N" Then
                            AzurirajGst = True
                        End If
                        ' For the ICN group, DaliFinDok2 records whether document code 831 exists
                        ' with the same unit and number.
                        If Dok_GrDok = "ICN" Then
                            With IzlOF
                                .Odnovo()
                                .Sifra_OE = Sifra_OE
                                .Sifra_Dok = "831"
                                .Broj_dok = Strana
                                If .SostObj = SostDataObj.DefiniranOdBaza Then
                                    DaliFinDok2 = True
                                End If
                            End With
                        End If
                        ' The receiver side must exist as a P row, stored under the receiver unit
                        ' with this unit as Sifra_Prim. If it is missing, the method ends with
                        ' False and later numbers are not handled.
                        If Dok_V = "3" AndAlso ImaDodatna = "" Then
                            'ima primateli za vraka - treba da vidime dali ima trans.
                            Dokrl = New BazaDokr
                            With Dokrl
                                .Odnovo()
                                If Not .Podigni(BazaDokr1.Sifra_prim, _
                                            Sifra_Dok, Strana, _
                                            Sifra_OE, "P", _
                                            PodigniOpcii.Postoecki, GreskCod) Then
                                    With txtZaPoraki
                                        .Text = .Text & ResTek.GetStrRob("nepostoi") & _
                                            " " & BazaDokr1.Sifra_prim & "-" & _
                                            Sifra_Dok & "/" & Strana
                                        txtZaPoraki.BackColor = System.Drawing.Color.Red
                                        txtZaPoraki.ForeColor = System.Drawing.Color.Black
                                    End With
                                    Return False
                                End If
                                ' ImaNal causes the separate InserPrim statement that clears the
                                ' receiver's row.
                                ImaNal = True
                            End With
                        End If
                        If AzStavFAvtKont = True Then
                            ' An upper bound of -1 empties the eight parallel arrays, so BrStav
                            ' can fill them from index 0.
                            BrStav = -1
                            ReDim GStID(BrStav)
                            ReDim DolziNal(BrStav)
                            ReDim PobaruvaNal(BrStav)
                            ReDim Dev_DolziNal(BrStav)
                            ReDim Dev_PobaruvaNal(BrStav)
                            ReDim DaliAF(BrStav)
                            ReDim DokrlID(BrStav)
                            ReDim DokrzbID(BrStav)
                            ' Links already tied to the financial document are read by AnID only
                            ' when its Odnadvor is F. These rows are marked D in DaliAF so the
                            ' procedure later gets @AnID. If no financial document was found,
                            ' TekAnID2 is still 0.
                            If BrojNalFin.Odnadvor = "F" Then
                                With qrUpd
                                    .Connection = cn
                                    .CommandType = CommandType.StoredProcedure
                                    .CommandText = "sp_PodigniFAvtVrski_AnID"
                                    .Parameters.Clear()
                                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@AnID", TekAnID2))
                                    DB = .ExecuteReader
                                End With
                                Do While DB.Read
                                    ' All eight arrays grow together, so one BrStav index
                                    ' describes one link row across them.
                                    BrStav = BrStav + 1
                                    ReDim Preserve GStID(BrStav)
                                    ReDim Preserve DolziNal(BrStav)
                                    ReDim Preserve PobaruvaNal(BrStav)
                                    ReDim Preserve Dev_DolziNal(BrStav)
                                    ReDim Preserve Dev_PobaruvaNal(BrStav)
                                    ReDim Preserve DaliAF(BrStav)
                                    ReDim Preserve DokrlID(BrStav)
                                    ReDim Preserve DokrzbID(BrStav)
                                    GStID(BrStav) = Konv.ObjVoInt(DB("GStID"))
                                    DolziNal(BrStav) = Konv.ObjVoDec(DB("Dolzi"))
                                    PobaruvaNal(BrStav) = Konv.ObjVoDec(DB("Pobaruva"))
                                    Dev_DolziNal(BrStav) = Konv.ObjVoDec(DB("Dev_Dolzi"))
                                    Dev_PobaruvaNal(BrStav) = Konv.ObjVoDec(DB("Dev_Pobaruva"))
                                    DaliAF(BrStav) = "D"
                                    DokrlID(BrStav) = 0
                                    DokrzbID(BrStav) = 0
                                Loop
                                DB.Close()
                            End If
                        End If
                    ElseIf Dok_V = "3" AndAlso _
                                ImaDodatna = "" Then
                        ' Same existence check for the receiver's P row as above, used when the
                        ' financial-document branch was not taken.
                        BazaDokr2 = New BazaDokr
                        With BazaDokr2
                            .Odnovo()
                            If Not .Podigni(BazaDokr1.Sifra_prim, _
                                        Sifra_Dok, Strana, _
                                        Sifra_OE, "P", _
                                        PodigniOpcii.Postoecki, GreskCod) Then
                                With txtZaPoraki
                                    .Text = .Text & ResTek.GetStrRob("nepostoi") & _
                                                " " & BazaDokr1.Sifra_prim & "-" & _
                                                Sifra_Dok & "/" & Strana
                                    txtZaPoraki.BackColor = System.Drawing.Color.Red
                                    txtZaPoraki.ForeColor = System.Drawing.Color.Black
                                End With
                                Return False
                            End If
                            ImaNal = True
                        End With
                    End If
                    ' This second link pass lists the Dokr rows behind the document and appends
                    ' their FAvtVrski rows after any rows from the AnID pass.
                    If AzStavFAvtKont = True Then
                        With qrUpd
                            .Connection = cn
                            .CommandType = CommandType.Text
                            ' For 3 documents without ImaDodatna, both this unit's D row and the
                            ' receiver unit's P row are selected; with ImaDodatna, only that flag
                            ' is selected. Accrual selects the rows listed in DokrZbSta for the
                            ' summary, and everything else is selected by unit, code and number.
                            If Dok_V = "3" Then
                                If ImaDodatna = "" Then
                                    SelDokr = "SELECT DokrID FROM Dokr " & _
                                    "WHERE ((Sifra_OE = " & Convert.ToInt32(Sifra_OE) & " AND ImaDodatna = 'D') OR " & _
                                    "(Sifra_OE = " & Convert.ToInt32(Sifra_Prim) & " AND ImaDodatna = 'P')) AND " & _
                                    "Sifra_Dok = " & _
                                    Convert.ToInt32(Sifra_Dok) & " AND Broj_Dok = " & Strana
                                Else
                                    SelDokr = "SELECT DokrID FROM Dokr " & _
                                    "WHERE Sifra_OE = " & _
                                    Convert.ToInt32(Sifra_OE) & " AND ImaDodatna = '" & ImaDodatna.Replace("'", "''") & "' AND " & _
                                    "Sifra_Prim = " & Convert.ToInt32(Sifra_Prim) & " AND Sifra_Dok = " & _
                                    Convert.ToInt32(Sifra_Dok) & " AND Broj_Dok = " & Strana
                                End If
                                .CommandText = SelDokr
                            ElseIf Dok_DaliAccru = "D" Then
                                .CommandText = "SELECT DokrID FROM Dokr " & _
                                "WHERE DokrID IN (SELECT DokrID FROM DokrZbSta " & _
                                "WHERE DokrZbID=" & DokrZbIDTek.ToString & ")"
                            Else
                                .CommandText = "SELECT DokrID FROM Dokr " & _
                                    "WHERE Sifra_OE = " & _
                                    Convert.ToInt32(Sifra_OE) & " AND Sifra_Dok = " & Convert.ToInt32(Sifra_Dok) & _
                                    " AND Broj_Dok = " & Strana
                            End If
                            DB = .ExecuteReader
                        End With
                        ' For accrual documents, slot 0 holds the summary's own DokrZbID, not a
                        ' DokrID; the code below tests TekSifUsl = 0 to treat it differently.
                        If Dok_DaliAccru = "D" Then
                            TekSifUsl = TekSifUsl + 1
                            ListaDokrID(TekSifUsl) = DokrZbIDTek
                        End If
                        Do While DB.Read
                            TekSifUsl = TekSifUsl + 1
                            ' With BrDev 1 and three non-accrual rows, slots 0 and 1 fill, slot 2
                            ' exceeds BrDev and BrDev becomes 11; after the loop BrDev is set to 2
                            ' and the array is trimmed to three slots.
                            If TekSifUsl > BrDev Then
                                BrDev = BrDev + 10
                                ReDim Preserve ListaDokrID(BrDev)
                            End If
                            ListaDokrID(TekSifUsl) = Konv.ObjVoInt(DB("DokrID"))
                        Loop
                        DB.Close()
                        ' With no rows and no accrual, TekSifUsl is still -1, which leaves an
                        ' empty array, and the loop below runs zero times.
                        BrDev = TekSifUsl
                        ReDim Preserve ListaDokrID(BrDev)
                        UslVklDok = ""
                        ReDim DokV(MaxTekBroj)
                        For TekSifUsl = 0 To UBound(ListaDokrID)
                            ' UslVklDok, the IN list for the accrual UPDATE, collects DokrIDs from
                            ' slot 1 on and leaves out slot 0, the summary id.
                            If Not (Dok_DaliAccru = "D" AndAlso TekSifUsl = 0) Then
                                If Dok_DaliAccru = "D" Then
                                    If UslVklDok <> "" Then UslVklDok = UslVklDok & ","
                                    UslVklDok = UslVklDok & ListaDokrID(TekSifUsl).ToString
                                End If
                            End If
                            Dim VtrskReg As String
                            ' Only links not yet tied to a financial document (AnID IS NULL) are
                            ' read; slot 0 of an accrual list is matched on DokrZbID, every other
                            ' slot on DokrID.
                            VtrskReg = "SELECT V.GStID, V.Dolzi, V.Pobaruva, " & _
                                "V.Dev_Dolzi, V.Dev_Pobaruva, G.KolkuVrski " & _
                                "FROM FAvtVrski V INNER JOIN GStav G " & _
                                "ON G.GStID = V.GStID WHERE " & _
                                "AnID IS NULL AND "
                            If Dok_DaliAccru = "D" AndAlso TekSifUsl = 0 Then
                                VtrskReg = VtrskReg & _
                                            "DokrZbID = " & ListaDokrID(TekSifUsl)
                            Else
                                VtrskReg = VtrskReg & _
                                            "DokrID = " & ListaDokrID(TekSifUsl)
                            End If
                            With qrUpd
                                .Connection = cn
                                .CommandType = CommandType.Text
                                .CommandText = VtrskReg
                                DB = .ExecuteReader
                            End With
                            Do While DB.Read
                                BrStav = BrStav + 1
                                ReDim Preserve GStID(BrStav)
                                ReDim Preserve DolziNal(BrStav)
                                ReDim Preserve PobaruvaNal(BrStav)
                                ReDim Preserve Dev_DolziNal(BrStav)
                                ReDim Preserve Dev_PobaruvaNal(BrStav)
                                ReDim Preserve DaliAF(BrStav)
                                ReDim Preserve DokrlID(BrStav)
                                ReDim Preserve DokrzbID(BrStav)
                                GStID(BrStav) = Konv.ObjVoInt(DB("GStID"))
                                DolziNal(BrStav) = Konv.ObjVoDec(DB("Dolzi"))
                                PobaruvaNal(BrStav) = Konv.ObjVoDec(DB("Pobaruva"))
                                Dev_DolziNal(BrStav) = Konv.ObjVoDec(DB("Dev_Dolzi"))
                                Dev_PobaruvaNal(BrStav) = Konv.ObjVoDec(DB("Dev_Pobaruva"))
                                DaliAF(BrStav) = "N"
                                DokrzbID(BrStav) = 0
                                ' The id goes into DokrzbID or DokrlID according to the slot, so
                                ' the procedure gets exactly one of @DokrZbID or @DokrID for these
                                ' rows.
                                If Dok_DaliAccru = "D" AndAlso TekSifUsl = 0 Then
                                    DokrlID(BrStav) = 0
                                    DokrzbID(BrStav) = ListaDokrID(TekSifUsl)
                                Else
                                    DokrlID(BrStav) = ListaDokrID(TekSifUsl)
                                End If
                            Loop
                            DB.Close()
                        Next
                        MaxTekBroj = TipSif
                        ReDim Preserve DokV(MaxTekBroj)
                    ElseIf Dok_DaliAccru = "D" Then
                        With qrUpd
                            .Connection = cn
                            .CommandType = CommandType.Text
                            .CommandText = "SELECT DokrID FROM Dokr " & _
                                    "WHERE DokrID IN (SELECT DokrID FROM DokrZbSta " & _
                                    "WHERE DokrZbID=" & DokrZbIDTek.ToString & ")"
                            DB = .ExecuteReader
                        End With
                        TekSifUsl = TekSifUsl + 1
                        ListaDokrID(TekSifUsl) = DokrZbIDTek
                        Do While DB.Read
                            TekSifUsl = TekSifUsl + 1
                            If TekSifUsl > BrDev Then
                                BrDev = BrDev + 10
                                ReDim Preserve ListaDokrID(BrDev)
                            End If
                            ListaDokrID(TekSifUsl) = Konv.ObjVoInt(DB("DokrID"))
                            If UslVklDok <> "" Then UslVklDok = UslVklDok & ","
                            UslVklDok = UslVklDok & ListaDokrID(TekSifUsl).ToString
                        Loop
                        DB.Close()
                        BrDev = TekSifUsl
                        ReDim Preserve ListaDokrID(BrDev)
                    End If
                    ' For accrual documents the main statement targets the IN list, and it is
                    ' dropped when the summary lists no rows. Otherwise it targets unit, code and
                    ' number.
                    Inser = "UPDATE DOKR SET Broj_nal = NULL, VoRekap = NULL "
                    If Dok_DaliAccru = "D" Then
                        If UslVklDok.Trim = "" Then
                            Inser = ""
                        Else
                            Inser = Inser & "WHERE DokrID IN (" & _
                            UslVklDok & ")"
                        End If
                    Else
                        Inser = Inser & "WHERE SIFRA_OE = " & _
                        Convert.ToInt32(Sifra_OE) & " AND SIFRA_DOK = " & _
                        Convert.ToInt32(Sifra_Dok) & " AND " & _
                        "BROJ_DOK = " & Convert.ToInt32(Strana)
                    End If
                    ' For 3 documents the statement is narrowed by receiver and flag. In the
                    ' accrual case ProveriDok has already set Dok_V to 1, so these clauses never
                    ' join the IN-list form.
                    If Dok_V = "3" Then
                        If ImaDodatna = "" Then
                            Inser = (Inser & " AND Sifra_Prim = " & Convert.ToInt32(Sifra_Prim) &
                                                                    " AND ImaDodatna = 'D'")
                        Else
                            Inser = (Inser & " AND Sifra_Prim = " & Convert.ToInt32(Sifra_Prim) &
                                                                    " AND ImaDodatna = '" & ImaDodatna.Replace("'", "''") &
                                                                    "'")
                        End If
                    End If
                    If ImaNal Then
                        ' The receiver's P row is cleared by its own statement, keyed by the
                        ' receiver unit with this unit as Sifra_Prim.
                        InserPrim = "UPDATE DOKR SET Broj_nal = NULL, VoRekap = NULL  WHERE SIFRA_OE = " &
                            Convert.ToInt32(BazaDokr1.Sifra_prim) & " AND SIFRA_DOK = " &
                            Convert.ToInt32(Sifra_Dok) & " AND " & "BROJ_DOK = " &
                            Convert.ToInt32(Strana)
                        If Dok_V = "3" Then
                            InserPrim = (InserPrim & " AND Sifra_Prim = " &
                                Convert.ToInt32(Sifra_OE) & " AND ImaDodatna = 'P'")
                        End If
                    End If
                    Inser2 = ""
                    ' DevFra is cleared when requested above. Otherwise DevKalk is cleared for
                    ' document code 132, or for a type with Dev D and Vl_Izl V whose current
                    ' Sifra_Za is 2. At most one of the two is prepared.
                    If AzurirajGst Then
                        Inser2 = "UPDATE DevFra SET Broj_nal = NULL, Sifra_nal = NULL  WHERE SIFRA_OE = " &
                            Convert.ToInt32(Sifra_OE) & " AND SIFRA_DOK = " &
                            Convert.ToInt32(Sifra_Dok) & " AND " & "Broj_DevF = " &
                            Convert.ToInt32(Strana)
                    ElseIf Sifra_Dok = "132" OrElse (Dok_Dev = "D" AndAlso Dok_VlIz = "V" AndAlso Dok_V = "2") Then
                        Inser2 = "UPDATE DevKalk SET Broj_nal = NULL, VoGLK = NULL  WHERE SIFRA_OE = " & _
                            Convert.ToInt32(Sifra_OE) & " AND Broj_Kalk = " &
                            Convert.ToInt32(Strana) & " AND Sifra_Dok=" & Convert.ToInt32(Sifra_Dok)
                    End If
                Catch ex As Exception
                    ' An error while reading or building statements is reported here, and VnesLog
                    ' False skips the transaction and the GStav cleanup for this number; the loop
                    ' then moves to the next number.
                    With txtZaPoraki
                        .Text = .Text & ex.Message & vbNewLine
                        txtZaPoraki.BackColor = System.Drawing.Color.Red
                        txtZaPoraki.ForeColor = System.Drawing.Color.Black
                    End With
                    VnesLog = False
                End Try
                If VnesLog = True Then
                    Try
                        ' All writes for one number share this transaction, so any failure below
                        ' undoes every statement for that number.
                        Transakcija = cn.BeginTransaction

                        With qrUpd
                            .Connection = cn
                            .CommandType = CommandType.Text
                            .Transaction = Transakcija
                            ' Order of writes: the main row, the receiver row, DevFra or DevKalk,
                            ' then the accrual summary row.
                            If Inser <> "" Then
                                .CommandText = Inser
                                .ExecuteNonQuery()
                            End If
                            If ImaNal Then
                                .CommandText = InserPrim
                                .ExecuteNonQuery()
                            End If
                            If Inser2 <> "" Then
                                .CommandText = Inser2
                                .ExecuteNonQuery()
                            End If
                            If Dok_DaliAccru = "D" Then
                                ' The accrual summary row loses its journal assignment together
                                ' with its member rows.
                                .CommandText = "UPDATE DokrZb SET Broj_nal = NULL, VoRekap = NULL WHERE DokrZbId=" & DokrZbIDTek.ToString
                                .ExecuteNonQuery()
                            End If
                        End With

                        If AzStavFAvtKont = True And TipSif > -1 Then
                            For TipSif = 0 To MaxTekBroj
                                With qrUpd
                                    .CommandType = CommandType.Text
                                    .CommandText = DokV(TipSif)
                                    .Transaction = Transakcija
                                    .ExecuteNonQuery()
                                End With
                            Next
                        End If
                        ' Each collected link goes to sp_UpdGStavOtvKniz with its four amounts and
                        ' @DivizSpec. @AnID is added only for rows from the AnID pass, and @DokrID
                        ' or @DokrZbID only when positive. Parameters.Clear keeps one row's
                        ' optional parameters out of the next call.
                        If AzStavFAvtKont = True AndAlso BrStav > -1 Then
                            For sifr2 As Integer = 0 To BrStav
                                With qrUpd
                                    .CommandType = CommandType.StoredProcedure
                                    .CommandText = "sp_UpdGStavOtvKniz"
                                    .Parameters.Clear()
                                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@GstID", GStID(sifr2)))
                                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@K_Dolzi", DolziNal(sifr2)))
                                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@K_Pobar", PobaruvaNal(sifr2)))
                                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KDev_Dolzi", Dev_DolziNal(sifr2)))
                                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KDev_Pobar", Dev_PobaruvaNal(sifr2)))
                                    If DaliAF(sifr2) = "D" Then
                                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@AnID", TekAnID2))
                                    End If
                                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DivizSpec", TekParam.DivizSpec))
                                    If DokrlID(sifr2) > 0 Then
                                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DokrID", DokrlID(sifr2)))
                                    End If
                                    If DokrzbID(sifr2) > 0 Then
                                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DokrZbID", DokrzbID(sifr2)))
                                    End If
                                    .ExecuteNonQuery()
                                End With
                            Next
                        End If
                        ' The financial document is deleted in the same transaction only when
                        ' BrisiAnFin is set. If Brisi fails, everything for this number is rolled
                        ' back and the method returns False at once.
                        If DaliFinDok Then
                            If BrisiAnFin AndAlso
                                        Not BrojNalFin.Brisi(GreskCod, Transakcija) Then
                                Try
                                    ' The rollback has its own empty Catch, so a failed rollback
                                    ' still leads to the message and return below.
                                    Transakcija.Rollback()
                                Catch
                                End Try
                                With txtZaPoraki
                                    .Text = .Text & ResTek.GetStrRob("neuspesno") &
                                        " (findok)"
                                    txtZaPoraki.BackColor = System.Drawing.Color.Red
                                    txtZaPoraki.ForeColor = System.Drawing.Color.Black
                                End With
                                Return False
                            End If
                        End If
                        Transakcija.Commit()
                        ' On commit, a success line naming unit, code and number is appended.
                        With txtZaPoraki
                            .Text = .Text & ResTek.GetStrRob("otvoren") & " " & _
                                UnvFormat.OeDokBroj(Sifra_OE, Sifra_Dok, Strana) & vbNewLine
                        End With
                    Catch exs As Exception
                        ' A write failure rolls back, marks the number as not changed, and also
                        ' shows the error text in a message box; the loop then continues.
                        Transakcija.Rollback()
                        VnesLog = False
                        With txtZaPoraki
                            .Text = .Text & ResTek.GetStrRob("neizmeneto") & " " & _
                                  UnvFormat.OeDokBroj(Sifra_OE, Sifra_Dok, Strana) & vbNewLine
                            txtZaPoraki.BackColor = System.Drawing.Color.Red
                            txtZaPoraki.ForeColor = System.Drawing.Color.Black
                        End With
                        System.Windows.Forms.MessageBox.Show(exs.Message)
                    End Try
                End If
                ' After a commit, lines of the previous journal (IdentBr, Sostojba) with OdKade A,
                ' zero amounts and no links are deleted, outside the transaction.
                If VnesLog Then
                    With qrUpd
                        .CommandType = CommandType.Text
                        .CommandText = "DELETE FROM GStav WHERE Sifra_Nal=" & _
                        Convert.ToInt32(IdentBr) & " AND Broj_Nal=" & Sostojba.ToString & _
                                " AND OdKade='A' AND Dolzi=0 AND Pobaruva=0 AND KolkuVrski=0"
                        .ExecuteNonQuery()
                    End With
                End If
            Else
                ' ProveriDok has already written the reason, so only the colour marks the
                ' rejection here.
                txtZaPoraki.BackColor = System.Drawing.Color.Pink
                txtZaPoraki.ForeColor = System.Drawing.Color.Black
                VnesLog = False
            End If
        Next
        With txtZaPoraki
            ' The closing line is added only when the loop runs to its end.
            .Text = .Text & vbCrLf & ResTek.GetStrRob("zavrsi")
        End With
        Return VnesLog
    End Function

    ''' <summary>
    ''' Loads one document and decides whether its journal assignment may be cleared. It returns
    ''' True when the row exists and its journal is neither booked (Sts_kniz D) nor taken (Zafaten
    ''' D), and False on every failure. Through ByRef it hands back the loaded row, the summary id,
    ''' the journal code and number, and the Sifra_Za in TekSifraZa.
    ''' </summary>
    Private Shared Function ProveriDok(ByVal Sifra_oe As String, _
                                        ByVal Sifra_Dok As String, _
                                        ByVal BrDok As String, _
                                        ByRef TekSifraZa As String, _
                                        ByVal Sifra_Prim As String, _
                                        ByVal ImaDodatna As String, _
                                        ByRef MojDokr As BazaDokr, _
                                        ByRef txtZaPoraki As OpstTextBox, _
                                        ByVal DaliZbiren As String, _
                                        ByRef wDokrZbID As Integer, _
                                        ByRef wSifNal As String, _
                                        ByRef wBrNal As Integer) _
                                                    As Boolean

        Dim ImaDodFS As String = ""
        ProveriDok = False
        Dim GreskCod As Greski
        Dim OznDok As String = _
                UnvFormat.OeDokBroj(Sifra_oe, Sifra_Dok, BrDok)

        Dim MojDokrZb As New BazaDokrZb
        Dim qrUpd As New SqlClient.SqlCommand

        ' For Sifra_Za 3 the row is looked up with flag D unless the caller gave a specific
        ' ImaDodatna.
        If TekSifraZa = "3" Then
            If ImaDodatna = "" Then
                ImaDodFS = "D"
            Else
                ImaDodFS = ImaDodatna
            End If
        End If
        ' 3 documents need a receiving unit; without one, the check fails before any lookup.
        If TekSifraZa = "3" And
                                        Sifra_Prim = "" Then
            With txtZaPoraki
                .Text = .Text & OznDok & " " & ResTek.GetStrRob("vnesi") & _
                            " " & ResTek.GetStrRob("p-org_ed_prim") & _
                                            vbCrLf
            End With
            Exit Function
        End If
        ' Accrual summaries are loaded from BazaDokrZb by unit, code and number. TekSifraZa is
        ' forced to 1 so the caller treats the summary like an ordinary document.
        If DaliZbiren = "D" Then
            With MojDokrZb
                If Not .Podigni(Sifra_oe, Sifra_Dok, _
                                    BrDok, PodigniOpcii.Postoecki, GreskCod) Then
                    txtZaPoraki.Text = txtZaPoraki.Text & _
                                ResTek.GetStrRob("nepostoi") & OznDok & vbCrLf
                    GoTo Kraj
                End If
                wSifNal = .Sifra_nal
                wBrNal = .Broj_nal
                TekSifraZa = "1"
                ImaDodatna = ""
                wDokrZbID = .DokrZbID
            End With

        Else
            With MojDokr
                ' Ordinary documents are loaded with receiver and flag, and TekSifraZa takes the
                ' row's own Sifra_Za in place of the type-level value.
                If Not .Podigni(Sifra_oe, Sifra_Dok, BrDok, _
                            Sifra_Prim, ImaDodFS, PodigniOpcii.Postoecki, GreskCod) Then
                    txtZaPoraki.Text = txtZaPoraki.Text & _
                                ResTek.GetStrRob("nepostoi") & OznDok & vbCrLf
                    GoTo Kraj
                End If
                wSifNal = .Sifra_nal
                wBrNal = .Broj_nal
                TekSifraZa = .Sifra_Za
                ' Without ImaDodatna, a 3 row whose VlIzl is V is refused with the nemozeprvl
                ' message.
                If ImaDodatna = "" AndAlso (TekSifraZa = "3" And .VlIzl = "V") Then
                    txtZaPoraki.Text = txtZaPoraki.Text & OznDok & " " & _
                        ResTek.GetStrRob("nemozeprvl") & .Sifra_prim & "-" & Sifra_Dok & _
                        "/" & Sifra_oe & vbCrLf
                    GoTo Kraj
                End If
            End With
        End If
        ' When the 3 row itself has no journal, the receiver's P row must still exist. The journal
        ' check below is then skipped because wBrNal is 0.
        If ImaDodatna = "" AndAlso wBrNal = 0 AndAlso _
                    TekSifraZa = "3" Then
            'ima primateli za vraka - treba da vidime dali ima trans.
            Dim Dokrl As New BazaDokr
            With Dokrl
                .Odnovo()
                If Not .Podigni(Sifra_Prim, _
                            Sifra_Dok, BrDok, _
                            Sifra_oe, "P", _
                            PodigniOpcii.Postoecki, GreskCod) Then
                    txtZaPoraki.Text = txtZaPoraki.Text & ResTek.GetStrRob("nepostoi") & _
                             OznDok & "/" & BrDok & "(P)" & vbCrLf
                    GoTo Kraj
                End If
                If (Dokrl.Broj_nal > 0) Then
                    ProveriDok = True
                End If
            End With
        End If
        ' A positive journal number is looked up in BazaNalozi. These two messages replace the box
        ' text instead of appending, and a journal that cannot be found does not block the
        ' document.
        If wBrNal > 0 Then
            Dim Nal As New BazaNalozi
            With Nal
                .Odnovo()
                If .Podigni(wSifNal, wBrNal, PodigniOpcii.Postoecki, GreskCod) Then
                    If .Sts_kniz = "D" Then
                        txtZaPoraki.Text = ResTek.GetStrRob("proknal")
                        Return False
                    ElseIf .Zafaten = "D" Then
                        Dim resPort As ResN = ResNasi.ResPorDaj
                        txtZaPoraki.Text = resPort.GetStrRob("nalzafdr") & " " & _
                            UnvFormat.TipnalBrojnal(wSifNal, wBrNal)
                        Return False
                    End If
                End If
            End With
        End If
        ' Every GoTo Kraj path leaves through the label with the function value still False from
        ' the start.
        Return True
Kraj:
        Exit Function
    End Function

    ''' <summary>
    ''' Caps how many numbers one run may cover: 50 by default, or TekParam.MaxOdazurDok when it is
    ''' not zero.
    ''' </summary>
    Private Function ProvTipDok() As Boolean
        Dim Opsteto As Integer = 50
        Dim br1, br2 As Integer
        br1 = Konv.TxtVoInt(txtBrDokOd.Text)
        br2 = Konv.TxtVoInt(txtBrDokDo.Text)
        If TekParam.MaxOdazurDok <> 0 Then Opsteto = TekParam.MaxOdazurDok
        ' The cap applies to the difference, so with 50 the range 10 to 60 (51 documents) passes
        ' and 10 to 61 is refused; a To below From gives a negative difference and passes.
        If br2 - br1 > Opsteto Then
            TekstPoraki.Text =
                        "Ne moze da se otvorat poveke od " & Opsteto.ToString("0") & " dokumenti"
            Return False
        End If
        Return True
    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        ' The unit code is trimmed before the lookup uses it.
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        StaviDodInf()
        ' Resets the message background that earlier failures turned red or pink.
        TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight
    End Sub

    ''' <summary>
    ''' Shows date, customer and journal of the From document; it runs on the Validated event of
    ''' each of the three key fields.
    ''' </summary>
    Private Sub StaviDodInf()
        Dim ImeKupTmp As String
        lblDodInfTX.Text = ""
        Dim SqlStr As String = ""
        Dim qrSel2 As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim ds1 As SqlClient.SqlDataReader
        With qrSel2
            ' The label is already cleared, so emptying any key field also clears the shown
            ' details.
            If txtOrgEd.Text = "" Then Exit Sub
            If txtSifDok.Text = "" Then Exit Sub
            If txtBrDokOd.Text = "" Then Exit Sub
            .Connection = cn
            .CommandType = CommandType.Text
            ' The INNER JOIN to Nalozi means a document without a journal returns no row and the
            ' label stays blank; the LEFT JOIN keeps documents without a customer. All three
            ' fields must hold integers for Convert.ToInt32.
            .CommandText = "SELECT D.Datum_Dok, D.Sifra_Nal, D.Broj_Nal, " & _
                "D.Sifra_Kup, K.ImeKup, N.Datum_nal FROM Dokr D " & _
                "LEFT OUTER JOIN Komint K ON D.Sifra_Kup=K.Sifra_Kup " & _
                "INNER JOIN Nalozi N ON D.Sifra_Nal=N.Sifra_Nal " & _
                "AND D.Broj_Nal=N.Broj_Nal WHERE D.Sifra_OE=" & Convert.ToInt32(txtOrgEd.Text) & _
                " AND D.Sifra_DOk=" & Convert.ToInt32(txtSifDok.Text) & " AND D.Broj_Dok=" & _
                Convert.ToInt32(txtBrDokOd.Text)
            ds1 = .ExecuteReader
        End With
        With ds1
            If ds1.Read Then
                SqlStr = "Datum " & Konv.ObjVoStr(ds1("Datum_Dok"))
                ImeKupTmp = Konv.ObjVoStr(ds1("ImeKup"))
                ' The customer part is shown only when a name came back from Komint.
                If ImeKupTmp <> "" Then
                    SqlStr = SqlStr & " Komint. " & _
                        Konv.ObjVoStr(ds1("Sifra_Kup")) & _
                        " " & ImeKupTmp
                End If
                SqlStr = SqlStr & " Nalog " & Konv.ObjVoStr(ds1("Sifra_Nal")) & _
                            "/" & Konv.ObjVoStr(ds1("Broj_Nal")) & " od " & _
                            Konv.ObjVoStr(ds1("Datum_Nal"))
            End If
            ds1.Close()
        End With
        ' Removing 00:00:00 leaves only the date part of values whose time is midnight.
        lblDodInfTX.Text = SqlStr.Replace("00:00:00", "")
    End Sub

    Private Sub txtSifDok_Validated(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles txtSifDok.Validated
        StaviDodInf()
    End Sub

    Private Sub txtBrDokOd_Validated(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles txtBrDokOd.Validated
        StaviDodInf()
    End Sub
End Class
