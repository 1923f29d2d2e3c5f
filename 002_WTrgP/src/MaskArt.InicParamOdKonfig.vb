' Reads the Konfig table over the form's shared connection cn and copies the first row's columns
' into the article form's setting fields. The form's other code can then rely on those fields.
' InicParamOdKonfig returns True once every value has been copied. On any exception it closes the
' reader if it was opened, shows the error text and returns False, so the caller can decide
' whether to go on. The file also holds the form's disposal override and its designer layout
' routine.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Threading 'Vo slucaj da treba da se smeni kultura
Imports System.Globalization.CultureInfo 'Vo slucaj da treba da se smeni kultura

Partial Public Class MaskArt
    Inherits WTrgP.MaskOpst
    ''' <summary>
    ''' WithEvents lets methods in any part of this partial class handle these controls' events
    ''' through Handles clauses.
    ''' </summary>
    Private WithEvents txtDolzina As NumTextBox
    Private WithEvents lstKatPriorVidObj As OpstChkListBox
#Region " InicParamOdKonfig"

    ''' <summary>
    ''' Only the first row returned by the query is used; any further rows are ignored. Values are
    ''' read by column name through the TekParam helpers, so the order of columns in the table does
    ''' not matter.
    ''' </summary>
    Private Function InicParamOdKonfig() As Boolean

        Dim myReader As SqlDataReader = Nothing
        Dim myCommand As New SqlCommand()
        ' If ExecuteReader throws, myReader is still Nothing, and this flag keeps the Catch block
        ' from calling Close on it.
        Dim myReaderOpened As Boolean = False

        Try

            With myCommand
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM Konfig"
                myReader = .ExecuteReader()
                myReaderOpened = True
            End With

            With myReader
                ' The Boolean result of Read is not looked at, so every assignment below reads
                ' from whatever row the reader is positioned on.
                .Read()
                bAvtoDel = TekParam.ZemiStrOdReader("sifavtodel", myReader) 'Po default ******  so **** na krajot, a ne prefiks ***** kako kaj maticnite sifri
                bTezTransp = TekParam.ZemiStrOdReader("tez_transp", myReader)
                bDevFraJazik = TekParam.ZemiStrOdReader("devfra_altjazik", myReader)
                ' KojaFirma is taken from TekParam itself, not from the Konfig row, although it is
                ' set in the middle of the reader assignments.
                KojaFirma = TekParam.KojaFirma
                bDaliSodrziEd = TekParam.ZemiStrOdReader("Dali_SodrziEd", myReader)
                bDaliProcAlkoh = TekParam.ZemiStrOdReader("Dali_ProcAlkoh", myReader)
                bSifraVoBar = TekParam.ZemiStrOdReader("Sifra_Vo_Bar", myReader)
                bKrijCKata = TekParam.ZemiStrOdReader("krij_c_kata", myReader)
                bKataCarBr = TekParam.ZemiStrOdReader("kata_carbr", myReader)
                bIzmeniMaticPredupredi = TekParam.ZemiStrOdReader("izmmaticpredupredi", myReader)
                bNabcSifrPrikNeto = TekParam.ZemiStrOdReader("nabcsifrprikneto", myReader)
                bArtPaleti = TekParam.ZemiStrOdReader("art_paleti", myReader)
                bPocOeTend = TekParam.ZemiStrOdReader("poc_oe_tend", myReader)
                bDaliSurov = TekParam.ZemiStrOdReader("art_surov", myReader)
                bDaliDepozAmb = TekParam.ZemiStrOdReader("DepozAmb_Dali", myReader)
                bMultiFaktorDali = TekParam.ZemiStrOdReader("MultiFaktor", myReader)
                bPrevzDekl12 = TekParam.ZemiStrOdReader("prevz_dekl12", myReader)
                bParcVoArt = TekParam.ZemiStrOdReader("ParcVoArt", myReader)
                bTrebaBarKodPakuv = TekParam.ZemiStrOdReader("TrebaBarKodPakuv", myReader)
                ImeArt2TretTab = TekParam.ZemiStrOdReader("Ime2MaskArt", myReader)
                bPrikPDA = TekParam.ZemiStrOdReader("PrikPDA", myReader)
                bSerIliBar = TekParam.ZemiStrOdReader("ser_ili_bar", myReader)
                ' Integer settings go through ZemiIntOdReader, while flags and text settings go
                ' through ZemiStrOdReader, so the helper must match each field's type.
                bDodajVisMaskArt = TekParam.ZemiIntOdReader("DodajVisMaskArt", myReader)
                bDodCeni456 = TekParam.ZemiStrOdReader("DodCeni456", myReader)
                bPrikBrendKol = TekParam.ZemiStrOdReader("PrikBrendKol", myReader)
                bFondSpec = TekParam.ZemiStrOdReader("Fond_Spec", myReader)
                bSerBrDali2 = TekParam.ZemiStrOdReader("SerBrDali2", myReader)
                bEditNabCSifr = TekParam.ZemiStrOdReader("EditNabCSifr", myReader)
                bOptKolPrvEkran = TekParam.ZemiStrOdReader("OptKol_PrvEkran", myReader)
                bSokrijOptKol = TekParam.ZemiStrOdReader("Sokrij_OptKol", myReader)
                OrgNezavisCenKat = TekParam.ZemiStrOdReader("OrgNezavisCenKat", myReader)
                bArtDiviz = TekParam.ZemiStrOdReader("art_diviz", myReader)
                bArtTransp = TekParam.ZemiStrOdReader("art_transp", myReader)
                bArtTez = TekParam.ZemiStrOdReader("art_tez", myReader)
                PodelbiPrvEkran = TekParam.ZemiIntOdReader("podelbi_prv_ekran", myReader)
                bBlokSodrziEd = TekParam.ZemiStrOdReader("Blok_SodrziEd", myReader)
                bCena6Art = TekParam.ZemiStrOdReader("Cena6Art", myReader)
                bEliminirajIskl = TekParam.ZemiStrOdReader("Eliminiraj_Iskl", myReader)
                bPrikGrDiv = TekParam.ZemiStrOdReader("Div_Prik_GrDiv", myReader)
                bLokacDesno = TekParam.ZemiStrOdReader("Lokac_Desno", myReader)
                bDodajVisBarArt = TekParam.ZemiIntOdReader("DodajVisBarArt", myReader)
                VolumArtMask = TekParam.ZemiStrOdReader("Volum_Art_Mask", myReader)
                bAltSifImePrvEkr = TekParam.ZemiStrOdReader("altsifime_prvekr", myReader)
                AvtFormKatPodSifra = TekParam.ZemiStrOdReader("avt_form_katpodsifra", myReader)
                EdMSifri = TekParam.ZemiStrOdReader("edm_sifri", myReader)
                DozvArtUnicode = TekParam.ZemiStrOdReader("dozv_art_unicode", myReader)
                bPrikMkProiz = TekParam.ZemiStrOdReader("prikmkproiz", myReader)
                bPrikPDA_Ime = TekParam.ZemiStrOdReader("prikpda_ime", myReader)
                bAltIme2_Opis = TekParam.ZemiStrOdReader("altime2_opis", myReader)
                bTextilOptim = TekParam.ZemiStrOdReader("textil_optim", myReader)
                bDefRokKontr = TekParam.ZemiStrOdReader("def_rokkontr", myReader)
                bBrivalinPrik = TekParam.ZemiStrOdReader("brivalin_prik", myReader)
                ' From here on most string values are trimmed, so a padded value such as "D  " is
                ' stored as "D". Fields assigned without Trim keep any surrounding spaces, and
                ' code comparing them must allow for that.
                RokTraMes = TekParam.ZemiStrOdReader("roktrames", myReader).Trim
                bPakuv_ArtMask = TekParam.ZemiStrOdReader("pakuv_art_mask", myReader).Trim
                bPrik_SpecRabatMask = TekParam.ZemiStrOdReader("prik_specrabatmask", myReader).Trim
                bKoef_Mask = TekParam.ZemiStrOdReader("koef_mask", myReader).Trim
                bKalo_Mask = TekParam.ZemiStrOdReader("kalo_mask", myReader).Trim
                bDeklArt_Osn = TekParam.ZemiStrOdReader("deklart_osn", myReader).Trim
                bREgNarDo = TekParam.ZemiStrOdReader("regnardo", myReader).Trim
                bOptimMaskArt = TekParam.ZemiStrOdReader("optim_mask_art", myReader).Trim
                bNarPrvPanel = TekParam.ZemiStrOdReader("nar_prv_panel", myReader).Trim
                bAutoMalCena = TekParam.ZemiStrOdReader("auto_malcena", myReader).Trim
                bCarProcKata = TekParam.ZemiStrOdReader("carprockata", myReader).Trim
                bAltSifUniq = TekParam.ZemiStrOdReader("alt_sif_uniq", myReader).Trim
                bAkcizArtMask = TekParam.ZemiStrOdReader("akciz_art_mask", myReader).Trim
                bAltIme12_PrvEkran = TekParam.ZemiStrOdReader("altime12_prvekr", myReader).Trim
                bMatUslKajP1 = TekParam.ZemiStrOdReader("matusl_kaj_p1", myReader).Trim
                ProvDuplaAltSifra = TekParam.ZemiStrOdReader("ProvDuplaAltSifra", myReader).Trim
                NetoGotovVoCena6 = TekParam.ZemiStrOdReader("NetoGotovVoCena6", myReader).Trim
                PrikManager = TekParam.ZemiStrOdReader("Prik_Manager", myReader).Trim
                AltImeSir = TekParam.ZemiIntOdReader("AltImeSir", myReader)
                AltIme2Sir = TekParam.ZemiIntOdReader("AltIme2Sir", myReader)
                ' textil_optim2 is one of the string values in this block stored without Trim.
                bTextilOptim2 = TekParam.ZemiStrOdReader("textil_optim2", myReader)
                bLogist_Skrij = TekParam.ZemiStrOdReader("logist_skrij", myReader).Trim
                bProizv_Skrij = TekParam.ZemiStrOdReader("proizv_skrij", myReader).Trim
                bAmbal_Skrij = TekParam.ZemiStrOdReader("ambal_skrij", myReader).Trim
                bPoteklo_Skrij = TekParam.ZemiStrOdReader("poteklo_skrij", myReader).Trim
                bZgol_Font_Ceni = TekParam.ZemiIntOdReader("zgol_font_ceni", myReader)

                ' The reader is closed here on success and in the Catch block on failure. A
                ' SqlConnection without multiple active result sets allows only one open reader,
                ' so leaving it open would make later commands on cn fail.
                .Close()

            End With

        Catch ex As Exception

            ' Every exception raised while reading, including a failed column lookup in either
            ' helper, ends up here. Any fields assigned before the failure keep their new values.
            If myReaderOpened = True Then
                myReader.Close()
            End If
            ' The user sees only the exception message, with no indication of which column failed.
            MsgBox(ex.Message)
            Return False

        End Try

        Return True

    End Function

#End Region

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        ' disposing is True only when Dispose is called explicitly, so the designer components
        ' container is released only then and not during finalization.
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If

        ' Base-class cleanup runs whether or not disposing is True, and after this class has
        ' released its own components.
        MyBase.Dispose(disposing)

    End Sub


    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub


End Class
