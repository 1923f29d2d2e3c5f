' Validates an article when the form is confirmed and prepares it for saving. DrugoProveriAkc
' overrides the base-class check and runs a chain of early-return checks, gated by TekParam
' settings and form flags. Along the way it fills some default values from the text boxes into
' MojArtikl, checks bar codes and may send the article to a web service. Last, it copies the
' characteristic and OEM grid rows into MojArtikl. The private helpers below are the pieces of
' that chain. The result is False when a blocking check fails or the user declines a question;
' otherwise it is the bar-code outcome, which the web transfer may replace.
Imports TP_DAJ_DEK_TYPE

Partial Public Class MaskArt
    Inherits MaskOpst


    ''' <summary>
    ''' Blocking checks return False at once, and warnings via Msg.Por let the code continue. A
    ''' Msg.Norrelor question returns False only when the user answers no, so the order of the
    ''' checks decides which message the user sees first.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim BarKodOk As Boolean
        Dim AltSifPoso As String

        ' For a new article with unique alternate codes, the code is always replaced by the next
        ' free one. The value is written to both the text box and MojArtikl so the form and the
        ' object agree.
        If bAltSifUniq = "D" AndAlso MojArtikl.SostObj = SostDataObj.DefiniranNov Then
            AltSifPoso = ""
            ' AltSifPoso starts as "" so the ByRef call has a value. OrElse means the trim runs
            ' only after a successful lookup, and a blank result also blocks.
            If Not UnvMater.NajdiSlednaAltSifra(AltSifPoso) OrElse AltSifPoso.Trim() = "" Then
                MsgBox(resTek.GetStrRob("sifra-web"))
                Return False
            End If
            txtAltSifra.Text = AltSifPoso
            MojArtikl.AltSifra = txtAltSifra.Text

        End If

        ' This flag refuses confirmation before any field is checked.
        If PonistiPriPotvrda Then
            Msg.Kazi("nedozv-ovoj-obj", EkranOpst.PrefixDaKod & "otkazi-go-podatokot")
            Return False
        End If
        'Generiranje sifra za artikl
        If TekParam.DM5 = "D" AndAlso MojArtikl.SostObj = SostDataObj.DefiniranNov Then
            ' Runs before the field checks below, so a new code is obtained even if a later check
            ' then fails.
            ObezbediSifraArtikl()
        End If

        ' The empty Then branch means a non-blank Drugo1 passes. Only a blank one blocks, and only
        ' when either of the two settings applies.
        If TekParam.KonvZelezo = "D" OrElse TekParam.Kgr_AltKolic = "P" Then
            If MojArtikl.Drugo1.Trim <> "" Then
            Else
                MsgBox("Ne e vnesena CENOVNA KATEGORIJA")
                Return False
            End If
        End If

        ' Only the Selviria mask variant requires Drugo7.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria AndAlso MojArtikl.Drugo7.Trim() = "" Then
            Msg.Kazi("ne-e-vnes-proizv-grupa")
            Return False
        End If

        'KONTROLI
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            'Ako e vnesen txtAltIme, a txtIme e prazno, pravi txtIme.Text = AltIme
            If txtIme.Text.Trim() = "" AndAlso txtAltIme.Text.Trim() <> "" Then
                ' The alternate name is copied only if its trimmed length is at most 40. For
                ' example, a 45-character alternate name leaves the name empty, and the
                ' required-name check below then decides.
                If txtAltIme.Text.Trim().Length <= 40 Then
                    txtIme.Text = txtAltIme.Text
                    MojArtikl.ImeArt = txtIme.Text
                End If
            End If
            If txtImeArt2.Text.Trim() = "" AndAlso txtIme.Text.Trim() <> "" Then
                ' Runs after the copy above, so a name just taken from txtAltIme can cascade into
                ' the short name. AdjSirKratkoIme is applied only when the trimmed name fits
                ' MaxSirKratkoImeDM.
                If txtIme.Text.Trim().Length <= MaxSirKratkoImeDM Then
                    txtImeArt2.Text = AdjSirKratkoIme(txtIme.Text)
                    MojArtikl.ImeArt2 = txtImeArt2.Text
                End If
            End If

        End If

        If TekParam.KatalBrSys = "D" Then
            ' AltIme2 is required here, and SmestiPrvBarKod is reached only after it passes.
            If MojArtikl.AltIme2.Trim = "" Then
                JaviKontrSlob("zadolz_pole", bAltIme2_Opis)
                Return False
            End If


            If TekParam.FirmaSoMagR Then
                SmestiPrvBarKod()
            End If

        End If
        ' Each branch reports one field through JaviKontr or Msg.Kazi and stops. The conditions
        ' that also test TekParam.DM5 are skipped when only UpMalArt is set.
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then

            If MojArtikl.ImeArt.Trim = "" Then
                JaviKontr("zadolz_pole", "m-imeart")
                Return False
            ElseIf DozvArtUnicode <> "D" AndAlso Not UnvUnicode.CistAsciiE(MojArtikl.ImeArt) Then
                JaviKontr("nedozv-karakter", "m-imeart")
                Return False
            ElseIf MojArtikl.ImeArt2.Trim = "" Then
                JaviKontr("zadolz_pole", "kratko-ime")
                Return False
            ElseIf DozvArtUnicode <> "D" AndAlso Not UnvUnicode.CistAsciiE(MojArtikl.ImeArt2) Then
                JaviKontr("nedozv-karakter", "kratko-ime")
                Return False
            ElseIf MojArtikl.EdM.Trim = "" Then
                JaviKontr("zadolz_pole", "edm")
                Return False
            ElseIf Not UnvUnicode.CistAsciiE(MojArtikl.EdM) Then
                JaviKontr("nedozv-karakter", "edm")
                Return False
            ElseIf MojArtikl.KategArt <> "0" AndAlso MojArtikl.KategArt <> "1" AndAlso MojArtikl.KategArt <> "2" Then
                JaviKontr("nedozv_sodrzina_pole", "kateg-art")
                Return False
            ElseIf MojArtikl.PodTipUsl <> "8" AndAlso MojArtikl.PodTipUsl <> "9" AndAlso TekParam.DM5 = "D" Then
                JaviKontr("nedozv_sodrzina_pole", "podtip-usl")
                Return False
            ElseIf Konv.ObjVoInt(MojArtikl.Sifra_TipArtZal) <= 0 AndAlso TekParam.DM5 = "D" Then
                JaviKontr("zadolz_pole", "tipart-zazal")
                Return False
            ElseIf Konv.ObjVoInt(MojArtikl.DrgPodel) <= 0 Then
                JaviKontr("zadolz_pole", "brand")
                Return False
            ElseIf Konv.ObjVoInt(MojArtikl.Kto.Trim) <= 0 Then
                JaviKontr("zadolz_pole", "p-komint_dob")
                Return False
            ElseIf Konv.ObjVoInt(MojArtikl.Sifra_Pat_Man) <= 0 Then
                JaviKontr("zadolz_pole", "man-art")
                Return False
            ElseIf Konv.ObjVoInt(MojArtikl.Sifra_Pat_Ref) <= 0 Then
                JaviKontr("zadolz_pole", "ref-art")
                Return False
            ElseIf Not UnvDM.OdgovaraPat(MojArtikl.Sifra_Pat_Man, "M", "2") Then
                JaviKontr("proveri-manager", "man-art")
                Return False
            ElseIf Not UnvDM.OdgovaraPat(MojArtikl.Sifra_Pat_Ref, "R", "2") Then
                JaviKontr("proveri-referent", "ref-art")
                Return False
            ElseIf MojArtikl.Datum_Art_Poc > MojArtikl.Datum_Art_Kr Then
                JaviKontr("nedozv-opseg-datumi", "dat-art-vlist")
                Return False
            ElseIf Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_Poc) OrElse _
                    Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_Kr) Then
                JaviKontr("proveri-datum", "dat-art-vlist")
                Return False
            ElseIf MojArtikl.Datum_Art_MozeNar_Poc > MojArtikl.Datum_Art_MozeNar_Kr Then
                JaviKontr("nedozv-opseg-datumi", "dat-art-mozenar")
                Return False

            ElseIf Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_MozeNar_Poc) OrElse _
                    Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_MozeNar_Kr) Then
                JaviKontr("proveri-datum", "dat-art-mozenar")
                Return False
            ElseIf MojArtikl.Datum_Art_MozePriem_Poc > MojArtikl.Datum_Art_MozePriem_Kr Then
                JaviKontr("nedozv-opseg-datumi", "dat-art-mozepriem")
                Return False
            ElseIf Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_MozePriem_Poc) OrElse _
                    Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_MozePriem_Kr) Then
                JaviKontr("proveri-datum", "dat-art-mozepriem")
                Return False
            ElseIf Konv.ObjVoInt(MojArtikl.Sifra_LayOutUnit) <= 0 Then
                JaviKontr("zadolz_pole", "layout-unit")
                Return False
            ElseIf MojArtikl.IzvorNab <> "0" AndAlso MojArtikl.IzvorNab <> "1" Then
                JaviKontr("nedozv_sodrzina_pole", "izvor-nab")
                Return False
            ElseIf MojArtikl.IzvorNab <> "0" AndAlso MojArtikl.PrivLabel = "D" Then
                Msg.Kazi("priv-label-mora-centr")
                Return False
            ElseIf MojArtikl.SeVodiNaZaliha = "N" AndAlso MojArtikl.Sifra_TipArtZal = "1" Then
                Msg.Kazi("trg-art-se-vodi-na-zal")
                Return False
            ElseIf TekParam.DM5 = "D" AndAlso Not Odgovara_SeVodiNaZal_Tip() Then
                Msg.Kazi("tip-art-vs-vodi-na-zal")
                Return False
            ElseIf Not UnvUnicode.CistAsciiE(MojArtikl.AltSifra) Then
                Msg.Kazi("nedozv-karakter", ".(LAN)")
                Return False
            ElseIf Not UnvUnicode.CistAsciiE(MojArtikl.AltIme) Then
                JaviKontr("nedozv-karakter", "ime-kaj-dob")
                Return False
            ElseIf Not PostoiPresmetkovnaGrupa() Then
                Msg.Kazi("presm-grupa-ne-postoi-za-dob")
                Return False
            ElseIf MojArtikl.PrivLabel = "D" AndAlso MojArtikl.Specena <= 0 Then
                Msg.Kazi("priv-label-mora-cena-eur")
                Return False
            ElseIf MojArtikl.Kolic_Etalon > 99999 OrElse MojArtikl.Kolic_Etalon < 0 Then
                JaviKontr("nedozv-opseg", "kolic-spor-cena")
                Return False
            End If

        ElseIf TekParam.UpMal Then
            If Not PostoiPresmetkovnaGrupa() Then
                Msg.Kazi("presm-grupa-ne-postoi-za-dob")
                Return False
            ElseIf DozvArtUnicode <> "D" AndAlso Not UnvUnicode.CistAsciiE(MojArtikl.ImeArt) Then
                JaviKontr("nedozv-karakter", "m-imeart")
                Return False
            ElseIf MojArtikl.EdM.Trim = "" Then
                JaviKontr("zadolz_pole", "edm")
                Return False
            ElseIf Konv.ObjVoInt(MojArtikl.Kto.Trim) <= 0 Then
                JaviKontr("zadolz_pole", "p-komint_dob")
                Return False
            ElseIf MojArtikl.Datum_Art_Poc > MojArtikl.Datum_Art_Kr Then
                JaviKontr("nedozv-opseg-datumi", "dat-art-vlist")
                Return False
            ElseIf Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_Poc) OrElse _
                    Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_Kr) Then
                JaviKontr("proveri-datum", "dat-art-vlist")
                Return False
            ElseIf MojArtikl.Datum_Art_MozeNar_Poc > MojArtikl.Datum_Art_MozeNar_Kr Then
                JaviKontr("nedozv-opseg-datumi", "dat-art-mozenar")
                Return False
            ElseIf Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_MozeNar_Poc) OrElse _
                    Not UnvDM.MinMaxGodinaVaznost((MojArtikl.Datum_Art_MozeNar_Kr)) Then
                JaviKontr("proveri-datum", "dat-art-mozenar")
                Return False
            ElseIf MojArtikl.Datum_Art_MozePriem_Poc > MojArtikl.Datum_Art_MozePriem_Kr Then
                JaviKontr("nedozv-opseg-datumi", "dat-art-mozepriem")
                Return False
            ElseIf Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_MozePriem_Poc) OrElse _
                    Not UnvDM.MinMaxGodinaVaznost(MojArtikl.Datum_Art_MozePriem_Kr) Then
                JaviKontr("proveri-datum", "dat-art-mozepriem")
                Return False
            End If
        End If
        ' A completeness prompt rather than a hard rule. The price question is reached only when
        ' every basic field is filled, so the user gets at most one question, and answering no
        ' returns False.
        If bOptimMaskArt = "1" Then
            With MojArtikl
                If .AltIme.Trim <> "" AndAlso .AltIme2.Trim <> "" AndAlso .EdM.Trim <> "" AndAlso .DeklArt.Trim <> "" AndAlso .Kto.Trim <> "" AndAlso .DrgPodel.Trim <> "" AndAlso .Tezina > 0 AndAlso .BrutoTezina > 0 AndAlso .RokTraDen > 0 AndAlso .CarBroj.Trim <> "" Then
                    If .Dogcena > 0 AndAlso .Malcena > 0 AndAlso .Gotcena > 0 AndAlso .Specena > 0 AndAlso .Fakturna > 0 Then
                    Else
                        If Msg.Norrelor("zadolz_polinja-ceni", DaNe.Ne, True) Then
                        Else
                            Return False
                        End If
                    End If
                Else
                    If Msg.Norrelor("zadolz_polinja", DaNe.Ne, True) Then
                    Else
                        Return False
                    End If
                End If
            End With
        End If
        ' Must run before ProveriBarKod so that check sees ProveriIstBarKod already set to Ne.
        If bAvtoDel = "D" Then
            MojArtikl.ProveriIstBarKod = DaNe.Ne
        End If

        ' Placed before ProveriBarKod so the bar code it sets is checked too.
        If bSifraVoBar = "D" Then
            StaviSifraVoBar()
        End If

        BarKodOk = ProveriBarKod()

        If BarKodOk AndAlso TekParam.NomSoPak = "P" Then
            StaviKomercPakOdBar()
        End If
        If BarKodOk Then
            If TekParam.DM5 = "D" OrElse TekParam.UpMalArt OrElse TekParam.UpMal Then
                ' EAN validation is skipped entirely when ProvMaskiPriZatv is "N".
                If TekParam.ProvMaskiPriZatv <> "N" Then
                    'Provera validnost na sekoj EAN bar-kod
                    If Not ProverkiEANBarKodovi() Then
                        Return False
                    End If
                End If
                ' With no bar code at all, UpMal asks the user. DM5 and UpMalArt block unless
                ' KategArt is "1".
                If Not ImaBaremEdenBarKod() Then
                    If TekParam.UpMal Then
                        If Not Msg.Norrelor("nema-bar-kod", "", DaNe.Ne, True) Then
                            Return False
                        End If

                    ElseIf MojArtikl.KategArt <> "1" Then
                        Msg.Kazi("mora-da-ima-bar-kod")
                        Return False
                    End If
                End If
            End If
        End If
        ' ProvImaPodel is a string of flag characters. For example, "13B" checks lstDrugo1,
        ' lstDrugo3 and lstSifBrand. These checks only warn and never change the result.
        If ProvImaPodel <> "" Then
            If ProvImaPodel.IndexOf("1") >= 0 Then
                ProvPodelba(lstDrugo1, AltIm.NajdiOpcImeMaska("p-pod_art1"))
            End If
            If ProvImaPodel.IndexOf("2") >= 0 Then
                ProvPodelba(lstDrugo2, AltIm.NajdiOpcImeMaska("p-pod_art2"))
            End If
            If ProvImaPodel.IndexOf("3") >= 0 Then
                ProvPodelba(lstDrugo3, AltIm.NajdiOpcImeMaska("p-pod_art3"))
            End If
            If ProvImaPodel.IndexOf("4") >= 0 Then
                ProvPodelba(lstDrugo4, AltIm.NajdiOpcImeMaska("p-pod_art4"))
            End If
            If ProvImaPodel.IndexOf("5") >= 0 Then
                ProvPodelba(lstDrugo5, AltIm.NajdiOpcImeMaska("p-pod_art5"))
            End If
            If ProvImaPodel.IndexOf("6") >= 0 Then
                ProvPodelba(lstDrugo6, AltIm.NajdiOpcImeMaska("p-pod_art6"))
            End If
            If ProvImaPodel.IndexOf("7") >= 0 Then
                ProvPodelba(lstDrugo7, AltIm.NajdiOpcImeMaska("p-pod_art7"))
            End If
            If ProvImaPodel.IndexOf("B") >= 0 Then
                ProvPodelba(lstSifBrand, AltIm.NajdiOpcImeMaska("brand"))
            End If
        End If

        ' Cleared here and set again only by a successful web transfer.
        MojArtikl.Prenesen = ""

        ' The transfer runs only when the bar codes passed and both settings are "D". Its result
        ' replaces BarKodOk.
        If BarKodOk AndAlso OdmaPrenos = "D" AndAlso Turni = "D" Then
            BarKodOk = ProbajPratiWebArt()
        End If

        ' A missing account only warns, and the warning is turned off when the string setting
        ' PreduprKontoVoKata is "N".
        If TekParam.KontoVoKata = "D" AndAlso TekParam.ZemiStr("PreduprKontoVoKata").Trim() <> "N" Then
            If txtKtoAnal.Text.Trim() = "" Then
                Msg.Por("nema_konto")
            End If
        End If

        ' Reached whenever no earlier check returned, so the grids are copied even when BarKodOk
        ' is False.
        StaviKarakteristiki()

        If TekParam.OEMDali Then
            StaviOEM()
        End If
        Return BarKodOk

    End Function

    ''' <summary>
    ''' A name starting with PrefixNeKod is literal text with the prefix stripped, and any other
    ''' name is a resource key. A blank selection gives only a warning.
    ''' </summary>
    Private Sub ProvPodelba(ByVal lstPodel As OpstTugaComboBox, ByVal ImePodel As String)

        If ImePodel.StartsWith(EkranOpst.PrefixNeKod) Then
            ImePodel = EkranOpst.OcistiOdPrefix(ImePodel, EkranOpst.PrefixNeKod)
        Else
            ImePodel = resTek.GetStrRob(ImePodel)
        End If
        If lstPodel.SelektiranaSifra().Trim() = "" Then
            Msg.Por("nevnesen", ImePodel)
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when the stock type record loads and its SeVodiZalihaProd disagrees with
    ''' the article on being "D". For example, type "D" with article "N" fails, while type "N" with
    ''' article "X" passes because neither is "D".
    ''' </summary>
    Private Function Odgovara_SeVodiNaZal_Tip() As Boolean
        Dim SeVodiNaZal As String
        SeVodiNaZal = MojArtikl.SeVodiNaZaliha
        Dim SifTipZal As String = MojArtikl.Sifra_TipArtZal
        Dim pomG As Greski

        'Ako e trgov-artikl
        If Konv.TxtVoInt(SifTipZal) > 0 Then
            'prov sevodi-zalihaProd
            Dim pomT As New BazaTipArtZal
            Dim UspPod As Boolean
            UspPod = pomT.Podigni(SifTipZal, PodigniOpcii.Postoecki, pomG)
            If UspPod Then
                If pomT.SeVodiZalihaProd = "D" AndAlso SeVodiNaZal <> "D" Then
                    Return False
                ElseIf pomT.SeVodiZalihaProd <> "D" AndAlso SeVodiNaZal = "D" Then
                    Return False
                End If
            Else
                'Greska, ne mora da sovpadnat
                Return True
            End If
        Else
            ' A code of zero or below means there is no stock type, so there is nothing to
            ' compare.
            Return True
        End If
        Return True
    End Function


    ''' <summary>
    ''' A non-blank main Nom is enough. Otherwise any non-blank entry in BarKodovi counts, and a
    ''' Nothing array gives False.
    ''' </summary>
    Private Function ImaBaremEdenBarKod() As Boolean
        Dim Pom As String
        Dim i As Integer
        If Konv.ObjVoStr(MojArtikl.Nom).Trim() <> "" Then
            Return True
        Else
            If MojArtikl.BarKodovi Is Nothing Then
                Return False
            Else
                For i = 0 To MojArtikl.BarKodovi.Length - 1
                    Pom = MojArtikl.BarKodovi(i).Nom.Trim()
                    If Pom <> "" Then
                        Return True
                    End If
                Next
                Return False
            End If
        End If
    End Function

    Private Function ProverkiEANBarKodovi() As Boolean
        Dim BarProver As Boolean
        Dim Pom As String
        Dim i As Integer
        ' BarProver starts True and is combined with And, not AndAlso. Every non-blank code, main
        ' or extra, is passed to ProveriKaziValidenEAN even after one fails.
        BarProver = True
        If Konv.ObjVoStr(MojArtikl.Nom).Trim() <> "" Then
            BarProver = BarProver And UnvBarKod.ProveriKaziValidenEAN(MojArtikl.Nom)
        End If
        If Not MojArtikl.BarKodovi Is Nothing Then
            For i = 0 To MojArtikl.BarKodovi.Length - 1
                Pom = MojArtikl.BarKodovi(i).Nom.Trim()
                If Pom <> "" Then
                    BarProver = BarProver And UnvBarKod.ProveriKaziValidenEAN(Pom)
                End If
            Next
        End If
        ' When ForsEANTocen is "D", an invalid EAN always blocks; otherwise the user may accept
        ' the codes anyway.
        If Not BarProver AndAlso TekParam.ForsEANTocen <> "D" Then
            If Msg.Norrelor("sepak-prifati-barkodovi", DaNe.Ne, True) Then
                BarProver = True
            End If
        End If
        Return BarProver
    End Function

    'Stavi gi karakteristikite
    Private Sub StaviKarakteristiki()
        Dim SifKarakt As String
        Dim ImeKarakt As String
        Dim i As Integer
        Dim n As Integer
        Dim BrRed As Integer
        Dim Karakteristiki As BazaArtikl.Karakteristiki()

        'Odredi go N-brot na Redici vo  lstKarakt
        n = -1
        BrRed = lstKarakt.BrojNaRedici

        ' The grid rows are read 1-based (i+1), and n marks the last filled slot from -1. The
        ' array is sized from the row count and trimmed afterwards. For example, 5 rows with 3
        ' complete give upper bound 2, and with none complete n stays -1, which leaves an empty
        ' array. SifKarakt must parse as an Int16, or Convert.ToInt16 throws.
        ReDim Karakteristiki(BrRed)
        For i = 0 To BrRed - 1
            SifKarakt = lstKarakt.Pole("Sifra_Karakt", i + 1).Trim()
            ImeKarakt = lstKarakt.Pole("Karakt", i + 1).Trim()
            If SifKarakt <> "" AndAlso ImeKarakt <> "" Then
                n = n + 1
                Karakteristiki(n).Sifra_Karakt = Convert.ToInt16(SifKarakt)
                Karakteristiki(n).Karakt = ImeKarakt
            End If
        Next
        ReDim Preserve Karakteristiki(n)
        MojArtikl.Karakt = Karakteristiki
    End Sub

    'Stavi gi OEM-brojki
    Private Sub StaviOEM()
        Dim OEMBroj As String
        Dim i As Integer
        Dim n As Integer
        Dim BrRed As Integer
        Dim KatartOEM As BazaArtikl.KatartOemStru()

        'Odredi go N-brot na Redici vo  lstOEM
        n = -1
        BrRed = lstOEM.BrojNaRedici

        ' The same fill-and-trim pattern. RbrOEM numbers only the non-blank rows, so the grid rows
        ' "A", "", "B" become RbrOEM 1 and 2. Sifra_Art is taken from txtSifra.
        ReDim KatartOEM(BrRed)
        For i = 0 To BrRed - 1
            OEMBroj = lstOEM.Pole("oem", i + 1).Trim()
            If OEMBroj <> "" Then
                n = n + 1
                With KatartOEM(n)
                    .Sifra_Art = txtSifra.Text.Trim()
                    .OEMBroj = OEMBroj
                    .OpisOEM = ""
                    .RbrOEM = n + 1
                End With

            End If
        Next
        ReDim Preserve KatartOEM(n)
        MojArtikl.KatartOEM = KatartOEM
    End Sub

    ''' <summary>
    ''' UpdType is "NOV" for a new article, "POST" for one loaded from the database, and ""
    ''' otherwise. If creating the service or any call throws, the code shows the message and
    ''' returns True, so transfer failures do not block confirmation. Only declining the conflict
    ''' question returns False.
    ''' </summary>
    Private Function ProbajPratiWebArt() As Boolean
        Dim BarkodSor As String
        Dim ref_art As String
        Dim ArtikliWeb As System.Data.DataSet
        Dim BarKodoviWeb As System.Data.DataSet
        Dim UpdType As String
        Dim MesPort As String
        Dim msgerr As String
        Dim wts As WebRefSrv.wTrgSrv

        ArtikliWeb = New System.Data.DataSet
        BarKodoviWeb = New System.Data.DataSet
        UpdType = ""
        If MojArtikl.SostObj = SostDataObj.DefiniranNov Then
            UpdType = "NOV"
        ElseIf MojArtikl.SostObj = SostDataObj.DefiniranOdBaza Then
            UpdType = "POST"
        End If
        FormirajDataSetArt(ArtikliWeb)
        FormirajDataSetBar(BarKodoviWeb)
        MesPort = ""
        MojArtikl.Prenesen = MesPort
        Try
            wts = New WebRefSrv.wTrgSrv
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return True
        End Try
        ' Setting the function name sets the default result, which is returned when control falls
        ' out of the Try block.
        ProbajPratiWebArt = True
        ref_art = txtSifra.Text

        Try
            ' The first call passes "D". If it fails and reports a conflicting bar code in
            ' BarkodSor, the user may retry with "N" after BarkodSor is cleared. Prenesen takes
            ' MesPort only after a successful call, and any other failure just shows msgerr and
            ' keeps True.
            If Not wts.ProveriArt(ref_art, ArtikliWeb, BarKodoviWeb, UpdType, msgerr, BarkodSor, "D", MesPort) Then
                'Greska, postoi sifra so razlicen bar-kod veke vo drugiot objekt;
                If BarkodSor <> "" Then
                    Dim resp As ResN
                    resp = ResNasi.ResNorrelorDaj()
                    Dim prod As String
                    prod = resp.GetStrRob("prodolzi")
                    If Msg.Norrelor("imaartsobarkod", BarkodSor & prod, DaNe.Ne, True) Then
                        BarkodSor = ""
                        If Not wts.ProveriArt(ref_art, ArtikliWeb, BarKodoviWeb, UpdType, msgerr, BarkodSor, "N", MesPort) Then
                            MessageBox.Show("NE MOZE DA SE VNESE ARTIKL VO DRUGIOT OBJ. " & vbCrLf + msgerr)
                        Else
                            MojArtikl.Prenesen = MesPort
                        End If
                    Else
                        ProbajPratiWebArt = False
                    End If
                    resp = Nothing
                Else
                    MessageBox.Show("NE MOZE DA SE VNESE ARTIKL VO DRUGIOT OBJ. " & vbCrLf + msgerr)
                End If
            Else
                MojArtikl.Prenesen = MesPort
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return True
        End Try
    End Function

End Class
