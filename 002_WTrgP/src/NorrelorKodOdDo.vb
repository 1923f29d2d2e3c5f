' A form that asks for a from/to range of serial numbers. The longer constructor stores a maximum
' width, a quantity and a location code. DrugoLoad limits both boxes to that width. When the user
' enters the empty "to" box, it is filled with the start number moved on by the quantity minus
' one.
Imports WTrgP.Funkcii
Imports WTrgP.TekProm
Imports WTrgP.Konv

Public Class NorrelorKodOdDo
    Inherits WTrgP.NorrelorOpst

    ''' <summary>
    ''' These defaults apply with the one-argument constructor: width 10, quantity 0 and an empty
    ''' location. A quantity of 0 turns off the auto-fill in txtDo_Enter.
    ''' </summary>
    Private TekSirSerBr As Integer = 10
    Private TekKolic As Integer = 0
    Private TekLokac As String = ""

    Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Sub New(ByVal AktMoznost As String, ByVal wMaxSirSerBr As Integer, _
            ByVal wKolic As Integer, ByVal Lokac As String)

        MyBase.New("", AktMoznost)

        InitializeComponent()

        TekSirSerBr = wMaxSirSerBr
        TekKolic = wKolic
        TekLokac = Lokac

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "Seriski broevi"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)
        DodPoleMe("od", 15, lblOd, txtOd)
        DodPoleMe("do", 15, lblDo, txtDo)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        txtOd.MaxLength = TekSirSerBr
        txtDo.MaxLength = TekSirSerBr

        ActiveControl = txtOd

    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 250
    End Function

    ''' <summary>
    ''' The box is filled only if it is blank after trimming and txtOd is not empty. The quantity
    ''' must be 1 to 9000 and the trimmed start at least 5 characters long. Also, either the width
    ''' is at most 10 or the location is not "S". In any other case the box is left as it is.
    ''' </summary>
    Private Sub txtDo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.Enter
        If txtDo.Text.Trim = "" And txtOd.Text <> "" Then
            If TekKolic > 0 AndAlso TekKolic <= 9000 Then
                If txtOd.Text.Trim.Length >= 5 Then
                    If TekSirSerBr <= 10 OrElse TekLokac <> "S" Then
                        Dim SirCast As String
                        Dim GolCast As String
                        Dim tSir As Integer = txtOd.Text.Trim.Length
                        GolCast = ""
                        ' Only the last five characters are treated as the counter. Anything
                        ' before them is kept as a fixed prefix.
                        SirCast = txtOd.Text.Trim.Substring(tSir - 5)
                        If tSir > 5 Then
                            GolCast = txtOd.Text.Trim.Substring(0, tSir - 5)
                        End If
                        ' For example, with txtOd "AB00120" and a quantity of 10, the prefix is
                        ' "AB" and 120 + 10 - 1 = 129. SrediSifra gets "129" with width 5, and
                        ' "AB" is put in front of the result.
                        txtDo.Text = GolCast & SrediSifra((TxtVoInt(SirCast) + TekKolic - 1).ToString, 5)
                    End If
                End If
            End If
        End If
    End Sub

End Class
