' Takes an organisational unit, a document type and a document number, and confirms that the
' document exists. It then passes the document to SrvKatSerKlas, first to check its serial numbers
' and then to save them. Validation stops at the first problem with a message box, and the save
' runs only after the check succeeds.
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrVrziKatSerKlas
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

        OpstiPodatociForma("", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.5)

        DodPoleOpisMe("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOrg, 30)
        DodPoleOpisMe("m-SifDok", 3, lblSifra_Dok, txtSifra_Dok, lblImeDok, 30)
        DodPoleMe("m-brdok", 6, lblBrojDok, txtBrojDok)
        NadoluTekMe(0.3)


        ZavrsiNovBezGroup()

    End Sub

#End Region

    Protected Overrides Sub DrugoLoad()
        Dim x As New Font(TekProm.fontTekNum, 11)

        TekstPoraki.Height = 50

        Me.ActiveControl = txtSifra_Oe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' The fields are checked in screen order. Trimming means input made only of spaces counts as
    ''' empty.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        Dim wSifra_OE As String, wSifra_Dok As String, wBroj_Dok As String

        wSifra_OE = txtSifra_Oe.Text.Trim
        wSifra_Dok = txtSifra_Dok.Text.Trim
        wBroj_Dok = txtBrojDok.Text.Trim
        If wSifra_OE = "" Then
            MessageBox.Show("Vnesete Organizaciona edinica")
            Exit Sub
        End If


        If wSifra_Dok = "" Then
            MessageBox.Show("Vnesete {ifra na dokument")
            Exit Sub
        End If
        If wBroj_Dok = "" Then
            MessageBox.Show("Vnesete broj na dokument")
            Exit Sub
        End If

        Dim bDokr As New BazaDokr()
        With bDokr
            .Sifra_oe = wSifra_OE
            .Sifra_dok = wSifra_Dok
            .Broj_dok = wBroj_Dok
            ' Setting the three key fields is expected to leave the object marked as loaded from
            ' the database. Any other state is treated as not found.
            If .SostObj <> SostDataObj.DefiniranOdBaza Then
                MessageBox.Show("Dokumentot ne postoi vo bazata")
                Exit Sub
            End If
        End With

        ' This array starts empty, and the same array is handed first to the check and then to the
        ' save.
        Dim skkData() As BazaKatSerKlas.KatSerKlasStru = {}


        If Not SrvKatSerKlas.ProveriPoSeriskiBroevi(bDokr, skkData, bDokr.Sifra_oe) Then
            Exit Sub
        End If

        ' Either failure exits without the success message; the service calls handle any reporting
        ' themselves.
        If Not SrvKatSerKlas.ZacuvajSeriskiBroevi(bDokr, skkData) Then
            Exit Sub
        End If

        MessageBox.Show("Azurirano")
        Me.ActiveControl = txtSifra_Oe

    End Sub
    ''' <summary>
    ''' After confirmation, focus returns to the first field so the next document can be entered.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Oe
    End Sub
End Class
