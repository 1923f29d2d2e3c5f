' Fills in and prints bank payment forms and remittance forms, keeping every value in Shared
' fields. For payment forms, PP looks up payer and recipient details through BazaKomint,
' BazaKBanki and BazaBanki, saves, updates or deletes the form through a stored procedure, and
' then prints; PP30 prints caller-supplied text without saving. Printing runs from PecatiOpst
' through the pd PrintPage handler into PecatiVirman and PecatiXY, which use the positions and
' fonts that Koordinati must already have loaded. For remittances, PecDoznaka loads positions with
' KoordDozn, reads one record through sp_Pecati_Doznaka, resolves names, IBANs and the currency
' name, and PecatiOpstDekl prints one page, plus a second page for form 1451. Because all state is
' Shared, each call overwrites what the previous call left behind.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
''' <summary>
''' Has no instance members. Callers use the Shared entry points PP, PP30, Koordinati and
''' PecDoznaka, and the print handlers read the Shared fields those entry points fill.
''' </summary>
Public Class IzvVirmaniTX
    ''' <summary>
    ''' Drawing point for the field PecatiXY is currently placing. It is taken from PecatiXY's x and
    ''' y on entry and reset to 0 before PecatiXY returns, so no position carries over from one
    ''' field to the next.
    ''' </summary>
    Shared xKoord As Single = 0
    Shared yKoord As Single = 0
    ''' <summary>
    ''' Character spacing for the field being drawn. Zero makes PecatiXY draw the whole string at
    ''' once; any other value places each character sRast units to the right of the one before it.
    ''' </summary>
    Shared sRast As Single = 0
    ''' <summary>
    ''' Printed text of the payment form. PP fills these from customer and bank records and PP30
    ''' from its own arguments. PecatiVirman reads them only when the page renders, so they must be
    ''' set before PecatiOpst starts the print.
    ''' </summary>
    Shared sNalogodavac As String = ""
    Shared sPrimac As String = ""
    Shared sMestoNal As String = ""
    Shared sMestoPrim As String = ""
    Shared sSmetkaNal As String = ""
    Shared sSmetkaPrim As String = ""
    Shared sBankaNal As String = ""
    Shared sBankaPrim As String = ""
    Shared sDBRNal As String = ""
    Shared sDBRPrim As String = ""
    ''' <summary>
    ''' Amount text of the payment form. PecatiVirman splits it in place into the whole part and the
    ''' last digits, so after a print it no longer holds the amount that was passed in.
    ''' </summary>
    Shared sIznos As String = ""
    Shared sCel As String = ""
    Shared sPovNal As String = ""
    Shared sPovPrim As String = ""
    Shared sSifra As String = ""
    Shared sNacin As String = ""
    Shared sDatUpl As String = ""
    Shared sDatVal As String = ""
    Shared sMstUpl As String = ""
    Shared sUplSma As String = ""
    Shared sUplSmb As String = ""
    Shared sUplSmc As String = ""
    Shared sBugSma As String = ""
    Shared sBugSmb As String = ""
    Shared sBugSmc As String = ""
    Shared sPrihSma As String = ""
    Shared sPrihSmb As String = ""
    Shared sImePrim As String = ""
    Shared sBrLK As String = ""
    ''' <summary>
    ''' Form type set by PP or PP30. It decides whether PP looks up the recipient and which group of
    ''' fields PecatiVirman draws.
    ''' </summary>
    Shared sKojVirman As KojVirman
    ''' <summary>
    ''' Printer name that PecatiOpst assigns to pd; PP and PP30 copy it from their Pecatar argument.
    ''' </summary>
    Shared Stampac As String
    Shared ProcitajVirman As New ZemiVirman
    ''' <summary>
    ''' Start-up fonts at 10 points, named by TekProm. Koordinati replaces both with the font names
    ''' and size stored for the chosen layout, so these apply only if Koordinati has not run.
    ''' </summary>
    Shared fLatinica As New Drawing.Font(TekProm.fontTekNum, 10, FontStyle.Regular)
    Shared fKirilica As New Drawing.Font(TekProm.fontTek, 10, FontStyle.Regular)
    ''' <summary>
    ''' Payment-form field positions, each loaded by Koordinati already multiplied by 4.
    ''' PecatiVirman adds MargHor to every X and MargVert to every Y before drawing.
    ''' </summary>
    Shared iImeNalX, iImeNalY As Single
    Shared iMestoNalX, iMestoNalY As Single
    Shared iBankaNalX, iBankaNalY As Single
    Shared iSmetkaNalX, iSmetkaNalY As Single
    Shared iDBrNalX, iDBrNalY As Single
    Shared iPovNalX, iPovNalY As Single
    Shared iImePrimX, iImePrimY As Single
    Shared iMestoPrimX, iMestoPrimY As Single
    Shared iBankaPrimX, iBankaPrimY As Single
    Shared iSmetkaPrimX, iSmetkaPrimY As Single
    Shared iPovPrimX, iPovPrimY As Single
    Shared iIznosX, iIznosY As Single
    Shared iPariX, iPariY As Single
    Shared iCelX, iCelY As Single
    Shared iSifraX, iSifraY As Single
    Shared iNacinX, iNacinY As Single
    Shared iDatUplX, iDatUplY As Single
    Shared iDatValX, iDatValY As Single
    Shared iMestoX, iMestoY As Single
    Shared iUplaX, iUplaY As Single
    Shared iUplbX, iUplbY As Single
    Shared iUplcX, iUplcY As Single
    Shared iBugaX, iBugaY As Single
    Shared iBugbX, iBugbY As Single
    Shared iBugcX, iBugcY As Single
    Shared iPrihaX, iPrihaY As Single
    Shared iPrihbX, iPrihbY As Single
    Shared iImePrimacX, iImePrimacY As Single
    Shared iBrLKX, iBrLKY As Single
    ''' <summary>
    ''' Point size shared by fLatinica and fKirilica, read by Koordinati from the layout row.
    ''' </summary>
    Shared fontGolem As Single
    ''' <summary>
    ''' Per-character spacing for plain text, reference numbers, account and code boxes, amounts and
    ''' the budget, payment and revenue codes. A zero spacing makes PecatiXY draw that field as one
    ''' string instead of character by character.
    ''' </summary>
    Shared RastTxt As Single
    Shared RastPovik As Single
    Shared RastSmetka As Single
    Shared RastIznos As Single
    Shared RastDBr As Single
    ''' <summary>
    ''' Offsets added to every payment-form position. MargVert also moves down by BrojNaVirmani form
    ''' heights in PecatiVirman.
    ''' </summary>
    Shared MargVert As Single
    Shared MargHor As Single
    ''' <summary>
    ''' Form height and width, multiplied by 4 like every other layout value. The height is also the
    ''' step MargVert moves for each form counted in BrojNaVirmani.
    ''' </summary>
    Shared VisinaVirman As Integer
    Shared SirinaVirman As Integer
    ''' <summary>
    ''' Five item amounts of a remittance, indices 0 to 4, matching item rows 1 to 5 (SifOsn, BrDok,
    ''' OpisTr). Their sum is the total that both remittance page handlers print.
    ''' </summary>
    Shared Izn(4) As Decimal
    Shared ProcitajDoznaka As New ZemiVirman
    ''' <summary>
    ''' Holds the payer code read from the remittance record until PecDoznaka replaces it with the
    ''' payer's name and address block.
    ''' </summary>
    Shared SifKup As String
    ''' <summary>
    ''' Holds the bank code read from the remittance record until PecDoznaka replaces it with that
    ''' party's name and address block.
    ''' </summary>
    Shared SifBanka As String
    ''' <summary>
    ''' Registration numbers printed beside the payer and bank blocks. They are assigned only when
    ''' the lookup in PecDoznaka succeeds.
    ''' </summary>
    Shared MBrKup As String
    Shared MBrBan As String
    Shared NalogOpis As String
    Shared NalogBroj As String
    Shared NacPlak As String
    Shared NacSif As String
    ''' <summary>
    ''' Beneficiary text. It may span several lines and may contain a "*IBAN" marker, which the 1450
    ''' page removes and the 1451 page uses to reorder the text.
    ''' </summary>
    Shared VoKorist As String
    Shared VoKoristSif As String
    Shared KojaBanka As String
    Shared KojaBankaSif As String
    Shared KojaVal As String
    Shared ImeVal As String
    ''' <summary>
    ''' Remittance value date as dd.MM.yyyy. It is empty when the stored due date equals
    ''' TekParam.PocDatFIFO.
    ''' </summary>
    Shared DatVal As String
    Shared Zabeleska As String
    Shared SifOsn1 As String
    Shared SifOsn2 As String
    Shared SifOsn3 As String
    Shared SifOsn4 As String
    Shared SifOsn5 As String
    Shared BrDok1 As String
    Shared BrDok2 As String
    Shared BrDok3 As String
    Shared BrDok4 As String
    Shared BrDok5 As String
    Shared OpisTr1 As String
    Shared OpisTr2 As String
    Shared OpisTr3 As String
    Shared OpisTr4 As String
    Shared OpisTr5 As String
    ''' <summary>
    ''' Bank-charges choice. "K" and "P" move the printed X one or two TrosBankiOff steps to the
    ''' right; any other non-empty value marks the first box, and an empty value prints nothing.
    ''' </summary>
    Shared TrosBanki As String
    Shared MestoDatum1450 As String
    Shared MestoDatum1451 As String
    Shared Kontakt As String
    Shared MestoRok As String
    Shared AkrPoVid As String
    Shared AkrSoNeg As String
    Shared AkrOdl As String
    Shared AkrOdlOpis As String
    Shared AkrSoKomb As String
    Shared AkrSoKombOpis As String
    Shared MestoPriem As String
    Shared MestoIstov As String
    Shared Otstap As String
    Shared OpisProf As String
    Shared OpisDog As String
    Shared OpisDrugo As String
    Shared OpisDrugoBr As String
    Shared OpisDrugoDatum As String
    Shared DrugoProvOpis As String
    Shared BankObezbed As String
    Shared PoslDatIspor As String
    ''' <summary>
    ''' Percentage for the 1451 page. A positive value prints at OtstapProcX; zero or a negative
    ''' value prints its absolute value 32 units further right.
    ''' </summary>
    Shared OtstapProc As Decimal
    Shared AkrOdlDena As Integer
    ''' <summary>
    ''' IBAN lines appended to the payer and bank blocks. They stay empty unless a bank row number
    ''' was passed and the BazaKBanki lookup succeeded.
    ''' </summary>
    Shared IBAN_Nal As String
    Shared IBAN_Prim As String
    ''' <summary>
    ''' Tax-number lines appended under the payer and bank blocks, each starting with a line break
    ''' so it prints on its own line.
    ''' </summary>
    Shared Danocen_Nal As String
    Shared Danocen_Prim As String
    ''' <summary>
    ''' Printer for remittances. KoordDozn always reads it from layout table 0, whichever form is
    ''' printed.
    ''' </summary>
    Shared StampDoznaka As String
    ''' <summary>
    ''' Remittance form number set by PecDoznaka. In pdekl_PrintPage, 1450 draws the first block and
    ''' 1451 the second; any other value leaves the page blank.
    ''' </summary>
    Shared KojaDoznaka As Integer
    ''' <summary>
    ''' Remittance field positions loaded by KoordDozn, already multiplied by 4. Both page handlers
    ''' add MargX and MargY to them.
    ''' </summary>
    Shared KomintX, KomintY As Single
    Shared KMBrX, KMBrY As Single
    Shared BankaX, BankaY As Single
    Shared BMBrX, BMBrY As Single
    Shared NalogOpisX, NalogOpisY As Single
    Shared NalogBrojX, NalogBrojY As Single
    Shared NacPlakX, NacPlakY As Single
    Shared NacSifX, NacSifY As Single
    Shared VoKoristX, VoKoristY As Single
    Shared VoKoristSifX, VoKoristSifY As Single
    Shared KojaBankaX, KojaBankaY As Single
    Shared KojaBankaSifX, KojaBankaSifY As Single
    Shared KojaValX, KojaValY As Single
    Shared ImeValX, ImeValY As Single
    Shared VkIzn1X, VkIzn1Y As Single
    Shared DatValX, DatValY As Single
    Shared SifOsnX, SifOsnY As Single
    Shared BrDokX, BrDokY As Single
    Shared OpisTrX, OpisTrY As Single
    Shared IznX, IznY As Single
    Shared VkIzn2X, VkIzn2Y As Single
    ''' <summary>
    ''' Vertical step between the five item rows; row i (0 to 4) is drawn at its base Y plus i times
    ''' StavkiOff.
    ''' </summary>
    Shared StavkiOff As Single
    Shared ZabeleskaX, ZabeleskaY As Single
    Shared MargX, MargY As Single
    Shared TrosBankiX, TrosBankiY As Single
    ''' <summary>
    ''' Horizontal step between the bank-charges boxes, multiplied by StavkiSlu in the page
    ''' handlers.
    ''' </summary>
    Shared TrosBankiOff As Single
    Shared MestoDatum1450X, MestoDatum1450Y As Single
    Shared PodFirmaX, PodFirmaY As Single
    Shared MestoX, MestoY As Single
    Shared DatumX, DatumY As Single
    Shared BrAkrX, BrAkrY As Single
    Shared VoX, VoY As Single
    Shared NeOtpAkrX, NeOtpAkrY As Single
    Shared OtpAkrX, OtpAkrY As Single
    Shared NePrenAkrX, NePrenAkrY As Single
    Shared PrenAkrX, PrenAkrY As Single
    Shared NeKonfAkrX, NeKonfAkrY As Single
    Shared KonfAkrX, KonfAkrY As Single
    Shared ImeKorX, ImeKorY As Single
    Shared SoStoX, SoStoY As Single
    Shared SoStoHOff As Single
    Shared MestoTovX, MestoTovY As Single
    Shared NajkasnoDoX, NajkasnoDoY As Single
    Shared PrevozDoX, PrevozDoY As Single
    Shared DelumnoX, DelumnoY As Single
    Shared DelumnoHOff As Single
    Shared PretovarX, PretovarY As Single
    Shared PretovarHOff As Single
    Shared NacPlakHOff As Single
    Shared PrezDokX, PrezDokY As Single
    Shared StrJazX, StrJazY As Single
    Shared FOBX, FOBY As Single
    Shared FOBVOff As Single
    Shared DenaRokX, DenaRokY As Single
    Shared NalKorX, NalKorY As Single
    Shared NalKorHOff As Single
    Shared KontaktX, KontaktY As Single
    Shared MestoRokX, MestoRokY As Single
    Shared PoslDatIsporX, PoslDatIsporY As Single
    Shared AkrPoVidX, AkrPoVidY As Single
    Shared AkrSoNegX, AkrSoNegY As Single
    Shared AkrOdlX, AkrOdlY As Single
    Shared AkrOdlBrDenX, AkrOdlBrDenY As Single
    Shared AkrOdlOpisX, AkrOdlOpisY As Single
    Shared AkrSoKombX, AkrSoKombY As Single
    Shared AkrSoKombOpisX, AkrSoKombOpisY As Single
    Shared MestoPriemX, MestoPriemY As Single
    Shared MestoIstovX, MestoIstovY As Single
    Shared OtstapX, OtstapY As Single
    Shared OtstapProcX, OtstapProcY As Single
    Shared OpisProfX, OpisProfY As Single
    Shared OpisDogX, OpisDogY As Single
    Shared OpisDrugoX, OpisDrugoY As Single
    Shared OpisDrugoBrX, OpisDrugoBrY As Single
    Shared OpisDrugoDatumX, OpisDrugoDatumY As Single
    Shared CFX, CFY As Single
    Shared CIFX, CIFY As Single
    Shared DrugoProvOpisX, DrugoProvOpisY As Single
    Shared BankObezbedX, BankObezbedY As Single
    Shared MestoDatum1451X, MestoDatum1451Y As Single
    ''' <summary>
    ''' Text for the 1451 page, filled by PecDoznaka from the remittance record. Dates among them
    ''' are formatted as dd.MM.yyyy.
    ''' </summary>
    Shared PodFirma As String
    Shared Mesto As String
    Shared Datum As String
    Shared BrAkr As String
    Shared Vo As String
    Shared StrBanka As String
    Shared NeOtpAkr As String
    Shared OtpAkr As String
    Shared NePrenAkr As String
    Shared PrenAkr As String
    Shared NeKonfAkr As String
    Shared KonfAkr As String
    Shared ImeKor As String
    Shared SoSto As String
    Shared MestoTov As String
    Shared NajkasnoDo As String
    Shared PrevozDo As String
    Shared Delumno As String
    Shared Pretovar As String
    Shared PrezDok As String
    Shared StrJaz As String
    Shared FOB As String
    Shared CF As String
    Shared CIF As String
    Shared DenaRok As String
    Shared NalKor As String
    Shared PosZabel As String
    Shared Nac_Plak As String
    Shared MDatum As String
    Shared RokDo As String
    Shared NRbrBan_Dozn As String
    Shared PRbrBan_Dozn As String
    ''' <summary>
    ''' Separator setting read through ZemiVirman.ZemiPret. If it is non-blank, PecatiVirman takes
    ''' the last three characters of the amount as the cents part, separator included; if it is
    ''' blank, dots are removed and only the last two digits are taken.
    ''' </summary>
    Shared DecSep As String = ""
    Shared ProcitajPret As New ZemiVirman
    ''' <summary>
    ''' Count that decides whether PecatiOpst builds a new PrintDocument (only at 0) and how many
    ''' form heights MargVert moves down.
    ''' </summary>
    Shared BrojNaVirmani As Integer = 0
    Public Shared KontHartija As Boolean = False
    ''' <summary>
    ''' Flags copied from PP's arguments. PecatiVirman prints the document date or the value date
    ''' only when the matching flag is True.
    ''' </summary>
    Shared PecatiDatDok As Boolean = False
    Shared PecatiDatVal As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so that pd_PrintPage receives its PrintPage events; PecatiOpst creates
    ''' the document.
    ''' </summary>
    Private Shared WithEvents pd As Printing.PrintDocument
    ''' <summary>
    ''' Resolves payer and recipient codes into names, places, accounts and banks, stores the form
    ''' through a stored procedure, and prints it unless SamoSave or SamoBrisi is Da. If either code
    ''' is empty, a message is shown and nothing is saved or printed. A VirID above zero updates
    ''' that row, or deletes it when SamoBrisi is Da; otherwise a new row is inserted.
    ''' </summary>
    Public Shared Sub PP(ByVal EkranPrinter As String, ByVal DatVal As String, ByVal Nalogodavac As String, ByVal Primac As String, ByVal Cel As String, ByVal Iznos As String, ByVal PovNal As String, ByVal PovPrim As String, ByVal Sifra As String, ByVal Nacin As String, ByVal DatUpl As String, ByVal Mesto As String, ByVal Virman As KojVirman, ByVal Pecatar As String, ByVal Upla As String, ByVal Uplb As String, ByVal Uplc As String, ByVal Buga As String, ByVal Bugb As String, ByVal Bugc As String, ByVal Priha As String, ByVal Prihb As String, ByVal ImePrim As String, ByVal BrLK As String, ByVal KojaBanka As String, ByVal PKojaBanka As String, ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Datum_Dok As String, ByVal VirID As String, ByVal SamoSave As DaNe, ByVal Prioritet As String, ByVal SamoBrisi As DaNe, ByVal PecDatDok As Boolean, ByVal PecDatVal As Boolean)
        Dim BrojDB As String = BrLK
        Dim VirmanID As Integer
        Dim greska As Greski
        ' Form code stored with the row. PP10, PP40 and PP50 replace it, and any other KojVirman
        ' value is saved as PP30.
        Dim Sifra_Vir As String = "PP30"
        ' Set first, because the recipient lookup below and PecatiVirman both branch on it.
        sKojVirman = Virman
        ' A value of "D" means accounts come from the per-customer bank table keyed by a bank row
        ' code; any other value uses the first or second account held on the customer record
        ' itself.
        Dim KomBan As String = TekParam.ZemiStr("kom_banki_sifr")
        If Virman = KojVirman.PP10 Then Sifra_Vir = "PP10"
        If Virman = KojVirman.PP40 Then Sifra_Vir = "PP40"
        If Virman = KojVirman.PP50 Then Sifra_Vir = "PP50"
        ' Both codes are required for every form type, including PP40, where Primac is plain
        ' recipient text rather than a customer code.
        If Nalogodavac <> "" And Primac <> "" Then
            Dim cKom As New BazaKomint
            Dim cKBan As BazaKBanki
            Dim cBan As BazaBanki
            ' When the payer is not found, every payer field is cleared below, and the form still
            ' saves and prints with those fields empty.
            If cKom.Podigni(Nalogodavac, PodigniOpcii.Postoecki, greska) Then
                sNalogodavac = cKom.ImeKup
                sMestoNal = cKom.SMesto
                If KomBan <> "D" Then
                    ' "1" selects the first account and bank, "2" the second, and any other value
                    ' leaves both empty. Dashes are stripped from the account through BezCrti.
                    If KojaBanka = "1" Then
                        sSmetkaNal = BezCrti(cKom.Ziro)
                        sBankaNal = cKom.Banka
                    ElseIf KojaBanka = "2" Then
                        sSmetkaNal = BezCrti(cKom.Ziro2)
                        sBankaNal = cKom.Banka2
                    Else
                        sSmetkaNal = ""
                        sBankaNal = ""
                    End If
                Else
                    'ako vo tabelata e definirana druga banka na komitentot
                    sSmetkaNal = ""
                    sBankaNal = ""
                    ' An empty bank row code leaves both account and bank empty. Accounts taken in
                    ' this mode are not passed through BezCrti here; printing strips dashes later.
                    If KojaBanka <> "" Then
                        cKBan = New BazaKBanki
                        If cKBan.Podigni(Nalogodavac, KojaBanka, PodigniOpcii.Postoecki, greska) Then
                            sSmetkaNal = cKBan.ZiroSka
                            sBankaNal = cKBan.Sifra_Ban
                            ' A non-empty ImeKor on the bank row replaces the payer's place from
                            ' the customer record.
                            If cKBan.ImeKor <> "" Then
                                sMestoNal = cKBan.ImeKor
                            End If
                        End If
                    End If
                    'ja zima banka od komitentot
                    If sBankaNal <> "" Then
                        cBan = New BazaBanki
                        If cBan.Podigni(sBankaNal, PodigniOpcii.Postoecki, greska) Then
                            sBankaNal = cBan.ImeBan
                        End If
                    End If
                End If
                ' Tax number without dashes. When it is non-empty, it also replaces BrLK as the
                ' @Broj_Db_Lk value further down.
                sDBRNal = BezCrti(cKom.Danocen)
            Else
                sNalogodavac = ""
                sMestoNal = ""
                sSmetkaNal = ""
                sBankaNal = ""
                sDBRNal = ""
            End If
            ' PP40 skips the recipient lookup and uses Primac as typed text.
            If sKojVirman <> KojVirman.PP40 Then
                cKom = New BazaKomint
                If cKom.Podigni(Primac, PodigniOpcii.Postoecki, greska) Then
                    sPrimac = cKom.ImeKup
                    sMestoPrim = cKom.SMesto
                    sDBRPrim = BezCrti(cKom.Danocen)
                    If KomBan <> "D" Then
                        If PKojaBanka = "1" Then
                            sSmetkaPrim = BezCrti(cKom.Ziro)
                            sBankaPrim = cKom.Banka
                        ElseIf PKojaBanka = "2" Then
                            sSmetkaPrim = BezCrti(cKom.Ziro2)
                            sBankaPrim = cKom.Banka2
                        Else
                            sSmetkaPrim = BezCrti(cKom.Ziro)
                            sBankaPrim = cKom.Banka
                        End If
                    Else
                        'ako vo tabelata e definirana druga banka na komitentot
                        sSmetkaPrim = ""
                        sBankaPrim = ""
                        If PKojaBanka <> "" Then
                            cKBan = New BazaKBanki
                            If cKBan.Podigni(Primac, PKojaBanka, PodigniOpcii.Postoecki, greska) Then
                                sSmetkaPrim = cKBan.ZiroSka
                                sBankaPrim = cKBan.Sifra_Ban
                                If cKBan.ImeKor <> "" Then
                                    sMestoPrim = cKBan.ImeKor
                                End If
                            End If
                        End If
                        'ja zima banka od komitentot
                        If sBankaPrim <> "" Then
                            cBan = New BazaBanki
                            If cBan.Podigni(sBankaPrim, PodigniOpcii.Postoecki, greska) Then
                                sBankaPrim = cBan.ImeBan
                            End If
                        End If
                    End If
                Else
                    sPrimac = ""
                    sMestoPrim = ""
                    sDBRPrim = ""
                    sSmetkaPrim = ""
                    sBankaPrim = ""
                End If
            Else
                ' The PP40 branch does not reset sDBRPrim, so it keeps the value from the previous
                ' PP call.
                sPrimac = Primac
                sMestoPrim = ""
                sSmetkaPrim = ""
                sBankaPrim = ""
            End If
        Else
            ' Shows the message with key VnNalogPrim; returning here skips the save and the print.
            Msg.Por("VnNalogPrim")
            Exit Sub
        End If
        sCel = Cel
        sIznos = Iznos
        sPovNal = PovNal
        sPovPrim = PovPrim
        sSifra = Sifra
        sNacin = Nacin
        sDatUpl = DatUpl
        sDatVal = DatVal
        sMstUpl = Mesto
        Stampac = Pecatar
        sUplSma = Upla
        sUplSmb = Uplb
        sUplSmc = Uplc
        sBugSma = Buga
        sBugSmb = Bugb
        sBugSmc = Bugc
        sPrihSma = Priha
        sPrihSmb = Prihb
        sImePrim = ImePrim
        sBrLK = BrLK
        ' Example: BrLK "A1" and a payer tax number "123" save "123"; with no tax number found,
        ' "A1" is saved.
        If sDBRNal <> "" Then BrojDB = sDBRNal
        ' Re-read on every call, so a changed separator setting takes effect on the next form.
        DecSep = ZemiVirman.ZemiPret("DecSep")
        PecatiDatDok = PecDatDok
        PecatiDatVal = PecDatVal
        ' A VirID that is empty or not numeric converts to a number not above zero here, so the
        ' form is inserted as a new row.
        VirmanID = Konv.TxtVoInt(VirID)
        'Pravi zapis vo tabela Virmani
        'kade ke stoat virmanite koi se snimeni
        Dim Kmd As SqlClient.SqlCommand
        Try
            Kmd = New SqlClient.SqlCommand
            With Kmd
                .Connection = Cn
                .CommandType = CommandType.StoredProcedure
                ' With a row id, SamoBrisi chooses between update and delete; without one, the
                ' insert procedure is used.
                If VirmanID > 0 Then
                    If SamoBrisi = DaNe.Ne Then
                        .CommandText = "sp_IzmeniVirmani"
                    Else
                        .CommandText = "sp_BrisiVirmani"
                    End If
                Else
                    .CommandText = "sp_ZacuvajVirmani"
                End If
                .Parameters.Clear()
                ' The id parameter is added only for update and delete; the insert procedure
                ' receives no id.
                If VirmanID > 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@VirID", VirmanID))
                End If
                ' A delete sends only @VirID, so none of the field values are needed.
                If SamoBrisi <> DaNe.Da Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Virman", Sifra_Vir))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Nalogodavac))
                    If KojaBanka <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Nal", KojaBanka))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Nal", DBNull.Value))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Primac))
                    If PKojaBanka <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Prim", PKojaBanka))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Prim", DBNull.Value))
                    End If
                    ' BezCrti returns Nothing for an empty account, and a lookup can leave fields
                    ' unset. These checks turn Nothing into an empty string for the procedure.
                    If PovNal IsNot Nothing Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Pov_Nal", PovNal))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Pov_Nal", ""))
                    End If
                    If PovPrim IsNot Nothing Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Pov_Prim", PovPrim))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Pov_Prim", ""))
                    End If
                    If sBankaNal IsNot Nothing Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Banka_Nal", sBankaNal))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Banka_Nal", ""))
                    End If
                    If sBankaPrim IsNot Nothing Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Banka_Prim", sBankaPrim))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Banka_Prim", ""))
                    End If
                    If sSmetkaNal IsNot Nothing Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Ska_Nal", sSmetkaNal))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Ska_Nal", ""))
                    End If
                    If sSmetkaPrim IsNot Nothing Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Ska_Prim", sSmetkaPrim))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Ska_Prim", ""))
                    End If
                    ' Stars are removed before conversion. Example: "***150,00" converts through
                    ' Konv.ObjVoDec to a decimal, not to text.
                    .Parameters.Add(New SqlClient.SqlParameter("@Iznos", Konv.ObjVoDec(Replace(Iznos, "*", ""))))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cel", Cel))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Sifra))
                    .Parameters.Add(New SqlClient.SqlParameter("@Nacin", Nacin))
                    ' Print date is always today, whatever date the form carries.
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pec", Konv.ObjVoDate(DateTime.Today)))
                    ' Each empty date string is sent as DBNull instead of being converted.
                    If Datum_Dok <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok", Konv.ObjVoDate(Datum_Dok)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok", DBNull.Value))
                    End If
                    If DatUpl <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Dat_Upl", Konv.ObjVoDate(DatUpl)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Dat_Upl", DBNull.Value))
                    End If
                    If DatVal <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Dat_Val", Konv.ObjVoDate(DatVal)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Dat_Val", DBNull.Value))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Db_Lk", BrojDB))
                    ' The three code parts are joined without separators. Example: "12", "34" and
                    ' "5" are saved as "12345".
                    .Parameters.Add(New SqlClient.SqlParameter("@Budzet", Buga + Bugb + Bugc))
                    .Parameters.Add(New SqlClient.SqlParameter("@Uplatna", Upla + Uplb + Uplc))
                    .Parameters.Add(New SqlClient.SqlParameter("@Prihodna", Priha + Prihb))
                    ' IIf evaluates both branches, which is harmless here because both are plain
                    ' values.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(Sifra_OE = "", DBNull.Value, Sifra_OE)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", IIf(Broj_Dok = "", DBNull.Value, Broj_Dok)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Prioritet", Prioritet))
                End If
                ' A database error goes to the Catch below, so nothing prints after a failed save.
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            ' A failed save is reported in a message box and nothing is printed.
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        ' Printing happens only after a successful save, update or insert, and never for a delete
        ' or a save-only call.
        If SamoSave = DaNe.Ne And SamoBrisi = DaNe.Ne Then PecatiOpst()
    End Sub
    ''' <summary>
    ''' Prints a PP30 form from text the caller supplies directly, with no customer lookup and no
    ''' database row. Fields it does not set, such as sMestoNal, sMestoPrim, sDBRNal and the two
    ''' date flags, keep whatever the last PP call left in them.
    ''' </summary>
    Public Shared Sub PP30(ByVal EkranPrinter As String, ByVal ImeNal As String, ByVal ImePrimac As String, ByVal BankaNal As String, ByVal SmetkaNal As String, ByVal BankaPrim As String, ByVal SmetkaPrim As String, ByVal Cel As String, ByVal Iznos As String, ByVal Sifra As String, ByVal Nacin As String, ByVal DatUpl As String, ByVal Mesto As String, ByVal Pecatar As String, ByVal SamoSave As DaNe, ByVal SamoBrisi As DaNe)
        sKojVirman = KojVirman.PP30
        sNalogodavac = ImeNal
        sSmetkaNal = SmetkaNal
        sBankaNal = BankaNal
        sPrimac = ImePrimac
        sSmetkaPrim = SmetkaPrim
        sBankaPrim = BankaPrim
        sCel = Cel
        sIznos = Iznos
        ' The reference numbers and the value date are cleared so that values from an earlier PP
        ' call do not print on this form.
        sPovNal = ""
        sPovPrim = ""
        sSifra = Sifra
        sNacin = Nacin
        sDatUpl = DatUpl
        sDatVal = ""
        sMstUpl = Mesto
        Stampac = Pecatar
        ' Read again here as in PP, because PecatiVirman depends on it to split the amount.
        DecSep = ZemiVirman.ZemiPret("DecSep")
        If SamoSave = DaNe.Ne And SamoBrisi = DaNe.Ne Then PecatiOpst()
    End Sub
    ''' <summary>
    ''' Loads fonts, spacings, margins, form size and every payment-form position from layout row
    ''' KojaTabela through ZemiVirman.ZemiKoordVirman. It must run before PP or PP30 prints, since
    ''' PecatiVirman reads only these fields. Each value is multiplied by 4; for example, a stored
    ''' 10 becomes 40 drawing units.
    ''' </summary>
    Public Shared Sub Koordinati(ByVal KojaTabela As Integer)
        fontGolem = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("FontGolem", KojaTabela))
        ' The stored value is used as a font family name, at the fontGolem size read just above,
        ' so fontGolem must be loaded first.
        fLatinica = New Drawing.Font(ZemiVirman.ZemiKoordVirman("FontLat", KojaTabela).ToString, fontGolem, FontStyle.Regular)
        fKirilica = New Drawing.Font(ZemiVirman.ZemiKoordVirman("FontKir", KojaTabela).ToString, fontGolem, FontStyle.Regular)
        RastTxt = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastTxt", KojaTabela)) * 4
        RastPovik = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastPovik", KojaTabela)) * 4
        RastSmetka = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastSmetka", KojaTabela)) * 4
        RastIznos = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastIznos", KojaTabela)) * 4
        RastDBr = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastDBr", KojaTabela)) * 4
        MargHor = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MargHor", KojaTabela)) * 4
        ' Loading MargVert here also resets any shift PecatiVirman added for earlier forms.
        MargVert = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MargVert", KojaTabela)) * 4
        ' Size values are converted as integers. A stored 150 becomes a form height of 600 units.
        VisinaVirman = Konv.TxtVoInt(ZemiVirman.ZemiKoordVirman("VisinaVirman", KojaTabela)) * 4
        SirinaVirman = Konv.TxtVoInt(ZemiVirman.ZemiKoordVirman("SirinaVirman", KojaTabela)) * 4
        iImeNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImeNalX", KojaTabela)) * 4
        iImeNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImeNalY", KojaTabela)) * 4
        iMestoNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoNalX", KojaTabela)) * 4
        iMestoNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoNalY", KojaTabela)) * 4
        iBankaNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaNalX", KojaTabela)) * 4
        iBankaNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaNalY", KojaTabela)) * 4
        iSmetkaNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaNalX", KojaTabela)) * 4
        iSmetkaNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaNalY", KojaTabela)) * 4
        iPovNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovNalX", KojaTabela)) * 4
        iPovNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovNalY", KojaTabela)) * 4
        iImePrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimX", KojaTabela)) * 4
        iImePrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimY", KojaTabela)) * 4
        iMestoPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoPrimX", KojaTabela)) * 4
        iMestoPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoPrimY", KojaTabela)) * 4
        iBankaPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaPrimX", KojaTabela)) * 4
        iBankaPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaPrimY", KojaTabela)) * 4
        iSmetkaPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaPrimX", KojaTabela)) * 4
        iSmetkaPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaPrimY", KojaTabela)) * 4
        iPovPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovPrimX", KojaTabela)) * 4
        iPovPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovPrimY", KojaTabela)) * 4
        iCelX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("CelX", KojaTabela)) * 4
        iCelY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("CelY", KojaTabela)) * 4
        ' Stored keys do not always match field names. DBrX and DBrY feed the payer's tax-number
        ' position.
        iDBrNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DBrX", KojaTabela)) * 4
        iDBrNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DBrY", KojaTabela)) * 4
        ' DenariX and DenariY feed the whole-amount position, while PariX and PariY below feed the
        ' cents.
        iIznosX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DenariX", KojaTabela)) * 4
        iIznosY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DenariY", KojaTabela)) * 4
        iPariX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PariX", KojaTabela)) * 4
        iPariY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PariY", KojaTabela)) * 4
        iDatUplX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatUplX", KojaTabela)) * 4
        iDatUplY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatUplY", KojaTabela)) * 4
        iDatValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatValX", KojaTabela)) * 4
        iDatValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatValY", KojaTabela)) * 4
        ' MstUplX and MstUplY feed the place printed on every form type.
        iMestoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MstUplX", KojaTabela)) * 4
        iMestoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MstUplY", KojaTabela)) * 4
        iSifraX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SifraX", KojaTabela)) * 4
        iSifraY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SifraY", KojaTabela)) * 4
        iNacinX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("NacinX", KojaTabela)) * 4
        iNacinY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("NacinY", KojaTabela)) * 4
        ' UplSma to UplSmc, BugSma to BugSmc and PrihSma to PrihSmb are the code boxes printed
        ' only on PP50.
        iUplaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmaX", KojaTabela)) * 4
        iUplaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmaY", KojaTabela)) * 4
        iUplbX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmbX", KojaTabela)) * 4
        iUplbY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmbY", KojaTabela)) * 4
        iUplcX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmcX", KojaTabela)) * 4
        iUplcY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmcY", KojaTabela)) * 4
        iBugaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmaX", KojaTabela)) * 4
        iBugaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmaY", KojaTabela)) * 4
        iBugbX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmbX", KojaTabela)) * 4
        iBugbY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmbY", KojaTabela)) * 4
        iBugcX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmcX", KojaTabela)) * 4
        iBugcY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmcY", KojaTabela)) * 4
        iPrihaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmaX", KojaTabela)) * 4
        iPrihaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmaY", KojaTabela)) * 4
        iPrihbX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmbX", KojaTabela)) * 4
        iPrihbY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmbY", KojaTabela)) * 4
        iImePrimacX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimacX", KojaTabela)) * 4
        iImePrimacY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimacY", KojaTabela)) * 4
        iBrLKX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BrLKX", KojaTabela)) * 4
        iBrLKY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BrLKY", KojaTabela)) * 4
    End Sub
    ''' <summary>
    ''' Loads remittance positions for form KojObr through ZemiVirman.ZemiKoordDoznaka. 1450 reads
    ''' layout table 0 and 1452 reads table 2, both with the same keys. Every other number, 1451
    ''' included, reads table 1 with a different set of keys. Fields that a branch does not load
    ''' keep the values from the previous call.
    ''' </summary>
    Private Shared Sub KoordDozn(ByVal KojObr As Integer)
        ' The printer always comes from table 0, so all remittance forms go to the same printer.
        StampDoznaka = Konv.ObjVoStr(ZemiVirman.ZemiKoordDoznaka("Stampac", 0))
        ' Item rows, per-row amounts, bank charges and MestoDatum1450 positions are loaded only
        ' here and in the 1452 branch.
        If KojObr = 1450 Then
            MargX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargX", 0)) * 4
            MargY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargY", 0)) * 4
            KomintX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintX", 0)) * 4
            KomintY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintY", 0)) * 4
            KMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrX", 0)) * 4
            KMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrY", 0)) * 4
            BankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaX", 0)) * 4
            BankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaY", 0)) * 4
            BMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrX", 0)) * 4
            BMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrY", 0)) * 4
            VkIzn2X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2X", 0)) * 4
            VkIzn2Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2Y", 0)) * 4
            ZabeleskaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaX", 0)) * 4
            ZabeleskaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaY", 0)) * 4
            KojaBankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaX", 0)) * 4
            KojaBankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaY", 0)) * 4
            DatValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValX", 0)) * 4
            DatValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValY", 0)) * 4
            NacPlakX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakX", 0)) * 4
            NacPlakY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakY", 0)) * 4
            NalogOpisX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogOpisX", 0)) * 4
            NalogOpisY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogOpisY", 0)) * 4
            NalogBrojX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogBrojX", 0)) * 4
            NalogBrojY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogBrojY", 0)) * 4
            NacSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacSifX", 0)) * 4
            NacSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacSifY", 0)) * 4
            VoKoristX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristX", 0)) * 4
            VoKoristY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristY", 0)) * 4
            VoKoristSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristSifX", 0)) * 4
            VoKoristSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristSifY", 0)) * 4
            KojaBankaSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaSifX", 0)) * 4
            KojaBankaSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaSifY", 0)) * 4
            KojaValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValX", 0)) * 4
            KojaValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValY", 0)) * 4
            ImeValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeValX", 0)) * 4
            ImeValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeValY", 0)) * 4
            VkIzn1X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn1X", 0)) * 4
            VkIzn1Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn1Y", 0)) * 4
            SifOsnX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SifOsnX", 0)) * 4
            SifOsnY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SifOsnY", 0)) * 4
            BrDokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrDokX", 0)) * 4
            BrDokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrDokY", 0)) * 4
            OpisTrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisTrX", 0)) * 4
            OpisTrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisTrY", 0)) * 4
            IznX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("IznX", 0)) * 4
            IznY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("IznY", 0)) * 4
            StavkiOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("StavkiOff", 0)) * 4
            TrosBankiX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiX", 0)) * 4
            TrosBankiY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiY", 0)) * 4
            TrosBankiOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiOff", 0)) * 4
            MestoDatum1450X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoDatum1450X", 0)) * 4
            MestoDatum1450Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoDatum1450Y", 0)) * 4
        ElseIf KojObr = 1452 Then
            MargX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargX", 2)) * 4
            MargY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargY", 2)) * 4
            KomintX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintX", 2)) * 4
            KomintY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintY", 2)) * 4
            KMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrX", 2)) * 4
            KMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrY", 2)) * 4
            BankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaX", 2)) * 4
            BankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaY", 2)) * 4
            BMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrX", 2)) * 4
            BMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrY", 2)) * 4
            VkIzn2X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2X", 2)) * 4
            VkIzn2Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2Y", 2)) * 4
            ZabeleskaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaX", 2)) * 4
            ZabeleskaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaY", 2)) * 4
            KojaBankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaX", 2)) * 4
            KojaBankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaY", 2)) * 4
            DatValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValX", 2)) * 4
            DatValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValY", 2)) * 4
            NacPlakX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakX", 2)) * 4
            NacPlakY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakY", 2)) * 4
            NalogOpisX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogOpisX", 2)) * 4
            NalogOpisY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogOpisY", 2)) * 4
            NalogBrojX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogBrojX", 2)) * 4
            NalogBrojY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogBrojY", 2)) * 4
            NacSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacSifX", 2)) * 4
            NacSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacSifY", 2)) * 4
            VoKoristX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristX", 2)) * 4
            VoKoristY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristY", 2)) * 4
            VoKoristSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristSifX", 2)) * 4
            VoKoristSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristSifY", 2)) * 4
            KojaBankaSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaSifX", 2)) * 4
            KojaBankaSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaSifY", 2)) * 4
            KojaValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValX", 2)) * 4
            KojaValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValY", 2)) * 4
            ImeValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeValX", 2)) * 4
            ImeValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeValY", 2)) * 4
            VkIzn1X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn1X", 2)) * 4
            VkIzn1Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn1Y", 2)) * 4
            SifOsnX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SifOsnX", 2)) * 4
            SifOsnY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SifOsnY", 2)) * 4
            BrDokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrDokX", 2)) * 4
            BrDokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrDokY", 2)) * 4
            OpisTrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisTrX", 2)) * 4
            OpisTrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisTrY", 2)) * 4
            IznX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("IznX", 2)) * 4
            IznY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("IznY", 2)) * 4
            StavkiOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("StavkiOff", 2)) * 4
            TrosBankiX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiX", 2)) * 4
            TrosBankiY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiY", 2)) * 4
            TrosBankiOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiOff", 2)) * 4
            MestoDatum1450X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoDatum1450X", 2)) * 4
            MestoDatum1450Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoDatum1450Y", 2)) * 4
        Else
            ' The 1451 layout: check boxes, their offsets, dates, places and MestoDatum1451. It
            ' does not load the item rows or bank-charges positions.
            MargX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargX", 1)) * 4
            MargY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargY", 1)) * 4
            KomintX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintX", 1)) * 4
            KomintY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintY", 1)) * 4
            KMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrX", 1)) * 4
            KMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrY", 1)) * 4
            BankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaX", 1)) * 4
            BankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaY", 1)) * 4
            BMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrX", 1)) * 4
            BMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrY", 1)) * 4
            VoKoristX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristX", 1)) * 4
            VoKoristY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristY", 1)) * 4
            KojaValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValX", 1)) * 4
            KojaValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValY", 1)) * 4
            VkIzn2X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2X", 1)) * 4
            VkIzn2Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2Y", 1)) * 4
            ZabeleskaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaX", 1)) * 4
            ZabeleskaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaY", 1)) * 4
            KojaBankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaX", 1)) * 4
            KojaBankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaY", 1)) * 4
            DatValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValX", 1)) * 4
            DatValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValY", 1)) * 4
            NacPlakX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakX", 1)) * 4
            NacPlakY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakY", 1)) * 4
            ' Every value below is multiplied by 4, like the values in the other two branches.
            PodFirmaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PodFirmaX", 1)) * 4
            PodFirmaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PodFirmaY", 1)) * 4
            MestoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoX", 1)) * 4
            MestoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoY", 1)) * 4
            DatumX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatumX", 1)) * 4
            DatumY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatumY", 1)) * 4
            BrAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrAkrX", 1)) * 4
            BrAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrAkrY", 1)) * 4
            VoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoX", 1)) * 4
            VoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoY", 1)) * 4
            NeOtpAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeOtpAkrX", 1)) * 4
            NeOtpAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeOtpAkrY", 1)) * 4
            OtpAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtpAkrX", 1)) * 4
            OtpAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtpAkrY", 1)) * 4
            NePrenAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NePrenAkrX", 1)) * 4
            NePrenAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NePrenAkrY", 1)) * 4
            PrenAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrenAkrX", 1)) * 4
            PrenAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrenAkrY", 1)) * 4
            NeKonfAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeKonfAkrX", 1)) * 4
            NeKonfAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeKonfAkrY", 1)) * 4
            KonfAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KonfAkrX", 1)) * 4
            KonfAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KonfAkrY", 1)) * 4
            ImeKorX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeKorX", 1)) * 4
            ImeKorY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeKorY", 1)) * 4
            SoStoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SoStoX", 1)) * 4
            SoStoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SoStoY", 1)) * 4
            SoStoHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SoStoHOff", 1)) * 4
            MestoTovX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoTovX", 1)) * 4
            MestoTovY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoTovY", 1)) * 4
            NajkasnoDoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NajkasnoDoX", 1)) * 4
            NajkasnoDoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NajkasnoDoY", 1)) * 4
            PrevozDoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrevozDoX", 1)) * 4
            PrevozDoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrevozDoY", 1)) * 4
            DelumnoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DelumnoX", 1)) * 4
            DelumnoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DelumnoY", 1)) * 4
            DelumnoHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DelumnoHOff", 1)) * 4
            PretovarX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PretovarX", 1)) * 4
            PretovarY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PretovarY", 1)) * 4
            PretovarHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PretovarHOff", 1)) * 4
            NacPlakHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakHOff", 1)) * 4
            PrezDokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrezDokX", 1)) * 4
            PrezDokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrezDokY", 1)) * 4
            StrJazX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("StrJazX", 1)) * 4
            StrJazY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("StrJazY", 1)) * 4
            FOBX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FOBX", 1)) * 4
            FOBY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FOBY", 1)) * 4
            FOBVOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FOBVOff", 1)) * 4
            DenaRokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DenaRokX", 1)) * 4
            DenaRokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DenaRokY", 1)) * 4
            NalKorX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalKorX", 1)) * 4
            NalKorY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalKorY", 1)) * 4
            NalKorHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalKorHOff", 1)) * 4
            KontaktX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KontaktX", 1)) * 4
            KontaktY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KontaktY", 1)) * 4
            MestoRokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoRokX", 1)) * 4
            MestoRokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoRokY", 1)) * 4
            PoslDatIsporX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PoslDatIsporX", 1)) * 4
            PoslDatIsporY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PoslDatIsporY", 1)) * 4
            AkrPoVidX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrPoVidX", 1)) * 4
            AkrPoVidY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrPoVidY", 1)) * 4
            AkrSoNegX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrSoNegX", 1)) * 4
            AkrSoNegY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrSoNegY", 1)) * 4
            AkrOdlX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrOdlX", 1)) * 4
            AkrOdlY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrOdlY", 1)) * 4
            AkrOdlBrDenX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrOdlBrDenX", 1)) * 4
            AkrOdlBrDenY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrOdlBrDenY", 1)) * 4
            AkrOdlOpisX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrOdlOpisX", 1)) * 4
            AkrOdlOpisY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrOdlOpisY", 1)) * 4
            AkrSoKombX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrSoKombX", 1)) * 4
            AkrSoKombY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrSoKombY", 1)) * 4
            AkrSoKombOpisX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrSoKombOpisX", 1)) * 4
            AkrSoKombOpisY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("AkrSoKombOpisY", 1)) * 4
            MestoPriemX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoPriemX", 1)) * 4
            MestoPriemY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoPriemY", 1)) * 4
            MestoIstovX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoIstovX", 1)) * 4
            MestoIstovY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoIstovY", 1)) * 4
            OtstapX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtstapX", 1)) * 4
            OtstapY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtstapY", 1)) * 4
            OtstapProcX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtstapProcX", 1)) * 4
            OtstapProcY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtstapProcY", 1)) * 4
            OpisProfX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisProfX", 1)) * 4
            OpisProfY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisProfY", 1)) * 4
            OpisDogX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDogX", 1)) * 4
            OpisDogY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDogY", 1)) * 4
            OpisDrugoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDrugoX", 1)) * 4
            OpisDrugoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDrugoY", 1)) * 4
            OpisDrugoBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDrugoBrX", 1)) * 4
            OpisDrugoBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDrugoBrY", 1)) * 4
            OpisDrugoDatumX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDrugoDatumX", 1)) * 4
            OpisDrugoDatumY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisDrugoDatumY", 1)) * 4
            CFX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("CFX", 1)) * 4
            CFY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("CFY", 1)) * 4
            CIFX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("CIFX", 1)) * 4
            CIFY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("CIFY", 1)) * 4
            DrugoProvOpisX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DrugoProvOpisX", 1)) * 4
            DrugoProvOpisY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DrugoProvOpisY", 1)) * 4
            BankObezbedX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankObezbedX", 1)) * 4
            BankObezbedY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankObezbedY", 1)) * 4
            MestoDatum1451X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoDatum1451X", 1)) * 4
            MestoDatum1451Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoDatum1451Y", 1)) * 4
        End If
    End Sub

#Region " PP30 "
    ''' <summary>
    ''' Sends the current payment form to printer Stampac. Print runs the PrintPage event, and
    ''' through it PecatiVirman, before returning.
    ''' </summary>
    Private Shared Sub PecatiOpst()
        Dim prtController As New StandardPrintController
        ' A new document is built only while BrojNaVirmani is 0; otherwise the existing pd is
        ' printed again.
        If BrojNaVirmani = 0 Then
            pd = New Drawing.Printing.PrintDocument
        End If
        Dim Hartija As New Printing.PaperSize("Custom Paper Size", SirinaVirman, VisinaVirman)
        With pd
            ' StandardPrintController sends the page to the printer without showing the print
            ' status dialog.
            .PrintController = prtController
            .PrinterSettings.PrinterName = Stampac
            .Print()
        End With
    End Sub
    ''' <summary>
    ''' Draws the one form page and ends the job; HasMorePages = False means each Print produces
    ''' exactly one page.
    ''' </summary>
    Public Shared Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pd.PrintPage
        PecatiVirman(e)
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws the field group for sKojVirman at the loaded positions. The payer name and place, the
    ''' place of payment and the optional dates are common to all types, and PP40 leaves out the
    ''' recipient name and place. The amount is split into whole part and cents first, which changes
    ''' sIznos itself.
    ''' </summary>
    Private Shared Sub PecatiVirman(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim PecSoDatVal As Boolean = True
        Dim Pari As String
        ' With a separator, "1234,56" gives cents ",56" and whole part "1234". Without one,
        ' "1.234.56" loses its dots, becomes "123456", and gives "56" and "1234". Amounts of two
        ' characters or fewer print as blanks.
        If Len(sIznos) > 2 Then
            If DecSep.Trim <> "" Then
                Pari = Right(sIznos, 3)
                sIznos = Left(sIznos, Len(sIznos) - 3)
            Else
                sIznos = Replace(sIznos, ".", "")
                Pari = Right(sIznos, 2)
                sIznos = Left(sIznos, Len(sIznos) - 2)
            End If
            ' Left padding to 10 characters pushes the digits toward the right end of a boxed
            ' amount field when character spacing is in use. Example: "1234" becomes six spaces
            ' followed by "1234".
            If RastIznos > 0 Then
                sIznos = sIznos.PadLeft(10)
            End If
        Else
            Pari = ""
            sIznos = ""
        End If
        ' With BrojNaVirmani at 0 the margin does not change; each count adds one form height.
        MargVert = MargVert + BrojNaVirmani * VisinaVirman
        ' Only PP30 and PP50 print the value date, and only when PecatiDatVal is True. SrediDatum
        ' removes the date separators before printing.
        If sKojVirman = KojVirman.PP30 Or sKojVirman = KojVirman.PP50 Then
            'dokolku ima potreba da se pecati datum na valuta
            If PecatiDatVal = PecSoDatVal Then PecatiXY(iDatValX + MargHor, iDatValY + MargVert, SrediDatum(sDatVal), RastPovik, fLatinica, e, DaNe.Ne)
        End If
        PecatiXY(iImeNalX + MargHor, iImeNalY + MargVert, sNalogodavac, RastTxt, fKirilica, e, DaNe.Ne)
        If sKojVirman <> KojVirman.PP40 Then PecatiXY(iImePrimX + MargHor, iImePrimY + MargVert, sPrimac, RastTxt, fKirilica, e, DaNe.Ne)
        PecatiXY(iMestoNalX + MargHor, iMestoNalY + MargVert, sMestoNal, RastTxt, fKirilica, e, DaNe.Ne)
        If sKojVirman <> KojVirman.PP40 Then PecatiXY(iMestoPrimX + MargHor, iMestoPrimY + MargVert, sMestoPrim, RastTxt, fKirilica, e, DaNe.Ne)

        ' PP30 prints both accounts, both banks, the purpose, the amount, both reference numbers,
        ' the code and the method.
        If sKojVirman = KojVirman.PP30 Then
            PecatiXY(iSmetkaNalX + MargHor, iSmetkaNalY + MargVert, BezCrti(sSmetkaNal), RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iSmetkaPrimX + MargHor, iSmetkaPrimY + MargVert, BezCrti(sSmetkaPrim), RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iBankaNalX + MargHor, iBankaNalY + MargVert, sBankaNal, RastTxt, fKirilica, e, DaNe.Ne)
            PecatiXY(iBankaPrimX + MargHor, iBankaPrimY + MargVert, sBankaPrim, RastTxt, fKirilica, e, DaNe.Ne)
            ' Zero spacing with rect Da wraps the purpose text inside the fixed 268 by 27 box at
            ' the purpose position.
            PecatiXY(iCelX + MargHor, iCelY + MargVert, sCel, 0, fKirilica, e, DaNe.Da)
            PecatiXY(iIznosX + MargHor, iIznosY + MargVert, sIznos, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iPariX + MargHor, iPariY + MargVert, Pari, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iPovNalX + MargHor, iPovNalY + MargVert, sPovNal, RastPovik, fKirilica, e, DaNe.Ne)
            PecatiXY(iPovPrimX + MargHor, iPovPrimY + MargVert, sPovPrim, RastPovik, fKirilica, e, DaNe.Ne)
            PecatiXY(iSifraX + MargHor, iSifraY + MargVert, sSifra, RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iNacinX + MargHor, iNacinY + MargVert, sNacin, RastSmetka, fLatinica, e, DaNe.Ne)
        ElseIf sKojVirman = KojVirman.PP50 Then
            ' PP50 adds the payer's tax number and the payment, budget and revenue code boxes, and
            ' leaves out the recipient reference number and the code.
            PecatiXY(iBankaNalX + MargHor, iBankaNalY + MargVert, sBankaNal, RastTxt, fKirilica, e, DaNe.Ne)
            PecatiXY(iBankaPrimX + MargHor, iBankaPrimY + MargVert, sBankaPrim, RastTxt, fKirilica, e, DaNe.Ne)
            PecatiXY(iSmetkaNalX + MargHor, iSmetkaNalY + MargVert, BezCrti(sSmetkaNal), RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iSmetkaPrimX + MargHor, iSmetkaPrimY + MargVert, BezCrti(sSmetkaPrim), RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iDBrNalX + MargHor, iDBrNalY + MargVert, sDBRNal, RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iIznosX + MargHor, iIznosY + MargVert, sIznos, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iPariX + MargHor, iPariY + MargVert, Pari, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iPovNalX + MargHor, iPovNalY + MargVert, sPovNal, RastPovik, fKirilica, e, DaNe.Ne)
            PecatiXY(iUplaX + MargHor, iUplaY + MargVert, sUplSma, RastDBr, fLatinica, e, DaNe.Ne)
            PecatiXY(iUplbX + MargHor, iUplbY + MargVert, sUplSmb, RastDBr, fLatinica, e, DaNe.Ne)
            PecatiXY(iUplcX + MargHor, iUplcY + MargVert, sUplSmc, RastDBr, fLatinica, e, DaNe.Ne)
            ' On PP50, PP10 and PP40 the purpose uses RastTxt; if that spacing is not zero,
            ' PecatiXY draws character by character and ignores the wrap box.
            PecatiXY(iCelX + MargHor, iCelY + MargVert, sCel, RastTxt, fKirilica, e, DaNe.Da)
            PecatiXY(iBugaX + MargHor, iBugaY + MargVert, sBugSma, RastDBr, fLatinica, e, DaNe.Ne)
            PecatiXY(iBugbX + MargHor, iBugbY + MargVert, sBugSmb, RastDBr, fLatinica, e, DaNe.Ne)
            PecatiXY(iBugcX + MargHor, iBugcY + MargVert, sBugSmc, RastDBr, fLatinica, e, DaNe.Ne)
            PecatiXY(iPrihaX + MargHor, iPrihaY + MargVert, sPrihSma, RastDBr, fLatinica, e, DaNe.Ne)
            PecatiXY(iPrihbX + MargHor, iPrihbY + MargVert, sPrihSmb, RastDBr, fLatinica, e, DaNe.Ne)
            PecatiXY(iNacinX + MargHor, iNacinY + MargVert, sNacin, RastSmetka, fLatinica, e, DaNe.Ne)
        ElseIf sKojVirman = KojVirman.PP10 Then
            ' PP10 prints only the recipient account and no payer account.
            PecatiXY(iBankaNalX + MargHor, iBankaNalY + MargVert, sBankaNal, RastTxt, fKirilica, e, DaNe.Ne)
            PecatiXY(iBankaPrimX + MargHor, iBankaPrimY + MargVert, sBankaPrim, RastTxt, fKirilica, e, DaNe.Ne)
            PecatiXY(iPovNalX + MargHor, iPovNalY + MargVert, sPovNal, RastPovik, fKirilica, e, DaNe.Ne)
            PecatiXY(iSmetkaPrimX + MargHor, iSmetkaPrimY + MargVert, BezCrti(sSmetkaPrim), RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iCelX + MargHor, iCelY + MargVert, sCel, RastTxt, fKirilica, e, DaNe.Da)
            PecatiXY(iIznosX + MargHor, iIznosY + MargVert, sIznos, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iPariX + MargHor, iPariY + MargVert, Pari, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iSifraX + MargHor, iSifraY + MargVert, sSifra, RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iNacinX + MargHor, iNacinY + MargVert, sNacin, RastSmetka, fLatinica, e, DaNe.Ne)
        ElseIf sKojVirman = KojVirman.PP40 Then
            ' PP40 prints the separate recipient name, the payer account and the document number
            ' sBrLK instead of the recipient block.
            PecatiXY(iImePrimacX + MargHor, iImePrimacY + MargVert, sImePrim, RastTxt, fKirilica, e, DaNe.Ne)
            PecatiXY(iSmetkaNalX + MargHor, iSmetkaNalY + MargVert, BezCrti(sSmetkaNal), RastSmetka, fLatinica, e, DaNe.Ne)
            PecatiXY(iBrLKX + MargHor, iBrLKY + MargVert, sBrLK, RastTxt, fLatinica, e, DaNe.Ne)
            PecatiXY(iPovNalX + MargHor, iPovNalY + MargVert, sPovNal, RastPovik, fKirilica, e, DaNe.Ne)
            PecatiXY(iIznosX + MargHor, iIznosY + MargVert, sIznos, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iPariX + MargHor, iPariY + MargVert, Pari, RastIznos, fLatinica, e, DaNe.Ne)
            PecatiXY(iCelX + MargHor, iCelY + MargVert, sCel, RastTxt, fKirilica, e, DaNe.Da)
            PecatiXY(iSifraX + MargHor, iSifraY + MargVert, sSifra, RastSmetka, fLatinica, e, DaNe.Ne)
        End If
        'dokolku ima potreba da se pecati datum na dokument
        If PecatiDatDok = PecSoDatVal Then PecatiXY(iDatUplX + MargHor, iDatUplY + MargVert, SrediDatum(sDatUpl), RastPovik, fLatinica, e, DaNe.Ne)
        ' The place of payment prints last, for every form type.
        PecatiXY(iMestoX + MargHor, iMestoY + MargVert, sMstUpl, RastTxt, fKirilica, e, DaNe.Ne)
    End Sub
    ''' <summary>
    ''' Draws one field in one of three ways. A non-zero iRast draws each character spaced
    ''' apart. At zero spacing, amount text starting with a space or "*" goes right-aligned into the
    ''' amount box, and other text is drawn at x, y or wrapped in the Cel box. An error is shown
    ''' in a message box and the remaining fields still print.
    ''' </summary>
    Private Shared Sub PecatiXY(ByVal x As Single, ByVal y As Single, ByVal sText As String, ByVal iRast As Single, ByVal fKojFont As Font, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal rect As DaNe)
        ' Each call measures and lays out one field on the page. All position and spacing state is
        ' Shared and is reset before return.
        Dim i As Integer
        Dim sPom As String
        Dim xStart As Single
        ' Fixed-size boxes at the purpose and amount positions. They are rebuilt on every call so
        ' they follow the current margins.
        Dim Rect1 = New RectangleF(iCelX + MargHor, iCelY + MargVert, 268, 27)
        Dim rect2 = New RectangleF(iIznosX + MargHor, iIznosY + MargVert, 185, 19)
        ' Near alignment is used for the wrapped purpose box and Far alignment for the
        ' right-aligned amount box.
        Dim drawFormatIznos As New StringFormat
        Dim drawFormatSredina As New StringFormat
        Dim sText_mala As String = sText
        Dim size As New SizeF
        Dim sText_golema As String = sText
        Dim picX As Single = xKoord
        size = e.Graphics.MeasureString(sText_golema, fKojFont)
        drawFormatIznos.Alignment = StringAlignment.Near
        drawFormatSredina.Alignment = StringAlignment.Far
        sText_mala = sText

        ' The Shared point and spacing are set from the arguments; the loop below works from picX
        ' so each character is offset from the field's starting X.
        yKoord = y
        xKoord = x
        picX = x
        sRast = iRast
        Try
            If sRast = 0 Then
                ' Nothing is drawn when the printer settings are not valid; a message is shown
                ' instead.
                If pd.PrinterSettings.IsValid Then
                    ' At zero spacing, amount text that starts with a space or "*" lands flush
                    ' right in the amount box at iIznosX/iIznosY.
                    If x = iIznosX + MargHor And y = iIznosY + MargVert And (Left(sText, 1) = " " Or Left(sText, 1) = "*") Then
                        e.Graphics.DrawString(sText, fKojFont, Brushes.Black, rect2, drawFormatSredina)
                    Else
                        ' rect Ne draws at the point with no wrapping; rect Da wraps inside the
                        ' purpose box whatever position was passed in.
                        If rect = DaNe.Ne Then
                            e.Graphics.DrawString(sText, fKojFont, Brushes.Black, xKoord, yKoord)
                        Else
                            e.Graphics.DrawString(sText, fKojFont, Brushes.Black, Rect1, drawFormatIznos)
                        End If
                    End If
                Else
                    Msg.Por("PecNotOK")
                End If
            Else
                ' VB evaluates the loop bound once, so reusing sText for each single character
                ' does not shorten the loop; characters come from sText_mala.
                For i = 1 To Len(sText)
                    sText = Mid(sText_mala, i, 1)
                    ' Example: a spacing of 12 places "ABC" starting at x = 100 at 100, 112 and
                    ' 124.
                    xKoord = picX + (i - 1) * sRast
                    If pd.PrinterSettings.IsValid Then
                        e.Graphics.DrawString(sText, fKojFont, Brushes.Black, xKoord, yKoord)
                    Else
                        Msg.Por("PecNotOK")
                    End If
                Next
            End If
        Catch ex As Exception
            ' A drawing error is shown with the caption "Greska vo pecatenje", and the caller goes
            ' on to the next field.
            xKoord = 0
            yKoord = 0
            sRast = 0
            sText = ""
            MessageBox.Show(ex.Message, "Greska vo pecatenje")
        End Try
        ' Reset on both paths so that the next field starts from its own coordinates.
        xKoord = 0
        yKoord = 0
        sRast = 0
        sText = ""
    End Sub
    ''' <summary>
    ''' Trims the account and removes every dash. Example: " 123-456-78 " becomes "12345678". An
    ''' empty or Nothing input returns Nothing, not "".
    ''' </summary>
    Private Shared Function BezCrti(ByVal sZiro As String) As String
        If sZiro <> "" Then
            BezCrti = Replace(sZiro.Trim, "-", "")
        End If
    End Function
    ''' <summary>
    ''' Removes slashes, dots and a midnight time part, then trims. A value in the form dd.MM.yyyy
    ''' 00:00:00 prints as ddMMyyyy. Empty input returns Nothing.
    ''' </summary>
    Private Shared Function SrediDatum(ByVal sDatum As String) As String
        If sDatum <> "" Then
            SrediDatum = Replace(sDatum, "/", "")
            SrediDatum = Replace(SrediDatum, ".", "")
            SrediDatum = Replace(SrediDatum, "00:00:00", "")
            Return SrediDatum.Trim
        End If
    End Function
#End Region

#Region " PP50 "

#End Region

#Region " DOZNAKA "
    ''' <summary>
    ''' Da switches the text fields of the remittance pages to the Cyrillic font; numbers and codes
    ''' always use Tahoma.
    ''' </summary>
    Shared KirDoznaka As DaNe = DaNe.Ne
    ''' <summary>
    ''' Da adds the second 1451 page; for the bank block on the 1451 page, Da prints the bank name
    ''' and number and Ne leaves them out.
    ''' </summary>
    Shared PecPrvaStr1451 As DaNe = DaNe.Da
    Shared PecAkrBanka1451 As DaNe = DaNe.Da
    ''' <summary>
    ''' Prints remittance BrDoznaka on form KojObr. The layout is loaded first, then the record is
    ''' read into the Shared fields, names, IBANs and the currency name are resolved, and
    ''' PecatiOpstDekl prints. With no matching row, nothing prints, though the layout and options
    ''' have already been replaced.
    ''' </summary>
    Public Shared Sub PecDoznaka(ByVal BrDoznaka As String, ByVal KojObr As Integer, ByVal Kirilica As DaNe, ByVal NBan_Dozn As String, ByVal PBan_Dozn As String, ByVal PecPrvaStrana As DaNe, ByVal PecAkrBanka As DaNe)
        Dim Sqlcmd As New SqlClient.SqlCommand
        Dim SqlDR As SqlClient.SqlDataReader
        Dim NapraviZapis As Boolean
        Dim PSifBanka As BazaKomint
        Dim VidVal As BazaValuti
        Dim PSifKom As BazaKomint
        Dim Proc As String = "sp_Pecati_Doznaka"
        KojaDoznaka = KojObr
        ' Runs before the read, so the positions and StampDoznaka change even when the record is
        ' missing.
        KoordDozn(KojObr)
        KirDoznaka = Kirilica
        NRbrBan_Dozn = NBan_Dozn
        PRbrBan_Dozn = PBan_Dozn
        PecPrvaStr1451 = PecPrvaStrana
        PecAkrBanka1451 = PecAkrBanka
        With Sqlcmd
            .Connection = Cn

            ' Uses the long timeout from TekOpc, because the procedure may run longer than the
            ' default command timeout allows.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            .Parameters.Clear()
            ' The number is converted to an integer before it is sent; text that does not convert
            ' goes through whatever value Konv.ObjVoInt returns.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Doznaka", Konv.ObjVoInt(BrDoznaka)))
            SqlDR = .ExecuteReader
        End With
        NapraviZapis = False
        ' Only the first row is used; any further rows are ignored.
        If SqlDR.Read Then
            NapraviZapis = True
            SifKup = Konv.ObjVoStr(SqlDR.Item("Sif_Nalogodav"))
            SifBanka = Konv.ObjVoStr(SqlDR.Item("Sif_Banka"))
            NalogOpis = Konv.ObjVoStr(SqlDR.Item("Nalog_Opis"))
            NalogBroj = Konv.ObjVoStr(SqlDR.Item("Nalog_Broj"))
            NacPlak = Konv.ObjVoStr(SqlDR.Item("Nac_Plak"))
            NacSif = Konv.ObjVoStr(SqlDR.Item("Nac_Plak_Sifra"))
            VoKorist = Konv.ObjVoStr(SqlDR.Item("Vo_Korist"))
            VoKoristSif = Konv.ObjVoStr(SqlDR.Item("Vo_Korist_Sifra"))
            KojaBanka = Konv.ObjVoStr(SqlDR.Item("Koja_Banka"))
            KojaBankaSif = Konv.ObjVoStr(SqlDR.Item("Koja_Banka_Sifra"))
            KojaVal = Konv.ObjVoStr(SqlDR.Item("KojaVal"))
            ' A due date equal to TekParam.PocDatFIFO means no value date, so the printed field
            ' stays empty.
            Dim Dosp As DateTime = Konv.ObjVoDate(SqlDR.Item("Dat_Dosp"))
            If Dosp = TekParam.PocDatFIFO Then
                DatVal = ""
            Else
                DatVal = Format(SqlDR.Item("Dat_Dosp"), "dd.MM.yyyy")
            End If
            SifOsn1 = Konv.ObjVoStr(SqlDR.Item("Sif_Osn1"))
            SifOsn2 = Konv.ObjVoStr(SqlDR.Item("Sif_Osn2"))
            SifOsn3 = Konv.ObjVoStr(SqlDR.Item("Sif_Osn3"))
            SifOsn4 = Konv.ObjVoStr(SqlDR.Item("Sif_Osn4"))
            SifOsn5 = Konv.ObjVoStr(SqlDR.Item("Sif_Osn5"))
            BrDok1 = Konv.ObjVoStr(SqlDR.Item("Br_Dok1"))
            BrDok2 = Konv.ObjVoStr(SqlDR.Item("Br_Dok2"))
            BrDok3 = Konv.ObjVoStr(SqlDR.Item("Br_Dok3"))
            BrDok4 = Konv.ObjVoStr(SqlDR.Item("Br_Dok4"))
            BrDok5 = Konv.ObjVoStr(SqlDR.Item("Br_Dok5"))
            OpisTr1 = Konv.ObjVoStr(SqlDR.Item("Opis_Tr1"))
            OpisTr2 = Konv.ObjVoStr(SqlDR.Item("Opis_Tr2"))
            OpisTr3 = Konv.ObjVoStr(SqlDR.Item("Opis_Tr3"))
            OpisTr4 = Konv.ObjVoStr(SqlDR.Item("Opis_Tr4"))
            OpisTr5 = Konv.ObjVoStr(SqlDR.Item("Opis_Tr5"))
            Izn(0) = Konv.ObjVoDec(SqlDR.Item("Izn_Val1"))
            Izn(1) = Konv.ObjVoDec(SqlDR.Item("Izn_Val2"))
            Izn(2) = Konv.ObjVoDec(SqlDR.Item("Izn_Val3"))
            Izn(3) = Konv.ObjVoDec(SqlDR.Item("Izn_Val4"))
            Izn(4) = Konv.ObjVoDec(SqlDR.Item("Izn_Val5"))
            ' Trimming matters for the fields compared with "" later, such as the bank charges and
            ' the place and date lines, which print only when non-empty.
            Zabeleska = Konv.ObjVoStr(SqlDR.Item("Zabeleska")).Trim
            TrosBanki = Konv.ObjVoStr(SqlDR.Item("TrosNaBanki")).Trim
            MestoDatum1450 = Konv.ObjVoStr(SqlDR.Item("MestoDatum1450")).Trim
            PodFirma = Konv.ObjVoStr(SqlDR.Item("Pod_Firma")).Trim
            Mesto = Konv.ObjVoStr(SqlDR.Item("Mesto")).Trim
            ' Dates are formatted directly from the reader value with the dd.MM.yyyy pattern;
            ' other fields go through Konv conversions.
            MDatum = Format(SqlDR.Item("Datum"), "dd.MM.yyyy")
            BrAkr = Konv.ObjVoStr(SqlDR.Item("Br_Akr"))
            RokDo = Format(SqlDR.Item("Rok_Do"), "dd.MM.yyyy")
            Vo = Konv.ObjVoStr(SqlDR.Item("Vo"))
            NeOtpAkr = Konv.ObjVoStr(SqlDR.Item("NeOtpAkr"))
            OtpAkr = Konv.ObjVoStr(SqlDR.Item("OtpAkr"))
            NePrenAkr = Konv.ObjVoStr(SqlDR.Item("NePrenAkr"))
            PrenAkr = Konv.ObjVoStr(SqlDR.Item("PrenAkr"))
            NeKonfAkr = Konv.ObjVoStr(SqlDR.Item("NeKonfAkr"))
            KonfAkr = Konv.ObjVoStr(SqlDR.Item("KonfAkr"))
            StrBanka = Konv.ObjVoStr(SqlDR.Item("StrBanka")).Trim
            SoSto = Konv.ObjVoStr(SqlDR.Item("So_Sto"))
            ImeKor = Konv.ObjVoStr(SqlDR.Item("ImeKor"))
            MestoTov = Konv.ObjVoStr(SqlDR.Item("MestoTov")).Trim
            NajkasnoDo = Format(SqlDR.Item("NajkasnoDo"), "dd.MM.yyyy")
            PrevozDo = Konv.ObjVoStr(SqlDR.Item("Prevoz_Do"))
            Delumno = Konv.ObjVoStr(SqlDR.Item("Delumno"))
            Pretovar = Konv.ObjVoStr(SqlDR.Item("Pretovar"))
            Nac_Plak = Konv.ObjVoStr(SqlDR.Item("NacPlak"))
            PrezDok = Konv.ObjVoStr(SqlDR.Item("Prez_Dok")).Trim
            StrJaz = Konv.ObjVoStr(SqlDR.Item("StrJaz")).Trim
            FOB = Konv.ObjVoStr(SqlDR.Item("FOB"))
            CF = Konv.ObjVoStr(SqlDR.Item("C_F"))
            CIF = Konv.ObjVoStr(SqlDR.Item("CIF"))
            DenaRok = Konv.ObjVoStr(SqlDR.Item("Dena_Rok"))
            NalKor = Konv.ObjVoStr(SqlDR.Item("Proviz_Tr_Str"))
            PosZabel = Konv.ObjVoStr(SqlDR.Item("Pos_Zabel")).Trim
            Kontakt = Konv.ObjVoStr(SqlDR.Item("Kontakt")).Trim
            MestoRok = Konv.ObjVoStr(SqlDR.Item("MestoRok")).Trim
            PoslDatIspor = Format(SqlDR.Item("Posl_Dat_Ispor"), "dd.MM.yyyy")
            AkrPoVid = Konv.ObjVoStr(SqlDR.Item("AkrPoVid"))
            AkrSoNeg = Konv.ObjVoStr(SqlDR.Item("AkrSoNeg"))
            AkrOdl = Konv.ObjVoStr(SqlDR.Item("AkrOdl"))
            ' Printed on the 1451 page only when it is above zero.
            AkrOdlDena = Konv.ObjVoInt(SqlDR.Item("AkrOdlDena"))
            AkrOdlOpis = Konv.ObjVoStr(SqlDR.Item("AkrOdlOpis")).Trim
            AkrSoKomb = Konv.ObjVoStr(SqlDR.Item("AkrSoKomb"))
            AkrSoKombOpis = Konv.ObjVoStr(SqlDR.Item("AkrSoKombOpis")).Trim
            MestoPriem = Konv.ObjVoStr(SqlDR.Item("MestoPriem")).Trim
            MestoIstov = Konv.ObjVoStr(SqlDR.Item("MestoIstov")).Trim
            Otstap = Konv.ObjVoStr(SqlDR.Item("Otstap")).Trim
            OtstapProc = Konv.ObjVoDec(SqlDR.Item("OtstapProc"))
            OpisProf = Konv.ObjVoStr(SqlDR.Item("OpisProf"))
            OpisDog = Konv.ObjVoStr(SqlDR.Item("OpisDog"))
            OpisDrugo = Konv.ObjVoStr(SqlDR.Item("OpisDrugo"))
            OpisDrugoBr = Konv.ObjVoStr(SqlDR.Item("OpisDrugoBr")).Trim
            OpisDrugoDatum = Format(SqlDR.Item("OpisDrugoDatum"), "dd.MM.yyyy")
            DrugoProvOpis = Konv.ObjVoStr(SqlDR.Item("DrugoProvOpis")).Trim
            BankObezbed = Konv.ObjVoStr(SqlDR.Item("BankObezbed")).Trim
            MestoDatum1451 = Konv.ObjVoStr(SqlDR.Item("MestoDatum1451")).Trim
        End If
        ' The reader is closed before the lookups below. When no row was read, the method stops
        ' here and the fields keep the previous remittance's values.
        SqlDR.Close()
        If Not NapraviZapis Then Exit Sub
        Dim SKomint As String = ""
        PSifKom = New BazaKomint
        Danocen_Nal = ""
        Dim greska As Greski

        ' A payer found by code becomes a text block. Example: name "A", address "B", postal code
        ' "1000" and place "C" give "A", a line break, then "B, 1000 C". Parts that are blank
        ' after trimming are skipped.
        If PSifKom.Podigni(SifKup, PodigniOpcii.Postoecki, greska) Then
            ' The original code is kept in SKomint because SifKup is overwritten with the text
            ' block, and the IBAN lookup below needs the code.
            SKomint = SifKup
            SifKup = PSifKom.ImeKup.Trim
            If PSifKom.Adresa.Trim <> "" Then
                SifKup = SifKup + vbCrLf + PSifKom.Adresa.Trim
            End If
            If PSifKom.Posta.Trim <> "" Then
                SifKup = SifKup + ", " + PSifKom.Posta.Trim
            End If
            If PSifKom.SMesto.Trim <> "" Then
                SifKup = SifKup + " " + PSifKom.SMesto.Trim
            End If
            If PSifKom.Danocen.Trim <> "" Then
                ' The leading line break puts the tax number under the address block when the page
                ' joins the strings.
                Danocen_Nal = vbCrLf + PSifKom.Danocen.Trim
            End If
            MBrKup = PSifKom.MatBr
        End If
        IBAN_Nal = ""
        ' The IBAN comes from the payer's bank row NRbrBan_Dozn. It is skipped when the payer was
        ' not found or no row number was passed.
        If SKomint <> "" And NRbrBan_Dozn <> "" Then
            Dim sKBan As New BazaKBanki
            If sKBan.Podigni(SKomint, NRbrBan_Dozn, PodigniOpcii.Postoecki, greska) Then
                IBAN_Nal = "  IBAN: " + sKBan.IBAN.Trim
            End If
        End If
        Dim SBanka As String = ""
        PSifBanka = New BazaKomint
        Danocen_Prim = ""
        ' The bank party is looked up in the same customer records as the payer and built into the
        ' same kind of name and address block.
        If PSifBanka.Podigni(SifBanka, PodigniOpcii.Postoecki, greska) Then
            SBanka = SifBanka
            SifBanka = PSifBanka.ImeKup.Trim
            If PSifBanka.Adresa.Trim <> "" Then
                SifBanka = SifBanka + vbCrLf + PSifBanka.Adresa.Trim
            End If
            If PSifBanka.Posta.Trim <> "" Then
                SifBanka = SifBanka + ", " + PSifBanka.Posta.Trim
            End If
            If PSifBanka.SMesto.Trim <> "" Then
                SifBanka = SifBanka + " " + PSifBanka.SMesto.Trim
            End If
            If PSifBanka.Danocen.Trim <> "" Then
                Danocen_Prim = vbCrLf + PSifBanka.Danocen.Trim
            End If
            MBrBan = PSifBanka.MatBr
        End If
        IBAN_Prim = ""
        If SBanka <> "" And PRbrBan_Dozn <> "" Then
            Dim sKBan As New BazaKBanki
            If sKBan.Podigni(SBanka, PRbrBan_Dozn, PodigniOpcii.Postoecki, greska) Then
                ' This prefix has no space after the colon, unlike the payer's IBAN prefix.
                IBAN_Prim = "  IBAN:" + sKBan.IBAN.Trim
            End If
        End If
        VidVal = New BazaValuti
        ' ImeVal is set only when the currency code is found; otherwise it keeps the previous
        ' value.
        If VidVal.Podigni(KojaVal, PodigniOpcii.Postoecki, greska) Then
            ImeVal = VidVal.ImeVal.Trim
        End If

        ' Printing happens only after every lookup above has filled its fields.
        PecatiOpstDekl()
    End Sub
    ''' <summary>
    ''' Prints the remittance page to StampDoznaka. For form 1451 with PecPrvaStr1451 set to Da, it
    ''' then loads the 1452 layout and prints the extra page. Print raises PrintPage before it
    ''' returns, so the first page is drawn with the 1451 positions before KoordDozn(1452) replaces
    ''' them.
    ''' </summary>
    Private Shared Sub PecatiOpstDekl()
        Dim prtController As New StandardPrintController
        ' The page size object is built from the payment-form size fields, not from the remittance
        ' layout.
        Dim Hartija As New Printing.PaperSize("Custom Paper Size", SirinaVirman, VisinaVirman)
        ' A new document is built on every call, so each remittance is its own print job.
        pdekl = New Drawing.Printing.PrintDocument
        With pdekl
            .PrintController = prtController
            .PrinterSettings.PrinterName = StampDoznaka
            .Print()
        End With
        pdekl1451 = New Drawing.Printing.PrintDocument
        If (PecPrvaStr1451 = DaNe.Da) And (KojaDoznaka = 1451) Then
            ' This overwrites the Shared positions, so they stay at the 1452 values until the next
            ' KoordDozn call.
            Call KoordDozn(1452)
            With pdekl1451
                .PrintController = prtController
                .PrinterSettings.PrinterName = StampDoznaka
                .Print()
            End With
        End If
    End Sub
    Private Shared WithEvents pdekl As System.Drawing.Printing.PrintDocument
    Private Shared WithEvents pdekl1451 As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Draws the remittance page for KojaDoznaka 1450 or 1451 from the Shared text and positions.
    ''' Every position is offset by MargX and MargY. Fonts are created for the page and released at
    ''' the end, and the job always has one page.
    ''' </summary>
    Private Shared Sub pdekl_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdekl.PrintPage
        Dim StavkiSlu As Integer = 0
        Dim i As Integer
        Dim brrd() As String
        Dim brojredovi As Integer
        ' Tahoma sizes 11, 10, 11 bold and 9, plus matching Cyrillic fonts. On this page the "12"
        ' fonts are 9 points; on the 1451 extra page they are 10.
        Dim fLat As Font = New Font("Tahoma", 11, FontStyle.Regular)
        Dim fLat1 As Font = New Font("Tahoma", 10, FontStyle.Regular)
        Dim fLatb As Font = New Font("Tahoma", 11, FontStyle.Bold)
        Dim fLatsit As Font = New Font("Tahoma", 9, FontStyle.Regular)
        Dim sit As StringFormat = New StringFormat()
        ' Total of the five item amounts. It is zero when every row is empty, and then no total is
        ' printed.
        Dim VkIzn2 As Decimal = Izn(0) + Izn(1) + Izn(2) + Izn(3) + Izn(4)
        Dim fKir As Font = New Font("Mac C Swiss", 11, FontStyle.Regular)
        Dim fKir1 As Font = New Font("Mac C Swiss", 10, FontStyle.Regular)
        Dim fKirb As Font = New Font("Mac C Swiss", 11, FontStyle.Bold)
        Dim fKirsit As Font = New Font("Mac C Swiss", 9, FontStyle.Regular)
        Dim fLat12 As Font = New Font("Tahoma", 9, FontStyle.Regular)
        Dim fKir12 As Font = New Font("Mac C Swiss", 9, FontStyle.Regular)
        sit.Alignment = StringAlignment.Center
        ' Example: with TrosBankiOff at 40, "P" puts the X 80 units to the right of TrosBankiX and
        ' "K" 40 units; any other non-empty value puts it at TrosBankiX.
        If TrosBanki = "K" Then StavkiSlu = 1
        If TrosBanki = "P" Then StavkiSlu = 2
        If KojaDoznaka = 1450 Then
            If KirDoznaka = DaNe.Da Then
                ' The bank block is followed directly by its tax-number line and its IBAN text in
                ' one string.
                e.Graphics.DrawString(SifBanka + Danocen_Prim + IBAN_Prim, fKir12, Brushes.Black, MargX + BankaX, MargY + BankaY)
            Else
                e.Graphics.DrawString(SifBanka + Danocen_Prim + IBAN_Prim, fLat12, Brushes.Black, MargX + BankaX, MargY + BankaY)
            End If
            e.Graphics.DrawString(MBrKup, fLat, Brushes.Black, MargX + KMBrX, MargY + KMBrY)
            e.Graphics.DrawString(MBrBan, fLat, Brushes.Black, MargX + BMBrX, MargY + BMBrY)
            If KirDoznaka = DaNe.Da Then
                ' The payer block, its tax-number line, a line break and the trimmed IBAN are
                ' drawn as one multi-line string.
                e.Graphics.DrawString(SifKup + Danocen_Nal + vbCrLf + IBAN_Nal.Trim, fKir12, Brushes.Black, MargX + KomintX, MargY + KomintY)
                e.Graphics.DrawString(NalogOpis, fKir, Brushes.Black, MargX + NalogOpisX, MargY + NalogOpisY)
            Else
                e.Graphics.DrawString(SifKup + Danocen_Nal + vbCrLf + IBAN_Nal.Trim, fLat12, Brushes.Black, MargX + KomintX, MargY + KomintY)
                e.Graphics.DrawString(NalogOpis, fLat, Brushes.Black, MargX + NalogOpisX, MargY + NalogOpisY)
            End If
            e.Graphics.DrawString(NalogBroj, fLat, Brushes.Black, MargX + NalogBrojX, MargY + NalogBrojY)
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(NacPlak, fKir, Brushes.Black, MargX + NacPlakX, MargY + NacPlakY)
            Else
                e.Graphics.DrawString(NacPlak, fLat, Brushes.Black, MargX + NacPlakX, MargY + NacPlakY)
            End If
            e.Graphics.DrawString(NacSif, fLat, Brushes.Black, MargX + NacSifX, MargY + NacSifY)
            ' Beneficiary text with a line break (UBound above 0) drops to the 10-point font to
            ' fit.
            brrd = Split(VoKorist, vbCrLf)
            brojredovi = UBound(brrd)
            If brojredovi > 0 Then
                ' The "*IBAN" marker is only removed here; the 1451 page splits the text at it
                ' instead.
                e.Graphics.DrawString(Replace(VoKorist, "*IBAN", ""), fLat1, Brushes.Black, MargX + VoKoristX, MargY + VoKoristY)
            Else
                e.Graphics.DrawString(Replace(VoKorist, "*IBAN", ""), fLat, Brushes.Black, MargX + VoKoristX, MargY + VoKoristY)
            End If
            e.Graphics.DrawString(VoKoristSif, fLat, Brushes.Black, MargX + VoKoristSifX, MargY + VoKoristSifY)
            brrd = Split(KojaBanka, vbCrLf)
            brojredovi = UBound(brrd)
            If brojredovi > 0 Then
                e.Graphics.DrawString(KojaBanka, fLat1, Brushes.Black, MargX + KojaBankaX, MargY + KojaBankaY)
            Else
                e.Graphics.DrawString(KojaBanka, fLat, Brushes.Black, MargX + KojaBankaX, MargY + KojaBankaY)
            End If
            e.Graphics.DrawString(KojaBankaSif, fLat, Brushes.Black, MargX + KojaBankaSifX, MargY + KojaBankaSifY)
            e.Graphics.DrawString(KojaVal, fLat, Brushes.Black, MargX + KojaValX, MargY + KojaValY)
            e.Graphics.DrawString(ImeVal, fLat, Brushes.Black, MargX + ImeValX, MargY + ImeValY)
            ' Uses the current culture's group and decimal separators. Example: 1234.5 prints as
            ' 1,234.50 when the separators are comma and dot.
            If VkIzn2 <> 0 Then e.Graphics.DrawString(Format(VkIzn2, "###,###,###,##0.00"), fLat, Brushes.Black, MargX + VkIzn1X, MargY + VkIzn1Y)
            e.Graphics.DrawString(DatVal, fLat, Brushes.Black, MargX + DatValX, MargY + DatValY)
            e.Graphics.DrawString(SifOsn1, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY)
            ' Document numbers longer than 6 characters after trimming switch to the 9-point font.
            If Len(BrDok1.Trim) > 6 Then
                e.Graphics.DrawString(BrDok1, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY)
            Else
                e.Graphics.DrawString(BrDok1, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(OpisTr1, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY)
            Else
                e.Graphics.DrawString(OpisTr1, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY)
            End If

            ' Rows 2 to 5 repeat the first row's layout, shifted down by one to four StavkiOff
            ' steps.
            e.Graphics.DrawString(SifOsn2, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + StavkiOff)
            If Len(BrDok2.Trim) > 6 Then
                e.Graphics.DrawString(BrDok2, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + StavkiOff)
            Else
                e.Graphics.DrawString(BrDok2, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + StavkiOff)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(OpisTr2, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + StavkiOff)
            Else
                e.Graphics.DrawString(OpisTr2, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + StavkiOff)
            End If

            e.Graphics.DrawString(SifOsn3, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + 2 * StavkiOff)
            If Len(BrDok3.Trim) > 6 Then
                e.Graphics.DrawString(BrDok3, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 2 * StavkiOff)
            Else
                e.Graphics.DrawString(BrDok3, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 2 * StavkiOff)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(OpisTr3, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 2 * StavkiOff)
            Else
                e.Graphics.DrawString(OpisTr3, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 2 * StavkiOff)
            End If

            e.Graphics.DrawString(SifOsn4, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + 3 * StavkiOff)
            If Len(BrDok4.Trim) > 6 Then
                e.Graphics.DrawString(BrDok4, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 3 * StavkiOff)
            Else
                e.Graphics.DrawString(BrDok4, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 3 * StavkiOff)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(OpisTr4, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 3 * StavkiOff)
            Else
                e.Graphics.DrawString(OpisTr4, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 3 * StavkiOff)
            End If

            e.Graphics.DrawString(SifOsn5, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + 4 * StavkiOff)
            If Len(BrDok5.Trim) > 6 Then
                e.Graphics.DrawString(BrDok5, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 4 * StavkiOff)
            Else
                e.Graphics.DrawString(BrDok5, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 4 * StavkiOff)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(OpisTr5, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 4 * StavkiOff)
            Else
                e.Graphics.DrawString(OpisTr5, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 4 * StavkiOff)
            End If

            ' Only non-zero amounts print, each centred with the currency name in a 180 by 28 box
            ' on its row.
            For i = 0 To 4
                If Izn(i) <> 0 Then
                    Dim rect2 = New RectangleF(MargX + IznX, MargY + IznY + i * StavkiOff, 180, 28)
                    e.Graphics.DrawString(ImeVal + "  " + Format(Izn(i), "###,###,###,##0.00"), fLat, Brushes.Black, rect2, sit)
                End If
            Next
            ' The total prints in bold, centred in a taller 180 by 38 box.
            If VkIzn2 <> 0 Then
                Dim rect2 = New RectangleF(MargX + VkIzn2X, MargY + VkIzn2Y, 180, 38)
                e.Graphics.DrawString(ImeVal + "  " + Format(VkIzn2, "###,###,###,##0.00"), fLatb, Brushes.Black, rect2, sit)
            End If

            ' The note drops to the smaller font only from three lines up (UBound above 1), a
            ' higher threshold than the beneficiary text uses.
            brrd = Split(Zabeleska, vbCrLf)
            brojredovi = UBound(brrd)
            If KirDoznaka = DaNe.Da Then
                If brojredovi > 1 Then
                    e.Graphics.DrawString(Zabeleska, fKir1, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
                Else
                    e.Graphics.DrawString(Zabeleska, fKir, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
                End If
            Else
                If brojredovi > 1 Then
                    e.Graphics.DrawString(Zabeleska, fLat1, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
                Else
                    e.Graphics.DrawString(Zabeleska, fLat, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
                End If
            End If
            If TrosBanki <> "" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + StavkiSlu * TrosBankiOff + TrosBankiX, MargY + TrosBankiY)
            End If
            If MestoDatum1450 <> "" Then
                e.Graphics.DrawString(MestoDatum1450, fLat, Brushes.Black, MargX + MestoDatum1450X, MargY + MestoDatum1450Y)
            End If
        End If

        ' The 1451 block prints the payer and, when PecAkrBanka1451 is Da, the bank, then the
        ' dates, places, check boxes marked "X", the total with its amount in words, and the
        ' notes.
        If KojaDoznaka = 1451 Then
            If KirDoznaka = DaNe.Da Then
                ' Here the payer block is drawn without the tax-number and IBAN lines that the
                ' 1450 block adds.
                e.Graphics.DrawString(SifKup, fKir1, Brushes.Black, MargX + KomintX, MargY + KomintY)
            Else
                e.Graphics.DrawString(SifKup, fLat1, Brushes.Black, MargX + KomintX, MargY + KomintY)
            End If
            e.Graphics.DrawString(MBrKup, fLat12, Brushes.Black, MargX + KMBrX, MargY + KMBrY)
            If PecAkrBanka1451 = DaNe.Da Then
                If KirDoznaka = DaNe.Da Then
                    e.Graphics.DrawString(SifBanka, fKir12, Brushes.Black, MargX + BankaX, MargY + BankaY)
                Else
                    e.Graphics.DrawString(SifBanka, fLat12, Brushes.Black, MargX + BankaX, MargY + BankaY)
                End If
                e.Graphics.DrawString(MBrBan, fLat, Brushes.Black, MargX + BMBrX, MargY + BMBrY)
            End If

            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(PodFirma, fKir1, Brushes.Black, MargX + PodFirmaX, MargY + PodFirmaY)
            Else
                e.Graphics.DrawString(PodFirma, fLat1, Brushes.Black, MargX + PodFirmaX, MargY + PodFirmaY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(Kontakt, fKir1, Brushes.Black, MargX + KontaktX, MargY + KontaktY)
            Else
                e.Graphics.DrawString(Kontakt, fLat1, Brushes.Black, MargX + KontaktX, MargY + KontaktY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(Mesto, fKir, Brushes.Black, MargX + MestoX, MargY + MestoY)
            Else
                e.Graphics.DrawString(Mesto, fLat, Brushes.Black, MargX + MestoX, MargY + MestoY)
            End If
            e.Graphics.DrawString(MDatum, fLat, Brushes.Black, MargX + DatumX, MargY + DatumY)

            e.Graphics.DrawString(BrAkr, fLat, Brushes.Black, MargX + BrAkrX, MargY + BrAkrY)

            ' The deadline RokDo is drawn at the value-date position of this layout.
            e.Graphics.DrawString(RokDo, fLat, Brushes.Black, MargX + DatValX, MargY + DatValY)

            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(MestoRok, fKir1, Brushes.Black, MargX + MestoRokX, MargY + MestoRokY)
            Else
                e.Graphics.DrawString(MestoRok, fLat1, Brushes.Black, MargX + MestoRokX, MargY + MestoRokY)
            End If
            e.Graphics.DrawString(DenaRok, fLat, Brushes.Black, MargX + DenaRokX, MargY + DenaRokY)
            ' Each flag prints an X only when it is exactly "D".
            If NeOtpAkr = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + NeOtpAkrX, MargY + NeOtpAkrY)
            If NePrenAkr = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + NePrenAkrX, MargY + NePrenAkrY)
            If PrenAkr = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + PrenAkrX, MargY + PrenAkrY)
            If NeKonfAkr = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + NeKonfAkrX, MargY + NeKonfAkrY)
            If KonfAkr = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + KonfAkrX, MargY + KonfAkrY)
            ' If the text contains "*IBAN", the part after the marker is printed first and the
            ' part before it on the next line. Example: "Name *IBAN Code" prints "Code", then
            ' "Name". Only the first two parts are used.
            If VoKorist <> "" Then
                Dim SpecText As String = ""
                Dim delovi() As String = Split(VoKorist, "*IBAN")
                Dim VKDLen As Integer = UBound(delovi)
                If VKDLen >= 1 Then
                    SpecText = delovi(1).Trim + vbCrLf + delovi(0).Trim
                Else
                    SpecText = VoKorist
                End If
                If KirDoznaka = DaNe.Da Then
                    e.Graphics.DrawString(SpecText, fKir, Brushes.Black, MargX + VoKoristX, MargY + VoKoristY)
                Else
                    e.Graphics.DrawString(SpecText, fLat, Brushes.Black, MargX + VoKoristX, MargY + VoKoristY)
                End If
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(KojaBanka, fKir, Brushes.Black, MargX + KojaBankaX, MargY + KojaBankaY)
            Else
                e.Graphics.DrawString(KojaBanka, fLat, Brushes.Black, MargX + KojaBankaX, MargY + KojaBankaY)
            End If
            e.Graphics.DrawString(PoslDatIspor, fLat, Brushes.Black, MargX + PoslDatIsporX, MargY + PoslDatIsporY)
            If AkrPoVid = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + AkrPoVidX, MargY + AkrPoVidY)
            If AkrSoNeg = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + AkrSoNegX, MargY + AkrSoNegY)
            If AkrOdl = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + AkrOdlX, MargY + AkrOdlY)
            ' The number of days prints only when positive, with no decimals.
            If AkrOdlDena > 0 Then e.Graphics.DrawString(Format(AkrOdlDena, "#0"), fLat, Brushes.Black, MargX + AkrOdlBrDenX, MargY + AkrOdlBrDenY)
            e.Graphics.DrawString(AkrOdlOpis, fLat, Brushes.Black, MargX + AkrOdlOpisX, MargY + AkrOdlOpisY)
            If AkrSoKomb = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + AkrSoKombX, MargY + AkrSoKombY)
            e.Graphics.DrawString(AkrSoKombOpis, fLat, Brushes.Black, MargX + AkrSoKombOpisX, MargY + AkrSoKombOpisY)
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(MestoPriem, fKir, Brushes.Black, MargX + MestoPriemX, MargY + MestoPriemY)
            Else
                e.Graphics.DrawString(MestoPriem, fLat, Brushes.Black, MargX + MestoPriemX, MargY + MestoPriemY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(MestoTov, fKir, Brushes.Black, MargX + MestoTovX, MargY + MestoTovY)
            Else
                e.Graphics.DrawString(MestoTov, fLat, Brushes.Black, MargX + MestoTovX, MargY + MestoTovY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(MestoIstov, fKir, Brushes.Black, MargX + MestoIstovX, MargY + MestoIstovY)
            Else
                e.Graphics.DrawString(MestoIstov, fLat, Brushes.Black, MargX + MestoIstovX, MargY + MestoIstovY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(PrevozDo, fKir, Brushes.Black, MargX + PrevozDoX, MargY + PrevozDoY)
            Else
                e.Graphics.DrawString(PrevozDo, fLat, Brushes.Black, MargX + PrevozDoX, MargY + PrevozDoY)
            End If
            e.Graphics.DrawString(KojaVal, fLat, Brushes.Black, MargX + KojaValX, MargY + KojaValY)
            ' The total prints in figures at its own position and in words 32 units below the
            ' currency code, through UnvFunkcii.IznosSoBukvi.
            If VkIzn2 <> 0 Then
                Dim SoBukvi As String = UnvFunkcii.IznosSoBukvi(VkIzn2)
                e.Graphics.DrawString(Format(VkIzn2, "###,###,###,##0.00"), fLat, Brushes.Black, MargX + VkIzn2X, MargY + VkIzn2Y)
                If KirDoznaka = DaNe.Da Then
                    e.Graphics.DrawString(SoBukvi, fKir, Brushes.Black, MargX + KojaValX, MargY + KojaValY + 32)
                Else
                    e.Graphics.DrawString(SoBukvi, fLat, Brushes.Black, MargX + KojaValX, MargY + KojaValY + 32)
                End If
            End If
            ' An X is always printed: at OtstapX for "D", otherwise 40 units to the right.
            If Otstap = "D" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + OtstapX, MargY + OtstapY)
            Else
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + OtstapX + 40, MargY + OtstapY)
            End If
            ' Example: 5 prints "5" at OtstapProcX; -5 prints "5" 32 units to the right; 0 prints
            ' "0" at that right-hand spot.
            If OtstapProc > 0 Then
                e.Graphics.DrawString(Format(OtstapProc, "#0"), fLat, Brushes.Black, MargX + OtstapProcX, MargY + OtstapProcY)
            Else
                e.Graphics.DrawString(Format(Math.Abs(OtstapProc), "#0"), fLat, Brushes.Black, MargX + OtstapProcX + 32, MargY + OtstapProcY)
            End If
            ' As with Otstap, one of two boxes is always marked; the second box is DelumnoHOff to
            ' the right, and PretovarHOff for Pretovar below.
            If Delumno = "D" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + DelumnoX, MargY + DelumnoY)
            Else
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + DelumnoX + DelumnoHOff, MargY + DelumnoY)
            End If
            If Pretovar = "D" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + PretovarX, MargY + PretovarY)
            Else
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + PretovarX + PretovarHOff, MargY + PretovarY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(PrezDok, fKir, Brushes.Black, MargX + PrezDokX, MargY + PrezDokY)
            Else
                e.Graphics.DrawString(PrezDok, fLat, Brushes.Black, MargX + PrezDokX, MargY + PrezDokY)
            End If
            e.Graphics.DrawString(StrJaz, fLat, Brushes.Black, MargX + StrJazX, MargY + StrJazY)
            If OpisProf = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + OpisProfX, MargY + OpisProfY)
            If OpisDog = "D" Then e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + OpisDogX, MargY + OpisDogY)
            ' Any non-empty text marks the box and prints the text 40 units to its right; the same
            ' pattern is used for DrugoProvOpis below.
            If OpisDrugo <> "" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + OpisDrugoX, MargY + OpisDrugoY)
                e.Graphics.DrawString(OpisDrugo, fLat, Brushes.Black, MargX + OpisDrugoX + 40, MargY + OpisDrugoY)
            End If
            e.Graphics.DrawString(OpisDrugoBr, fLat, Brushes.Black, MargX + OpisDrugoBrX, MargY + OpisDrugoBrY)
            e.Graphics.DrawString(OpisDrugoDatum, fLat, Brushes.Black, MargX + OpisDrugoDatumX, MargY + OpisDrugoDatumY)
            e.Graphics.DrawString(FOB, fLat, Brushes.Black, MargX + FOBX, MargY + FOBY)
            e.Graphics.DrawString(CF, fLat, Brushes.Black, MargX + CFX, MargY + CFY)
            e.Graphics.DrawString(CIF, fLat, Brushes.Black, MargX + CIFX, MargY + CIFY)
            ' "N" or "2" marks the first box, and "K" or "2" marks the box NalKorHOff to the right.
            ' Any other value marks neither.
            If NalKor = "N" Or NalKor = "2" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + NalKorX, MargY + NalKorY)
            End If
            If NalKor = "K" Or NalKor = "2" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + NalKorX + NalKorHOff, MargY + NalKorY)
            End If
            If DrugoProvOpis <> "" Then
                e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + DrugoProvOpisX, MargY + DrugoProvOpisY)
                e.Graphics.DrawString(DrugoProvOpis, fLat, Brushes.Black, MargX + DrugoProvOpisX + 40, MargY + DrugoProvOpisY)
            End If
            ' Reuses the note position of this layout for PosZabel.
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(PosZabel, fKir1, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
            Else
                e.Graphics.DrawString(PosZabel, fLat1, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
            End If
            If KirDoznaka = DaNe.Da Then
                e.Graphics.DrawString(BankObezbed, fKir1, Brushes.Black, MargX + BankObezbedX, MargY + BankObezbedY)
            Else
                e.Graphics.DrawString(BankObezbed, fLat1, Brushes.Black, MargX + BankObezbedX, MargY + BankObezbedY)
            End If
            If MestoDatum1451 <> "" Then
                If KirDoznaka = DaNe.Da Then
                    e.Graphics.DrawString(MestoDatum1451, fKir, Brushes.Black, MargX + MestoDatum1451X, MargY + MestoDatum1451Y)
                Else
                    e.Graphics.DrawString(MestoDatum1451, fLat, Brushes.Black, MargX + MestoDatum1451X, MargY + MestoDatum1451Y)
                End If
            End If
        End If
        ' Releases the fonts created for this page, because a new set is built on every PrintPage
        ' call.
        For Each f As Font In New Font() {fLat, fLat1, fLatb, fLatsit, fKir, fKir1, fKirb, fKirsit, fLat12, fKir12}
            f.Dispose()
        Next
        sit.Dispose()
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws the extra page of form 1451 with the 1452 positions that PecatiOpstDekl loaded. Its
    ''' fields match the 1450 block of pdekl_PrintPage, but the bank and payer blocks use 10-point
    ''' fonts instead of 9. It does not check KojaDoznaka.
    ''' </summary>
    Private Shared Sub pdekl1451_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdekl1451.PrintPage
        Dim StavkiSlu As Integer = 0
        Dim i As Integer
        Dim brrd() As String
        Dim brojredovi As Integer
        Dim fLat As Font = New Font("Tahoma", 11, FontStyle.Regular)
        Dim fLat1 As Font = New Font("Tahoma", 10, FontStyle.Regular)
        Dim fLatb As Font = New Font("Tahoma", 11, FontStyle.Bold)
        Dim fLatsit As Font = New Font("Tahoma", 9, FontStyle.Regular)
        Dim sit As StringFormat = New StringFormat()
        Dim VkIzn2 As Decimal = Izn(0) + Izn(1) + Izn(2) + Izn(3) + Izn(4)
        Dim fKir As Font = New Font("Mac C Swiss", 11, FontStyle.Regular)
        Dim fKir1 As Font = New Font("Mac C Swiss", 10, FontStyle.Regular)
        Dim fKirb As Font = New Font("Mac C Swiss", 11, FontStyle.Bold)
        Dim fKirsit As Font = New Font("Mac C Swiss", 9, FontStyle.Regular)
        ' Here the "12" fonts are 10 points, one point larger than on the main page.
        Dim fLat12 As Font = New Font("Tahoma", 10, FontStyle.Regular)
        Dim fKir12 As Font = New Font("Mac C Swiss", 10, FontStyle.Regular)
        sit.Alignment = StringAlignment.Center
        If TrosBanki = "K" Then StavkiSlu = 1
        If TrosBanki = "P" Then StavkiSlu = 2

        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(SifBanka + Danocen_Prim + IBAN_Prim, fKir12, Brushes.Black, MargX + BankaX, MargY + BankaY)
        Else
            e.Graphics.DrawString(SifBanka + Danocen_Prim + IBAN_Prim, fLat12, Brushes.Black, MargX + BankaX, MargY + BankaY)
        End If
        e.Graphics.DrawString(MBrKup, fLat, Brushes.Black, MargX + KMBrX, MargY + KMBrY)
        e.Graphics.DrawString(MBrBan, fLat, Brushes.Black, MargX + BMBrX, MargY + BMBrY)
        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(SifKup + Danocen_Nal + vbCrLf + IBAN_Nal.Trim, fKir12, Brushes.Black, MargX + KomintX, MargY + KomintY)
            e.Graphics.DrawString(NalogOpis, fKir, Brushes.Black, MargX + NalogOpisX, MargY + NalogOpisY)
        Else
            e.Graphics.DrawString(SifKup + Danocen_Nal + vbCrLf + IBAN_Nal.Trim, fLat12, Brushes.Black, MargX + KomintX, MargY + KomintY)
            e.Graphics.DrawString(NalogOpis, fLat, Brushes.Black, MargX + NalogOpisX, MargY + NalogOpisY)
        End If
        e.Graphics.DrawString(NalogBroj, fLat, Brushes.Black, MargX + NalogBrojX, MargY + NalogBrojY)
        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(NacPlak, fKir, Brushes.Black, MargX + NacPlakX, MargY + NacPlakY)
        Else
            e.Graphics.DrawString(NacPlak, fLat, Brushes.Black, MargX + NacPlakX, MargY + NacPlakY)
        End If
        e.Graphics.DrawString(NacSif, fLat, Brushes.Black, MargX + NacSifX, MargY + NacSifY)
        brrd = Split(VoKorist, vbCrLf)
        brojredovi = UBound(brrd)
        If brojredovi > 0 Then
            e.Graphics.DrawString(Replace(VoKorist, "*IBAN", ""), fLat1, Brushes.Black, MargX + VoKoristX, MargY + VoKoristY)
        Else
            e.Graphics.DrawString(Replace(VoKorist, "*IBAN", ""), fLat, Brushes.Black, MargX + VoKoristX, MargY + VoKoristY)
        End If
        e.Graphics.DrawString(VoKoristSif, fLat, Brushes.Black, MargX + VoKoristSifX, MargY + VoKoristSifY)
        brrd = Split(KojaBanka, vbCrLf)
        brojredovi = UBound(brrd)
        If brojredovi > 0 Then
            e.Graphics.DrawString(KojaBanka, fLat1, Brushes.Black, MargX + KojaBankaX, MargY + KojaBankaY)
        Else
            e.Graphics.DrawString(KojaBanka, fLat, Brushes.Black, MargX + KojaBankaX, MargY + KojaBankaY)
        End If
        e.Graphics.DrawString(KojaBankaSif, fLat, Brushes.Black, MargX + KojaBankaSifX, MargY + KojaBankaSifY)
        e.Graphics.DrawString(KojaVal, fLat, Brushes.Black, MargX + KojaValX, MargY + KojaValY)
        e.Graphics.DrawString(ImeVal, fLat, Brushes.Black, MargX + ImeValX, MargY + ImeValY)
        If VkIzn2 <> 0 Then e.Graphics.DrawString(Format(VkIzn2, "###,###,###,##0.00"), fLat, Brushes.Black, MargX + VkIzn1X, MargY + VkIzn1Y)
        e.Graphics.DrawString(DatVal, fLat, Brushes.Black, MargX + DatValX, MargY + DatValY)
        e.Graphics.DrawString(SifOsn1, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY)
        If Len(BrDok1.Trim) > 6 Then
            e.Graphics.DrawString(BrDok1, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY)
        Else
            e.Graphics.DrawString(BrDok1, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY)
        End If
        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr1, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY)
        Else
            e.Graphics.DrawString(OpisTr1, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY)
        End If

        e.Graphics.DrawString(SifOsn2, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + StavkiOff)
        If Len(BrDok2.Trim) > 6 Then
            e.Graphics.DrawString(BrDok2, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + StavkiOff)
        Else
            e.Graphics.DrawString(BrDok2, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + StavkiOff)
        End If
        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr2, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + StavkiOff)
        Else
            e.Graphics.DrawString(OpisTr2, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + StavkiOff)
        End If

        e.Graphics.DrawString(SifOsn3, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + 2 * StavkiOff)
        If Len(BrDok3.Trim) > 6 Then
            e.Graphics.DrawString(BrDok3, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 2 * StavkiOff)
        Else
            e.Graphics.DrawString(BrDok3, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 2 * StavkiOff)
        End If
        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr3, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 2 * StavkiOff)
        Else
            e.Graphics.DrawString(OpisTr3, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 2 * StavkiOff)
        End If

        e.Graphics.DrawString(SifOsn4, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + 3 * StavkiOff)
        If Len(BrDok4.Trim) > 6 Then
            e.Graphics.DrawString(BrDok4, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 3 * StavkiOff)
        Else
            e.Graphics.DrawString(BrDok4, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 3 * StavkiOff)
        End If
        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr4, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 3 * StavkiOff)
        Else
            e.Graphics.DrawString(OpisTr4, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 3 * StavkiOff)
        End If

        e.Graphics.DrawString(SifOsn5, fLat, Brushes.Black, MargX + SifOsnX, MargY + SifOsnY + 4 * StavkiOff)
        If Len(BrDok5.Trim) > 6 Then
            e.Graphics.DrawString(BrDok5, fLatsit, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 4 * StavkiOff)
        Else
            e.Graphics.DrawString(BrDok5, fLat, Brushes.Black, MargX + BrDokX, MargY + BrDokY + 4 * StavkiOff)
        End If
        If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr5, fKir, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 4 * StavkiOff)
        Else
            e.Graphics.DrawString(OpisTr5, fLat, Brushes.Black, MargX + OpisTrX, MargY + OpisTrY + 4 * StavkiOff)
        End If

        For i = 0 To 4
            If Izn(i) <> 0 Then
                Dim rect2 = New RectangleF(MargX + IznX, MargY + IznY + i * StavkiOff, 180, 28)
                e.Graphics.DrawString(ImeVal + "  " + Format(Izn(i), "###,###,###,##0.00"), fLat, Brushes.Black, rect2, sit)
            End If
        Next
        If VkIzn2 <> 0 Then
            Dim rect2 = New RectangleF(MargX + VkIzn2X, MargY + VkIzn2Y, 180, 38)
            e.Graphics.DrawString(ImeVal + "  " + Format(VkIzn2, "###,###,###,##0.00"), fLatb, Brushes.Black, rect2, sit)
        End If

        ' Uses the same K/P box offset rule as the main page; here it is drawn before the note.
        If TrosBanki <> "" Then
            e.Graphics.DrawString("X", fLat, Brushes.Black, MargX + StavkiSlu * TrosBankiOff + TrosBankiX, MargY + TrosBankiY)
        End If

        brrd = Split(Zabeleska, vbCrLf)
        brojredovi = UBound(brrd)
        If KirDoznaka = DaNe.Da Then
            If brojredovi > 1 Then
                e.Graphics.DrawString(Zabeleska, fKir1, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
            Else
                e.Graphics.DrawString(Zabeleska, fKir, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
            End If
        Else
            If brojredovi > 1 Then
                e.Graphics.DrawString(Zabeleska, fLat1, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
            Else
                e.Graphics.DrawString(Zabeleska, fLat, Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
            End If
        End If

        ' Prints only when the place and date text is non-empty after trimming.
        If MestoDatum1450 <> "" Then
            e.Graphics.DrawString(MestoDatum1450, fLat, Brushes.Black, MargX + MestoDatum1450X, MargY + MestoDatum1450Y)
        End If

        ' Fonts are created anew for each page and released here, as in pdekl_PrintPage.
        For Each f As Font In New Font() {fLat, fLat1, fLatb, fLatsit, fKir, fKir1, fKirb, fKirsit, fLat12, fKir12}
            f.Dispose()
        Next
        sit.Dispose()
        e.HasMorePages = False
    End Sub
#End Region

End Class
