' For each customer whose code falls in the range returned by the stored procedure
' sp_PregledKomint, it creates and saves a new financial document carrying the entered amount and
' date. The results go into the message box, one line per customer. The processing button reaches
' CistoSprovedi, which first loads document type "11". It reads that type's account and journal
' code once, then calls NovFinDok for every returned row. MojTipDok is kept for the life of the
' form, while MojFinDok is replaced on each row.
Option Explicit On 

Imports System.Data
Imports System.Data.SqlClient

Public Class ObrVnesUplatiZaKomint
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)

        NovBezGroup()

        DodPoleOpisMe("p-kom_od", 6, lblSifra_KupOd, txtSifra_KupOd, lblImeKupOd, 30)
        DodPoleOpisMe("p-kom_do", 6, lblSifra_KupDo, txtSifra_KupDo, lblImeKupDo, 30)
        DodPoleMe("m-datdok", 8, lblDatum, txtDatum)
        DodPoleMe("m-iznos", 8, lblIznos, txtIznos)

        NadoluTekMe(0.3)


        ZavrsiNovBezGroup()

    End Sub


    Private MojTipDok As New BazaTipDok, MojFinDok As BazaFinDok
    ''' <summary>
    ''' Every document created by this form gets this organisational unit, whatever the customer.
    ''' </summary>
    Private Const kSifra_Oe As String = "1"
    Protected Overrides Sub DrugoLoad()
        Dim x As New Font(TekProm.fontTekNum, 11)
        x.Dispose()

        TekstPoraki.Height = 150

        Me.Width = Me.Width + 100

        Me.ActiveControl = txtSifra_KupOd
    End Sub
    Protected Overrides Function BojaPozadina() As System.Drawing.Color
        Return Color.FromArgb(214, 214, 231)
    End Function
    Protected Overrides Function BojaNaslov() As System.Drawing.Color
        Return Color.FromArgb(214, 214, 231)
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 490
    End Function

    ''' <summary>
    ''' The processing button runs the whole batch; no confirmation step is taken here.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        CistoSprovedi()
    End Sub

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function

    Protected Overrides Function ImaBrisi() As Boolean
        Return True
    End Function


#End Region


    ''' <summary>
    ''' This one code serves both to load the document type and to number each new document.
    ''' </summary>
    Private wSifra_Dok As String = "11"

    ''' <summary>
    ''' Sifra_OE and Sifra_Dok are set before SledenBroj is called, so the next number is requested
    ''' for this unit and type.
    ''' </summary>
    Private Sub NovFinDok()
        MojFinDok = New BazaFinDok
        MojFinDok.Sifra_OE = kSifra_Oe
        MojFinDok.Sifra_Dok = wSifra_Dok
        MojFinDok.Broj_dok = MojFinDok.SledenBroj()
    End Sub
    Private Sub CistoSprovedi()
        Dim ds As New DataSet
        Dim wFaktura As SostDataObj
        Dim wKonto As String, wSifra_Nal As String

        Dim wAdap As SqlDataAdapter
        Dim wCmd As SqlCommand
        Dim wProcName As String, OstBroj As Integer
        Dim mGr As Greski

        Try

            ' If the document type cannot be loaded, nothing is queried or saved; only the
            ' missing-type line is appended.
            If Not MojTipDok.Podigni(wSifra_Dok, PodigniOpcii.Postoecki, mGr) Then
                TekstPoraki.Text &= resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " " & wSifra_Dok & vbCrLf
                Exit Sub
            End If


            ' The account and journal code are read once and then stamped on every document in the
            ' loop.
            wKonto = BazaTipDok.PrvoKonto(wSifra_Dok)
            wSifra_Nal = ObjVoStr(MojTipDok.Sifra_Nal)

            wCmd = New SqlCommand
            wProcName = "sp_PregledKomint"

            wAdap = New SqlDataAdapter

            With wCmd
                .Connection = cn
                .CommandTimeout = 100
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = wProcName

                ' The range bounds go to the procedure exactly as typed, without trimming; @Podred
                ' is always "S".
                .Parameters.Add(New SqlParameter("@Komint_Od", txtSifra_KupOd.Text))
                .Parameters.Add(New SqlParameter("@Komint_Do", txtSifra_KupDo.Text))
                .Parameters.Add(New SqlParameter("@Podred", "S"))

            End With

            wAdap.SelectCommand = wCmd

            wAdap.Fill(ds)

            OstBroj = -1


            ' This check runs after the customer query has already been filled. An amount of 0 or
            ' less stops the run before any document is created.
            If ObjVoDec(txtIznos.Text) <= 0 Then
                TekstPoraki.Text &= resTek.GetStrRob("trebapoz") & vbCrLf
                Exit Sub

            End If

            ' Each returned row yields one save. For example, three customers give three documents
            ' with the same amount, date and account, each with Broj_Nal 1.
            For OstBroj = 0 To ds.Tables(0).Rows.Count - 1
                Dim cRowSource As DataRow
                cRowSource = ds.Tables(0).Rows(OstBroj)

                NovFinDok()

                ' The state is captured before the fields are set and before saving, so the
                ' message reflects whether the document started as new or as loaded.
                wFaktura = MojFinDok.SostObj
                MojFinDok.Sifra_Kup = ObjVoStr(cRowSource("Sifra_Kup"))
                MojFinDok.Iznos = ObjVoDec(txtIznos.Text)

                MojFinDok.Datum_Dok = txtDatum.Value
                MojFinDok.Sifra_Nal = wSifra_Nal
                MojFinDok.Broj_Nal = 1
                MojFinDok.Kto = wKonto

                cRowSource = Nothing

                ' A failed save is reported and the loop moves on to the next customer. DoEvents
                ' lets the message box repaint during a long run.
                If Not MojFinDok.Zacuvaj(mGr) Then
                    TekstPoraki.Text &= "ne e " & ObjAKcija(wFaktura) & " fakturata." & vbCrLf
                    Application.DoEvents()
                Else
                    TekstPoraki.Text &= ObjAKcija(wFaktura) & " e zadolzzenie." & MojFinDok.Sifra_OE &
                                        "- " & MojFinDok.Sifra_Dok & " " & MojFinDok.Broj_dok & vbCrLf
                End If

            Next

        Catch excepGen As Exception
            ' Any exception ends the remaining loop. Documents saved on earlier rows are not
            ' undone here.
            TekstPoraki.Text &= "POSTAPKATA NE ZAVR[I" & vbCrLf & "Greska " &
                                mGr.Poraka & " -- " & excepGen.Message

        End Try
    End Sub
    ''' <summary>
    ''' Only the two defined states map to a word; any other state gives an empty string.
    ''' </summary>
    Private Function ObjAKcija(ByVal wSostObj As SostDataObj) As String
        If wSostObj = SostDataObj.DefiniranNov Then
            Return "vnesena"
        ElseIf wSostObj = SostDataObj.DefiniranOdBaza Then
            Return "izmeneta"
        Else
            Return ""
        End If
    End Function
    Private Function BojaNovo() As Color
        Return Color.LightGreen
    End Function

    Private Function BojaIzmena() As Color
        Return Color.LightPink
    End Function

End Class
