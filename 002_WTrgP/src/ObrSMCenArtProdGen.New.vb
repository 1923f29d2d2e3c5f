' Partial form class built on ObrOpst that declares the inputs for article codes, dates, prices,
' discounts and validity, and creates the article-code lookup fields once their name labels exist.
' When built with a non-empty outside code, it starts a one-shot timer whose tick writes that code
' into txtWArt, focuses it and selects it. The overrides at the end answer base-class queries: an
' empty processing name, no extra options, and cancel and print turned on.
Imports System.Data.SqlClient
Imports System

Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst

    Private WithEvents cmdYOdberiAkcCen As System.Windows.Forms.Button = New System.Windows.Forms.Button
    ''' <summary>
    ''' Left unset here; InitializeComponent creates it as a "KatArt" lookup of width 6 that fills
    ''' txtYImeArt.
    ''' </summary>
    Private WithEvents txtYSifArt As TugaSifra
    Private WithEvents txtVaziOd_DDD As OpstTextBox = New OpstTextBox
    Private WithEvents txtYDatumNabC As OpstTextDatum = New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtYNamalProc As NumTextBox = New NumTextBox
    Private WithEvents txtRabat3_DDD As NumTextBox = New NumTextBox
    Private WithEvents txtYNovaCena As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtRabat2_DDD As NumTextBox = New NumTextBox
    Private WithEvents txtRabat1_DDD As NumTextBox = New NumTextBox
    Private WithEvents txtAktiven_DDD As OpstTextBox = New OpstTextBox
    Private WithEvents txtRedAkc_DDD As OpstTextBox = New OpstTextBox
    Private WithEvents txtId_DDD As OpstTextBox = New OpstTextBox
    ''' <summary>
    ''' Created only when the constructor gets an outside code; otherwise it stays Nothing and never
    ''' ticks.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents txtCenaProd As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtCenID As NumTextBox = New NumTextBox("+0")
    Private WithEvents lstCenDob_DDD As NasLstEd
    Private WithEvents txtCenaProd1 As NumTextBox = New NumTextBox
    Private WithEvents txtCenId1 As NumTextBox = New NumTextBox
    Private WithEvents lstCenDob_NNN As NasLstEd
    Private WithEvents txtCenaEff_NNN As NumTextBox = New NumTextBox
    Private WithEvents txtId_NNN As OpstTextBox = New OpstTextBox
    Private WithEvents txtRedAkc_NNN As OpstTextBox = New OpstTextBox
    Private WithEvents txtAktiven_NNN As OpstTextBox = New OpstTextBox
    Private WithEvents txtVaziDo_NNN As OpstTextBox = New OpstTextBox
    Private WithEvents txtCenaNab_NNN As NumTextBox = New NumTextBox
    Private WithEvents txtRabat1_NNN As NumTextBox = New NumTextBox
    Private WithEvents txtRabat2_NNN As NumTextBox = New NumTextBox
    Private WithEvents txtVaziOd_NNN As OpstTextBox = New OpstTextBox
    Private WithEvents txtRabat3_NNN As NumTextBox = New NumTextBox
    Private WithEvents txtDodaj1_NNN As OpstTextBox = New OpstTextBox
    Private WithEvents txtDodaj2_NNN As OpstTextBox = New OpstTextBox
    Private WithEvents txtDodaj3_NNN As OpstTextBox = New OpstTextBox

    ''' <summary>
    ''' The components container is disposed only on an explicit dispose, not during finalization;
    ''' the base class always runs afterwards.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        ' The code fields are made here, once the name labels they fill exist.
        txtSifArtX = New TugaSifra("KatArt", 6, txtImeArtX, Nothing)
        txtWArt = New TugaSifra("KatArt", 6, lblWImeArt, Nothing)
        txtArt = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
        txtSifra_LayOutX = New TugaSifra("LayOut", 4, lblImeLayOutX, False, Nothing)
        txtSifArtTocenX = New TugaSifra("KatArt", 6, lblImeArtTocenX, Nothing, True)
        txtYSifArt = New TugaSifra("KatArt", 6, txtYImeArt, Nothing)
    End Sub

    ''' <summary>
    ''' AktMoznost goes to the base with an empty first argument, and an empty wSifraOdnadvor skips
    ''' the timer.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal wSifraOdnadvor As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        If wSifraOdnadvor <> "" Then
            bSifraOdnadvor = wSifraOdnadvor
            bTimer = New System.Windows.Forms.Timer
            ' A Forms timer ticks through the message loop, so the code is filled in only after
            ' the constructor has returned, 300 ms later.
            bTimer.Interval = 300
            bTimer.Enabled = True

        End If

    End Sub
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' Disabling the timer first makes it fire only once.
        bTimer.Enabled = False
        Call CistoFokus_Art_W()
    End Sub


    Private Sub CistoFokus_Art_W()
        ' Any exception in these steps is swallowed, so the form stays open without the code.
        Try
            MojTabCel.TabIndex = 0
            txtWArt.Text = bSifraOdnadvor
            txtWArt.Focus()
            ' With the code selected, typing replaces it rather than adding to it.
            txtWArt.SelectAll()

        Catch ex As Exception
        End Try


    End Sub




    Protected Overrides Function ImeObrabotka() As String

        Return ""

    End Function

    Protected Overrides Function ImaDodOpc() As Boolean

        Return False

    End Function


    Protected Overrides Function ImaPonisti() As Boolean

        Return True

    End Function

    Protected Overrides Function ImaPecati() As Boolean

        Return True

    End Function

End Class
