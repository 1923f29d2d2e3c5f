' Holds application-wide settings in shared fields and fills them from a Konfig.xml file in the
' folder given by modPrv.PatekaKonfig. Until ZemiOsnPodOdKonfig runs, each field keeps its
' declared initializer. ZemiOsnPodOdKonfig then calls ZemiKonfig once per setting, and each call
' reopens the file and scans it from the start for the first element with the requested name.
' ZemiKonfig gives an empty string for an absent element, so a field like FiscPort or DraftFaktVis
' takes that empty value. Only the two languages, DefKartEkrMaska, PocDatKartEkr and UsrPreferDozv
' fall back to a default. ZemiDrugXML does the same lookup against any other file.
Imports System.Xml

Public Class Zemi

    ''' <summary>
    ''' Fallback language codes, applied when the configured JazikIzv or JazikEkr is missing or only
    ''' whitespace.
    ''' </summary>
    Const JazikIzvDef As String = "MK"
    Const JazikEkrDef As String = "MK"

    Public Shared DefObrazecPriem As String = ""
    Public Shared SoDialUp As String = ""
    Public Shared MojaOrgEd As String = ""
    Public Shared MojaOrgEd1 As String = ""
    Public Shared RasknPodgSamo As String = ""
    Public Shared PratiPromCenaNaKasa As String = ""
    Public Shared PratiPromCenaNaKasaW As String = ""

    Public Shared ImeNaDialUp As String = ""
    Public Shared ImePret As String
    Public Shared AdresaPret As String
    Public Shared MestoPret As String
    ''' <summary>
    ''' Filled by converting the AltBoja1..3 texts with Konv.TxtVoInt, not read as integers
    ''' directly.
    ''' </summary>
    Public Shared AltRgb1 As Integer
    Public Shared AltRgb2 As Integer
    Public Shared AltRgb3 As Integer

    Public Shared FiscPrn As String = ""
    Public Shared PrinceVaga As String = ""
    Public Shared FiscPort As String = "COM1"
    Public Shared FiscPrnDriver As String = ""
    Public Shared FiscPortAcc As String = ""
    Public Shared FiscPrnFile As String = ""
    Public Shared FiscPrnKomanda As String = ""

    Public Shared SmetkaPrn As String = ""
    Public Shared AltPrn As String = ""
    Public Shared DrugDefPrn As String = ""
    ''' <summary>
    ''' Kept as strings, exactly as the config text gives them; the initial values survive only if
    ''' ZemiOsnPodOdKonfig is never called.
    ''' </summary>
    Public Shared DraftFaktVis As String = "17290"
    Public Shared DraftFaktSir As String = "11900"
    Public Shared DraftSmaYOff As String = "5400"
    Public Shared Draft15 As String = "N"
    Public Shared Draft20 As String = "N"

    Public Shared NaslovFraOgr As String = ""
    Public Shared NaslovFra1 As String = ""
    Public Shared NaslovFra2 As String = ""
    Public Shared NaslovFra3 As String = ""

    Public Shared Telefon As String
    Public Shared Ziro As String
    Public Shared Banka As String
    Public Shared Posta As String
    Public Shared DDVBroj As String

    Public Shared KadeSaveExcel As String = "C:\"

    Public Shared JazikIzv As String = JazikIzvDef
    Public Shared JazikEkr As String = JazikEkrDef

    Public Shared IzmMatPredupredi As String
    Public Shared IzmFinPredupredi As String

    Public Shared DefPaperSize As String = ""
    Public Shared PrikVredn As String = ""
    Public Shared KasaPrimiPrn As String = ""
    Public Shared DraftFaktVisProred As String = ""
    Public Shared OgraniciSamoNaOrgedIzv As String = ""
    Public Shared OgraniciSamoNaOrgedVns As String = ""
    Public Shared OgraniciFinDok As String = ""

    Public Shared VoObjektSme As String = ""

    Public Shared DefKartEkrMaska As String = "E"

    ''' <summary>
    ''' Overwritten only when the config value is non-empty, so this initial text stays when the
    ''' element is absent.
    ''' </summary>
    Public Shared PocDatKartEkr As String = "01/01/2003"

    Public Shared UsrPreferDozv As String = "D"

    Public Shared MeniProdDali As String = ""
    Public Shared MeniProdMatDok As String = ""

    Public Shared FiksenBrend As String = ""
    Public Shared PosebniMaski As String = ""

    Public Shared MeniOznPC As String = ""
    Public Shared POE_PC As String = ""
    Public Shared ZOE_PC As String = ""
    Public Shared NOE_PC As String = ""

    Public Shared OrgProizSoLot As String = ""
    Public Shared OrgTrosSoLot As String = ""
    Public Shared PresmCiniZapPrerab As String = ""
    Public Shared OrgEdSoCeniKasaXML As Integer = 0
    Public Shared PrefArtVoScanpal As String = ""
    Public Shared SlednaSifArtDoLok As Integer = 0
    Public Shared ProizOrgTrosok As String = ""
    Public Shared ProizOrgProizv As String = ""
    Public Shared OpisiVoXML As String = ""
    Public Shared MozePromDatUplKor As String = ""

    Public Shared ZapisnTipDTros As String = ""
    Public Shared ZapisnTipDProiz As String = ""

    Public Shared XPrikZalWHM As String = ""

    Public Shared DefSifKup As String = ""

    Public Shared DozvoleniNarDok As String = ""

    Public Shared DaliMargento As String = ""

    ''' <summary>
    ''' Builds the path by plain concatenation, so PatekaKonfig must already end with a path
    ''' separator. Elements are matched by exact, case-sensitive name at any depth, and the first
    ''' match wins. ReadInnerXml returns the child markup as raw XML text, so nested tags or escaped
    ''' characters come back unparsed; an empty element gives "". A missing file raises an exception
    ''' from Read rather than returning "".
    ''' </summary>
    Public Shared Function ZemiKonfig(ByVal sPole As String) As String
        Dim reader As New XmlTextReader(modPrv.PatekaKonfig & "Konfig.xml")
        ' Clearing the resolver stops the reader from fetching external DTDs or entities named in
        ' the file.
        reader.XmlResolver = Nothing
        While reader.Read()
            ' Skips whitespace, comments and processing instructions so that the name test sees
            ' content nodes.
            reader.MoveToContent()
            ' Only detect start elements.
            If reader.NodeType = XmlNodeType.Element And reader.Name = sPole Then
                Dim VratiGo As String
                VratiGo = reader.ReadInnerXml
                reader.Close()
                Return VratiGo
            End If
        End While
        reader.Close()
        Return ""
    End Function

    ''' <summary>
    ''' Same scan as ZemiKonfig but for any folder and file name, and it checks that the file exists
    ''' first. When the file is missing or the element is not found, the function ends without a
    ''' Return and so gives Nothing rather than "". Callers must handle that.
    ''' </summary>
    Public Shared Function ZemiDrugXML(ByVal PatekaXML As String, ByVal ImeXML As String, ByVal sPole As String) As String
        Dim reader As XmlTextReader
        If System.IO.File.Exists(PatekaXML & ImeXML) Then
            reader = New XmlTextReader(PatekaXML & ImeXML)
            reader.XmlResolver = Nothing
            While reader.Read()
                reader.MoveToContent()
                ' Only detect start elements.
                If reader.NodeType = XmlNodeType.Element And reader.Name = sPole Then
                    Dim VratiGo As String
                    VratiGo = reader.ReadInnerXml
                    reader.Close()
                    Return VratiGo
                End If
            End While
            reader.Close()
        End If
    End Function

    ''' <summary>
    ''' Rescans the whole file once per setting, so load time grows with the number of settings
    ''' times the file size. modPrv.MeniOznPCIkona must already be set before this runs, because it
    ''' decides MeniOznPC below.
    ''' </summary>
    Public Shared Sub ZemiOsnPodOdKonfig()
        ImePret = ZemiKonfig("IMEPRET")

        AdresaPret = ZemiKonfig("ADRESA")

        MestoPret = ZemiKonfig("SMESTO")

        AltRgb1 = Konv.TxtVoInt(ZemiKonfig("AltBoja1"))
        AltRgb2 = Konv.TxtVoInt(ZemiKonfig("AltBoja2"))
        AltRgb3 = Konv.TxtVoInt(ZemiKonfig("AltBoja3"))

        DefObrazecPriem = ZemiKonfig("KojaKalk")

        SoDialUp = ZemiKonfig("SoDialUp")

        MojaOrgEd = ZemiKonfig("MojaOrgEd")
        If MojaOrgEd IsNot Nothing Then
            MojaOrgEd = MojaOrgEd.Trim
        End If
        MojaOrgEd1 = ZemiKonfig("MojaOrgEd1")
        If MojaOrgEd1 IsNot Nothing Then
            MojaOrgEd1 = MojaOrgEd1.Trim
            ' Only a value prefixed with "D" is kept, minus that prefix. For example, " D12 "
            ' trims to "D12" and becomes "12", while "12" becomes "".
            If MojaOrgEd1.StartsWith("D") Then
                MojaOrgEd1 = MojaOrgEd1.Substring(1)
            Else
                MojaOrgEd1 = ""
            End If
        End If

        RasknPodgSamo = ZemiKonfig("RasknPodgSamo")

        PratiPromCenaNaKasa = ZemiKonfig("PratiPromCenaNaKasa")
        PratiPromCenaNaKasaW = ZemiKonfig("PratiPromCenaNaKasaW")

        ImeNaDialUp = ZemiKonfig("ImeNaDialUp")

        FiscPrn = ZemiKonfig("FiscPrn")
        ' Replaces the "COM1" initializer even when the config holds an empty element or none.
        FiscPort = ZemiKonfig("FiscPort")
        FiscPrnDriver = ZemiKonfig("FiscPrnDriver")
        FiscPortAcc = ZemiKonfig("FiscPortAcc")
        FiscPrnFile = ZemiKonfig("FiscPrnFile")
        FiscPrnKomanda = ZemiKonfig("FiscPrnKomanda")

        SmetkaPrn = ZemiKonfig("SmetkaPrn")
        DraftFaktVis = ZemiKonfig("DraftFaktVis")
        DraftFaktSir = ZemiKonfig("DraftFaktSir")
        DraftSmaYOff = ZemiKonfig("DraftSmaYOff")
        Draft15 = ZemiKonfig("Draft15")
        Draft20 = ZemiKonfig("Draft20")

        NaslovFraOgr = ZemiKonfig("NaslovFraOgr")
        NaslovFra1 = ZemiKonfig("NaslovFra1")
        NaslovFra2 = ZemiKonfig("NaslovFra2")
        NaslovFra3 = ZemiKonfig("NaslovFra3")

        AltPrn = ZemiKonfig("AltPrn")
        DrugDefPrn = ZemiKonfig("DrugDefPrn")

        Telefon = ZemiKonfig("Telefon")
        Ziro = ZemiKonfig("Ziro")
        Banka = ZemiKonfig("Banka")
        Posta = ZemiKonfig("Posta")
        DDVBroj = ZemiKonfig("DDVBroj")

        KadeSaveExcel = ZemiKonfig("KadeSaveExcel")

        JazikIzv = ZemiKonfig("JazikIzv")
        ' A whitespace-only value counts as blank here, but a non-blank value is stored untrimmed,
        ' so " EN" keeps its leading space.
        If JazikIzv Is Nothing OrElse JazikIzv.Trim = "" Then JazikIzv = JazikIzvDef
        JazikEkr = ZemiKonfig("JazikEkr")
        If JazikEkr Is Nothing OrElse JazikEkr.Trim = "" Then JazikEkr = JazikEkrDef

        DefPaperSize = ZemiKonfig("DefPaperSize")
        PrikVredn = ZemiKonfig("PrikVredn")

        OgraniciSamoNaOrgedIzv = ZemiKonfig("OgraniciSamoNaOrgedIzv")
        OgraniciSamoNaOrgedVns = ZemiKonfig("OgraniciSamoNaOrgedVns")

        OgraniciFinDok = ZemiKonfig("OgraniciFinDok")

        VoObjektSme = ZemiKonfig("VoObjektSme")

        MeniProdDali = ZemiKonfig("MeniProdDali")

        MeniProdMatDok = ZemiKonfig("MeniProdMatDok")

        KasaPrimiPrn = ZemiKonfig("KasaPrimiPrn")
        DraftFaktVisProred = ZemiKonfig("DraftFaktVisProred")

        Dim KartEkrMaska As String
        KartEkrMaska = ZemiKonfig("DefKartEkrMaska")
        ' VB treats Nothing as equal to "", so both cases keep the default, while a
        ' whitespace-only value replaces it.
        If KartEkrMaska <> "" Then DefKartEkrMaska = KartEkrMaska
        Dim PocDatKartEkrCurr As String
        PocDatKartEkrCurr = ZemiKonfig("PocDatKartEkr")
        If PocDatKartEkrCurr <> "" Then PocDatKartEkr = PocDatKartEkrCurr

        UsrPreferDozv = ZemiKonfig("UsrPreferDozv")
        ' Restores the same "D" as the field initializer, since ZemiKonfig returns "" for an
        ' absent element.
        If UsrPreferDozv = "" Then UsrPreferDozv = "D"

        FiksenBrend = ZemiKonfig("FiksenBrend")
        PosebniMaski = ZemiKonfig("PosebniMaski")
        If PosebniMaski Is Nothing Then PosebniMaski = ""

        Dim ZemiMeniOznPC As String
        ' The config value is read even when it ends up unused, because a non-blank MeniOznPCIkona
        ' in modPrv takes precedence.
        ZemiMeniOznPC = Konv.ObjVoStr(ZemiKonfig("MeniOznPC"))
        If modPrv.MeniOznPCIkona.Trim <> "" Then
            MeniOznPC = modPrv.MeniOznPCIkona
        Else
            MeniOznPC = ZemiMeniOznPC
        End If
        POE_PC = Konv.ObjVoStr(ZemiKonfig("POE"))
        ZOE_PC = Konv.ObjVoStr(ZemiKonfig("ZOE"))
        NOE_PC = Konv.ObjVoStr(ZemiKonfig("NOE"))

        OrgProizSoLot = Konv.ObjVoStr(ZemiKonfig("OrgProizSoLot"))
        OrgTrosSoLot = Konv.ObjVoStr(ZemiKonfig("OrgTrosSoLot"))
        PresmCiniZapPrerab = Konv.ObjVoStr(ZemiKonfig("PresmCiniZapPrerab"))
        ' The element name is lowercase with underscores, and the match is case-sensitive, so it
        ' must appear exactly like this in the file.
        OrgEdSoCeniKasaXML = Konv.ObjVoInt(ZemiKonfig("org_ed_so_ceni_kasa_xml"))

        PrefArtVoScanpal = Konv.ObjVoStr(ZemiKonfig("PrefArtVoScanpal"))
        SlednaSifArtDoLok = Konv.ObjVoInt(ZemiKonfig("SlednaSifArtDoLok"))
        ProizOrgTrosok = Konv.ObjVoStr(ZemiKonfig("ProizOrgTrosok"))
        ProizOrgProizv = Konv.ObjVoStr(ZemiKonfig("ProizOrgProizv"))
        OpisiVoXML = Konv.ObjVoStr(ZemiKonfig("OpisiVoXML"))

        MozePromDatUplKor = Konv.ObjVoStr(ZemiKonfig("MozePromDatUplKor"))

        ZapisnTipDTros = Konv.ObjVoStr(ZemiKonfig("ZapisnTipDTros"))
        ZapisnTipDProiz = Konv.ObjVoStr(ZemiKonfig("ZapisnTipDProiz"))

        ' The field name has an X prefix but reads the element named PrikZalWHM.
        XPrikZalWHM = Konv.ObjVoStr(ZemiKonfig("PrikZalWHM"))

        DefSifKup = Konv.ObjVoStr(ZemiKonfig("DefSifKup"))
        DozvoleniNarDok = Konv.ObjVoStr(ZemiKonfig("DozvoleniNarDok"))

        PrinceVaga = Konv.ObjVoStr(ZemiKonfig("PrinceVaga"))

        DaliMargento = Konv.ObjVoStr(ZemiKonfig("DaliMargento"))

    End Sub


End Class
