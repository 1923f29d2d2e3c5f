' Asks for a control number, a date, or both, depending on TekParam.RokKontr. It can first open a
' frmSelekt list so the user picks from rows returned by a stored procedure. The constructor only
' stores its arguments. NacrtajEkran lays out the fields for bPodTip and calls PrikSostojbi when
' bVlIzl is "I", RokKontrVlez is "D" or bOpcZnak is negative; the values chosen there fill the
' boxes. DrugoLoad then sets the number's length limit and the starting focus from the text those
' steps left.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class NorrelorKontrBroj

    Public ImaRezultatRok As Boolean
    Private bSifraArt As String
    Private bSifraOe As String
    Private bRezultatKontr As String
    Private bRezultatRok As Date
    Private bPodTip As String
    Private bVlIzl As String
    Private bOpcZnak As Integer
    Private bSostDok As SostDataObj
    Private bTekKolic As Decimal
    Private bPreduprNeg As String
    Private bZemiSamoPrvKontr As String

    Public Sub New(ByVal AktMoznost As String, ByVal wSifraOe As String, ByVal wSifraArt As String, ByVal wVlIzl As String, ByVal wOpcZnak As Integer, _
                   ByVal wSostDok As SostDataObj, ByVal wTekKolic As Decimal, ByVal wPreduprNeg As String, ByVal wZemiSamoPrvKontr As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

        ' The fields shown follow the setting: "K" number, "R" date, "2" both.
        bPodTip = TekParam.RokKontr
        bSifraOe = wSifraOe
        bSifraArt = wSifraArt
        bVlIzl = wVlIzl
        bOpcZnak = wOpcZnak
        bSostDok = wSostDok
        bTekKolic = wTekKolic
        bPreduprNeg = wPreduprNeg
        bZemiSamoPrvKontr = wZemiSamoPrvKontr
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        ' KontrEBoja "D" takes precedence over RokKontr, so the title is "Boi" even when only
        ' dates are asked for; otherwise "R" and "K" give single titles, and any other value, such
        ' as "2", gets the combined one.
        If TekParam.KontrEBoja = "D" Then Return "Boi"
        If TekParam.RokKontr = "R" Then Return "Rokovi"
        If TekParam.RokKontr = "K" Then Return "Kontrolni broevi"
        Return "Rokovi/Kontrolni broevi"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)
        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        If bPodTip = "K" Or bPodTip = "2" Then
            If TekParam.KontrEBoja = "D" Then
                Me.DodPoleMe("boja", 15, Me.lblKontrBroj, Me.txtKontrBroj)
            Else
                Me.DodPoleMe("kontr-broj", 15, Me.lblKontrBroj, Me.txtKontrBroj)
            End If
        End If
        If bPodTip = "R" Or bPodTip = "2" Then _
        Me.DodPoleMe("m-rok", 10, Me.lblRok, Me.txtRok)
        Me.txtKontrBroj.Font = New Font(TekProm.fontTekNum, 11)
        Me.ZavrsiNovBezGroup()
        Me.NovContainer(Me.pnlDesen)
        Me.DefContainer()

        If bVlIzl = "I" Or TekParam.RokKontrVlez = "D" Or bOpcZnak < 0 Then
            Me.PrikSostojbi()
            If bPodTip = "K" Or bPodTip = "2" Then
                If bRezultatKontr <> "" Then
                    Me.txtKontrBroj.Text = bRezultatKontr
                End If
            End If
            If bPodTip = "R" Or bPodTip = "2" Then
                ' For "2" the date is copied only when a number was chosen; for "R" it is always
                ' copied, and if nothing was picked bRezultatRok already holds today's date.
                If bPodTip <> "2" OrElse bRezultatKontr <> "" Then
                    Try
                        Me.txtRok.Value = bRezultatRok
                    Catch
                        Me.txtRok.Value = Date.Today
                    End Try
                End If
            End If
        End If

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' The default limit is 20 characters; only for "2" does it become TekParam.MaxDolzKontrBr
        ' when that is positive, else 12, so a setting of 0 gives 12.
        Me.txtKontrBroj.MaxLength = 20
        If bPodTip = "2" Then
            If TekParam.MaxDolzKontrBr > 0 Then
                Me.txtKontrBroj.MaxLength = TekParam.MaxDolzKontrBr
            Else
                Me.txtKontrBroj.MaxLength = 12
            End If
        End If
        ' When bVlIzl is "I" and the number box already has text from the selection, focus starts
        ' on cmdPrikazi; an empty box gets focus instead. Other cases start in the first field
        ' laid out.
        If bVlIzl = "I" Then
            If bPodTip = "K" Or bPodTip = "2" Then
                If Me.txtKontrBroj.Text = "" Then
                    Me.ActiveControl = Me.txtKontrBroj
                Else
                    Me.ActiveControl = Me.cmdPrikazi
                End If
            Else
                Me.ActiveControl = Me.cmdPrikazi
            End If
        Else
            If bPodTip = "K" Or bPodTip = "2" Then
                Me.ActiveControl = Me.txtKontrBroj
            Else
                Me.ActiveControl = Me.txtRok
            End If
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 220
    End Function

    Private Sub PrikSostojbi()
        Dim SqlKom As New SqlCommand
        Dim PrikSost As Boolean = False
        Dim frmSel As frmSelekt = Nothing
        Dim RezKontr As String
        Try
            With SqlKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                ' With DaliAvic "D" and bSifraOe converting to 1 or 101, the group procedure is
                ' queried for both codes "1,101" at once; for example "101" uses
                ' sp_ZalKontrSer_Grupa, while "5" uses sp_ZalKontrSer.
                If TekParam.DaliAvic = "D" AndAlso (Konv.ObjVoInt(bSifraOe) = 1 OrElse Konv.ObjVoInt(bSifraOe) = 101) Then
                    .CommandText = "sp_ZalKontrSer_Grupa"
                    .Parameters.Add(New SqlParameter("@sifra_oe_List", "1,101"))
                Else
                    .CommandText = "sp_ZalKontrSer"
                    .Parameters.Add(New SqlParameter("@sifra_oe", bSifraOe))
                End If
                .Parameters.Add(New SqlParameter("@sifra_art", bSifraArt))
                .Parameters.Add(New SqlParameter("@kojazal", "S"))

            End With
            ' The command is handed over without being executed here, and the dialog is shown
            ' modally, so the chosen values are read only after it closes.
            frmSel = New frmSelekt(SqlKom, "KONTR", bPodTip, Me.txtKontrBroj.Text, Me.txtRok.Value, bSostDok, bTekKolic, bPreduprNeg, bZemiSamoPrvKontr, bVlIzl, bOpcZnak)
            frmSel.ShowDialog()
            RezKontr = frmSel.OdbranoKontr
            If RezKontr <> "" Then
                bRezultatKontr = RezKontr
            Else
                bRezultatKontr = ""
            End If
            ImaRezultatRok = frmSel.OdbranoRokIma
            If ImaRezultatRok Then
                bRezultatRok = frmSel.OdbranoRok
            Else
                bRezultatRok = Date.Today
            End If

            ' After the branch above, bRezultatRok holds either the chosen date or today, so the
            ' flag is set True in both cases.
            ImaRezultatRok = True
            frmSel.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' Disposing in Finally releases the dialog whether the selection succeeded or an error
            ' message was shown.
            If frmSel IsNot Nothing Then frmSel.Dispose()
        End Try
    End Sub

End Class
