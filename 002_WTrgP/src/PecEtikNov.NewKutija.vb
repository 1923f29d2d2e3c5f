' Builds and prints one shipping label for a customer in a single constructor call. It first fills
' the form's shared layout fields: printer, margins, the position, size, alignment and font of
' every section, and a "D"/"N" flag per section. It then loads the customer by code and writes the
' label texts into KojTekstEtiketa(0): the recipient block, the sender block from TekParam, and
' net and gross weight strings. PecatiOpst(1) runs last and reads all of this state, so every
' assignment must come before that call.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices


Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form
#Region " Код генериран со Windows Form Designer "
    ' Code vo Private



    ' Code vo Public
    Public Sub New(ByVal VoForma As EkranOpst, ByVal ImeFajl As String, ByVal ImePrinter As String, ByVal wSifKup As String, ByVal wSifObj As String, ByVal wBrutoTez As Decimal, ByVal wNetoTez As Decimal, ByVal wBrojKutija As String)


        ' The base Form is constructed first; after that the field blocks can be set in any order,
        ' since nothing reads them until PecatiOpst at the end.
        MyBase.New()

        ' sPrinter is fixed to one model here, while the ImePrinter argument is stored separately
        ' in bImePrinter further down.
        sPrinter = "ETISYS EP-725"
        sOrientation = "P"
        sPaperSize = ""

        '1. Najpred setiraj ги променливите за оваа Etiketa, t.e. Offset,Top,Left,Width,Height
        TopMarg = 0
        ' Zero margins and one label across and one down give a single label per sheet grid; both
        ' offsets stay zero because there is no neighbouring label.
        LeftMarg = 0

        BrEtikHor = 1
        BrEtikVert = 1

        EtikHorOff = 0
        EtikVertOff = 0
        EtikRamka = "N"

        ' The logo is flagged "N" and has no file, but its 24x24 size is still set so the field
        ' never holds an unset value.
        LogoPec = "N"
        LogoFile = ""
        LogoX = 0
        LogoY = 0
        LogoSir = 24
        LogoVis = 24

        ' Name block at (5,2) in a 250x40 box, left/top aligned; this is one of the sections
        ' flagged "D" here.
        ImePec = "D"
        ImeX = 5
        ImeY = 2
        ImeRectW = 250
        ImeRectH = 40
        ImeAlligneH = "L"
        ImeAlligneV = "T"
        ImePecRamka = "N"
        ImeFont = "Mac C Swiss"
        ImeGFont = 9
        ImeSFont = "R"


        ' The price block is also flagged "D", with a large bold font right-aligned in a 200x40
        ' box.
        CenaPec = "D"
        DenariX = 5
        DenariY = 25
        DenariRectW = 200
        DenariRectH = 40
        DenariAlligneH = "R"
        DenariAlligneV = "T"
        DenariFont = "Tahoma"
        DenariGFont = 22
        DenariSFont = "B"

        ' With OdvoiPariVal "N" the price is not split; the Pari and Valuta blocks below get the
        ' same coordinates and sizes as each other.
        OdvoiPariVal = "N"
        PariPrikDali = ""
        ValutaPrikDali = ""

        PariX = 200
        PariY = 20
        PariRectW = 60
        PariRectH = 80
        PariAlligneH = "L"
        PariAlligneV = "T"
        PariFont = "Tahoma"
        PariGFont = 12
        PariSFont = "B"

        ValutaX = 200
        ValutaY = 20
        ValutaRectW = 60
        ValutaRectH = 80
        ValutaAlligneH = "L"
        ValutaAlligneV = "T"
        ValutaFont = "Tahoma"
        ValutaGFont = 12
        ValutaSFont = "B"

        ' For example, 1234.5 formatted with "###,###,###0.00" gives "1,234.50" under a culture
        ' with comma grouping, followed by the "den." currency text.
        CenaDecimali = 2
        CenaValuta = "den."
        CenaFormat = "###,###,###0.00"

        DeklPec = "N"
        DeklX = 5
        DeklY = 40
        DeklRectW = 220
        DeklRectH = 40
        DeklAlligneH = "L"
        DeklAlligneV = "B"
        DeklPecRamka = "N"
        DeklFont = "Mac C Swiss"
        DeklGFont = 7
        DeklSFont = "R"

        ' Article code and barcode are the other sections flagged "D"; every later section in this
        ' constructor is flagged "N".
        SifArtPec = "D"
        SifArtX = 210
        SifArtY = 90
        SifArtFont = "Tahoma"
        SifArtGFont = 7
        SifArtSFont = "R"

        ' Bar width 1 and height 20, with an empty BarKodTip; BarKodBroj "D" goes with the number
        ' under the bars.
        BarKodPec = "D"
        BarKodX = 10
        BarKodY = 65
        GFontBarKod = 7
        BarKodTip = ""
        SirinaBar = 1
        VisinaBar = 20
        BarKodBroj = "D"

        ' Each disabled section still gets full defaults of (2,10) and 200x30, right/top aligned,
        ' so switching a flag alone gives a usable box.
        StCenaPec = "N"
        StCenaX = 2
        StCenaY = 10
        StCenaRectW = 200
        StCenaRectH = 30
        StCenaAlligneH = "R"
        StCenaAlligneV = "T"
        StCenaPecRamka = "N"
        StCenaFont = "Tahoma"
        StCenaGFont = 10
        StCenaSFont = "S"
        StCenaFormat = "###,###,###0.00"

        FirmaPec = "N"
        FirmaX = 5
        FirmaY = 2
        FirmaFont = "Mac C Swiss"
        FirmaGFont = 9
        FirmaSFont = "B"

        TekstPec = "N"
        TekstX = 2
        TekstY = 10
        TekstRectW = 200
        TekstRectH = 30
        TekstAlligneH = "R"
        TekstAlligneV = "T"
        TekstPecRamka = "N"
        TekstFont = "Tahoma"
        TekstGFont = 10
        TekstSFont = "S"
        TekstPred = ""

        PodgPec = "N"
        PodgX = 2
        PodgY = 10
        PodgRectW = 200
        PodgRectH = 30
        PodgAlligneH = "R"
        PodgAlligneV = "T"
        PodgPecRamka = "N"
        PodgFont = "Tahoma"
        PodgGFont = 10
        PodgSFont = "S"

        Logo2Pec = "N"
        Logo2File = ""
        Logo2X = 0
        Logo2Y = 0
        Logo2Sir = 24
        Logo2Vis = 24

        Podelba3Pec = "N"
        Podelba3X = 2
        Podelba3Y = 10
        Podelba3RectW = 200
        Podelba3RectH = 30
        Podelba3AlligneH = "R"
        Podelba3AlligneV = "T"
        Podelba3PecRamka = "N"
        Podelba3Font = "Tahoma"
        Podelba3GFont = 10
        Podelba3SFont = "S"
        TekstPred3 = ""

        Podelba4Pec = "N"
        Podelba4X = 2
        Podelba4Y = 10
        Podelba4RectW = 200
        Podelba4RectH = 40
        Podelba4AlligneH = "R"
        Podelba4AlligneV = "T"
        Podelba4PecRamka = "N"
        Podelba4Font = "Tahoma"
        Podelba4GFont = 10
        Podelba4SFont = "S"
        TekstPred4 = ""

        RokSpecPec = "N"
        RokSpecX = 2
        RokSpecY = 10
        RokSpecRectW = 200
        RokSpecRectH = 40
        RokSpecAlligneH = "R"
        RokSpecAlligneV = "T"
        RokSpecPecRamka = "N"
        RokSpecFont = "Tahoma"
        RokSpecGFont = 10
        RokSpecSFont = "S"
        RokSpecTekstPred = ""
        RokSpecTekstPo = ""
        RokNeogr = ""

        SifKupPec = "N"
        SifKupX = 2
        SifKupY = 10
        SifKupRectW = 200
        SifKupRectH = 40
        SifKupAlligneH = "R"
        SifKupAlligneV = "T"
        SifKupPecRamka = "N"
        SifKupFont = "Tahoma"
        SifKupGFont = 10
        SifKupSFont = "S"
        SifKupTekstPred = ""

        BrDokPec = "N"
        BrDokPecX = 10
        BrDokPecY = 55
        BrDokPecFont = "Tahoma"
        BrDokPecGFont = 12
        BrDokPecSFont = "S"
        BrDokPecVrednost = ""

        'Numerator
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        bBrojacEtik = 1

        iBrEtikHor = 0
        iBrEtikVert = 0

        ' Slobodni Linii
        LinKup1Pec = "N"
        LinKup1X = 2
        LinKup1Y = 10
        LinKup1RectW = 200
        LinKup1RectH = 30
        LinKup1AlligneH = "R"
        LinKup1AlligneV = "T"
        LinKup1PecRamka = "N"
        LinKup1Font = "Tahoma"
        LinKup1GFont = 10
        LinKup1SFont = "S"

        LinKup2Pec = "N"
        LinKup2X = 2
        LinKup2Y = 10
        LinKup2RectW = 200
        LinKup2RectH = 30
        LinKup2AlligneH = "R"
        LinKup2AlligneV = "T"
        LinKup2PecRamka = "N"
        LinKup2Font = "Tahoma"
        LinKup2GFont = 10
        LinKup2SFont = "S"

        LinKup3Pec = "N"
        LinKup3X = 2
        LinKup3Y = 10
        LinKup3RectW = 200
        LinKup3RectH = 30
        LinKup3AlligneH = "R"
        LinKup3AlligneV = "T"
        LinKup3PecRamka = "N"
        LinKup3Font = "Tahoma"
        LinKup3GFont = 10
        LinKup3SFont = "S"

        LinKup4Pec = "N"
        LinKup4X = 2
        LinKup4Y = 10
        LinKup4RectW = 200
        LinKup4RectH = 30
        LinKup4AlligneH = "R"
        LinKup4AlligneV = "T"
        LinKup4PecRamka = "N"
        LinKup4Font = "Tahoma"
        LinKup4GFont = 10
        LinKup4SFont = "S"

        LinKup5Pec = "N"
        LinKup5X = 2
        LinKup5Y = 10
        LinKup5RectW = 200
        LinKup5RectH = 30
        LinKup5AlligneH = "R"
        LinKup5AlligneV = "T"
        LinKup5PecRamka = "N"
        LinKup5Font = "Tahoma"
        LinKup5GFont = 10
        LinKup5SFont = "S"

        LinFir1Pec = "N"
        LinFir1X = 2
        LinFir1Y = 10
        LinFir1RectW = 200
        LinFir1RectH = 30
        LinFir1AlligneH = "R"
        LinFir1AlligneV = "T"
        LinFir1PecRamka = "N"
        LinFir1Font = "Tahoma"
        LinFir1GFont = 10
        LinFir1SFont = "S"

        LinFir2Pec = "N"
        LinFir2X = 2
        LinFir2Y = 10
        LinFir2RectW = 200
        LinFir2RectH = 30
        LinFir2AlligneH = "R"
        LinFir2AlligneV = "T"
        LinFir2PecRamka = "N"
        LinFir2Font = "Tahoma"
        LinFir2GFont = 10
        LinFir2SFont = "S"

        LinFir3Pec = "N"
        LinFir3X = 2
        LinFir3Y = 10
        LinFir3RectW = 200
        LinFir3RectH = 30
        LinFir3AlligneH = "R"
        LinFir3AlligneV = "T"
        LinFir3PecRamka = "N"
        LinFir3Font = "Tahoma"
        LinFir3GFont = 10
        LinFir3SFont = "S"

        LinFir4Pec = "N"
        LinFir4X = 2
        LinFir4Y = 10
        LinFir4RectW = 200
        LinFir4RectH = 30
        LinFir4AlligneH = "R"
        LinFir4AlligneV = "T"
        LinFir4PecRamka = "N"
        LinFir4Font = "Tahoma"
        LinFir4GFont = 10
        LinFir4SFont = "S"

        LinFir5Pec = "N"
        LinFir5X = 2
        LinFir5Y = 10
        LinFir5RectW = 200
        LinFir5RectH = 30
        LinFir5AlligneH = "R"
        LinFir5AlligneV = "T"
        LinFir5PecRamka = "N"
        LinFir5Font = "Tahoma"
        LinFir5GFont = 10
        LinFir5SFont = "S"

        ' Net, gross and box-count sections are flagged "N"; the weights reach the label only
        ' through the bIme_4 and bImePodg texts set at the end.
        NetoPec = "N"
        NetoX = 2
        NetoY = 10
        NetoRectW = 200
        NetoRectH = 30
        NetoAlligneH = "R"
        NetoAlligneV = "T"
        NetoPecRamka = "N"
        NetoFont = "Tahoma"
        NetoGFont = 10
        NetoSFont = "S"

        BrutoPec = "N"
        BrutoX = 2
        BrutoY = 10
        BrutoRectW = 200
        BrutoRectH = 30
        BrutoAlligneH = "R"
        BrutoAlligneV = "T"
        BrutoPecRamka = "N"
        BrutoFont = "Tahoma"
        BrutoGFont = 10
        BrutoSFont = "S"

        BrKutijaPec = "N"
        BrKutijaX = 2
        BrKutijaY = 10
        BrKutijaRectW = 200
        BrKutijaRectH = 30
        BrKutijaAlligneH = "R"
        BrKutijaAlligneV = "T"
        BrKutijaPecRamka = "N"
        BrKutijaFont = "Tahoma"
        BrKutijaGFont = 10
        BrKutijaSFont = "S"


        ' Vo Euro
        ECenaPec = "N"
        EDenariX = 5
        EDenariY = 25
        EDenariRectW = 200
        EDenariRectH = 40
        EDenariAlligneH = "R"
        EDenariAlligneV = "T"
        EDenariFont = "Tahoma"
        EDenariGFont = 22
        EDenariSFont = "B"

        EOdvoiPariVal = "N"
        EPariPrikDali = ""
        EValutaPrikDali = ""

        EPariX = 200
        EPariY = 20
        EPariRectW = 60
        EPariRectH = 80
        EPariAlligneH = "L"
        EPariAlligneV = "T"
        EPariFont = "Tahoma"
        EPariGFont = 12
        EPariSFont = "B"

        EValutaX = 200
        EValutaY = 20
        EValutaRectW = 60
        EValutaRectH = 80
        EValutaAlligneH = "L"
        EValutaAlligneV = "T"
        EValutaFont = "Tahoma"
        EValutaGFont = 12
        EValutaSFont = "B"

        ECenaDecimali = 2
        ECenaValuta = "eur"
        ECenaFormat = "###,###,###0.00"


        TezinaPec = "N"
        TezinaX = 2
        TezinaY = 10
        TezinaRectW = 200
        TezinaRectH = 30
        TezinaAlligneH = "R"
        TezinaAlligneV = "T"
        TezinaPecRamka = "N"
        TezinaFont = "Tahoma"
        TezinaGFont = 10
        TezinaSFont = "S"
        ' The weight format uses three decimals, so 12.5 would give "12.500".
        TezinaFormat = "###,###,###0.000"

        ' A rate of 0 is stored as the default; nothing in this constructor converts a price with
        ' it.
        Kurs = 0.0
        DodajPakDekl = ""
        bSifKup = ""
        bImePrinter = ""
        ' The sender name is trimmed here, but the sender block text further down uses
        ' TekParam.ImePret untrimmed.
        bImePret = TekParam.ImePret.Trim()

        ' Od Konfig 
        bImeFajl = ImeFajl
        bImePrinter = ImePrinter

        bVoForm = VoForma

        Dim a As Greski
        Dim KP As BazaKomint
        Dim iE As Integer

        ' The array is resized to a single element, and iE stays 0, so only KojTekstEtiketa(0) is
        ' filled and printed.
        ReDim KojTekstEtiketa(0)
        iE = 0

        KP = New BazaKomint
        ' Podigni loads the customer by wSifKup into KP and reports problems through a; when it
        ' fails the recipient text is empty, but the sender and weight texts are still set and the
        ' label still prints.
        If KP.Podigni(wSifKup, PodigniOpcii.Postoecki, a) = True Then

            ' The recipient block starts with the customer name and a CR LF, and each later line
            ' is appended to it.
            KojTekstEtiketa(iE).bImeart = (KP.ImeKup) + Chr(13) + Chr(10)
            ' A converted object code of 0 or less skips the object lookup and uses the customer's
            ' address.
            If Konv.ObjVoInt(wSifObj) > 0 Then
                Dim wImeObj, wImeArt, wEMB As String
                ' The object name is looked up by both customer and object code; if it comes back
                ' empty, the address lines are used instead.
                wImeObj = BazaKObj.ImeDaj(wSifKup, wSifObj)
                If wImeObj <> "" Then

                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + wImeObj + Chr(13) + Chr(10)
                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + wImeArt + Chr(13) + Chr(10) + wEMB
                Else
                    ' The fallback gives name, address, place on three lines, with no line break
                    ' after the place.
                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.Adresa) + Chr(13) + Chr(10)
                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.SMesto)
                End If
            Else
                KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.Adresa) + Chr(13) + Chr(10)
                KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.SMesto)
            End If
        Else
            KojTekstEtiketa(iE).bImeart = ""
        End If
        ' The sender block is three lines: name, address and place, separated by CR LF.
        KojTekstEtiketa(iE).bIme_3 = TekParam.ImePret + Chr(13) + Chr(10) + TekParam.AdresaPret + Chr(13) + Chr(10) + (TekParam.MestoPret)
        ' The weights use "0.00" with no space after the colon, so 12.5 becomes "Neto Kgr:12.50".
        KojTekstEtiketa(iE).bIme_4 = "Neto Kgr:" + wNetoTez.ToString("0.00")
        KojTekstEtiketa(iE).bImePodg = "Bruto Kgr:" + wBrutoTez.ToString("0.00")
        ' pecti ja etiketata
        PecatiOpst(1)

    End Sub
#End Region

End Class
