Partial Public Class mdiPrv
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MeniMdi.MeniNacrtaj adds the menus to Me.Menu, so the form needs a MainMenu.
    ''' </summary>
    Private mnuPrv As New System.Windows.Forms.MainMenu
    Private tlbPrv As New System.Windows.Forms.ToolBar
    ''' <summary>
    ''' Panels(0) carries the messages of the screens and Panels(1) the second line they use.
    ''' </summary>
    Public staPrv As New System.Windows.Forms.StatusBar
    Private stpPoraki As New System.Windows.Forms.StatusBarPanel
    Private stpDop As New System.Windows.Forms.StatusBarPanel
    ''' <summary>
    ''' Filled by MeniLevo, which clears it and adds grboxPrinteri back each time.
    ''' </summary>
    Public pnlLevoPrv As New System.Windows.Forms.Panel
    ''' <summary>
    ''' Opened and closed by MeniLevo through Tag "M" and a size of 150 x 50 or 0 x 0.
    ''' </summary>
    Public grboxPrinteri As New System.Windows.Forms.GroupBox
    Public WithEvents lstPrinteri As New System.Windows.Forms.ComboBox
    Public lstPapers As New System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Title typed for the next report. The reports read it and clear it after use.
    ''' </summary>
    Public txtNaslovIzv As New System.Windows.Forms.TextBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'tlbPrv
        '
        Me.tlbPrv.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlbPrv.DropDownArrows = True
        Me.tlbPrv.Name = "tlbPrv"
        Me.tlbPrv.ShowToolTips = True
        Me.tlbPrv.TabIndex = 0
        '
        'staPrv
        '
        Me.stpPoraki.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.stpPoraki.Name = "stpPoraki"
        Me.stpDop.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stpDop.MinWidth = 200
        Me.stpDop.Name = "stpDop"
        Me.staPrv.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.staPrv.Name = "staPrv"
        Me.staPrv.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.stpPoraki, Me.stpDop})
        Me.staPrv.ShowPanels = True
        Me.staPrv.Size = New System.Drawing.Size(800, 22)
        Me.staPrv.TabIndex = 1
        '
        'txtNaslovIzv
        '
        Me.txtNaslovIzv.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtNaslovIzv.Name = "txtNaslovIzv"
        Me.txtNaslovIzv.TabIndex = 2
        '
        'lstPrinteri
        '
        Me.lstPrinteri.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.lstPrinteri.Location = New System.Drawing.Point(3, 6)
        Me.lstPrinteri.Name = "lstPrinteri"
        Me.lstPrinteri.Size = New System.Drawing.Size(144, 21)
        Me.lstPrinteri.TabIndex = 0
        '
        'lstPapers
        '
        Me.lstPapers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.lstPapers.Location = New System.Drawing.Point(3, 27)
        Me.lstPapers.Name = "lstPapers"
        Me.lstPapers.Size = New System.Drawing.Size(144, 21)
        Me.lstPapers.TabIndex = 1
        '
        'grboxPrinteri
        '
        Me.grboxPrinteri.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstPrinteri, Me.lstPapers})
        Me.grboxPrinteri.Location = New System.Drawing.Point(0, 25)
        Me.grboxPrinteri.Name = "grboxPrinteri"
        Me.grboxPrinteri.Size = New System.Drawing.Size(0, 0)
        Me.grboxPrinteri.TabStop = False
        Me.grboxPrinteri.Tag = ""
        '
        'pnlLevoPrv
        '
        Me.pnlLevoPrv.Controls.Add(Me.grboxPrinteri)
        Me.pnlLevoPrv.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlLevoPrv.Name = "pnlLevoPrv"
        Me.pnlLevoPrv.Size = New System.Drawing.Size(210, 500)
        Me.pnlLevoPrv.TabIndex = 3
        '
        'mdiPrv
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.IsMdiContainer = True
        ' The front control is laid out last, so the left panel takes what the top and bottom
        ' bars leave.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlLevoPrv, Me.txtNaslovIzv, Me.staPrv, Me.tlbPrv})
        Me.Menu = Me.mnuPrv
        Me.Name = "mdiPrv"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
