' Holds application-wide state and helpers in one module: the name and size of the current display
' font, a shared configuration DataSet, string routines that turn typed codes into fixed-width
' digit strings, and two structures of string constants naming tables and short category codes.
' Because it is a Module, each field exists once and is shared, so a change made by any caller,
' such as switching fontTek, is seen by all others. SrediSifra and DodajNuliDesno run the same
' digit-extraction loop and differ only in which side they pad with zeros.
Imports System.Data

Public Module TekProm
#If MDBVerCher = 0 Then
    ''' <summary>
    ''' fontTek is the font name in current use. The two setters below overwrite it with a copy of
    ''' one of the alternative names. Its starting value is not stored anywhere else, so restoring
    ''' it needs an explicit assignment.
    ''' </summary>
    Public fontTek As String = "MAC C Swiss"
    Public fontTekLat As String = "Tahoma"
    Public fontTekNum As String = "Tahoma"
    Public fontTekLatYU As String = "YU L Swiss"

    ''' <summary>
    ''' Point size read when FontMaskiUnicode is initialised. Module field initialisers run in
    ''' declaration order, so that font is created at 9 points and does not follow later changes to
    ''' fontGol.
    ''' </summary>
    Public fontGol As Single = 9
    ''' <summary>
    ''' Created empty when the module is first used and shared by every caller; nothing in this
    ''' module adds tables to it.
    ''' </summary>
    Public KonfigDataSet As New System.Data.DataSet()
    Public KoiOeZalF12 As String = ""

    Public Sub StaviLatFontKakoTekoven()
        ' Copies the current fontTekLat value. A later change to fontTekLat is not
        ' picked up until this is called again.
        fontTek = fontTekLat
    End Sub
    ''' <summary>
    ''' Same pattern as the setter above but copies fontTekLatYU, so whichever of the two setters
    ''' runs last decides fontTek.
    ''' </summary>
    Public Sub StaviLatYUFontKakoTekoven()
        fontTek = fontTekLatYU
    End Sub


    'Proverka vo kripto
    Public FWorkMajor As Integer
    Public FWorkMinor As Integer
    Public FWorkBuild As Integer
    Public FWorkRevision As Integer
    Public kojFrameWork As NetFramework
    Public kojFrameWorkS As String
    Public sDecCh As String
    '****************************

