' Base for the pick lists: a derived form calls Popolni from its constructor, and the base builds
' the list and preselects a row. The base then calls the derived PrifatenRed when a row is
' accepted, before the form closes. Window placement is shared by every derived list through the
' static counter fields.
Imports System.Data.SqlClient
''' <summary>
''' Zaednicko za listite za izbor (frmSelekt, frmOpstSel, frmSelectNarac): kolonite od podatocite
''' na gotovata komanda se polnat vo lista, so Enter se prifaka redot (PrifatenRed), a Esc ja
''' zatvora bez izbor. Kako frmSelektLot, sekoja nova lista se pomestuva dole-desno.
''' </summary>
Public MustInherit Class frmSelektOpst
    Inherits System.Windows.Forms.Form

    Private WithEvents lsvMatic As NasLstEd

    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 350

    Private bKoloni() As String

    Protected Sub New()
        MyBase.New()
        ' Needed so Escape reaches the form's KeyUp handler even while the list or a column box
        ' has focus.
        Me.KeyPreview = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.Size = New System.Drawing.Size(450, 450)
        Me.Text = ""
        NajdiLocation()
    End Sub

    ''' <summary>
    ''' Gi polni kolonite Koloni (so sirinite) od redovite na komandata i go postavuva tekovniot
    ''' red na prviot cija prva kolona e VlezenaVrednost. Kolona sto ja nema vo podatocite ostanuva
    ''' prazna.
    ''' </summary>
    Protected Sub Popolni(ByVal selCmd As SqlCommand, ByVal Koloni() As String, ByVal Sirini() As Integer, ByVal VlezenaVrednost As String)
        Dim fontNaslov As New Font(TekProm.fontTek, 11)
        Dim fontPodatok As New Font(TekProm.fontTek, 11)
        bKoloni = Koloni
        lsvMatic = New NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 400, VisinaGrid, Nothing, False, fontNaslov, fontPodatok)
        lsvMatic.TabIndex = 0
        lsvMatic.GridLines = True

        Dim reader As SqlDataReader = Nothing
        Dim PrvoPole As OpstTextBox = Nothing
        Try
            lsvMatic.PocniCrtanje()
            ' Each column gets its own OpstTextBox as editor, added to the form. The first one
            ' becomes the active control at the end.
            For k As Integer = 0 To UBound(Koloni)
                Dim Pole As New OpstTextBox
                If k = 0 Then PrvoPole = Pole
                lsvMatic.DodajKolona(Koloni(k), Koloni(k), Pole, Sirini(k), False, Nothing)
                Controls.Add(Pole)
            Next

            reader = selCmd.ExecuteReader()
            Dim Red(UBound(Koloni)) As String
            Do While reader.Read
                For k As Integer = 0 To UBound(Koloni)
                    Red(k) = ""
                    ' Field names are matched without regard to case, and the first match wins. A
                    ' column missing from the result stays empty in every row.
                    For f As Integer = 0 To reader.FieldCount - 1
                        If String.Compare(reader.GetName(f), Koloni(k), True) = 0 Then
                            Red(k) = Konv.ObjVoStr(reader.Item(f)).Trim
                            Exit For
                        End If
                    Next
                Next
                lsvMatic.DodajRedica(Red)
            Loop
            reader.Close()
            lsvMatic.ZavrsiCrtanje()
            lsvMatic.Pocni()

            ' Rows are counted from 1 in Pole but TekRed counts from 0, hence i - 1. Only the
            ' first match is selected. With no match, the current row is left as the list set it.
            For i As Integer = 1 To lsvMatic.BrojNaRedici
                If lsvMatic.Pole(Koloni(0), i).Trim = Konv.ObjVoStr(VlezenaVrednost).Trim Then
                    lsvMatic.TekRed = i - 1
                    Exit For
                End If
            Next
            lsvMatic.OsveziOdLista()

            Controls.Add(lsvMatic)
            lsvMatic.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            ' The form is sized to the columns' total width plus the left and right margins.
            Me.Width = lsvMatic.SirinaPoKoloni() + XOffPocetokGrid + XOffDesnoPoGrid
            If PrvoPole IsNot Nothing Then Me.ActiveControl = PrvoPole
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Vrednosta na kolonata vo prifateniot red.
    ''' </summary>
    Protected Function Vrednost(ByVal Kolona As String) As String
        ' Reads the list's current row, so it is only meaningful inside PrifatenRed.
        Return Konv.ObjVoStr(lsvMatic.Pole(Kolona)).Trim
    End Function

    Protected MustOverride Sub PrifatenRed()

    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        ' Runs before Close so the derived form stores its result before the caller reads it.
        PrifatenRed()
        Me.Close()
    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        ' Escape closes without calling PrifatenRed, so the derived form's results keep their
        ' initial values.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    ''' <summary>
    ''' These fields are shared by all derived lists, so forms of different kinds step through the
    ''' same sequence of positions.
    ''' </summary>
    Private Shared KojPoRed As Integer = 0
    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70
    Private Shared KonfOffSlednaFormaX As Integer = 40
    Private Shared KonfOffSlednaFormaY As Integer = 40
    Private Shared KonfMaxSledniFormiNadolu As Integer = 5
    Private Shared KonfMaxSledniFormi As Integer = 10

    ''' <summary>
    ''' KojPoRed cycles from 1 to 10. X moves 40 right per form, and Y moves 40 down but wraps every
    ''' 5. Example: the 7th form goes to (200 + 240, 70 + (6 Mod 5) * 40) = (440, 110). After the
    ''' 10th form, the next goes back to (200, 70).
    ''' </summary>
    Private Sub NajdiLocation()
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If
        Dim sPomesteno As Integer = (KojPoRed - 1) * KonfOffSlednaFormaX
        Dim sOdgornaPoRed As Integer = ((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(KonfPocX + sPomesteno, KonfPocY + sOdgornaPoRed)
    End Sub

End Class
