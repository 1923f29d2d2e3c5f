' Holds one organisational unit record, keyed by the integer code Sifra_OE, in private fields that
' the overridden BazaOpstObj hooks fill and read. Smesti copies a data reader row into the fields
' and takes a snapshot of GM, MF and CeniSoDanok, while KlucReset and DrugoReset return the key
' and the other fields to defaults. The read/write properties change a field only when the new
' value differs, and then call ObrabCepnat(True). VoRed checks the required fields and uses
' ProvImaDokum to refuse changes to the snapshotted fields once rows in Dokr, AnFinDok or LanveNex
' carry the unit's code. ParamNov and ParamIzm build insert and update commands through the shared
' ParamOpst, while ParamBrisi and ParamPodigni pass the code and a table name to generic delete
' and load procedures.
Imports System.Data.SqlClient
Public Class BazaOrgEd
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised as the last step of DrugoReset and from DodatnoRaise, so a handler runs only after
    ''' the fields already hold their new values.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Overrides Function InternoIme() As String
        Return "OrgEd"
    End Function
    ''' <summary>
    ''' When True, DrugoReset keeps the GM, MF, CeniSoDanok, DanDokMaska, OrgEdVoMark, NabFifo,
    ''' Nabavni, PosCenaPriPren and PreduprNeg values after the first reset. This lets a series of
    ''' new records reuse them.
    ''' </summary>
    Private bOstaviVrednosti As Boolean
    ''' <summary>
    ''' Set by the first DrugoReset and never cleared in this class. The keep-values rule therefore
    ''' applies only from the second reset onward, so the first reset still clears the group.
    ''' </summary>
    Private bEdnasResetiran As Boolean
    ''' <summary>
    ''' Write-only switch for the keep-values behaviour in DrugoReset. It affects only later resets,
    ''' not the current field values.
    ''' </summary>
    Public WriteOnly Property OstaviVrednosti() As Boolean
        Set(ByVal Value As Boolean)
            bOstaviVrednosti = Value
        End Set
    End Property
    'Atributi na bazata
    Private bSifra_OrgEd As Integer
    Private bImeOrgEd As String
    Private bGM As String
    Private bMF As String
    Private bCeniSoDanok As String
    Private bDanDokMaska As String
    Private bSifMark As String
    Private bOrgDaliFin As String
    Private bProcSpecPopust As Decimal
    Private bOrgEdVoMark As String
    Private bNabFifo As String
    Private bNabavni As String
    Private bPosCenaPriPren As String
    Private bPreduprNeg As String
    Private bDaliRokKontr As String
    Private bAltKolicDali As String
    Private bDobavStavrKoga As String
    Private bVleciPlanskaC As String
    Private bDaliZbirenMag As String
    Private bDozvTipdok As String
    Private bZabrTipdok As String
    Private bOePrva As String
    Private bOeVtora As String
    Private bTipMag As String
    Private bTipD_Izlez_Redoven As String
    Private bTipD_Vlez_Redoven As String
    Private bTip_Randeman As String


    Private bOsnUslProd As String
    Private bKolicUslRabat As String
    Private bRabati3 As String
    Private bPrikNabcDet As String
    Private bProdCenaVlez As String

    ''' <summary>
    ''' Snapshot of GM, MF and CeniSoDanok, taken in Smesti right after the row is read. VoRed
    ''' compares the current values against these to detect edits to fields that must stay fixed
    ''' once the unit is in use.
    ''' </summary>
    Private StGM As String
    Private StMF As String
    Private StCeniSoDanok As String
    Private bSifra_Kup As String
    Private bLotoviEvid As String

    Private bOrgEdKons As String
    Private bDenaMaxRabPlak As Integer
    Private bDenaRabPlak As Integer
    Private bNabCenaOdLanvenex As String
    Private bVleciKatProsORG As String

    Private bMestoIsporaka As String
    Private bOrgGrad As String
    ''' <summary>
    ''' These four start as "" at declaration. The read-only properties that expose them therefore
    ''' return "" even before any reset or load.
    ''' </summary>
    Private bDefPatnikOE As String = ""
    Private bLokacijaOE As String = ""
    Private bWHM_1Lok As String = ""
    Private bWHM_DefLok As String = ""
    Private bSifra_Reg As String
    Private bSifra_LayOut As String
    ''' <summary>
    ''' Start and end of the unit's validity period. DrugoReset defaults them to today and to a
    ''' fixed far date, and ParamOpst always sends both, never NULL.
    ''' </summary>
    Private bDatum_Org_Poc As DateTime
    Private bDatum_Org_Kr As DateTime
    Private bStatus_Org As String
    Private bSifra_Org_Man As String
    Private bSifra_Org_Ref As String
    Private bSifra_LokOrg As String
    Private bm2_magacin As String
    Private bm2_prodazen As String
    Private bTelefon As String
    Private bAdresa As String
    Private bPosta As String
    Private bGLN As String
    Private bPon_Od As Integer
    Private bPon_Do As Integer
    Private bVto_Od As Integer
    Private bVto_Do As Integer
    Private bSre_Od As Integer
    Private bSre_Do As Integer
    Private bCet_Od As Integer
    Private bCet_Do As Integer
    Private bPet_Od As Integer
    Private bPet_Do As Integer
    Private bSab_Od As Integer
    Private bSab_Do As Integer
    Private bNed_Od As Integer
    Private bNed_Do As Integer

    ''' <summary>
    ''' Exposed only through a read-only property. It is filled by Smesti and set back to
    ''' Konv.DefDatum by DrugoReset.
    ''' </summary>
    Private bDat_Zatv_PoslPopis As Date
    Private bSifra_Oe_Whm As Integer
    Private bSifra_Div As String


    ''' <summary>
    ''' Clears the key to 0 without touching the other fields. DrugoReset handles those separately.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_OrgEd = 0
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 throws FormatException for non-numeric text, including "", and
    ''' OverflowException for values outside Int32. A Nothing string yields 0.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(Sifra As String)
        bSifra_OrgEd = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(Sifra As Integer)
        bSifra_OrgEd = Sifra
    End Sub

    ''' <summary>
    ''' Sets the non-key fields to the defaults for an empty record, then raises DodeliOdObj. The
    ''' name is always cleared, but one group of fields may be kept, depending on OstaviVrednosti
    ''' and whether a reset already happened.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeOrgEd = ""
        ' Trace: OstaviVrednosti False means every call clears the group. OstaviVrednosti True
        ' means the first call clears it and sets bEdnasResetiran, and later calls skip this
        ' block, so GM, MF and the rest keep their last values.
        If (Not bOstaviVrednosti) OrElse (Not bEdnasResetiran) Then
            bEdnasResetiran = True
            bGM = ""
            bMF = ""
            bCeniSoDanok = ""
            bDanDokMaska = ""
            bOrgEdVoMark = ""
            bNabFifo = ""
            bNabavni = ""
            bPosCenaPriPren = ""
            bPreduprNeg = ""
        End If
        ' The fields from here down are cleared on every call, whatever OstaviVrednosti holds.
        bSifMark = ""
        bOrgDaliFin = ""
        bProcSpecPopust = 0
        bDaliRokKontr = ""
        bAltKolicDali = ""
        bDobavStavrKoga = ""
        bVleciPlanskaC = ""
        ' Defaults to "N" rather than "", so a fresh record sends "N" for @DaliZbirenMag unless
        ' the property is changed.
        bDaliZbirenMag = "N"
        bDozvTipdok = ""
        bZabrTipdok = ""
        bOePrva = ""
        bOeVtora = ""
        bTipMag = ""
        bTipD_Izlez_Redoven = ""
        bTipD_Vlez_Redoven = ""
        bTip_Randeman = ""
        bOsnUslProd = ""
        bKolicUslRabat = ""
        bRabati3 = ""
        bLotoviEvid = ""
        bOrgEdKons = ""
        bPrikNabcDet = ""
        bProdCenaVlez = ""
        bSifra_Kup = ""
        bNabCenaOdLanvenex = ""
        bDenaMaxRabPlak = 0
        bDenaRabPlak = 0
        bVleciKatProsORG = ""
        bMestoIsporaka = ""
        bDefPatnikOE = ""
        bLokacijaOE = ""
        bOrgGrad = ""
        bWHM_1Lok = ""
        bWHM_DefLok = ""
        ' The snapshots are emptied as well. For a record that was never loaded, VoRed then
        ' compares GM, MF and CeniSoDanok against "".
        StGM = ""
        StMF = ""
        StCeniSoDanok = ""
        bSifra_Reg = ""
        bSifra_LayOut = ""
        ' Date.Today is the local date at midnight, so the default start carries no time part.
        bDatum_Org_Poc = Date.Today
        ' NapraviDatumVreme builds the default end date from the day/month/year text and the time
        ' text given here.
        bDatum_Org_Kr = NapraviDatumVreme("31/12/2050", "00:00:00")
        ' A new record starts with status "O" instead of "". Because of that, ParamOpst sends a
        ' value for @Status_Org rather than NULL.
        bStatus_Org = "O"
        bSifra_Org_Man = ""
        bSifra_Org_Ref = ""
        bSifra_LokOrg = ""
        bm2_magacin = ""
        bm2_prodazen = ""
        bTelefon = ""
        bAdresa = ""
        bPosta = ""
        bGLN = ""
        bPon_Od = 0
        bPon_Do = 0
        bVto_Od = 0
        bVto_Do = 0
        bSre_Od = 0
        bSre_Do = 0
        bCet_Od = 0
        bCet_Do = 0
        bPet_Od = 0
        bPet_Do = 0
        bSab_Od = 0
        bSab_Do = 0
        bNed_Od = 0
        bNed_Do = 0
        ' The closing-date field gets Konv.DefDatum, not Date.MinValue, so comparisons elsewhere
        ' should use that same default.
        bDat_Zatv_PoslPopis = Konv.DefDatum
        bSifra_Oe_Whm = 0
        bSifra_Div = ""

        ' Raised after all assignments, so handlers copying values see the fully reset state.
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Hook that only raises DodeliOdObj, giving listeners the same notification they get after a
    ''' reset.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Insert command: sets the stored procedure name and then adds the full parameter set shared
    ''' with updates.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd

            ' Only the procedure name is set here. The CommandType is left as the caller
            ' configured it.
            .CommandText = "SP_ZacuvajOE"

            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Update command: the same parameters as the insert, but a different stored procedure.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd

            .CommandText = "SP_IzmeniOE"

            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Cleared first so a command reused across saves does not end up with duplicate
            ' parameter names.
            .Parameters.Clear()
            ' Sent for both the insert and the update. For a record after KlucReset this is 0.
            .Parameters.Add(New SqlParameter("@Sifra_OE", bSifra_OrgEd))
            .Parameters.Add(New SqlParameter("@ImeOrg", bImeOrgEd))
            .Parameters.Add(New SqlParameter("@GolMal", bGM))
            .Parameters.Add(New SqlParameter("@SMatFin", bMF))
            ' IIf returns Object, so an empty string becomes DBNull.Value and the database
            ' receives NULL instead of "".
            .Parameters.Add(New SqlParameter("@SifMark", IIf(bSifMark = "", DBNull.Value, bSifMark)))
            .Parameters.Add(New SqlParameter("@CeniSoDanok", bCeniSoDanok))
            .Parameters.Add(New SqlParameter("@OrgDaliFin", bOrgDaliFin))
            .Parameters.Add(New SqlParameter("@ProcSpecPopust", bProcSpecPopust))
            .Parameters.Add(New SqlParameter("@DaliZbirenMag", bDaliZbirenMag))
            .Parameters.Add(New SqlParameter("@DozvTipdok", bDozvTipdok))
            .Parameters.Add(New SqlParameter("@ZabrTipDok", bZabrTipdok))
            .Parameters.Add(New SqlParameter("@OePrva", bOePrva))
            .Parameters.Add(New SqlParameter("@OeVtora", bOeVtora))
            .Parameters.Add(New SqlParameter("@NabFifo", bNabFifo))
            .Parameters.Add(New SqlParameter("@PosCena_Pri_Pren", bPosCenaPriPren))
            .Parameters.Add(New SqlParameter("@Predupr_Neg", bPreduprNeg))
            .Parameters.Add(New SqlParameter("@Nabavni", bNabavni))
            .Parameters.Add(New SqlParameter("@DaliRokKontr", bDaliRokKontr))
            .Parameters.Add(New SqlParameter("@DanDokMaska", bDanDokMaska))
            .Parameters.Add(New SqlParameter("@TipMag", bTipMag))
            .Parameters.Add(New SqlParameter("@TipD_Izlez_Redoven", bTipD_Izlez_Redoven))
            .Parameters.Add(New SqlParameter("@TipD_Vlez_Redoven", bTipD_Vlez_Redoven))
            .Parameters.Add(New SqlParameter("@Tip_Randeman", bTip_Randeman))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlParameter("@Vleci_PlanskaC", bVleciPlanskaC))
            .Parameters.Add(New SqlParameter("@MestoIsporaka", IIf(bMestoIsporaka = "", DBNull.Value, bMestoIsporaka)))
            .Parameters.Add(New SqlParameter("@OrgGrad", IIf(bOrgGrad = "", DBNull.Value, bOrgGrad)))
            ' IIf evaluates both arms, so Konv.ObjVoInt runs even when the text is "" and its
            ' result is then discarded. These code fields are held as text but sent as integers.
            .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(bSifra_Reg = "", DBNull.Value, Konv.ObjVoInt(bSifra_Reg))))
            .Parameters.Add(New SqlParameter("@Sifra_LayOut", IIf(bSifra_LayOut = "", DBNull.Value, Konv.ObjVoInt(bSifra_LayOut))))
            .Parameters.Add(New SqlParameter("@Sifra_Org_Man", IIf(bSifra_Org_Man = "", DBNull.Value, Konv.ObjVoInt(bSifra_Org_Man))))
            .Parameters.Add(New SqlParameter("@Sifra_Org_Ref", IIf(bSifra_Org_Ref = "", DBNull.Value, Konv.ObjVoInt(bSifra_Org_Ref))))
            ' The dates are sent without a NULL check. After DrugoReset they hold today and the
            ' fixed far date.
            .Parameters.Add(New SqlParameter("@Datum_Org_Poc", bDatum_Org_Poc))
            .Parameters.Add(New SqlParameter("@Datum_Org_Kr", bDatum_Org_Kr))
            .Parameters.Add(New SqlParameter("@Status_Org", IIf(bStatus_Org = "", DBNull.Value, bStatus_Org)))
            .Parameters.Add(New SqlParameter("@m2_magacin", IIf(bm2_magacin = "", DBNull.Value, Konv.ObjVoInt(bm2_magacin))))
            .Parameters.Add(New SqlParameter("@m2_prodazen", IIf(bm2_prodazen = "", DBNull.Value, Konv.ObjVoInt(bm2_prodazen))))
            .Parameters.Add(New SqlParameter("@Sifra_LokOrg", IIf(bSifra_LokOrg = "", DBNull.Value, Konv.ObjVoInt(bSifra_LokOrg))))
            .Parameters.Add(New SqlParameter("@OrgAdresa", IIf(bAdresa = "", DBNull.Value, bAdresa)))
            .Parameters.Add(New SqlParameter("@OrgPosta", IIf(bPosta = "", DBNull.Value, bPosta)))
            .Parameters.Add(New SqlParameter("@OrgTelefon", IIf(bTelefon = "", DBNull.Value, bTelefon)))
            ' A zero hour is sent as NULL. Example: Pon_Od = 0 sends NULL, Pon_Od = 800 sends 800.
            ' A stored 0 therefore cannot be told apart from an empty value.
            .Parameters.Add(New SqlParameter("@Pon_Od", IIf(bPon_Od = 0, DBNull.Value, bPon_Od)))
            .Parameters.Add(New SqlParameter("@Pon_Do", IIf(bPon_Do = 0, DBNull.Value, bPon_Do)))
            .Parameters.Add(New SqlParameter("@Vto_Od", IIf(bVto_Od = 0, DBNull.Value, bVto_Od)))
            .Parameters.Add(New SqlParameter("@Vto_Do", IIf(bVto_Do = 0, DBNull.Value, bVto_Do)))
            .Parameters.Add(New SqlParameter("@Sre_Od", IIf(bSre_Od = 0, DBNull.Value, bSre_Od)))
            .Parameters.Add(New SqlParameter("@Sre_Do", IIf(bSre_Do = 0, DBNull.Value, bSre_Do)))
            .Parameters.Add(New SqlParameter("@Cet_Od", IIf(bCet_Od = 0, DBNull.Value, bCet_Od)))
            .Parameters.Add(New SqlParameter("@Cet_Do", IIf(bCet_Do = 0, DBNull.Value, bCet_Do)))
            .Parameters.Add(New SqlParameter("@Pet_Od", IIf(bPet_Od = 0, DBNull.Value, bPet_Od)))
            .Parameters.Add(New SqlParameter("@Pet_Do", IIf(bPet_Do = 0, DBNull.Value, bPet_Do)))
            .Parameters.Add(New SqlParameter("@Sab_Od", IIf(bSab_Od = 0, DBNull.Value, bSab_Od)))
            .Parameters.Add(New SqlParameter("@Sab_Do", IIf(bSab_Do = 0, DBNull.Value, bSab_Do)))
            .Parameters.Add(New SqlParameter("@Ned_Od", IIf(bNed_Od = 0, DBNull.Value, bNed_Od)))
            .Parameters.Add(New SqlParameter("@Ned_Do", IIf(bNed_Do = 0, DBNull.Value, bNed_Do)))
            ' GLN is trimmed by its setter, so a value of only spaces becomes "" and is sent as
            ' NULL.
            .Parameters.Add(New SqlParameter("@GLN", IIf(bGLN = "", DBNull.Value, bGLN)))

        End With
    End Sub

    ''' <summary>
    ''' Delete goes through a generic procedure that receives the key and the table name, not
    ''' through a unit-specific procedure.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_OrgEd))
            .Parameters.Add(New SqlParameter("@Tabela", "ORGED"))
        End With
    End Sub
    ''' <summary>
    ''' Returns True when the record may be saved. On failure it puts a user message into
    ''' NasaGreska.Poraka. The checks run in order: state, required fields, then fields that are
    ''' locked by existing documents.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
           ByVal cnTek As SqlConnection) As Boolean

        Dim Greshka As Boolean = False
        Dim ImeNedostJakJakJaka As String
        ' Localised fragments, which are joined with the missing field's label into one message.
        Dim m_nevneseno As String = resTek.GetStrRob("nevneseno")
        Dim m_pole As String = resTek.GetStrRob("pole")
        ImeNedostJakJakJaka = ""

        ' An undefined object fails at once with a fixed message, before any field is looked at.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the first missing field is reported. Example: an empty name and an empty GM give a
        ' message naming only the name, and GM is flagged on the next attempt.
        If bImeOrgEd = "" Then
            ImeNedostJakJakJaka = resTek.GetStrRob("m-ImeOE")
            Greshka = True
        ElseIf bGM = "" Then
            ImeNedostJakJakJaka = resTek.GetStrRob("m-GM")
            Greshka = True
        ElseIf bMF = "" Then
            ImeNedostJakJakJaka = resTek.GetStrRob("m-MF")
            Greshka = True
        ElseIf bCeniSoDanok = "" Then
            ImeNedostJakJakJaka = resTek.GetStrRob("m-sodanok")
            Greshka = True
        ElseIf bOrgDaliFin = "" Then
            ImeNedostJakJakJaka = resTek.GetStrRob("m-DFin")
            Greshka = True
        End If

        ' Either signal alone stops the save. The message is the "not entered" text, then the
        ' "field" text, then the label.
        If (ImeNedostJakJakJaka <> "") OrElse (Greshka = True) Then
            NasaGreska.Poraka = (m_nevneseno) & (m_pole) & (ImeNedostJakJakJaka)
            Return False
        End If


        ' The key is passed as text. For a new record it is "0" from KlucReset, and the snapshots
        ' are "" from DrugoReset.
        If ProvImaDokum(bSifra_OrgEd.ToString) Then
            ' Example: a unit already used in Dokr, loaded with MF snapshot A and edited to B, is
            ' refused with the "nemozeizm" text. Because ProvImaDokum returns True on error, a
            ' failed lookup also blocks the save whenever one of the three fields differs.
            If Not (StGM = bGM) Or Not (StMF = bMF) Or Not (StCeniSoDanok = bCeniSoDanok) Then
                NasaGreska.Poraka = (resTek.GetStrRob("nemozeizm"))
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns True if at least one row in Dokr, AnFinDok or LanveNex carries this unit code. The
    ''' tables are checked in that order, and the search stops at the first hit. Any error shows a
    ''' message box and makes the result True.
    ''' </summary>
    Public Shared Function ProvImaDokum(ByVal pSifra As String) As Boolean
        ' SqlRead is assigned only after ExecuteReader succeeds. CnZafatena therefore guards the
        ' Close in the catch block.
        Dim SqlRead As SqlDataReader
        Dim ProvCn As Boolean

        Dim SqlCmd As New SqlCommand
        Dim CnZafatena As Boolean

        ProvImaDokum = False
        ProvCn = False

        Try

            With SqlCmd
                ' Uses the shared connection cn without opening or closing it. It must already be
                ' open when this is called, or ExecuteReader throws.
                .Connection = cn
                .CommandText = "SELECT top 1 DokrID FROM Dokr WHERE Sifra_OE = @Sifra_OE"
                .CommandType = CommandType.Text
                ' Added once and not cleared, so the later AnFinDok and LanveNex queries reuse
                ' this same @Sifra_OE parameter.
                .Parameters.Add(New SqlParameter("@Sifra_OE", pSifra))
                SqlRead = .ExecuteReader
                ' Marks a reader as open, so the catch block closes it only if an exception hits
                ' between ExecuteReader and Close.
                CnZafatena = True
                If SqlRead.Read Then
                    ProvCn = True
                End If
                ' Closed before the next ExecuteReader, because the connection allows one open
                ' reader at a time unless multiple active result sets are enabled.
                SqlRead.Close()
                CnZafatena = False
            End With

            ' The second table is queried only when the first had no row, which saves a round trip
            ' once a hit is found.
            If Not ProvCn Then

                With SqlCmd
                    .Connection = cn
                    .CommandText = "SELECT top 1 ANID FROM AnFinDok WHERE Sifra_OE = @Sifra_OE"
                    .CommandType = CommandType.Text
                    SqlRead = .ExecuteReader
                    CnZafatena = True
                    If SqlRead.Read Then
                        ProvCn = True
                    End If
                    SqlRead.Close()
                    CnZafatena = False
                End With
            End If


            If Not ProvCn Then

                With SqlCmd
                    .Connection = cn
                    .CommandText = "SELECT top 1 Sifra_Art FROM LanveNex WHERE Sifra_OE = @Sifra_OE"
                    .CommandType = CommandType.Text
                    SqlRead = .ExecuteReader
                    CnZafatena = True
                    If SqlRead.Read Then
                        ProvCn = True
                    End If
                    SqlRead.Close()
                    CnZafatena = False
                End With
            End If

            ' The result is set only at the end of the try block, so any exception leaves the True
            ' from the catch instead.
            ProvImaDokum = ProvCn

        Catch ex As Exception
            ' Closes a reader left open by the failure, so the shared connection can run later
            ' commands.
            If CnZafatena Then SqlRead.Close()
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            ProvImaDokum = True
        End Try

    End Function

    ''' <summary>
    ''' Copies one reader row into the fields. The key is overwritten only when DaliSifra is True,
    ''' so a caller can load the data while keeping the current key.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        With sqlRead
            Try
                ' With DaliSifra False, bSifra_OrgEd keeps whatever value it had before the call.
                If DaliSifra Then
                    bSifra_OrgEd = Convert.ToInt32(.Item("Sifra_OE"))
                End If
                ' Convert.ToString turns DBNull into "", so these four required fields load as ""
                ' rather than failing when the column is NULL.
                bImeOrgEd = Convert.ToString(.Item("ImeOrg")).Trim
                bGM = Convert.ToString(.Item("GolMal")).Trim
                bMF = Convert.ToString(.Item("SMatFin")).Trim
                bCeniSoDanok = Convert.ToString(.Item("CeniSoDanok")).Trim
                ' A NULL mark code becomes "", which ParamOpst turns back into NULL on save.
                If .Item("Sifra_Mark") Is System.DBNull.Value Then
                    bSifMark = ""
                Else
                    bSifMark = Convert.ToString(.Item("Sifra_Mark"))
                End If
                If Not .Item("OrgDaliFin") Is System.DBNull.Value Then
                    bOrgDaliFin = Convert.ToString(.Item("OrgDaliFin"))
                Else
                    bOrgDaliFin = ""
                End If
                ' A NULL discount becomes 0, so the field and its property never hold Nothing.
                If Not .Item("ProcSpecPopust") Is System.DBNull.Value Then
                    bProcSpecPopust = Convert.ToDecimal(.Item("ProcSpecPopust"))
                Else
                    bProcSpecPopust = 0
                End If
                bOrgEdVoMark = ObjVoStr(.Item("OrgEdVoMark"))

                bDaliZbirenMag = ObjVoStr(.Item("DaliZbirenMag"))

                bDozvTipdok = ObjVoStr(.Item("DozvTipdok"))

                bZabrTipdok = ObjVoStr(.Item("ZabrTipdok"))

                bOePrva = ObjVoStr(.Item("OePrva"))

                bOeVtora = ObjVoStr(.Item("OeVtora"))

                bNabFifo = ObjVoStr(.Item("NabFifo"))

                bPosCenaPriPren = ObjVoStr(.Item("PosCena_Pri_Pren"))
                bPreduprNeg = ObjVoStr(.Item("Predupr_Neg"))
                bNabavni = ObjVoStr(.Item("Nabavni"))
                bDaliRokKontr = ObjVoStr(.Item("DaliRokKontr"))
                ' A blank mask falls back to the CeniSoDanok value read above. Example: mask ""
                ' and CeniSoDanok X give a mask of X. This line must therefore stay after
                ' CeniSoDanok is loaded.
                bDanDokMaska = ObjVoStr(.Item("DanDokMaska")).Trim
                If bDanDokMaska = "" Then
                    bDanDokMaska = bCeniSoDanok
                End If
                bPrikNabcDet = ObjVoStr(.Item("PrikNabcDet"))
                bTipMag = ObjVoStr(.Item("TipMag"))
                bTipD_Izlez_Redoven = ObjVoStr(.Item("TipD_Izlez_Redoven"))
                bTipD_Vlez_Redoven = ObjVoStr(.Item("TipD_Vlez_Redoven"))
                bTip_Randeman = ObjVoStr(.Item("Tip_Randeman"))

                ' The snapshot is taken after the three fields are loaded and before any property
                ' set, so it reflects the stored row. VoRed compares against it.
                StGM = bGM
                StMF = bMF
                StCeniSoDanok = bCeniSoDanok

                bOsnUslProd = ObjVoStr(.Item("OsnUslProd"))
                bKolicUslRabat = ObjVoStr(.Item("KolicUslRabat"))
                bRabati3 = ObjVoStr(.Item("Rabati3"))
                bAltKolicDali = ObjVoStr(.Item("Alt_Kolic_Dali"))
                bDobavStavrKoga = ObjVoStr(.Item("Dobav_Stavr"))

                bVleciPlanskaC = ObjVoStr(.Item("Vleci_PlanskaC"))
                bProdCenaVlez = ObjVoStr(.Item("prod_cena_vlez"))

                bLotoviEvid = ObjVoStr(.Item("LotoviIma"))

                bOrgEdKons = ObjVoStr(.Item("OrgEdKons"))

                bNabCenaOdLanvenex = ObjVoStr(.Item("NabCenaOdLanvenex"))

                bSifra_Reg = ObjVoStr(.Item("Sifra_Reg"))
                bSifra_LayOut = ObjVoStr(.Item("Sifra_LayOut"))
                bDatum_Org_Poc = ObjVoDate(.Item("Datum_Org_Poc"))
                bDatum_Org_Kr = ObjVoDate(.Item("Datum_Org_Kr"))
                bStatus_Org = ObjVoStr(.Item("Status_Org"))
                bSifra_Org_Man = ObjVoStr(.Item("Sifra_Org_Man"))
                bSifra_Org_Ref = ObjVoStr(.Item("Sifra_Org_Ref"))
                bSifra_LokOrg = ObjVoStr(.Item("Sifra_LokOrg"))
                bm2_magacin = ObjVoStr(.Item("m2_magacin"))
                bm2_prodazen = ObjVoStr(.Item("m2_prodazen"))
                ' Columns read inside these inner Try blocks are optional. If one is absent, the
                ' reader throws, the field keeps its previous value, and loading goes on.
                Try
                    bDenaMaxRabPlak = ObjVoInt(.Item("DenaMaxRabPlak"))
                    bDenaRabPlak = ObjVoInt(.Item("DenaRabPlak"))
                Catch ex As Exception

                End Try
                ' Read from the Vleci_Kat_Pros column, although the field and property names
                ' differ from the column name.
                Try
                    bVleciKatProsORG = ObjVoStr(.Item("Vleci_Kat_Pros"))
                Catch ex As Exception

                End Try
                Try
                    bSifra_Kup = ObjVoStr(.Item("Sifra_Kup"))
                Catch
                End Try


                Try
                    bMestoIsporaka = ObjVoStr(.Item("MestoIsporaka"))
                Catch
                End Try
                ' Both columns share one Try, so if Def_Patnik is absent, Lokacija is skipped as
                ' well and keeps its old value.
                Try
                    bDefPatnikOE = ObjVoStr(.Item("Def_Patnik"))
                    bLokacijaOE = ObjVoStr(.Item("Lokacija"))
                Catch
                End Try

                ' Not guarded by its own Try. A missing column here jumps to the outer catch, and
                ' every field after this line keeps its previous value.
                bOrgGrad = ObjVoStr(.Item("OrgGrad"))

                bWHM_1Lok = ObjVoStr(.Item("WHM_1Lok"))
                bWHM_DefLok = ObjVoStr(.Item("WHM_DefLok"))

                bAdresa = ObjVoStr(.Item("OrgAdresa"))
                bPosta = ObjVoStr(.Item("OrgPosta"))
                bTelefon = ObjVoStr(.Item("OrgTelefon"))
                bPon_Od = ObjVoInt(.Item("pon_od"))
                bPon_Do = ObjVoInt(.Item("pon_do"))
                bVto_Od = ObjVoInt(.Item("vto_od"))
                bVto_Do = ObjVoInt(.Item("vto_do"))
                bSre_Od = ObjVoInt(.Item("sre_od"))
                bSre_Do = ObjVoInt(.Item("sre_do"))
                bCet_Od = ObjVoInt(.Item("cet_od"))
                bCet_Do = ObjVoInt(.Item("cet_do"))
                bPet_Od = ObjVoInt(.Item("pet_od"))
                bPet_Do = ObjVoInt(.Item("pet_do"))
                bSab_Od = ObjVoInt(.Item("sab_od"))
                bSab_Do = ObjVoInt(.Item("sab_do"))
                bNed_Od = ObjVoInt(.Item("ned_od"))
                bNed_Do = ObjVoInt(.Item("ned_do"))

                bGLN = ObjVoStr(.Item("GLN"))

                ' Read through ZemiStrOdReader by name and then converted with ObjVoDate, unlike
                ' the direct .Item reads around it.
                bDat_Zatv_PoslPopis = ObjVoDate(ZemiStrOdReader("Dat_Zatv_PoslPopis", sqlRead))
                bSifra_Oe_Whm = ObjVoInt(.Item("Sifra_Oe_Whm"))

                ' Unlike the other optional columns, a failure here resets Sifra_Div to "" instead
                ' of keeping the old value.
                Try
                    bSifra_Div = ObjVoStr(.Item("Sifra_Div"))
                Catch ex2 As Exception
                    bSifra_Div = ""
                End Try

            Catch ex As Exception
                ' Shows the error and returns normally. The caller is not told that the load
                ' stopped part way, and later fields keep their earlier values.
                MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            End Try
        End With
    End Sub


    ''' <summary>
    ''' Load command: a generic procedure that receives the integer key and the table name.
    ''' Parameters are cleared first so the command can be reused.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_OE As Integer)
        With MojCmd


            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_OE))
            .Parameters.Add(New SqlParameter("@Tabela", "Orged"))

        End With
    End Sub


    ''' <summary>
    ''' Same command as the Integer overload, for a key held as text.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_OE As String)
        With MojCmd


            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' A code passed as text must fit Int32, otherwise
            ' Convert.ToInt32 throws before the query runs.
            .Parameters.Add(New SqlParameter("@Sifra", Convert.ToInt32(pSifra_OE)))
            .Parameters.Add(New SqlParameter("@Tabela", "Orged"))



        End With
    End Sub

    ''' <summary>
    ''' Read-only. The key changes only through KlucReset, SmestiKluc or Smesti with DaliSifra True.
    ''' </summary>
    Public ReadOnly Property Sifra_OE() As Integer
        Get
            Return bSifra_OrgEd
        End Get
    End Property


    ''' <summary>
    ''' Name of the unit, required by VoRed. The setter trims, so "  Shop  " is stored as "Shop".
    ''' </summary>
    Public Property ImeOE() As String
        Get
            Return bImeOrgEd
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            ' The comparison uses the trimmed value. Setting a name that differs only by
            ' surrounding spaces changes nothing and does not call ObrabCepnat.
            If VrednostTrim <> bImeOrgEd Then
                bImeOrgEd = VrednostTrim
                ' Called with True only when the stored value actually changes, so a repeated set
                ' of the same value leaves the change handling untouched.
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Required by VoRed and locked once ProvImaDokum finds a document, since it is compared with
    ''' the StGM snapshot.
    ''' </summary>
    Public Property GM() As String
        Get
            Return bGM
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bGM Then
                bGM = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required by VoRed and locked like GM, through the StMF snapshot.
    ''' </summary>
    Public Property MF() As String
        Get
            Return bMF
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bMF Then
                bMF = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Required by VoRed, locked through StCeniSoDanok, and used by Smesti as the fallback for a
    ''' blank DanDokMaska.
    ''' </summary>
    Public Property CeniSoDanok() As String
        Get
            Return bCeniSoDanok
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bCeniSoDanok Then
                bCeniSoDanok = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed like the name. Smesti may fill it from CeniSoDanok when the stored value is blank.
    ''' </summary>
    Public Property DanDokMaska() As String
        Get
            Return bDanDokMaska
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bDanDokMaska Then
                bDanDokMaska = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not trimmed, unlike the name. Only an exact "" is sent as NULL, so a value of spaces is sent
    ''' as is.
    ''' </summary>
    Public Property SifMark() As String
        Get
            Return bSifMark
        End Get
        Set(ByVal Value As String)
            If Value <> bSifMark Then
                bSifMark = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Decimal comparison, so 5 and 5.00 count as equal and setting one over the other does not
    ''' call ObrabCepnat.
    ''' </summary>
    Public Property ProcSpecPopust() As Decimal
        Get
            Return bProcSpecPopust
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bProcSpecPopust Then
                bProcSpecPopust = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Required by VoRed, where an empty value gives the m-DFin message. Not trimmed, so spaces
    ''' pass that check.
    ''' </summary>
    Public Property OrgDaliFin() As String
        Get
            Return bOrgDaliFin
        End Get
        Set(ByVal Value As String)
            If Value <> bOrgDaliFin Then
                bOrgDaliFin = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' DrugoReset gives this "N", not "". A reset record therefore differs from one whose value was
    ''' cleared by hand.
    ''' </summary>
    Public Property DaliZbirenMag() As String
        Get
            Return bDaliZbirenMag
        End Get
        Set(ByVal Value As String)
            If Value <> bDaliZbirenMag Then
                bDaliZbirenMag = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property OePrva() As String
        Get
            Return bOePrva
        End Get
        Set(ByVal Value As String)
            If Value <> bOePrva Then
                bOePrva = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property OeVtora() As String
        Get
            Return bOeVtora
        End Get
        Set(ByVal Value As String)
            If Value <> bOeVtora Then
                bOeVtora = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' DozvTipdok and ZabrTipdok are both sent to the save procedures as plain strings, with no
    ''' NULL mapping for "".
    ''' </summary>
    Public Property DozvTipdok() As String
        Get
            Return bDozvTipdok
        End Get
        Set(ByVal Value As String)
            If Value <> bDozvTipdok Then
                bDozvTipdok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ZabrTipdok() As String
        Get
            Return bZabrTipdok
        End Get
        Set(ByVal Value As String)
            If Value <> bZabrTipdok Then
                bZabrTipdok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NabFifo() As String
        Get
            Return bNabFifo
        End Get
        Set(ByVal Value As String)
            If Value <> bNabFifo Then
                bNabFifo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Nabavni() As String
        Get
            Return bNabavni
        End Get
        Set(ByVal Value As String)
            If Value <> bNabavni Then
                bNabavni = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PosCenaPriPren() As String
        Get
            Return bPosCenaPriPren
        End Get
        Set(ByVal Value As String)
            If Value <> bPosCenaPriPren Then
                bPosCenaPriPren = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PreduprNeg() As String
        Get
            Return bPreduprNeg
        End Get
        Set(ByVal Value As String)
            If Value <> bPreduprNeg Then
                bPreduprNeg = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliRokKontr() As String
        Get
            Return bDaliRokKontr
        End Get
        Set(ByVal Value As String)
            If Value <> bDaliRokKontr Then
                bDaliRokKontr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property PrikNabcDet() As String
        Get
            Return bPrikNabcDet
        End Get
        Set(ByVal Value As String)
            If Value <> bPrikNabcDet Then
                bPrikNabcDet = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TipMag() As String
        Get
            Return bTipMag
        End Get
        Set(ByVal Value As String)
            If Value <> bTipMag Then
                bTipMag = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property TipD_Izlez_Redoven() As String
        Get
            Return bTipD_Izlez_Redoven
        End Get
        Set(ByVal Value As String)
            If Value <> bTipD_Izlez_Redoven Then
                bTipD_Izlez_Redoven = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TipD_Vlez_Redoven() As String
        Get
            Return bTipD_Vlez_Redoven
        End Get
        Set(ByVal Value As String)
            If Value <> bTipD_Vlez_Redoven Then
                bTipD_Vlez_Redoven = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Tip_Randeman() As String
        Get
            Return bTip_Randeman
        End Get
        Set(ByVal Value As String)
            If Value <> bTip_Randeman Then
                bTip_Randeman = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ProdCenaVlez() As String
        Get
            Return bProdCenaVlez
        End Get
        Set(ByVal Value As String)
            If Value <> bProdCenaVlez Then
                bProdCenaVlez = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on set. A blank result is saved as NULL, and Smesti loads it inside its own Try, so
    ''' a missing column leaves it unchanged.
    ''' </summary>
    Public Property MestoIsporaka() As String
        Get
            Return bMestoIsporaka
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bMestoIsporaka Then
                bMestoIsporaka = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on set. A blank city is saved as NULL.
    ''' </summary>
    Public Property OrgGrad() As String
        Get
            Return bOrgGrad
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bOrgGrad Then
                bOrgGrad = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only. Filled only by Smesti from the Lokacija column and cleared by DrugoReset.
    ''' </summary>
    Public ReadOnly Property Lokacija() As String
        Get
            Return bLokacijaOE
        End Get
    End Property


    ''' <summary>
    ''' Read-only. Filled only by Smesti and not sent by ParamOpst.
    ''' </summary>
    Public ReadOnly Property WHM_1Lok() As String
        Get
            Return bWHM_1Lok
        End Get
    End Property

    Public ReadOnly Property WHM_DefLok() As String
        Get
            Return bWHM_DefLok
        End Get
    End Property

    Public ReadOnly Property Def_Patnik() As String
        Get
            Return bDefPatnikOE
        End Get
    End Property

    ''' <summary>
    ''' Read-only. Filled by Smesti and cleared only when DrugoReset clears its group.
    ''' </summary>
    Public ReadOnly Property OrgEdVoMark() As String
        Get
            Return bOrgEdVoMark
        End Get
    End Property

    Public ReadOnly Property OsnUslProd() As String
        Get
            Return bOsnUslProd
        End Get
    End Property

    Public ReadOnly Property KolicUslRabat() As String
        Get
            Return bKolicUslRabat
        End Get
    End Property

    Public ReadOnly Property Rabati3() As String
        Get
            Return bRabati3
        End Get
    End Property

    Public ReadOnly Property LotoviEvid() As String
        Get
            Return bLotoviEvid
        End Get
    End Property


    ''' <summary>
    ''' Plain setter with no trimming. Loaded from the Alt_Kolic_Dali column.
    ''' </summary>
    Public Property AltKolicDali() As String
        Get
            Return bAltKolicDali
        End Get
        Set(ByVal Value As String)
            If Value <> bAltKolicDali Then
                bAltKolicDali = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property DobavStavrKoga() As String
        Get
            Return bDobavStavrKoga
        End Get
        Set(ByVal Value As String)
            If Value <> bDobavStavrKoga Then
                bDobavStavrKoga = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property VleciPlanskaC() As String
        Get
            Return bVleciPlanskaC
        End Get
        Set(ByVal Value As String)
            If Value <> bVleciPlanskaC Then
                bVleciPlanskaC = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Text code. "" is saved as NULL. Smesti loads it inside its own Try.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property OrgEdKons() As String
        Get
            Return bOrgEdKons
        End Get
        Set(ByVal Value As String)
            If Value <> bOrgEdKons Then
                bOrgEdKons = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property NabCenaOdLanvenex() As String
        Get
            Return bNabCenaOdLanvenex
        End Get
        Set(ByVal Value As String)
            If Value <> bNabCenaOdLanvenex Then
                bNabCenaOdLanvenex = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' The two day counts are loaded together in one Try, so a missing DenaMaxRabPlak column also
    ''' leaves DenaRabPlak at its old value.
    ''' </summary>
    Public Property DenaMaxRabPlak() As Integer
        Get
            Return bDenaMaxRabPlak
        End Get
        Set(ByVal Value As Integer)
            If Value <> bDenaMaxRabPlak Then
                bDenaMaxRabPlak = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property DenaRabPlak() As Integer
        Get
            Return bDenaRabPlak
        End Get
        Set(ByVal Value As Integer)
            If Value <> bDenaRabPlak Then
                bDenaRabPlak = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VleciKatPros() As String
        Get
            Return bVleciKatProsORG
        End Get
        Set(ByVal Value As String)
            If bVleciKatProsORG <> Value Then
                bVleciKatProsORG = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' An integer code held as text. ParamOpst converts it with Konv.ObjVoInt and sends "" as NULL.
    ''' </summary>
    Public Property Sifra_Reg() As String
        Get
            Return bSifra_Reg
        End Get
        Set(ByVal Value As String)
            If bSifra_Reg <> Value Then
                bSifra_Reg = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' A numeric area held as text. "" is saved as NULL, and anything else goes through
    ''' Konv.ObjVoInt.
    ''' </summary>
    Public Property m2_magacin() As String
        Get
            Return bm2_magacin
        End Get
        Set(ByVal Value As String)
            If Value <> bm2_magacin Then
                bm2_magacin = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property m2_prodazen() As String
        Get
            Return bm2_prodazen
        End Get
        Set(ByVal Value As String)
            If Value <> bm2_prodazen Then
                bm2_prodazen = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' DateTime comparison includes the time, so the same day with a different time counts as a
    ''' change.
    ''' </summary>
    Public Property Datum_Org_Poc() As DateTime
        Get
            Return bDatum_Org_Poc
        End Get
        Set(ByVal Value As DateTime)


            If Value <> bDatum_Org_Poc Then
                bDatum_Org_Poc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Datum_Org_Kr() As DateTime
        Get
            Return bDatum_Org_Kr
        End Get
        Set(ByVal Value As DateTime)
            If Value <> bDatum_Org_Kr Then
                bDatum_Org_Kr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' "" is saved as NULL, while DrugoReset sets "O", so a reset record never sends NULL here
    ''' unless it is cleared.
    ''' </summary>
    Public Property Status_org() As String
        Get
            Return bStatus_Org
        End Get
        Set(ByVal Value As String)
            If Value <> bStatus_Org Then
                bStatus_Org = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Org_Man() As String
        Get
            Return bSifra_Org_Man
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Org_Man Then
                bSifra_Org_Man = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Org_Ref() As String
        Get
            Return bSifra_Org_Ref
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Org_Ref Then
                bSifra_Org_Ref = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Integer code held as text, converted in ParamOpst like the other code fields.
    ''' </summary>
    Public Property Sifra_Layout() As String
        Get
            Return bSifra_LayOut
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_LayOut Then
                bSifra_LayOut = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_LokOrg() As String
        Get
            Return bSifra_LokOrg
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_LokOrg Then
                bSifra_LokOrg = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Address, post and phone are trimmed on set and saved as NULL when blank.
    ''' </summary>
    Public Property Adresa() As String
        Get
            Return bAdresa
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bAdresa Then
                bAdresa = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Posta() As String
        Get
            Return bPosta
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bPosta Then
                bPosta = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Telefon() As String
        Get
            Return bTelefon
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bTelefon Then
                bTelefon = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Opening and closing hours per weekday, as integers. A value of 0 is saved as NULL, so 0
    ''' means "not set" for all fourteen hour fields.
    ''' </summary>
    Public Property Pon_Od() As Integer
        Get
            Return bPon_Od
        End Get
        Set(ByVal Value As Integer)
            ' The local copy does not change the value. The logic matches the plain setters.
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bPon_Od Then
                bPon_Od = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Pon_Do() As Integer
        Get
            Return bPon_Do
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bPon_Do Then
                bPon_Do = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Vto_Od() As Integer
        Get
            Return bVto_Od
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bVto_Od Then
                bVto_Od = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Vto_Do() As Integer
        Get
            Return bVto_Do
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bVto_Do Then
                bVto_Do = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sre_Od() As Integer
        Get
            Return bSre_Od
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bSre_Od Then
                bSre_Od = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sre_Do() As Integer
        Get
            Return bSre_Do
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bSre_Do Then
                bSre_Do = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Cet_Od() As Integer
        Get
            Return bCet_Od
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bCet_Od Then
                bCet_Od = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Cet_Do() As Integer
        Get
            Return bCet_Do
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bCet_Do Then
                bCet_Do = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Pet_Od() As Integer
        Get
            Return bPet_Od
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bPet_Od Then
                bPet_Od = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Pet_Do() As Integer
        Get
            Return bPet_Do
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bPet_Do Then
                bPet_Do = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sab_Od() As Integer
        Get
            Return bSab_Od
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bSab_Od Then
                bSab_Od = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sab_Do() As Integer
        Get
            Return bSab_Do
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bSab_Do Then
                bSab_Do = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Ned_Od() As Integer
        Get
            Return bNed_Od
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bNed_Od Then
                bNed_Od = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Ned_Do() As Integer
        Get
            Return bNed_Do
        End Get
        Set(ByVal Value As Integer)
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bNed_Do Then
                bNed_Do = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on set, so pasted spaces do not count as a change. A blank value is saved as NULL.
    ''' </summary>
    Public Property GLN() As String
        Get
            Return bGLN
        End Get
        Set(ByVal Value As String)
            Dim VrednostTrim As String
            VrednostTrim = Trim(Value)
            If VrednostTrim <> bGLN Then
                bGLN = VrednostTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Read-only. Set by Smesti and reset to Konv.DefDatum.
    ''' </summary>
    Public ReadOnly Property Dat_Zatv_PoslPopis() As Date
        Get
            Return bDat_Zatv_PoslPopis
        End Get
    End Property


    ''' <summary>
    ''' Read-only. Loaded by Smesti without a guard, and reset to 0.
    ''' </summary>
    Public ReadOnly Property Sifra_Oe_Whm() As Integer
        Get
            Return bSifra_Oe_Whm
        End Get
    End Property


    ''' <summary>
    ''' Read-only. Set to "" both on reset and when its column cannot be read.
    ''' </summary>
    Public ReadOnly Property Sifra_Div() As String
        Get
            Return bSifra_Div
        End Get
    End Property
    ''' <summary>
    ''' Returns the name of the unit with the given code, using a fresh object so the caller's own
    ''' objects are not touched.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifOe As String) As String

        Dim NasaGreska As Greski
        ' A new instance per call, so the lookup costs a full load each time.
        Dim tOE As New BazaOrgEd
        ' When the load reports failure, the result is "". A unit whose stored name is blank also
        ' returns "", so "" alone does not prove that the unit is missing.
        If tOE.Podigni(wSifOe, PodigniOpcii.Postoecki, NasaGreska) Then
            ImeDaj = tOE.ImeOE
        Else
            ImeDaj = ""
        End If
    End Function
End Class
