' Keeps one Doznaki row in private fields and moves it between the database and callers through
' overrides of BazaOpstObj hooks. Smesti loads the fields from a data reader row. ParamNov and
' ParamIzm choose a stored procedure and then call ParamOpst, which adds one parameter per field.
' ParamBrisi and ParamPodigni point the command at shared procedures that take a key and a table
' name. Public properties expose the fields, and their setters call ObrabCepnat(True). DrugoReset
' and DodatnoRaise both raise DodeliOdObj, while Doznaki_Prik and NajdiSledenBrojDoznaka query the
' table directly.
Imports System.Data.SqlClient

''' <summary>
''' The parameter overrides here only fill the SqlCommand they receive and set its text and
''' parameters; none of them executes it, so running the command and handling its result are left to
''' the caller in the base class.
''' </summary>
Public Class BazaDoznaki : Inherits BazaOpstObj
    ''' <summary>
    ''' The event carries no arguments, so a handler has to read the new values back through the
    ''' properties. DrugoReset raises it after writing every field, and DodatnoRaise raises it on
    ''' request.
    ''' </summary>
    Public Event DodeliOdObj()
    ''' <summary>
    ''' This is the record key. It changes only through KlucReset, the two SmestiKluc overloads,
    ''' PostaviBrojDoznAkoVekeMoras, and Smesti when DaliSifra is True. DrugoReset never touches it,
    ''' and the Broj_Doznaka property is read-only.
    ''' </summary>
    Dim bBroj_Doznaka As Integer
    Dim bSifNal, bSifBan As String
    Dim bSifraKupZa As String
    Dim bNalogOpis, bNalogBroj, bNacPlak, bNacPlakSif, bVoKorist, bVoKoristSif, bKojaBanka, bKojaBankaSif, bKojaVal As String
    Dim bDatDosp As Date
    Dim bSifOsn1, bSifOsn2, bSifOsn3, bSifOsn4, bSifOsn5 As String
    Dim bBrDok1, bBrDok2, bBrDok3, bBrDok4, bBrDok5 As String
    Dim bOpisTr1, bOpisTr2, bOpisTr3, bOpisTr4, bOpisTr5 As String
    Dim bIznVal1, bIznVal2, bIznVal3, bIznVal4, bIznVal5 As Decimal
    Dim bZabeleska As String
    Dim bTrosNaBanki As String
    Dim bPodFirma As String
    Dim bMesto As String
    Dim bBrAkr As String
    Dim bVo As String
    Dim bNeOtpAkr As String
    Dim bOtpAkr As String
    Dim bPrenAkr As String
    Dim bKonfAkr As String
    Dim bNePrenAkr As String
    Dim bNeKonfAkr As String
    Dim bStrBanka As String
    Dim bImeKor As String
    Dim bSoSto As String
    Dim bMestoTov As String
    Dim bPrevozDo As String
    Dim bDelumno As String
    Dim bPretovar As String
    Dim bbNacPlak As String
    Dim bPrezDok As String
    Dim bStrJaz As String
    Dim bFOB As String
    Dim bCF As String
    Dim bCIF As String
    Dim bProvizTrStr As String
    Dim bDatRokDo As Date
    Dim bDatum As Date
    Dim bNajkasnoDo As Date
    Dim bDenaRok As Integer
    Dim bPosZabel As String
    Dim bKontakt As String
    Dim bMestoRok As String
    Dim bPosl_Dat_Ispor As Date
    'cr
    Dim bAkrPoVid As String
    Dim bAkrSoNeg As String
    Dim bAkrOdl As String
    Dim bAkrOdlDena As Integer
    Dim bAkrOdlOpis As String
    Dim bAkrSoKomb As String
    Dim bAkrSoKombOpis As String
    Dim bMestoPriem As String
    Dim bMestoIstov As String
    Dim bOtstap As String
    ''' <summary>
    ''' Unlike bAkrOdlDena, a zero here is sent as the number 0 and not as DBNull, because ParamOpst
    ''' passes it without an IIf test.
    ''' </summary>
    Dim bOtstapProc As Decimal
    Dim bOpisProf As String
    Dim bOpisDog As String
    Dim bOpisDrugo As String
    Dim bOpisDrugoBr As String
    Dim bOpisDrugoDatum As Date
    Dim bDrugoProvOpis As String
    Dim bBankObezbed As String
    ''' <summary>
    ''' Both bMestoDatum fields are sent as DBNull when they hold an empty string, and Smesti trims
    ''' each of them back into a string on load.
    ''' </summary>
    Dim bMestoDatum1451 As String
    Dim bMestoDatum1450 As String

    ''' <summary>
    ''' DrugoReset starts both Sifra_Ban fields at -1, and ParamOpst sends any negative value as -1.
    ''' That makes -1 the only negative value the procedures ever receive for them.
    ''' </summary>
    Dim bNal_Sifra_Ban As Integer    'Nalogodavec zadolzuva
    Dim bPrim_Sifra_Ban As Integer   'Primach kreditira
    Dim bIme1Banka, bAdr1Banka, bAdr2Banka As String
    Dim bIBan1Banka, bIBan2Banka As String
    Dim bIme1Nalog, bAdr1Nalog, bAdr2Nalog As String
    Dim bIBan1Nalog, bIBan2Nalog As String
    Dim bIme1Kup, bAdr1Kup, bAdr2Kup As String
    Dim bIBan1Kup As String
    Dim bIme1KBanka, bAdr1KBanka, bAdr2KBanka As String
    Dim bIBan1KBanka As String
    Dim bMestoPec As String
    Dim bDatumPec As Date
    Dim bMatBrNalog, bMatBrBanka As String
    Public Overrides Function InternoIme() As String
        Return "Doznaki"
    End Function
    ''' <summary>
    ''' Zero is the reset key and is also the value the field holds before anything is assigned.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bBroj_Doznaka = 0
    End Sub
    ''' <summary>
    ''' Convert.ToInt32 on a String throws FormatException for non-numeric text and
    ''' OverflowException outside the Integer range. It returns 0 for Nothing, which matches the
    ''' KlucReset value.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bBroj_Doznaka = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bBroj_Doznaka = Sifra
    End Sub
    ''' <summary>
    ''' This resets every data field to blank and leaves the key alone. Strings become empty,
    ''' numbers become 0, dates become today's date, and the two Sifra_Ban fields become -1. The
    ''' fields are written directly and not through the properties, so ObrabCepnat is not called for
    ''' any of them. The single DodeliOdObj event at the end is the only notification.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifNal = ""
        bSifBan = ""
        bSifraKupZa = ""
        bNalogOpis = ""
        bNalogBroj = ""
        bNacPlak = ""
        bNacPlakSif = ""
        bVoKorist = ""
        bVoKoristSif = ""
        bKojaBanka = ""
        bKojaBankaSif = ""
        bKojaVal = ""
        ' Dates reset to Date.Today rather than to an empty value. A reset record saved unchanged
        ' therefore sends today's date for every date parameter, because ParamOpst never maps a
        ' date to NULL.
        bDatDosp = Date.Today
        bSifOsn1 = ""
        bSifOsn2 = ""
        bSifOsn3 = ""
        bSifOsn4 = ""
        bSifOsn5 = ""
        bBrDok1 = ""
        bBrDok2 = ""
        bBrDok3 = ""
        bBrDok4 = ""
        bBrDok5 = ""
        bOpisTr1 = ""
        bOpisTr2 = ""
        bOpisTr3 = ""
        bOpisTr4 = ""
        bOpisTr5 = ""
        bIznVal1 = 0
        bIznVal2 = 0
        bIznVal3 = 0
        bIznVal4 = 0
        bIznVal5 = 0
        bZabeleska = ""
        bTrosNaBanki = ""
        bDatRokDo = Date.Today
        bDatum = Date.Today
        bNajkasnoDo = Date.Today
        bPosZabel = ""
        bPodFirma = ""
        bMesto = ""
        bBrAkr = ""
        bVo = ""
        bNeOtpAkr = ""
        bOtpAkr = ""
        bPrenAkr = ""
        bKonfAkr = ""
        bNePrenAkr = ""
        bNeKonfAkr = ""
        bStrBanka = ""
        bImeKor = ""
        bSoSto = ""
        bMestoTov = ""
        bPrevozDo = ""
        bDelumno = ""
        bPretovar = ""
        bbNacPlak = ""
        bPrezDok = ""
        bStrJaz = ""
        bFOB = ""
        bCF = ""
        bCIF = ""
        bProvizTrStr = ""
        bDenaRok = 0
        bPosZabel = ""
        bKontakt = ""
        bMestoRok = ""
        bPosl_Dat_Ispor = Date.Today
        bAkrPoVid = ""
        bAkrSoNeg = ""
        bAkrOdl = ""
        bAkrOdlDena = 0
        bAkrOdlOpis = ""
        bAkrSoKomb = ""
        bAkrSoKombOpis = ""
        bMestoPriem = ""
        bMestoIstov = ""
        bOtstap = ""
        bOtstapProc = 0
        bOpisProf = ""
        bOpisDog = ""
        bOpisDrugo = ""
        bOpisDrugoBr = ""
        bOpisDrugoDatum = Date.Today
        bDrugoProvOpis = ""
        bBankObezbed = ""
        bMestoDatum1451 = ""
        bMestoDatum1450 = ""

        ' -1 is both the reset value and the value ParamOpst sends for any negative code, so a
        ' record saved right after a reset sends -1 for both.
        bNal_Sifra_Ban = -1   'Nalogodavec zadolzuva
        bPrim_Sifra_Ban = -1   'Primach kreditira
        bIme1Banka = ""
        bAdr1Banka = ""
        bAdr2Banka = ""
        bIBan1Banka = ""
        bIBan2Banka = ""
        bIme1Nalog = ""
        bAdr1Nalog = ""
        bAdr2Nalog = ""
        bIBan1Nalog = ""
        bIBan2Nalog = ""
        bIme1Kup = ""
        bAdr1Kup = ""
        bAdr2Kup = ""
        bIBan1Kup = ""
        bIme1KBanka = ""
        bAdr1KBanka = ""
        bAdr2KBanka = ""
        bIBan1KBanka = ""
        bMestoPec = ""
        bDatumPec = Date.Today
        bMatBrNalog = ""
        bMatBrBanka = ""

        ' The event is raised last, after every field holds its reset value, so a handler that
        ' reads the properties sees the blank record and not a half-reset one.
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' This is a hook the base class can call. Here it only raises the same DodeliOdObj event as
    ''' DrugoReset, without changing any field.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    '========================== 5
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ' ParamNov and ParamIzm differ only in the procedure name. Both send the full parameter
        ' set built by ParamOpst, including @Broj_Doznaka.
        With MojCmd
            .CommandText = "SP_ZacuvajDoznaka"
            ' ParamOpst never sets CommandText, so the procedure name chosen above survives while
            ' the parameter list is rebuilt.
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniDoznaki"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first lets one SqlCommand be reused for several saves without collecting
            ' duplicate parameter names from an earlier call.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Broj_Doznaka", bBroj_Doznaka))
            .Parameters.Add(New SqlParameter("@Sif_Nalogodav", bSifNal))
            .Parameters.Add(New SqlParameter("@Sif_Banka", bSifBan))
            .Parameters.Add(New SqlParameter("@Nalog_Opis", bNalogOpis))
            .Parameters.Add(New SqlParameter("@Nalog_Broj", bNalogBroj))
            .Parameters.Add(New SqlParameter("@Nac_Plak", bNacPlak))
            .Parameters.Add(New SqlParameter("@Nac_Plak_Sifra", bNacPlakSif))
            .Parameters.Add(New SqlParameter("@Vo_Korist", bVoKorist))
            .Parameters.Add(New SqlParameter("@Vo_Korist_Sifra", bVoKoristSif))
            .Parameters.Add(New SqlParameter("@Koja_Banka", bKojaBanka))
            .Parameters.Add(New SqlParameter("@Koja_Banka_Sifra", bKojaBankaSif))
            ' IIf returns Object, so the parameter takes its type from the runtime value. An empty
            ' bKojaVal goes out as DBNull, which is SQL NULL, and any other text goes out as a
            ' string: "" sends NULL and "X" sends "X".
            .Parameters.Add(New SqlParameter("@KojaVal", IIf(bKojaVal = "", DBNull.Value, bKojaVal)))
            ' Dates are always sent as values and never as NULL. After DrugoReset they carry
            ' today's date.
            .Parameters.Add(New SqlParameter("@Dat_Dosp", bDatDosp))
            .Parameters.Add(New SqlParameter("@Sif_Osn1", bSifOsn1))
            .Parameters.Add(New SqlParameter("@Sif_Osn2", bSifOsn2))
            .Parameters.Add(New SqlParameter("@Sif_Osn3", bSifOsn3))
            .Parameters.Add(New SqlParameter("@Sif_Osn4", bSifOsn4))
            .Parameters.Add(New SqlParameter("@Sif_Osn5", bSifOsn5))
            .Parameters.Add(New SqlParameter("@Br_Dok1", bBrDok1))
            .Parameters.Add(New SqlParameter("@Br_Dok2", bBrDok2))
            .Parameters.Add(New SqlParameter("@Br_Dok3", bBrDok3))
            .Parameters.Add(New SqlParameter("@Br_Dok4", bBrDok4))
            .Parameters.Add(New SqlParameter("@Br_Dok5", bBrDok5))
            .Parameters.Add(New SqlParameter("@Opis_Tr1", bOpisTr1))
            .Parameters.Add(New SqlParameter("@Opis_Tr2", bOpisTr2))
            .Parameters.Add(New SqlParameter("@Opis_Tr3", bOpisTr3))
            .Parameters.Add(New SqlParameter("@Opis_Tr4", bOpisTr4))
            .Parameters.Add(New SqlParameter("@Opis_Tr5", bOpisTr5))
            ' The five amounts are Decimal and are sent even when 0. The only numeric fields
            ' mapped to NULL in this method are the zero-means-unset day count and the clamped
            ' Sifra_Ban codes.
            .Parameters.Add(New SqlParameter("@Izn_Val1", bIznVal1))
            .Parameters.Add(New SqlParameter("@Izn_Val2", bIznVal2))
            .Parameters.Add(New SqlParameter("@Izn_Val3", bIznVal3))
            .Parameters.Add(New SqlParameter("@Izn_Val4", bIznVal4))
            .Parameters.Add(New SqlParameter("@Izn_Val5", bIznVal5))
            ' Plain text fields like this one are sent as an empty string when empty, not as NULL.
            ' Only the fields wrapped in IIf turn "" into DBNull.
            .Parameters.Add(New SqlParameter("@Zabeleska", bZabeleska))
            .Parameters.Add(New SqlParameter("@TrosNaBanki", bTrosNaBanki))
            .Parameters.Add(New SqlParameter("@MestoDatum1450", IIf(bMestoDatum1450 = "", DBNull.Value, bMestoDatum1450)))
            .Parameters.Add(New SqlParameter("@Rok_Do", bDatRokDo))
            .Parameters.Add(New SqlParameter("@Pos_Zabel", bPosZabel))
            .Parameters.Add(New SqlParameter("@Pod_Firma", bPodFirma))
            .Parameters.Add(New SqlParameter("@Mesto", bMesto))
            .Parameters.Add(New SqlParameter("@Br_Akr", bBrAkr))
            .Parameters.Add(New SqlParameter("@Datum", bDatum))
            .Parameters.Add(New SqlParameter("@Vo", bVo))
            .Parameters.Add(New SqlParameter("@NeOtpAkr", bNeOtpAkr))
            .Parameters.Add(New SqlParameter("@OtpAkr", bOtpAkr))
            .Parameters.Add(New SqlParameter("@KonfAkr", bKonfAkr))
            .Parameters.Add(New SqlParameter("@NeKonfAkr", bNeKonfAkr))
            .Parameters.Add(New SqlParameter("@PrenAkr", bPrenAkr))
            .Parameters.Add(New SqlParameter("@NePrenAkr", bNePrenAkr))
            .Parameters.Add(New SqlParameter("@StrBanka", bStrBanka))
            .Parameters.Add(New SqlParameter("@ImeKor", bImeKor))
            .Parameters.Add(New SqlParameter("@So_Sto", bSoSto))
            .Parameters.Add(New SqlParameter("@MestoTov", bMestoTov))
            .Parameters.Add(New SqlParameter("@NajkasnoDo", bNajkasnoDo))
            .Parameters.Add(New SqlParameter("@Prevoz_Do", bPrevozDo))
            .Parameters.Add(New SqlParameter("@Delumno", bDelumno))
            .Parameters.Add(New SqlParameter("@Pretovar", bPretovar))
            ' @NacPlak takes bbNacPlak, not bNacPlak, which was already sent as @Nac_Plak.
            .Parameters.Add(New SqlParameter("@NacPlak", bbNacPlak))
            .Parameters.Add(New SqlParameter("@Prez_Dok", bPrezDok))
            .Parameters.Add(New SqlParameter("@StrJaz", bStrJaz))
            .Parameters.Add(New SqlParameter("@FOB", bFOB))
            .Parameters.Add(New SqlParameter("@C_F", bCF))
            .Parameters.Add(New SqlParameter("@CIF", bCIF))
            .Parameters.Add(New SqlParameter("@Dena_Rok", bDenaRok))
            .Parameters.Add(New SqlParameter("@Proviz_Tr_Str", bProvizTrStr))
            .Parameters.Add(New SqlParameter("@MestoDatum1451", IIf(bMestoDatum1451 = "", DBNull.Value, bMestoDatum1451)))
            ' Kontakt and MestoRok join the NULL-when-empty group, unlike the neighbouring text
            ' fields sent above them.
            .Parameters.Add(New SqlParameter("@Kontakt", IIf(bKontakt = "", DBNull.Value, bKontakt)))
            .Parameters.Add(New SqlParameter("@MestoRok", IIf(bMestoRok = "", DBNull.Value, bMestoRok)))
            .Parameters.Add(New SqlParameter("@Posl_Dat_Ispor", bPosl_Dat_Ispor))
            .Parameters.Add(New SqlParameter("@AkrPoVid", IIf(bAkrPoVid = "", DBNull.Value, bAkrPoVid)))
            .Parameters.Add(New SqlParameter("@AkrSoNeg", IIf(bAkrSoNeg = "", DBNull.Value, bAkrSoNeg)))
            .Parameters.Add(New SqlParameter("@AkrOdl", IIf(bAkrOdl = "", DBNull.Value, bAkrOdl)))
            ' A value of 0 is treated as unset and sent as DBNull. For example, 15 is sent through
            ' Konv.ObjVoInt as a number, while 0 becomes NULL.
            .Parameters.Add(New SqlParameter("@AkrOdlDena", IIf(bAkrOdlDena = 0, DBNull.Value, Konv.ObjVoInt(bAkrOdlDena))))
            .Parameters.Add(New SqlParameter("@AkrOdlOpis", IIf(bAkrOdlOpis = "", DBNull.Value, bAkrOdlOpis)))
            .Parameters.Add(New SqlParameter("@AkrSoKomb", IIf(bAkrSoKomb = "", DBNull.Value, bAkrSoKomb)))
            .Parameters.Add(New SqlParameter("@AkrSoKombOpis", IIf(bAkrSoKombOpis = "", DBNull.Value, bAkrSoKombOpis)))
            .Parameters.Add(New SqlParameter("@MestoPriem", IIf(bMestoPriem = "", DBNull.Value, bMestoPriem)))
            .Parameters.Add(New SqlParameter("@MestoIstov", IIf(bMestoIstov = "", DBNull.Value, bMestoIstov)))
            .Parameters.Add(New SqlParameter("@Otstap", IIf(bOtstap = "", DBNull.Value, bOtstap)))
            ' There is no IIf test here, so an OtstapProc of 0 is sent as the number 0.
            .Parameters.Add(New SqlParameter("@OtstapProc", Konv.ObjVoDec(bOtstapProc)))
            .Parameters.Add(New SqlParameter("@OpisProf", IIf(bOpisProf = "", DBNull.Value, bOpisProf)))
            .Parameters.Add(New SqlParameter("@OpisDog", IIf(bOpisDog = "", DBNull.Value, bOpisDog)))
            .Parameters.Add(New SqlParameter("@OpisDrugo", IIf(bOpisDrugo = "", DBNull.Value, bOpisDrugo)))
            .Parameters.Add(New SqlParameter("@OpisDrugoBr", IIf(bOpisDrugoBr = "", DBNull.Value, bOpisDrugoBr)))
            ' This date is sent even when the OpisDrugo text fields around it go out as NULL.
            .Parameters.Add(New SqlParameter("@OpisDrugoDatum", bOpisDrugoDatum))
            .Parameters.Add(New SqlParameter("@DrugoProvOpis", IIf(bDrugoProvOpis = "", DBNull.Value, bDrugoProvOpis)))
            .Parameters.Add(New SqlParameter("@BankObezbed", IIf(bBankObezbed = "", DBNull.Value, bBankObezbed)))

            ' Negative codes collapse to -1: -7 goes out as -1, 0 as 0 and 12 as 12. Smesti reads
            ' the stored code back without adjusting it.
            .Parameters.Add(New SqlParameter("@Nal_Sifra_Ban", IIf(bNal_Sifra_Ban < 0, -1, bNal_Sifra_Ban)))   'Nalogodavec zadolzuva
            .Parameters.Add(New SqlParameter("@Prim_Sifra_Ban", IIf(bPrim_Sifra_Ban < 0, -1, bPrim_Sifra_Ban)))   'Primach kreditira
            ' This is the only conditionally added parameter. With an empty bSifraKupZa the
            ' procedure is called without @Sifra_Kup_Za at all, so an empty string is never sent
            ' for it.
            If bSifraKupZa <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Za", bSifraKupZa))
            End If
            ' The name, address and account fields from here down are sent as stored in the
            ' fields. For the ones whose getters trim, the value saved can contain spaces that the
            ' property does not show.
            .Parameters.Add(New SqlParameter("@Ime1Nalog", bIme1Nalog))
            .Parameters.Add(New SqlParameter("@Adr1Nalog", bAdr1Nalog))
            .Parameters.Add(New SqlParameter("@Adr2Nalog", bAdr2Nalog))
            .Parameters.Add(New SqlParameter("@IBan1Nalog", bIBan1Nalog))
            .Parameters.Add(New SqlParameter("@IBan2Nalog", bIBan2Nalog))
            .Parameters.Add(New SqlParameter("@Ime1Banka", bIme1Banka))
            .Parameters.Add(New SqlParameter("@Adr1Banka", bAdr1Banka))
            .Parameters.Add(New SqlParameter("@Adr2Banka", bAdr2Banka))
            .Parameters.Add(New SqlParameter("@IBan1Banka", bIBan1Banka))
            .Parameters.Add(New SqlParameter("@IBan2Banka", bIBan2Banka))
            .Parameters.Add(New SqlParameter("@Ime1Kup", bIme1Kup))
            .Parameters.Add(New SqlParameter("@Adr1Kup", bAdr1Kup))
            .Parameters.Add(New SqlParameter("@Adr2Kup", bAdr2Kup))
            .Parameters.Add(New SqlParameter("@IBan1Kup", bIBan1Kup))
            .Parameters.Add(New SqlParameter("@Ime1KBanka", bIme1KBanka))
            .Parameters.Add(New SqlParameter("@Adr1KBanka", bAdr1KBanka))
            .Parameters.Add(New SqlParameter("@Adr2KBanka", bAdr2KBanka))
            .Parameters.Add(New SqlParameter("@IBan1KBanka", bIBan1KBanka))
            .Parameters.Add(New SqlParameter("@MestoPec", bMestoPec))
            .Parameters.Add(New SqlParameter("@DatumPec", bDatumPec))
            .Parameters.Add(New SqlParameter("@MatBrNalog", bMatBrNalog))
            .Parameters.Add(New SqlParameter("@MatBrBanka", bMatBrBanka))
        End With
    End Sub
    ''' <summary>
    ''' Deletion goes through a shared procedure that is given the key and the table name, not
    ''' through a procedure specific to this table.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bBroj_Doznaka))
            .Parameters.Add(New SqlParameter("@Tabela", "Doznaki"))
        End With
    End Sub

    ''' <summary>
    ''' This validation hook receives its error object ByRef so the message reaches the caller. It
    ''' fails with the message Nedefiniran when the base state is SostDataObj.Nedefiniran, and
    ''' otherwise returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim wGreska As String
        ' The two resource strings are fetched up front and are used only for the message built
        ' from wGreska.
        Dim wGreskaOp As String = resTek.GetStrRob("nevneseno")
        Dim wGreskaPole As String = resTek.GetStrRob("pole")
        wGreska = ""

        If Me.eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        ' The message is the two resource strings followed by the text gathered in wGreska.
        If wGreska <> "" Then
            NasaGreska.Poraka = wGreskaOp & wGreskaPole & wGreska
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' This forces the key from text without going through the base class key hooks. It uses the
    ''' same Convert.ToInt32 rules as SmestiKluc(String).
    ''' </summary>
    Public Sub PostaviBrojDoznAkoVekeMoras(ByVal Broj_Dozn As String)
        bBroj_Doznaka = Convert.ToInt32(Broj_Dozn)
    End Sub
    ''' <summary>
    ''' This proposes the next key as the highest Broj_Doznaka in the table plus one, so a table
    ''' whose maximum is 41 gives 42. cnTek must already be open, because ExecuteReader does not
    ''' open a connection.
    ''' </summary>
    Public Function NajdiSledenBrojDoznaka(ByVal cnTek As SqlClient.SqlConnection) As Integer
        Dim wPoc As Integer
        Dim MojRead As SqlClient.SqlDataReader
        Dim MojCmd As New SqlClient.SqlCommand
        wPoc = 0
        With MojCmd
            .Connection = cnTek
            ' MAX over the whole table always returns one row, and that row holds NULL when the
            ' table is empty. Read is therefore expected to succeed, and Konv.ObjVoInt decides
            ' what the NULL becomes before the +1.
            .CommandText = "SELECT MAX(Broj_Doznaka) as Broj_Doznaka FROM Doznaki "
            .CommandType = CommandType.Text
            ' SingleRow matches the single row that the aggregate returns.
            MojRead = .ExecuteReader(CommandBehavior.SingleRow)
        End With
        If MojRead.Read Then
            wPoc = Konv.ObjVoInt(MojRead("Broj_Doznaka")) + 1
        End If
        ' The reader is closed before returning so cnTek is free for the next command. If
        ' ExecuteReader throws, no reader exists and the exception propagates to the caller.
        MojRead.Close()
        Return wPoc
    End Function

    ''' <summary>
    ''' Copies one row into the fields. The key is read from the column named Broj_Doznaka, and only
    ''' when DaliSifra is True. When it is False the current number is kept and only the data fields
    ''' are replaced.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' Every column is read by name, so a renamed or missing column throws inside this Try and
        ' is handled by the Catch below.
        Try
            If DaliSifra Then
                bBroj_Doznaka = Convert.ToInt32(sqlRead("Broj_Doznaka"))
            End If
            ' Text columns are trimmed on load, so padding stored in the database never reaches
            ' the fields or the properties.
            bSifNal = Konv.ObjVoStr(sqlRead("Sif_Nalogodav")).Trim
            bSifBan = Konv.ObjVoStr(sqlRead("Sif_Banka")).Trim
            bNalogOpis = Konv.ObjVoStr(sqlRead("Nalog_Opis")).Trim
            bNalogBroj = Konv.ObjVoStr(sqlRead("Nalog_Broj")).Trim
            bNacPlak = Konv.ObjVoStr(sqlRead("Nac_Plak")).Trim
            bNacPlakSif = Konv.ObjVoStr(sqlRead("Nac_Plak_Sifra")).Trim
            bVoKorist = Konv.ObjVoStr(sqlRead("Vo_Korist")).Trim
            bVoKoristSif = Konv.ObjVoStr(sqlRead("Vo_Korist_Sifra")).Trim
            bKojaBanka = Konv.ObjVoStr(sqlRead("Koja_Banka")).Trim
            bKojaBankaSif = Konv.ObjVoStr(sqlRead("Koja_Banka_Sifra")).Trim
            bKojaVal = Konv.ObjVoStr(sqlRead("KojaVal")).Trim  'MOZNO E
            bDatDosp = Konv.ObjVoDate(sqlRead("Dat_Dosp"))
            bSifOsn1 = Konv.ObjVoStr(sqlRead("Sif_Osn1")).Trim
            bSifOsn2 = Konv.ObjVoStr(sqlRead("Sif_Osn2")).Trim
            bSifOsn3 = Konv.ObjVoStr(sqlRead("Sif_Osn3")).Trim
            bSifOsn4 = Konv.ObjVoStr(sqlRead("Sif_Osn4")).Trim
            bSifOsn5 = Konv.ObjVoStr(sqlRead("Sif_Osn5")).Trim
            bBrDok1 = Konv.ObjVoStr(sqlRead("Br_Dok1")).Trim
            bBrDok2 = Konv.ObjVoStr(sqlRead("Br_Dok2")).Trim
            bBrDok3 = Konv.ObjVoStr(sqlRead("Br_Dok3")).Trim
            bBrDok4 = Konv.ObjVoStr(sqlRead("Br_Dok4")).Trim
            bBrDok5 = Konv.ObjVoStr(sqlRead("Br_Dok5")).Trim
            bOpisTr1 = Konv.ObjVoStr(sqlRead("Opis_Tr1")).Trim
            bOpisTr2 = Konv.ObjVoStr(sqlRead("Opis_Tr2")).Trim
            bOpisTr3 = Konv.ObjVoStr(sqlRead("Opis_Tr3")).Trim
            bOpisTr4 = Konv.ObjVoStr(sqlRead("Opis_Tr4")).Trim
            bOpisTr5 = Konv.ObjVoStr(sqlRead("Opis_Tr5")).Trim
            ' Numeric and date columns pass through Konv without any trimming.
            bIznVal1 = Konv.ObjVoDec(sqlRead("Izn_Val1"))
            bIznVal2 = Konv.ObjVoDec(sqlRead("Izn_Val2"))
            bIznVal3 = Konv.ObjVoDec(sqlRead("Izn_Val3"))
            bIznVal4 = Konv.ObjVoDec(sqlRead("Izn_Val4"))
            bIznVal5 = Konv.ObjVoDec(sqlRead("Izn_Val5"))
            bZabeleska = Konv.ObjVoStr(sqlRead("Zabeleska")).Trim
            bTrosNaBanki = Konv.ObjVoStr(sqlRead("TrosNaBanki")).Trim
            bMestoDatum1450 = Konv.ObjVoStr(sqlRead("MestoDatum1450")).Trim
            bDatRokDo = Konv.ObjVoDate(sqlRead("Rok_Do"))
            bPosZabel = Konv.ObjVoStr(sqlRead("Pos_Zabel")).Trim
            bPodFirma = Konv.ObjVoStr(sqlRead("Pod_Firma")).Trim
            bMesto = Konv.ObjVoStr(sqlRead("Mesto")).Trim
            bBrAkr = Konv.ObjVoStr(sqlRead("Br_Akr")).Trim
            bDatum = Konv.ObjVoDate(sqlRead("Datum"))
            bVo = Konv.ObjVoStr(sqlRead("Vo")).Trim
            bNeOtpAkr = Konv.ObjVoStr(sqlRead("NeOtpAkr")).Trim
            bOtpAkr = Konv.ObjVoStr(sqlRead("OtpAkr")).Trim
            bNePrenAkr = Konv.ObjVoStr(sqlRead("NePrenAkr")).Trim
            bPrenAkr = Konv.ObjVoStr(sqlRead("PrenAkr")).Trim
            bNeKonfAkr = Konv.ObjVoStr(sqlRead("NeKonfAkr")).Trim
            bKonfAkr = Konv.ObjVoStr(sqlRead("KonfAkr")).Trim
            bStrBanka = Konv.ObjVoStr(sqlRead("StrBanka")).Trim
            bImeKor = Konv.ObjVoStr(sqlRead("ImeKor")).Trim
            bSoSto = Konv.ObjVoStr(sqlRead("So_Sto")).Trim
            bMestoTov = Konv.ObjVoStr(sqlRead("MestoTov")).Trim
            bNajkasnoDo = Konv.ObjVoDate(sqlRead("NajkasnoDo"))
            bPrevozDo = Konv.ObjVoStr(sqlRead("Prevoz_Do")).Trim
            bDelumno = Konv.ObjVoStr(sqlRead("Delumno")).Trim
            bPretovar = Konv.ObjVoStr(sqlRead("Pretovar")).Trim
            bbNacPlak = Konv.ObjVoStr(sqlRead("NacPlak")).Trim
            bPrezDok = Konv.ObjVoStr(sqlRead("Prez_Dok")).Trim
            bStrJaz = Konv.ObjVoStr(sqlRead("StrJaz")).Trim
            bFOB = Konv.ObjVoStr(sqlRead("FOB")).Trim
            bCF = Konv.ObjVoStr(sqlRead("C_F")).Trim
            bCIF = Konv.ObjVoStr(sqlRead("CIF")).Trim
            bDenaRok = Konv.ObjVoInt(sqlRead("Dena_Rok"))
            bProvizTrStr = Konv.ObjVoStr(sqlRead("Proviz_Tr_Str")).Trim
            bKontakt = Konv.ObjVoStr(sqlRead("Kontakt")).Trim
            bMestoRok = Konv.ObjVoStr(sqlRead("MestoRok")).Trim
            bPosl_Dat_Ispor = Konv.ObjVoDate(sqlRead("Posl_Dat_Ispor"))
            bAkrPoVid = Konv.ObjVoStr(sqlRead("AkrPoVid")).Trim
            bAkrSoNeg = Konv.ObjVoStr(sqlRead("AkrSoNeg")).Trim
            bAkrOdl = Konv.ObjVoStr(sqlRead("AkrOdl")).Trim
            bAkrOdlDena = Konv.ObjVoInt(sqlRead("AkrOdlDena"))
            bAkrOdlOpis = Konv.ObjVoStr(sqlRead("AkrOdlOpis")).Trim
            bAkrSoKomb = Konv.ObjVoStr(sqlRead("AkrSoKomb")).Trim
            bAkrSoKombOpis = Konv.ObjVoStr(sqlRead("AkrSoKombOpis")).Trim
            bMestoPriem = Konv.ObjVoStr(sqlRead("MestoPriem")).Trim
            bMestoIstov = Konv.ObjVoStr(sqlRead("MestoIstov")).Trim
            bOtstap = Konv.ObjVoStr(sqlRead("Otstap")).Trim
            bOtstapProc = Konv.ObjVoDec(sqlRead("OtstapProc"))
            bOpisProf = Konv.ObjVoStr(sqlRead("OpisProf")).Trim
            bOpisDog = Konv.ObjVoStr(sqlRead("OpisDog")).Trim
            bOpisDrugo = Konv.ObjVoStr(sqlRead("OpisDrugo")).Trim
            bOpisDrugoBr = Konv.ObjVoStr(sqlRead("OpisDrugoBr")).Trim
            bOpisDrugoDatum = Konv.ObjVoDate(sqlRead("OpisDrugoDatum"))
            bDrugoProvOpis = Konv.ObjVoStr(sqlRead("DrugoProvOpis")).Trim
            bBankObezbed = Konv.ObjVoStr(sqlRead("BankObezbed")).Trim
            bMestoDatum1451 = Konv.ObjVoStr(sqlRead("MestoDatum1451")).Trim

            ' The codes are loaded exactly as stored, so a -1 written by ParamOpst in place of a
            ' negative value comes back as -1.
            bNal_Sifra_Ban = Konv.ObjVoInt(sqlRead("Nal_Sifra_Ban"))   'Nalogodavec zadolzuva
            bPrim_Sifra_Ban = Konv.ObjVoInt(sqlRead("Prim_Sifra_Ban"))   'Primach kreditira
            ' This column is read back on every load, even though ParamOpst may have left
            ' @Sifra_Kup_Za out of the save.
            bSifraKupZa = Konv.ObjVoStr(sqlRead("Sifra_Kup_Za")).Trim
            bIme1Banka = Konv.ObjVoStr(sqlRead("Ime1Banka")).Trim
            bAdr1Banka = Konv.ObjVoStr(sqlRead("Adr1Banka")).Trim
            bAdr2Banka = Konv.ObjVoStr(sqlRead("Adr2Banka")).Trim
            bIBan1Banka = Konv.ObjVoStr(sqlRead("IBan1Banka")).Trim
            bIBan2Banka = Konv.ObjVoStr(sqlRead("IBan2Banka")).Trim
            bIme1Nalog = Konv.ObjVoStr(sqlRead("Ime1Nalog")).Trim
            bAdr1Nalog = Konv.ObjVoStr(sqlRead("Adr1Nalog")).Trim
            bAdr2Nalog = Konv.ObjVoStr(sqlRead("Adr2Nalog")).Trim
            bIBan1Nalog = Konv.ObjVoStr(sqlRead("IBan1Nalog")).Trim
            bIBan2Nalog = Konv.ObjVoStr(sqlRead("IBan2Nalog")).Trim
            bIme1Kup = Konv.ObjVoStr(sqlRead("Ime1Kup")).Trim
            bAdr1Kup = Konv.ObjVoStr(sqlRead("Adr1Kup")).Trim
            bAdr2Kup = Konv.ObjVoStr(sqlRead("Adr2Kup")).Trim
            bIBan1Kup = Konv.ObjVoStr(sqlRead("IBan1Kup")).Trim
            bIme1KBanka = Konv.ObjVoStr(sqlRead("Ime1KBanka")).Trim
            bAdr1KBanka = Konv.ObjVoStr(sqlRead("Adr1KBanka")).Trim
            bAdr2KBanka = Konv.ObjVoStr(sqlRead("Adr2KBanka")).Trim
            bIBan1KBanka = Konv.ObjVoStr(sqlRead("IBan1KBanka")).Trim
            bMestoPec = Konv.ObjVoStr(sqlRead("MestoPec")).Trim
            bDatumPec = Konv.ObjVoDate(sqlRead("DatumPec"))
            bMatBrNalog = Konv.ObjVoStr(sqlRead("MatBrNalog")).Trim
            bMatBrBanka = Konv.ObjVoStr(sqlRead("MatBrBanka")).Trim

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown. Fields assigned before the
            ' failing column hold the new row's values, later fields keep the previous record's
            ' values, and the caller gets no signal.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' pSifra_tar is ByRef but is only read here. The key goes in as a string and the table name as
    ''' the same literal InternoIme returns. Clear runs first so repeated calls do not stack
    ''' parameters.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_tar As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New SqlParameter("@Tabela", "Doznaki"))
        End With
    End Sub

    ''' <summary>
    ''' This property is read-only. Callers change the key through PostaviBrojDoznAkoVekeMoras or
    ''' the base class hooks.
    ''' </summary>
    Public ReadOnly Property Broj_Doznaka() As Integer
        Get
            Return bBroj_Doznaka
        End Get
    End Property
    ''' <summary>
    ''' Setters of this shape store the value and call ObrabCepnat(True) every time, even when the
    ''' new value equals the old one.
    ''' </summary>
    Public Property Sif_Nal() As String
        Get
            Return bSifNal
        End Get
        Set(ByVal Value As String)
            bSifNal = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Sif_Banka() As String
        Get
            Return bSifBan
        End Get
        Set(ByVal Value As String)
            bSifBan = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Nalog_Opis() As String
        Get
            Return bNalogOpis
        End Get
        Set(ByVal Value As String)
            bNalogOpis = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Nalog_Broj() As String
        Get
            Return bNalogBroj
        End Get
        Set(ByVal Value As String)
            bNalogBroj = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Nac_Plak() As String
        Get
            Return bNacPlak
        End Get
        Set(ByVal Value As String)
            bNacPlak = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Nac_Plak_Sif() As String
        Get
            Return bNacPlakSif
        End Get
        Set(ByVal Value As String)
            bNacPlakSif = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Vo_Korist() As String
        Get
            Return bVoKorist
        End Get
        Set(ByVal Value As String)
            bVoKorist = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Vo_Korist_Sif() As String
        Get
            Return bVoKoristSif
        End Get
        Set(ByVal Value As String)
            bVoKoristSif = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Koja_Banka() As String
        Get
            Return bKojaBanka
        End Get
        Set(ByVal Value As String)
            bKojaBanka = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Koja_Banka_Sif() As String
        Get
            Return bKojaBankaSif
        End Get
        Set(ByVal Value As String)
            bKojaBankaSif = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Koja_Val() As String
        Get
            Return bKojaVal
        End Get
        Set(ByVal Value As String)
            bKojaVal = Value : ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Unlike the text setters, this one skips both the store and ObrabCepnat when the date is
    ''' unchanged. Dat_RokDo, Datum, NajkasnoDo and DenaRok follow the same rule, while
    ''' Posl_Dat_Ispor, OpisDrugoDatum and DatumPec call ObrabCepnat unconditionally.
    ''' </summary>
    Public Property Dat_Dosp() As Date
        Get
            Return bDatDosp
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatDosp Then
                bDatDosp = Value : ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sif_Osn1() As String
        Get
            Return bSifOsn1
        End Get
        Set(ByVal Value As String)
            bSifOsn1 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Sif_Osn2() As String
        Get
            Return bSifOsn2
        End Get
        Set(ByVal Value As String)
            bSifOsn2 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Sif_Osn3() As String
        Get
            Return bSifOsn3
        End Get
        Set(ByVal Value As String)
            bSifOsn3 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Sif_Osn4() As String
        Get
            Return bSifOsn4
        End Get
        Set(ByVal Value As String)
            bSifOsn4 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Sif_Osn5() As String
        Get
            Return bSifOsn5
        End Get
        Set(ByVal Value As String)
            bSifOsn5 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Br_Dok1() As String
        Get
            Return bBrDok1
        End Get
        Set(ByVal Value As String)
            bBrDok1 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Br_Dok2() As String
        Get
            Return bBrDok2
        End Get
        Set(ByVal Value As String)
            bBrDok2 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Br_Dok3() As String
        Get
            Return bBrDok3
        End Get
        Set(ByVal Value As String)
            bBrDok3 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Br_Dok4() As String
        Get
            Return bBrDok4
        End Get
        Set(ByVal Value As String)
            bBrDok4 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Br_Dok5() As String
        Get
            Return bBrDok5
        End Get
        Set(ByVal Value As String)
            bBrDok5 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Opis_Tr1() As String
        Get
            Return bOpisTr1
        End Get
        Set(ByVal Value As String)
            bOpisTr1 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Opis_Tr2() As String
        Get
            Return bOpisTr2
        End Get
        Set(ByVal Value As String)
            bOpisTr2 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Opis_Tr3() As String
        Get
            Return bOpisTr3
        End Get
        Set(ByVal Value As String)
            bOpisTr3 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Opis_Tr4() As String
        Get
            Return bOpisTr4
        End Get
        Set(ByVal Value As String)
            bOpisTr4 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Opis_Tr5() As String
        Get
            Return bOpisTr5
        End Get
        Set(ByVal Value As String)
            bOpisTr5 = Value : ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' There is no range check, so negative or zero amounts are stored and later sent as given.
    ''' </summary>
    Public Property Izn_Val1() As Decimal
        Get
            Return bIznVal1
        End Get
        Set(ByVal Value As Decimal)
            bIznVal1 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Izn_Val2() As Decimal
        Get
            Return bIznVal2
        End Get
        Set(ByVal Value As Decimal)
            bIznVal2 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Izn_Val3() As Decimal
        Get
            Return bIznVal3
        End Get
        Set(ByVal Value As Decimal)
            bIznVal3 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Izn_Val4() As Decimal
        Get
            Return bIznVal4
        End Get
        Set(ByVal Value As Decimal)
            bIznVal4 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Izn_Val5() As Decimal
        Get
            Return bIznVal5
        End Get
        Set(ByVal Value As Decimal)
            bIznVal5 = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Zabeleska() As String
        Get
            Return bZabeleska
        End Get
        Set(ByVal Value As String)
            bZabeleska = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Dat_RokDo() As Date
        Get
            Return bDatRokDo
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatRokDo Then
                bDatRokDo = Value : ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Datum() As Date
        Get
            Return bDatum
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum Then
                bDatum = Value : ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NajkasnoDo() As Date
        Get
            Return bNajkasnoDo
        End Get
        Set(ByVal Value As Date)
            If Value <> bNajkasnoDo Then
                bNajkasnoDo = Value : ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property PosZabel() As String
        Get
            Return bPosZabel
        End Get
        Set(ByVal Value As String)
            bPosZabel = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property PodFirma() As String
        Get
            Return bPodFirma
        End Get
        Set(ByVal Value As String)
            bPodFirma = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Mesto() As String
        Get
            Return bMesto
        End Get
        Set(ByVal Value As String)
            bMesto = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property BrAkr() As String
        Get
            Return bBrAkr
        End Get
        Set(ByVal Value As String)
            bBrAkr = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Vo() As String
        Get
            Return bVo
        End Get
        Set(ByVal Value As String)
            bVo = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property NeotpAkr() As String
        Get
            Return bNeOtpAkr
        End Get
        Set(ByVal Value As String)
            bNeOtpAkr = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property OtpAkr() As String
        Get
            Return bOtpAkr
        End Get
        Set(ByVal Value As String)
            bOtpAkr = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property PrenAkr() As String
        Get
            Return bPrenAkr
        End Get
        Set(ByVal Value As String)
            bPrenAkr = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property NePrenAkr() As String
        Get
            Return bNePrenAkr
        End Get
        Set(ByVal Value As String)
            bNePrenAkr = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property KonfAkr() As String
        Get
            Return bKonfAkr
        End Get
        Set(ByVal Value As String)
            bKonfAkr = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property NeKonfAkr() As String
        Get
            Return bNeKonfAkr
        End Get
        Set(ByVal Value As String)
            bNeKonfAkr = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property StrBanka() As String
        Get
            Return bStrBanka
        End Get
        Set(ByVal Value As String)
            bStrBanka = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property ImeKor() As String
        Get
            Return bImeKor
        End Get
        Set(ByVal Value As String)
            bImeKor = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property SoSto() As String
        Get
            Return bSoSto
        End Get
        Set(ByVal Value As String)
            bSoSto = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property MestoTov() As String
        Get
            Return bMestoTov
        End Get
        Set(ByVal Value As String)
            bMestoTov = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property PrevozDo() As String
        Get
            Return bPrevozDo
        End Get
        Set(ByVal Value As String)
            bPrevozDo = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Delumno() As String
        Get
            Return bDelumno
        End Get
        Set(ByVal Value As String)
            bDelumno = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Pretovar() As String
        Get
            Return bPretovar
        End Get
        Set(ByVal Value As String)
            bPretovar = Value : ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' This property backs bbNacPlak, not bNacPlak. Nac_Plak is the property for the other field,
    ''' and each one goes to its own parameter.
    ''' </summary>
    Public Property NacPlak() As String
        Get
            Return bbNacPlak
        End Get
        Set(ByVal Value As String)
            bbNacPlak = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property PrezDok() As String
        Get
            Return bPrezDok
        End Get
        Set(ByVal Value As String)
            bPrezDok = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property StrJaz() As String
        Get
            Return bStrJaz
        End Get
        Set(ByVal Value As String)
            bStrJaz = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property FOB() As String
        Get
            Return bFOB
        End Get
        Set(ByVal Value As String)
            bFOB = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property CF() As String
        Get
            Return bCF
        End Get
        Set(ByVal Value As String)
            bCF = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property CIF() As String
        Get
            Return bCIF
        End Get
        Set(ByVal Value As String)
            bCIF = Value : ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Setting 30 while 30 is held does nothing. Setting 31 stores 31 and calls ObrabCepnat(True).
    ''' </summary>
    Public Property DenaRok() As Integer
        Get
            Return bDenaRok
        End Get
        Set(ByVal Value As Integer)
            Dim DuplVrednDen As Integer = Value
            If DuplVrednDen <> bDenaRok Then
                bDenaRok = DuplVrednDen : ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ProvizTrStr() As String
        Get
            Return bProvizTrStr
        End Get
        Set(ByVal Value As String)
            bProvizTrStr = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property TrosNaBanki() As String
        Get
            Return bTrosNaBanki
        End Get
        Set(ByVal Value As String)
            bTrosNaBanki = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Kontakt() As String
        Get
            Return bKontakt
        End Get
        Set(ByVal Value As String)
            bKontakt = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property MestoRok() As String
        Get
            Return bMestoRok
        End Get
        Set(ByVal Value As String)
            bMestoRok = Value : ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' This setter calls ObrabCepnat even for an unchanged date, unlike Dat_Dosp.
    ''' </summary>
    Public Property Posl_Dat_Ispor() As Date
        Get
            Return bPosl_Dat_Ispor
        End Get
        Set(ByVal Value As Date)
            bPosl_Dat_Ispor = Value : ObrabCepnat(True)
        End Set
    End Property

    'CR (pocetok) 181203
    Public Property AkrPoVid() As String
        Get
            Return bAkrPoVid
        End Get
        Set(ByVal Value As String)
            ' Every text property from AkrPoVid through MestoDatum1450 is saved as NULL when
            ' empty, because ParamOpst wraps each of them in an IIf test.
            bAkrPoVid = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property AkrSoNeg() As String
        Get
            Return bAkrSoNeg
        End Get
        Set(ByVal Value As String)
            bAkrSoNeg = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property AkrOdl() As String
        Get
            Return bAkrOdl
        End Get
        Set(ByVal Value As String)
            bAkrOdl = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property AkrOdlDena() As Integer
        Get
            Return bAkrOdlDena
        End Get
        Set(ByVal Value As Integer)
            ' Storing 0 here means ParamOpst sends @AkrOdlDena as NULL on the next save.
            bAkrOdlDena = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property AkrOdlOpis() As String
        Get
            Return bAkrOdlOpis
        End Get
        Set(ByVal Value As String)
            bAkrOdlOpis = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property AkrSoKomb() As String
        Get
            Return bAkrSoKomb
        End Get
        Set(ByVal Value As String)
            bAkrSoKomb = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property AkrSoKombOpis() As String
        Get
            Return bAkrSoKombOpis
        End Get
        Set(ByVal Value As String)
            bAkrSoKombOpis = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property MestoPriem() As String
        Get
            Return bMestoPriem
        End Get
        Set(ByVal Value As String)
            bMestoPriem = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property MestoIstov() As String
        Get
            Return bMestoIstov
        End Get
        Set(ByVal Value As String)
            bMestoIstov = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Otstap() As String
        Get
            Return bOtstap
        End Get
        Set(ByVal Value As String)
            bOtstap = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property OtstapProc() As Decimal
        Get
            Return bOtstapProc
        End Get
        Set(ByVal Value As Decimal)
            ' Any Decimal is accepted, and ParamOpst sends it as given, zero included.
            bOtstapProc = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property OpisProf() As String
        Get
            Return bOpisProf
        End Get
        Set(ByVal Value As String)
            bOpisProf = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property OpisDog() As String
        Get
            Return bOpisDog
        End Get
        Set(ByVal Value As String)
            bOpisDog = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property OpisDrugo() As String
        Get
            Return bOpisDrugo
        End Get
        Set(ByVal Value As String)
            bOpisDrugo = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property OpisDrugoBr() As String
        Get
            Return bOpisDrugoBr
        End Get
        Set(ByVal Value As String)
            bOpisDrugoBr = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property OpisDrugoDatum() As Date
        Get
            Return bOpisDrugoDatum
        End Get
        Set(ByVal Value As Date)
            bOpisDrugoDatum = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DrugoProvOpis() As String
        Get
            Return bDrugoProvOpis
        End Get
        Set(ByVal Value As String)
            bDrugoProvOpis = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property BankObezbed() As String
        Get
            Return bBankObezbed
        End Get
        Set(ByVal Value As String)
            bBankObezbed = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property MestoDatum1451() As String
        Get
            Return bMestoDatum1451
        End Get
        Set(ByVal Value As String)
            bMestoDatum1451 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property MestoDatum1450() As String
        Get
            Return bMestoDatum1450
        End Get
        Set(ByVal Value As String)
            bMestoDatum1450 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Nal_Sifra_Ban() As Integer   'Nalogodavec zadolzuva
        Get
            Return bNal_Sifra_Ban
        End Get
        Set(ByVal Value As Integer)
            ' Any negative value stored here is sent as -1 by ParamOpst. After a save and reload,
            ' the property can show -1 where -5 was set.
            bNal_Sifra_Ban = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Prim_Sifra_Ban() As Integer   'Primach kreditira
        Get
            Return bPrim_Sifra_Ban
        End Get
        Set(ByVal Value As Integer)
            bPrim_Sifra_Ban = Value
            ObrabCepnat(True)
        End Set
    End Property
    'CR (kraj) 181203

    Public Property Sifra_Kup_Za() As String
        Get
            Return bSifraKupZa
        End Get
        Set(ByVal Value As String)
            ' Setting "" drops @Sifra_Kup_Za from the next save's parameter list instead of
            ' sending an empty string.
            bSifraKupZa = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Ime1Nalog() As String
        Get
            Return bIme1Nalog
        End Get
        Set(ByVal Value As String)
            ' This setter trims on write, so passing Nothing throws NullReferenceException here.
            ' Ime1Kup, Adr1Kup, MestoPec, MatBrNalog and MatBrBanka trim the same way.
            bIme1Nalog = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr1Nalog() As String
        Get
            Return bAdr1Nalog
        End Get
        Set(ByVal Value As String)
            bAdr1Nalog = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr2Nalog() As String
        Get
            ' This property trims on read instead. The field keeps the caller's spacing until the
            ' next Smesti, and ParamOpst sends it untrimmed, so the saved text can differ from
            ' what the property shows.
            Return bAdr2Nalog.Trim
        End Get
        Set(ByVal Value As String)
            bAdr2Nalog = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property IBan1Nalog() As String
        Get
            Return bIBan1Nalog.Trim
        End Get
        Set(ByVal Value As String)
            bIBan1Nalog = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property IBan2Nalog() As String
        Get
            Return bIBan2Nalog.Trim
        End Get
        Set(ByVal Value As String)
            bIBan2Nalog = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Ime1Banka() As String
        Get
            ' This uses the same read-side trim as Adr2Nalog. Every Banka, KBanka and IBan
            ' property, together with Adr2Kup, works this way.
            Return bIme1Banka.Trim
        End Get
        Set(ByVal Value As String)
            bIme1Banka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr1Banka() As String
        Get
            Return bAdr1Banka.Trim
        End Get
        Set(ByVal Value As String)
            bAdr1Banka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr2Banka() As String
        Get
            Return bAdr2Banka.Trim
        End Get
        Set(ByVal Value As String)
            bAdr2Banka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property IBan1Banka() As String
        Get
            Return bIBan1Banka.Trim
        End Get
        Set(ByVal Value As String)
            bIBan1Banka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property IBan2Banka() As String
        Get
            Return bIBan2Banka.Trim
        End Get
        Set(ByVal Value As String)
            bIBan2Banka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Ime1Kup() As String
        Get
            Return bIme1Kup
        End Get
        Set(ByVal Value As String)
            bIme1Kup = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr1Kup() As String
        Get
            Return bAdr1Kup
        End Get
        Set(ByVal Value As String)
            bAdr1Kup = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr2Kup() As String
        Get
            Return bAdr2Kup.Trim
        End Get
        Set(ByVal Value As String)
            bAdr2Kup = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property IBan1Kup() As String
        Get
            Return bIBan1Kup.Trim
        End Get
        Set(ByVal Value As String)
            bIBan1Kup = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Ime1KBanka() As String
        Get
            Return bIme1KBanka.Trim
        End Get
        Set(ByVal Value As String)
            bIme1KBanka = Value : ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr1KBanka() As String
        Get
            Return bAdr1KBanka.Trim
        End Get
        Set(ByVal Value As String)
            bAdr1KBanka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adr2KBanka() As String
        Get
            Return bAdr2KBanka.Trim
        End Get
        Set(ByVal Value As String)
            bAdr2KBanka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property IBan1KBanka() As String
        Get
            Return bIBan1KBanka.Trim
        End Get
        Set(ByVal Value As String)
            bIBan1KBanka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property MestoPec() As String
        Get
            Return bMestoPec
        End Get
        Set(ByVal Value As String)
            bMestoPec = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DatumPec() As Date
        Get
            Return bDatumPec
        End Get
        Set(ByVal Value As Date)
            ' This setter is unconditional like Posl_Dat_Ispor, and DrugoReset starts the field at
            ' today's date.
            bDatumPec = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property MatBrNalog() As String
        Get
            Return bMatBrNalog
        End Get
        Set(ByVal Value As String)
            bMatBrNalog = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property MatBrBanka() As String
        Get
            Return bMatBrBanka
        End Get
        Set(ByVal Value As String)
            bMatBrBanka = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property

    Public Shared Function Doznaki_Prik(ByVal wFirma As String, ByVal wBanka As String, ByVal wKup As String) As DataTable
        Dim da As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim dt As New DataTable
        cmd = New SqlClient.SqlCommand
        da = New SqlClient.SqlDataAdapter

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_picklist_doznaki"
                If wFirma <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Firma", wFirma))
                If wBanka <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Banka", wBanka))
                If wKup <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", wKup))
            End With
            da.SelectCommand = cmd
            ' Fill opens a closed connection for the duration of the call and closes it again
            ' afterwards, so the caller does not need to open it first.
            da.Fill(dt)
        Catch tExc As Exception
            ' Failures are shown and swallowed. The table is still returned, either empty or
            ' holding whatever rows had loaded.
            MsgBox(tExc.Message)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' This clears the bSifOsn, bBrDok, bOpisTr and bIznVal slots and leaves every other field as
    ''' it was. It writes the fields directly, so neither ObrabCepnat nor DodeliOdObj runs, and
    ''' nothing bound to the properties is told about the change.
    ''' </summary>
    Public Sub PostaviIznosi_0()
        bSifOsn1 = ""
        bSifOsn2 = ""
        bSifOsn3 = ""
        bSifOsn4 = ""
        bSifOsn5 = ""
        bBrDok1 = ""
        bBrDok2 = ""
        bBrDok3 = ""
        bBrDok4 = ""
        bBrDok5 = ""
        bOpisTr1 = ""
        bOpisTr2 = ""
        bOpisTr3 = ""
        bOpisTr4 = ""
        bOpisTr5 = ""
        bIznVal1 = 0
        bIznVal2 = 0
        bIznVal3 = 0
        bIznVal4 = 0
        bIznVal5 = 0

    End Sub
End Class