#End If

    ''' <summary>
    ''' A single Font object built at module initialisation and shared by every user of the module;
    ''' disposing it through any reference affects all the others.
    ''' </summary>
    Public FontMaskiUnicode As New System.Drawing.Font("Tahoma", TekProm.fontGol)

    ''' <summary>
    ''' Looks only at the first character. An empty string, or one starting with a non-digit, gives
    ''' True and a leading digit gives False, so "12ab" is False and "a12" is True. Nothing compares
    ''' equal to "" in Visual Basic, so it also returns True. Char.IsDigit accepts non-Latin Unicode
    ''' decimal digits as well, unlike the '0' to '9' range checks in the other helpers.
    ''' </summary>
    Public Function DaliPoIme(ByVal sPole As String) As Boolean
        If sPole = "" Then
            Return True
        End If
        If Char.IsDigit(sPole.Chars(0)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Keeps only the digits of sBaraj, stops at the first '+' or '.', then left-pads with zeros to
    ''' iDolz. For example, "12-3.45" with iDolz 6 collects "123" and returns "000123". PadLeft
    ''' never truncates, so "1234567" with iDolz 4 comes back unchanged. Input with no digits yields
    ''' iDolz zeros. A negative iDolz makes PadLeft throw, and Nothing for sBaraj fails at
    ''' sBaraj.Length.
    ''' </summary>
    Public Function SrediSifra(ByVal sBaraj As String, ByVal iDolz As Integer) As String
        Dim cZnak As Char
        Dim sRez As String = ""
        Dim i As Integer
        For i = 0 To sBaraj.Length - 1
            cZnak = sBaraj.Chars(i)
            ' Characters other than digits, '+' and '.' fall through the Select Case and are
            ' skipped, so separators such as '-' or spaces do not end the scan.
            If cZnak >= "0" AndAlso cZnak <= "9" Then
                sRez &= cZnak
            Else
                Select Case cZnak
                    Case "+"c
                        Exit For
                    Case "."c
                        Exit For
                End Select
            End If
        Next
        ' sBaraj is reused to hold the result; since it is passed ByVal, the caller's variable is
        ' not changed.
        sBaraj = sRez.PadLeft(iDolz, "0"c)
        Return sBaraj
    End Function

    ''' <summary>
    ''' Returns True only when every character lies in '0' to '9'. The loop never runs for an empty
    ''' string, so "" returns True, while "12a" returns False at its third character. Signs, decimal
    ''' points and spaces all give False here, whereas SrediSifra skips or stops at them.
    ''' </summary>
    Public Function SamoNumVoStr(ByVal sBaraj As String) As Boolean
        Dim cZnak As Char
        Dim i As Integer
        For i = 0 To sBaraj.Length - 1
            cZnak = sBaraj.Chars(i)
            If cZnak < "0" OrElse cZnak > "9" Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Collects digits in the same way as SrediSifra but appends zeros on the right. For example,
    ''' "7+1" with iDolz 3 stops at '+', collects "7" and returns "700". A digit run longer than
    ''' iDolz is returned in full, and a negative iDolz throws.
    ''' </summary>
    Public Function DodajNuliDesno(ByVal sBaraj As String, ByVal iDolz As Integer) As String
        Dim cZnak As Char
        Dim sRez As String = ""
        Dim i As Integer
        For i = 0 To sBaraj.Length - 1
            cZnak = sBaraj.Chars(i)
            If cZnak >= "0" AndAlso cZnak <= "9" Then
                sRez &= cZnak
            Else
                Select Case cZnak
                    Case "+"c
                        Exit For
                    Case "."c
                        Exit For
                End Select
            End If
        Next
        sBaraj = sRez.PadRight(iDolz, "0"c)
        Return sBaraj
    End Function

    ''' <summary>
    ''' The values are set explicitly from 0 to 3, so any code that stores or compares these as
    ''' integers relies on them staying fixed.
    ''' </summary>
    Public Enum TipoviMaski
        PreGusta = 0
        Gusta = 1
        Mala = 2
        Sredna = 3
    End Enum 'TipoviMaski


    ''' <summary>
    ''' Takes no arguments and returns nothing, so any parameterless Sub can be supplied where this
    ''' delegate type is expected.
    ''' </summary>
    Public Delegate Sub PovikAktRutina()

    ''' <summary>
    ''' Groups table names as constants, reachable as ImeTabela.KatArt without an instance. Most
    ''' constants equal their own names, but AnalKta holds "Anal", TipAktivnost holds
    ''' "TipAktivnosti", FirParal holds "Firparal" and GrDivizii holds "GrDiviz". Search by value as
    ''' well as by constant name.
    ''' </summary>
    Public Structure ImeTabela
        'Masterfile                      
        Public Const KatArt As String = "KatArt"
        Public Const Tarifi As String = "Tarifi"
        Public Const Podgrupi As String = "Podgrupi"
        Public Const Grupi As String = "Grupi"
        Public Const Komint As String = "Komint"
        Public Const TipDok As String = "TipDok"
        Public Const OrgEd As String = "OrgEd"
        Public Const TipNal As String = "TipNal"
        Public Const AnalKta As String = "Anal"
        Public Const Sint As String = "Sint"
        Public Const GrAnal As String = "GrAnal"
        Public Const Klas As String = "Klas"
        Public Const Patnici As String = "Patnici"
        Public Const Marketi As String = "Marketi"
        Public Const Gregion As String = "Gregion"
        Public Const Gtipkup As String = "Gtipkup"
        Public Const Kobjekti As String = "Kobjekti"
        Public Const DrgPodel As String = "DrgPodel"
        Public Const GrOrg As String = "GrOrg"
        Public Const KDrugo1 As String = "KDrugo1"
        Public Const KDrugo2 As String = "KDrugo2"
        Public Const KDrugo3 As String = "KDrugo3"
        Public Const KDrugo4 As String = "KDrugo4"
        Public Const KDrugo5 As String = "KDrugo5"
        Public Const KDrugo6 As String = "KDrugo6"
        Public Const KDrugo7 As String = "KDrugo7"   'I ORM_Drugo 07.07.2003
        Public Const KDrugo11 As String = "KDrugo11"
        Public Const KDrugo12 As String = "KDrugo12"

        Public Const DrgPodel1 As String = "DrgPodel1"
        Public Const KnigaTrg As String = "KnigaTrg"
        Public Const Sostav As String = "Sostav"
        Public Const KrsLista As String = "KrsLista"
        Public Const CBroevi As String = "CBroevi"
        Public Const Grad As String = "Grad"

        Public Const TipNarac As String = "TipNarac"
        Public Const Nivo As String = "Nivo"

        Public Const KonfCeni As String = "KonfCeni"
        Public Const GrNar As String = "GrNar"
        Public Const Banki As String = "Banki"
        Public Const FixTekst As String = "FixTekst"
        Public Const FixTekstN As String = "FixTekstN" 'FIx teksct so Max 4GB za fiksen okvir

        Public Const TipKomint As String = "TipKomint"

        Public Const ProdMest As String = "ProdMest"
        Public Const Drugo1 As String = "Drugo1"
        Public Const Drugo2 As String = "Drugo2"
        Public Const Drugo3 As String = "Drugo3"
        Public Const Drugo4 As String = "Drugo4"
        Public Const Drugo5 As String = "Drugo5"
        Public Const Drugo6 As String = "Drugo6"
        Public Const Drugo7 As String = "Drugo7"
        Public Const KartKor As String = "KartKor"
        Public Const FiTabela As String = "FiTabela"
        Public Const TipPerCenovnik As String = "TipPerCenovnik"

        Public Const NadvKor As String = "NadvKor"
        Public Const BankSmetki As String = "BankSmetki"

        Public Const KatAmb As String = "KatAmb" 'Katalog Ambalazi 20.07.2009
        Public Const KatGAmb As String = "KatGAmb" 'Katalog Grupi Ambalazi 21.08.2011

        Public Const SifKupArt As String = "SifKupArt" 'Katalog Sifri Sifri Kupci  16.10.2009

        Public Const Prevoznik As String = "Prevoznik" ' 18.04.2012 Katalog gore
        Public Const Doznaki As String = "Doznaki" '09.09.2012
        Public Const KatListi As String = "KatListi" '24.09.2012
        Public Const VidVozila As String = "VidVozila" '16.04.2013
        Public Const CenVidVozila As String = "CenVidVozila" '16.04.2013

        Public Const Divizii As String = "Divizii" '16.04.2014  
        Public Const TipKartKor As String = "TipKartKor" ' "23.10.2014
        Public Const KatHier As String = "KatHier" '18.11.2015

        Public Const VidProdObj As String = "VidProdObj" '16.02.2016
        Public Const Usl_KolRab_Fra As String = "Usl_KolRab_Fra" '09.03.2016

        Public Const AkciiPromo As String = "AkciiPromo" '20.04.2016

        Public Const GrpMarza As String = "GrpMarza" '11.06 2016

        Public Const KonfSlaganje As String = "KonfSlaganje" '23.05.2018 

        Public Const Rabotnik As String = "Rabotnik" '"25.07.2019 
        Public Const PodgrWeb As String = "PodgrWeb" '"08.08.2021  
        Public Const GrupaWeb As String = "GrupaWeb" '"08.08.2021 
        Public Const GrPat As String = "GrPat" '11.09.2021 
        Public Const NacPlak As String = "NacPlak" '11.09.2021 
       
        Public Const KatStatus As String = "KatStatus" '09.01.2023 
        Public Const TipKatPakuv As String = "TipKatPakuv" '25.01.2023 

        Public Const LstPartic As String = "LstPartic" ' 20.10.2023 

        Public Const VidDog As String = "VidDog" ' 18.12.2023 

        Public Const TarModel As String = "TarModel" ' 22.05.2024 
        Public Const VernTraenje As String = "VernTraenje" ' 30.07.2024 

        Public Const Karakterist As String = "Karakterist" ' 02.10.2024 

        '20.02.2025
        Public Const Smeni As String = "Smeni" ' 20.02.2025 
        Public Const CRRKodovi As String = "CRRKodovi" ' 20.02.2025 
        Public Const EkvivArt As String = "EkvivArt" ' 20.02.2025 
        Public Const FormulaDef As String = "FormulaDef" ' 20.02.2025 
        Public Const GrupiOper As String = "GrupiOper" ' 20.02.2025 
        Public Const Operatori As String = "Operatori" ' 20.02.2025 

        Public Const ATCKodovi As String = "ATCKodovi" ' 20.02.2025 
        Public Const KreditStatus As String = "KreditStatus" ' 20.02.2025 
        Public Const KreditTipOpomena As String = "KreditTipOpomena" ' 20.02.2025 
        Public Const Vozila As String = "Vozila" ' 20.02.2025 
        Public Const WhmSekcija As String = "WhmSekcija" ' 20.02.2025 
        Public Const NacKonKart As String = "NacKonKart" ' 20.02.2025 
        Public Const TrosokMesto As String = "TrosokMesto" ' 20.02.2025 
        Public Const TrosokVid As String = "TrosokVid" ' 20.02.2025 
        Public Const Trosok4Tip As String = "Trosok4Tip" ' 20.02.2025 
        Public Const GrKup As String = "GrKup" ' 20.02.2025 


        Public Const Proekt As String = "Proekt" ' 20.02.2025 
        Public Const TipProdMesto As String = "TipProdMesto" ' 20.02.2025 
        Public Const WhmLokacija As String = "WhmLokacija" ' 20.02.2025 
        Public Const Spremac As String = "Spremac" ' 20.02.2025 
        Public Const VelicSkala As String = "VelicSkala" ' 20.02.2025 
        Public Const Velicina As String = "Velicina" ' 20.02.2025 
        Public Const Boja As String = "Boja" ' 20.02.2025 
        Public Const GrArt As String = "GrArt" ' 20.02.2025 
        Public Const Fazi As String = "Fazi" ' 20.02.2025 
        Public Const KatSpecTipMat As String = "KatSpecTipMat" ' 20.02.2025 
        Public Const MCKatPozicija As String = "MCKatPozicija" ' 20.02.2025 

        Public Const MCLista As String = "MCLista" ' 20.02.2025 
        Public Const KatPodSifra As String = "KatPodSifra" ' 20.02.2025 
        Public Const TipAktivnost As String = "TipAktivnosti" ' 20.02.2025 
        Public Const GrDok As String = "GrDok" ' 20.02.2025 
        Public Const OgrArt As String = "OgrArt" ' 20.02.2025 
        Public Const NarPodNar As String = "NarPodNar" ' 20.02.2025 
        Public Const Asortiman As String = "Asortiman" ' 20.02.2025 

        Public Const Oblast As String = "Oblast" ' 20.02.2025 
        Public Const PodOblast As String = "PodOblast" ' 20.02.2025 
        Public Const Klienti As String = "Klienti" ' 20.02.2025 
        Public Const TipArtZal As String = "TipArtZal" ' 20.02.2025 
        Public Const LayOutUnit As String = "LayOutUnit" ' 20.02.2025 
        Public Const LayOut As String = "LayOut" ' 20.02.2025 
        Public Const LayOutElem As String = "LayOutElem" ' 20.02.2025 

        Public Const LokOrg As String = "LokOrg" ' 20.02.2025 
        Public Const GrAnalPlan As String = "GrAnalPlan" ' 20.02.2025 
        Public Const EdMeriList As String = "EdMeriList" ' 20.02.2025 
        Public Const PodZStoka As String = "PodZStoka" ' 20.02.2025 
        Public Const TipStsNarac As String = "TipStsNarac" ' 20.02.2025 
        Public Const FirParal As String = "Firparal" ' 20.02.2025 
        Public Const GrpGrpOrg As String = "GrpGrpOrg" ' 20.02.2025 
        Public Const Zemji As String = "Zemji" ' 20.02.2025 

        Public Const InvPopis As String = "InvPopis" ' 20.02.2025 
        Public Const PlanProizDn As String = "PlanProizDn" ' 20.02.2025
        Public Const Masini As String = "Masini" ' 20.02.2025 
        Public Const OperaciiNaMasini As String = "OperaciiNaMasini" ' 20.02.2025 
        Public Const PriciniZaZastoj As String = "PriciniZaZastoj" ' 20.02.2025 
        Public Const Linii As String = "Linii" ' 20.02.2025 
        Public Const FrizGolemina As String = "FrizGolemina" ' 20.02.2025 
        Public Const SSCC As String = "SSCC" ' 20.02.2025 
        Public Const PlanGener As String = "PlanGener" ' 20.02.2025 

        Public Const ProizFazi As String = "ProizFazi" ' 20.02.2025 
        Public Const ProizProces As String = "ProizProces" ' 20.02.2025 
        Public Const ProizProcesFazi As String = "ProizProcesFazi" ' 20.02.2025 
        Public Const StilTXT As String = "StilTXT" ' 20.02.2025 
        Public Const MasinaVid As String = "MasinaVid" ' 20.02.2025 
        Public Const OsnSred As String = "OsnSred" ' 20.02.2025 
        Public Const Operac As String = "Operac" ' 20.02.2025 
        Public Const RabMesta As String = "RabMesta" ' 20.02.2025 
        Public Const GrDivizii As String = "GrDiviz" ' 20.02.2025 
        Public Const OperacGr As String = "OperacGr" ' 20.02.2025 
        Public Const StilSifra As String = "StilSifra" ' 20.02.2025 

        Public Const Stil As String = "Stil" ' 20.02.2025 

        Public Const FKluc As String = "FKluc" ' 20.02.2025 
        Public Const PodOperac As String = "PodOperac" ' 20.02.2025 
        Public Const Rasa As String = "Rasa" '29.04.2025 

        ''' <summary>
        ''' The only instance member. Each ImeTabela value carries its own copy, starting at 0,
        ''' while the constants above are shared.
        ''' </summary>
        Public iIT As Short 'Broenje na tabela
    End Structure

    ''' <summary>
    ''' Short codes for categories, also usable without an instance. Podgrupi, Grupi and Drugo1 to
    ''' Drugo5 reuse member names from ImeTabela but hold different strings, so the two structures
    ''' cannot be swapped for one another.
    ''' </summary>
    Public Structure Tip_DozvOrgArtVr '06.04.2011
        Public Const Podgrupi As String = "PODG"
        Public Const Grupi As String = "GR"

        Public Const Drugo1 As String = "DR1"
        Public Const Drugo2 As String = "DR2"
        Public Const Drugo3 As String = "DR3"
        Public Const Drugo4 As String = "DR4"
        Public Const Drugo5 As String = "DR5"

        Public Const Sif_Art_Od_Do As String = "SIF" '30.01.2023

        ''' <summary>
        ''' Like iIT in ImeTabela, a per-instance field that defaults to 0.
        ''' </summary>
        Public ii As Short 'Broenje na tabela
    End Structure
End Module
