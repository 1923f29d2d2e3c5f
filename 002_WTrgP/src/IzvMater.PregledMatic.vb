' Builds and starts a listing report for one master-data table chosen by name. PregledMatic makes
' a report name by prefixing the table name with "crPr" and maps that name to a fixed title
' through a long If/ElseIf chain. For some names the chain also switches the orientation or forces
' the output target to "G". It then prepares a stored-procedure command for sp_Matic_Pregled that
' carries the table name. Finally it passes the names, title, output target, orientation and
' command to an IzvPreglOpst instance and starts it, showing that instance only when the final
' output target is "E" or "G".
Partial Public Class IzvMater

    ''' <summary>
    ''' EkranPrinter is the caller's output target and may be overwritten below, while ImeTabela
    ''' drives both the report name and the parameter sent to the stored procedure.
    ''' </summary>
    Public Shared Sub PregledMatic(ByVal EkranPrinter As String, ByVal ImeTabela As String)
        Dim CM As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim Ctm As IzvPreglOpst
        Dim CrTitl As String
        Dim CrSP As String
        ' The report name is derived by prefixing the table name, so ImeTabela "TipNal" gives
        ' "crPrTipNal"; every branch below tests this derived name, never ImeTabela directly.
        Dim CrNaziv As String = "crPr" & ImeTabela
        CrSP = "sp_Matic_Pregled"
        ' Portrait is the default, and only the crPrTipDok branch changes it to "L".
        Dim KakvaOrient As String = "P"

        ' The first branch whose name matches sets the title, so the order of branches only
        ' matters where a condition has an extra test, as with crPrGrupi below.
        If CrNaziv = "crPrTipNal" Then
            CrTitl = "PREGLED NA TIPOVI NALOZI"
        ElseIf CrNaziv = "crPrTipDok" Then
            CrTitl = "PREGLED NA TIPOVI DOKUMENTI"
            ' This is the only place where the orientation changes, so only the document-types
            ' listing is passed to the report as "L".
            KakvaOrient = "L"
        ElseIf CrNaziv = "crPrOrgEd" Then
            CrTitl = "PREGLED NA ORGANIZACIONI EDINICI"
        ElseIf CrNaziv = "crPrKomint" Then
            CrTitl = "PREGLED NA KOMINTENTI"
        ElseIf CrNaziv = "crPrMarketi" Then
            CrTitl = "PREGLED NA MARKETI"
        ElseIf CrNaziv = "crPrAnal" Then
            CrTitl = "PREGLED NA ANALITI^KI KONTA"
        ElseIf CrNaziv = "crPrGRegion" Then
            CrTitl = "PREGLED NA REGIONI"
        ElseIf CrNaziv = "crPrGTipKup" Then
            CrTitl = "PREGLED NA TIPOVI KOMINTENTI"
        ElseIf CrNaziv = "crPrKObjekti" Then
            CrTitl = "PREGLED NA OBJEKTI"
        ElseIf CrNaziv = "crPrKatArt" Then
            CrTitl = "ARTIKLI"
        ElseIf CrNaziv = "crPrDrgPodel" Then
            CrTitl = "BRENDOVI"
        ElseIf CrNaziv = "crPrKDrugo1" Then
            CrTitl = "PODELBA 1 NA KOMINTENTI"
        ElseIf CrNaziv = "crPrKDrugo2" Then
            CrTitl = "PODELBA 2 NA KOMINTENTI"
        ElseIf CrNaziv = "crPrKDrugo3" Then
            CrTitl = "PODELBA 3 NA KOMINTENTI"
        ElseIf CrNaziv = "crPrKDrugo4" Then
            CrTitl = "PODELBA 4 NA KOMINTENTI"
        ElseIf CrNaziv = "crPrKDrugo5" Then
            CrTitl = "PODELBA 5 NA KOMINTENTI"
        ElseIf CrNaziv = "crPrKDrugo6" Then
            CrTitl = "PODELBA 6 NA KOMINTENTI"
        ElseIf CrNaziv = "crPrKDrugo7" Then
            CrTitl = "PODELBA 7 NA KOMINTENTI"
        ElseIf CrNaziv = "crPrDrugo1" Then
            CrTitl = "PODELBA 1 NA ARTIKLI"
        ElseIf CrNaziv = "crPrDrugo2" Then
            CrTitl = "PODELBA 2 NA ARTIKLI"
        ElseIf CrNaziv = "crPrDrugo3" Then
            CrTitl = "PODELBA 3 NA ARTIKLI"
        ElseIf CrNaziv = "crPrDrugo4" Then
            CrTitl = "PODELBA 4 NA ARTIKLI"
        ElseIf CrNaziv = "crPrDrugo5" Then
            CrTitl = "PODELBA 5 NA ARTIKLI"
        ElseIf CrNaziv = "crPrDrugo6" Then
            CrTitl = "PODELBA 6 NA ARTIKLI"
        ElseIf CrNaziv = "crPrDrugo7" Then
            CrTitl = "PODELBA 7 NA ARTIKLI"
        ElseIf CrNaziv = "crPrDrgPodel1" Then
            CrTitl = "PREGLED NA ZBIRNI BRENDOVI"
        ElseIf CrNaziv = "crPrGtipkup" Then
            CrTitl = "PREGLED NA TIPOVI KUPUVA^I"
            '-- Trgovska kniga
        ElseIf CrNaziv = "crPrKnigaTrg" Then
            CrTitl = "PREGLED NA TRGOVSKA KNIGA"
        ElseIf CrNaziv = "crPrCBroevi" Then
            CrTitl = "PREGLED NA CARINSKI BROEVI"
        ElseIf CrNaziv = "crPrKrsLista" Then
            CrTitl = "PREGLED NA VALUTI"
            '-- Kursna lista
        ElseIf CrNaziv = "crPrKrsVaznost" Then
            CrTitl = "PREGLED NA KURSNA LISTA"
        ElseIf CrNaziv = "crPrGrad" Then
            CrTitl = "PREGLED NA GRADOVI"
        ElseIf CrNaziv = "crPrKlas" Then
            CrTitl = "PREGLED NA KLASI KONTA"
        ElseIf CrNaziv = "crPrGrAnal" Then
            CrTitl = "PREGLED NA GRUPI KONTA"
        ElseIf CrNaziv = "crPrSint" Then
            CrTitl = "PREGLED NA SINTETI^KI KONTA"
        ElseIf CrNaziv = "crPrKonfCeni" Then
            ' The title depends on JazikEkr here: "HR" takes the first text, and any other value,
            ' including an empty one, takes the second.
            If JazikEkr = "HR" Then
                CrTitl = "DOZVOLJENI DOKUMENTE PO ORGANIZACIONE EDINICE"
            Else
                CrTitl = "DOZVOLENI DOKUMENTI PO ORGANIZACIONI EDINICI"
            End If
            '-- Logo na dokument
        ElseIf CrNaziv = "crPrLogo" Then
            If JazikEkr = "HR" Then
                CrTitl = "PREGLED IZGLEDA DOKUMENTE"
            Else
                CrTitl = "PREGLED NA IZGLEDI NA DOKUMENTI"
            End If
        ElseIf CrNaziv = "crPrNivo" Then
            CrTitl = "PREGLED NA NIVO NA KOMINTENT"
        ElseIf CrNaziv = "crPrGrNar" Then
            CrTitl = "PREGLED NA GRUPI NA NARA^KI"
        ElseIf CrNaziv = "crPrProdMesta" Then
            CrTitl = "PREGLED NA PRODA@NI MESTA"
            '-- Tipovi narachki
        ElseIf CrNaziv = "crPrTipNarac" Then
            CrTitl = "PREGLED NA TIPOVI NARA^KI"
            '-- SLOBODNI TEKSTOVI
        ElseIf CrNaziv = "crPrFixTekstN" Then
            CrTitl = "PREGLED NA SLOBODNI TEKSTOVI - GORE"
        ElseIf CrNaziv = "crPrFixTekst" Then
            CrTitl = "PREGLED NA SLOBODNI TEKSTOVI - DOLU"
            '-- Cenovnici Tipovi
        ElseIf CrNaziv = "crPrTipPerCenovnik" Then
            CrTitl = "PREGLED NA TIPOVI CENOVNICI"
        ElseIf CrNaziv = "crPrUcesDenovi" Then
            CrTitl = "PREGLED NA RABATI PO DENOVI NA PLA]AWE"
            '-- Proizvodni fiksni troshoci
        ElseIf CrNaziv = "crPrProizvTrosFix" Then
            CrTitl = "PREGLED NA PROIZVODNI FIKSNI TRO[OCI"
            '-- Kamatni stapki
        ElseIf CrNaziv = "crPrKStapki" Then
            CrTitl = "PREGLED NA KAMATNI STAPKI"
            '-- Ambalaza
        ElseIf CrNaziv = "crPrKatAmb" Then
            CrTitl = "PREGLED NA AMBALA@A"
            '-- Grupni ambalaza
        ElseIf CrNaziv = "crPrKatGAmb" Then
            CrTitl = "PREGLED NA GRUPNA AMBALA@A"
        ElseIf CrNaziv = "crPrGotovSurovOrg" Then
            CrTitl = "ORGANIZACIONI EDINICI ZA RASKNI@UVAWE"
            '-- Banki
        ElseIf CrNaziv = "crPrBanki" Then
            CrTitl = "PREGLED NA BANKI"
            '-- Prevozniks
        ElseIf CrNaziv = "crPrPrevoznik" Then
            CrTitl = "PREGLED NA PREVOZNICI"
            '-- Prioritetna lista za artikli
        ElseIf CrNaziv = "crPrKatListi" Then
            CrTitl = "PREGLED NA PRIORITETNI LISTI NA ARTIKLI"
            '-- Vidovi na vozila
        ElseIf CrNaziv = "crPrVidVozila" Then
            CrTitl = "PREGLED NA VIDOVI NA VOZILA"
            '-- Cenovnik za vidovi na vozila
        ElseIf CrNaziv = "crPrCenVidVozila" Then
            CrTitl = "PREGLED NA CENOVNIK SPORED VIDOVI NA VOZILA"
            '-- Divizii na firma
        ElseIf CrNaziv = "crPrDivizii" Then
            CrTitl = "PREGLED NA DIVIZII"
            '-- Tipovi kartici na kory
        ElseIf CrNaziv = "crPrTipKartKor" Then
            CrTitl = "PREGLED NA TIPOVI KARTICI NA KORISNICI"
        ElseIf CrNaziv = "crPrNivoCeniKartKor" Then
            CrTitl = "PREGLED NA NIVOA NA CENI"
        ElseIf CrNaziv = "crPrRelacIspor" Then
            CrTitl = "PREGLED NA RELACII ZA ISPORAKA"
            '-- KLASI PRODAZNI OBJEKTI
        ElseIf CrNaziv = "crPrVidProdObj" Then
            CrTitl = "VIDOVI PRODA@NI OBJEKTI"
        ElseIf CrNaziv = "crPrTipKomint" Then
            CrTitl = "PREGLED NA KANAL NA PRODA@BA"
        ElseIf CrNaziv = "crPrUsl_KolRab_Fra" Then
            CrTitl = "PREGLED NA KOLI^INSKI RABAT"
        ElseIf CrNaziv = "crPrPlanPat" Then
            CrTitl = "PREGLED NA PLAN PO PATNICI"
        ElseIf CrNaziv = "crPrGrpMarza" Then
            CrTitl = "PREGLED NA [EMI NA MAR@I"
            '-- rabotnici
        ElseIf CrNaziv = "crPrRabotnik" Then
            ' Only "AL" selects the alternate title, and every other JazikEkr value falls to the
            ' default text.
            If JazikEkr = "AL" Then
                CrTitl = "LISTA E PUNETOREVE"
            Else
                CrTitl = "PREGLED NA RABOTNICI"
            End If
            '-- Statusi na artikli
        ElseIf CrNaziv = "crPrKatStatus" Then
            CrTitl = "PREGLED NA STATUS NA ARTIKLI"
            '-- Pakuvawa
        ElseIf CrNaziv = "crPrKatPakuv" Then
            CrTitl = "PREGLED NA PAKUVAWA"
        ElseIf CrNaziv = "crPrLstPartic" Then
            CrTitl = "PREGLED NA PARTICIPACII"
            '-- Tarifni modeli
        ElseIf CrNaziv = "crPrTarModel" Then
            CrTitl = "PREGLED NA TARIFNI MODELI"
        ElseIf CrNaziv = "crPrVidDog" Then
            CrTitl = "PREGLED NA VIDOVI DOGOVORI"
        ElseIf CrNaziv = "crPrVernTraenje" Then
            CrTitl = "PREGLED NA TRAEWE NA DOGOVOR"
        ElseIf CrNaziv = "crPrFormulaDef" Then
            CrTitl = "PREGLED NA FORMULI"
        ElseIf CrNaziv = "crPrOperatori" Then
            CrTitl = "PREGLED NA OPERATORI"
        ElseIf CrNaziv = "crPrNacPlak" Then
            CrTitl = "PREGLED NA NA^INI NA PLA]AWE"
            '-- Vidovi na trosoci
        ElseIf CrNaziv = "crPrTrosokVid" Then
            CrTitl = "PREGLED NA VIDOVI TRO[OCI"
        ElseIf CrNaziv = "crPrTrosokMesto" Then
            CrTitl = "PREGLED NA MESTA NA TRO[OCI"
        ElseIf CrNaziv = "crPrTrosok4Tip" Then
            CrTitl = "PREGLED NA DRUGI TRO[OCI"
            '-- dodadeno za izvestaj vo finansiite
        ElseIf CrNaziv = "crPrFiRaspredelba" Then
            CrTitl = "PREGLED NA RASPREDELBA"
            ' Forcing "G" overrides whatever target the caller asked for, so this report and the
            ' others that set "G" are always shown by the check at the end of the method.
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrATCKodovi" Then
            CrTitl = "PREGLED NA ATC KODOVI"
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrBoja" Then
            CrTitl = "PREGLED NA BOI"
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrVelicina" Then
            CrTitl = "PREGLED NA VELI^INI"
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrSpremac" Then
            CrTitl = "PREGLED NA SPREMA^I/PREVOZNICI"
        ElseIf CrNaziv = "crPrKatSpecTipMat" Then
            CrTitl = "PREGLED NA VIDOVI NA MATERIJALI"
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrKatSpecPakuv" Then
            CrTitl = "PREGLED NA PAKUVAWA"
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrWHMPrivOper" Then
            CrTitl = "PREGLED NA PRIVILEGII PO OPERATORI"
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrMCKatPozicija" Then
            CrTitl = "PREGLED NA POZICII"
        ElseIf CrNaziv = "crPrMCLista" Then
            CrTitl = "PREGLED NA LISTI"
        ElseIf CrNaziv = "crPrKatPodSifra" Then
            CrTitl = "PREGLED NA POD[IFRI"
            EkranPrinter = "G"
        ElseIf CrNaziv = "crPrDeklArt" Then
            EkranPrinter = "G"
            CrTitl = "PREGLED NA DEKLARACII"
        ElseIf CrNaziv = "crPrTipAktivnosti" Then
            EkranPrinter = "G"
            CrTitl = "PREGLED NA TIPOVI AKTIVNOSTI"
        ElseIf CrNaziv = "crPrGrupi" AndAlso TekParam.DM5 = "D" Then
            EkranPrinter = "G"
            CrTitl = "PREGLED NA KLASI ARTIKLI"
        ElseIf CrNaziv = "crPrLPopisAmb" Then
            EkranPrinter = "G"
            CrTitl = "PREGLED NA POPIS NA AMBALA@A"
        Else
            ' Any name not listed gets a generic title built from the upper-cased table name, so
            ' "Xyz" becomes "PREGLED NA XYZ"; orientation stays "P" and the output target stays as
            ' passed.
            CrTitl = "PREGLED NA " + UCase(ImeTabela)
        End If

        With CM
            ' The command uses the shared connection cn and the standard timeout from TekOpc
            ' instead of opening its own connection.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            ' The value 4 equals CommandType.StoredProcedure, so CommandText is taken as a
            ' procedure name and not as SQL text.
            .CommandType = 4        '-- SP
            .CommandText = CrSP        '-- Ime Storded Procedure

            ' One procedure serves every table, and the table name passed as @Tabela selects the
            ' rows. As a fixed-length Char(15) parameter, a name longer than 15 characters is cut
            ' to that size when sent, and shorter names are padded with spaces on the server side.
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", SqlDbType.Char, 15)).Value = ImeTabela

        End With

        ' The report instance gets the derived report name, the raw table name and the chosen
        ' title, and the two trailing arguments are passed empty.
        Ctm = New IzvPreglOpst(CrNaziv, ImeTabela, CrTitl, "", "")
        Ctm.Text = CrTitl
        ' The output target is set from EkranPrinter after the branches above, so any forced "G"
        ' is what the report receives.
        Ctm.OutPutNa = EkranPrinter
        ' The value is "L" only for crPrTipDok and "P" for everything else.
        Ctm.Orientacija = KakvaOrient
        ' The prepared command is handed over before Startuvaj is called, together with the
        ' properties set above, so they are all in place when the report starts.
        Ctm.PostTekRep(CM)      '-- Dadeno osnovno SqlCommand
        Ctm.Startuvaj()

        ' Show runs only for "E" and "G", so for any other output target the instance is started
        ' but never displayed here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Ctm.Show()

    End Sub

End Class
