''' <summary>
''' Extends DataGrid with a row counter MaxRow and a per-row stability array StabilniRedovi for a
''' bound DataTable. The bound table is set through PostaviTabela or the two-argument
''' InicirajKolkuRediciStabilno. The methods that add, insert or delete rows adjust MaxRow and then
''' call InicirajKolkuRediciStabilno, which resizes the array and resets every flag to Nestabilen.
''' Callers must therefore reapply StabilnoPostavi after any row change. Separately, reflection
''' forces the base grid's header height to ColumnHeaderHeight before every layout and paint.
''' </summary>
Public Class NasDataGrid : Inherits DataGrid
    Private WithEvents bTabela As DataTable
    ''' <summary>
    ''' The number of empty rows DodajPrazenRed adds per call.
    ''' </summary>
    Private Const KolkuZgol As Integer = 10
    Public StabilniRedovi() As GridStabilnosti
    Public Enum GridStabilnosti
        Nestabilen
        Stabilen
    End Enum
    Public BeseRowNum As Integer = -1
    Public NaglasenRed As Integer = -1
        Public DrugNaglasenRed As Integer = -1
        Public FabrickaPaintLogikaOdGrid As Boolean = False
    ''' <summary>
    ''' -1 only before the first initialisation. BrisiTabela sets it to 0 through
    ''' InicirajKolkuRediciStabilno(-1).
    ''' </summary>
    Dim MaxRow As Integer = -1
    Private bDozvoliNavigacija As Boolean = True
    Private bDviziDesnoNaEnter As Boolean
    Public ForsPaint As Boolean = False
    Public Sub New(ByVal DaliDviziDesnoNaEnter As Boolean)
        bDviziDesnoNaEnter = DaliDviziDesnoNaEnter
    End Sub
    Public Sub PostaviTabela(ByVal wTabela As DataTable)
        bTabela = wTabela
    End Sub
    ''' <summary>
    ''' Clears the table, then sets MaxRow to 0 and a one-slot flag array. BeseRowNum goes back to
    ''' -1.
    ''' </summary>
    Public Sub BrisiTabela()
        bTabela.Clear()
        InicirajKolkuRediciStabilno(-1)
        BeseRowNum = -1
    End Sub
    Public Sub BrisiRed(ByVal KojRedNulaBaziran As Integer)
        bTabela.Rows.RemoveAt(KojRedNulaBaziran)
        bTabela.AcceptChanges()
    End Sub
    Public Sub InsertRed(ByVal KojRedNulaBaziran As Integer)
        Dim dr As DataRow

        dr = bTabela.NewRow
        bTabela.Rows.InsertAt(dr, KojRedNulaBaziran)
        bTabela.AcceptChanges()
        MaxRow = MaxRow + 1
        ' MaxRow - 1 is passed because InicirajKolkuRediciStabilno adds 1 back, so the count is
        ' kept but the flags are reset. For example, MaxRow 10 becomes 11, and the flag array gets
        ' indices 0 to 11.
        InicirajKolkuRediciStabilno(MaxRow - 1)
    End Sub
    ''' <summary>
    ''' Runs for whatever removes a row from the table and raises RowDeleted. It lowers the count by
    ''' one and resets all flags the same way.
    ''' </summary>
    Private Sub bTabela_RowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles bTabela.RowDeleted
        MaxRow = MaxRow - 1
        InicirajKolkuRediciStabilno(MaxRow - 1)
    End Sub
    Public Sub DodajPrazenRed()
        Dim dr As DataRow
        Dim I As Integer

        ' Rows are added and accepted as unchanged, so they count as original data rather than
        ' pending additions. For example, starting from MaxRow 0, one call gives MaxRow 10.
        For I = 1 To KolkuZgol
            dr = bTabela.NewRow
            bTabela.Rows.Add(dr)
        Next

        bTabela.AcceptChanges()

        MaxRow = MaxRow + KolkuZgol
        InicirajKolkuRediciStabilno(MaxRow - 1)
    End Sub
    Public Sub InicirajKolkuRediciStabilno(ByVal KolkuRedici As Integer, ByVal wTabela As DataTable)
        bTabela = wTabela
        InicirajKolkuRediciStabilno(KolkuRedici)
    End Sub
    ''' <summary>
    ''' ReDim without Preserve allocates indices 0 to MaxRow, all Nestabilen (the first enum value).
    ''' For example, KolkuRedici 9 gives MaxRow 10 and 11 slots.
    ''' </summary>
    Public Sub InicirajKolkuRediciStabilno(ByVal KolkuRedici As Integer)

        MaxRow = KolkuRedici + 1
        ReDim StabilniRedovi(MaxRow)
    End Sub
    ''' <summary>
    ''' Sets indices 0 to MaxRow - 1 only, so the extra last slot keeps its value.
    ''' </summary>
    Public Sub StabilnoPostavi(ByVal DaliEStabilno As GridStabilnosti)
        Dim I As Integer

        If MaxRow < 0 Then Exit Sub
        For I = 0 To MaxRow - 1
            StabilniRedovi(I) = DaliEStabilno
        Next I

    End Sub
    Public Property DozvoliNavigacija() As Boolean
        Get
            Return bDozvoliNavigacija
        End Get
        Set(ByVal Value As Boolean)
            bDozvoliNavigacija = Value
        End Set
    End Property
    Public Property DviziDesnoNaEnter() As Boolean
        Get
            Return bDviziDesnoNaEnter
        End Get
        Set(ByVal Value As Boolean)
            bDviziDesnoNaEnter = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads the row's "xProblem" column as text. A missing table gives "", and a bad index or
    ''' missing column is caught and also gives "".
    ''' </summary>
    Public Function KakovProbl(ByVal KojRedNulaBaziran As Integer) As String
        If bTabela Is Nothing Then Return ""
        Try
            Return Konv.ObjVoStr(bTabela.Rows(KojRedNulaBaziran).Item("xProblem"))
        Catch
        End Try
        Return ""
    End Function
    Public ReadOnly Property Redici() As Integer
        Get
            Return MaxRow
        End Get
    End Property
    Public Structure FontGrid
        Dim ImaFont As Boolean
        Dim ImeFont As String
        Dim GoleminaFont As Single
    End Structure
    ''' <summary>
    ''' A blank font name or a size of 0 or less falls back to the grid's current font name or size.
    ''' </summary>
    Public Sub FontPostavi(ByVal wFontGrid As FontGrid)
        Dim ImeFont As String
        Dim GoleminaFont As Single
        If Not wFontGrid.ImaFont Then Exit Sub
        ImeFont = Konv.ObjVoStr(wFontGrid.ImeFont).Trim
        If ImeFont = "" Then
            ImeFont = Me.Font.Name
        End If
        GoleminaFont = Convert.ToSingle(Konv.ObjVoDec(wFontGrid.GoleminaFont))
        If GoleminaFont <= 0 Then
            GoleminaFont = Me.Font.Size
        End If
        Me.Font = New Font(ImeFont, GoleminaFont)
    End Sub
    Private bColumnHeaderHeight As Integer = 18
    Public Property ColumnHeaderHeight() As Integer
        Get
            ColumnHeaderHeight = bColumnHeaderHeight
        End Get
        Set(ByVal Value As Integer)
            bColumnHeaderHeight = Value
            ' Calls OnLayout at once so the new height reaches the base grid without waiting for a
            ' layout event.
            Me.OnLayout(Nothing)
        End Set
    End Property
    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        setColumnHeaderSize()
        MyBase.OnLayout(levent)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        setColumnHeaderSize()
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Writes ColumnHeaderHeight into the base DataGrid's non-public headerFontHeight field, which
    ''' the base grid otherwise works out from the font. This runs before each layout and paint so
    ''' the base grid's own calculation does not replace it. A negative height leaves the field as
    ''' the base set it.
    ''' </summary>
    Private Sub setColumnHeaderSize()
        Try
            If Me Is Nothing Then
                Exit Sub
            End If

            Dim dummyGrid As DataGrid
            Dim currentHeadFontHeight As Integer

            dummyGrid = New DataGrid
            ' The field is looked up on a fresh DataGrid because it is declared on DataGrid
            ' itself, and the FieldInfo is then applied to this subclass instance.
            Dim fieldInfo As System.Reflection.FieldInfo = (dummyGrid.GetType.GetField("headerFontHeight", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance))
            ' Mono's DataGrid has no such field: its header keeps its own height there.
            If fieldInfo Is Nothing Then Exit Sub
            currentHeadFontHeight = fieldInfo.GetValue(Me)
            If ColumnHeaderHeight >= 0 Then
                fieldInfo.SetValue(Me, ColumnHeaderHeight)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
