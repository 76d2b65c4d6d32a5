Namespace Notepad.NET
Partial Class frmNotepad
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuOpen = New System.Windows.Forms.MenuItem
        Me.mnSave = New System.Windows.Forms.MenuItem
        Me.mnusaveas = New System.Windows.Forms.MenuItem
        Me.mnuAvsluta = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuOm = New System.Windows.Forms.MenuItem
        Me.btnOpen = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.rtbText = New System.Windows.Forms.RichTextBox
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.statusKlocka = New System.Windows.Forms.StatusBarPanel
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.OFD = New System.Windows.Forms.OpenFileDialog
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        CType(Me.statusKlocka, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem6})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNew, Me.mnuOpen, Me.mnSave, Me.mnusaveas, Me.mnuAvsluta})
        Me.MenuItem1.Text = "&Arkiv"
        '
        'mnuNew
        '
        Me.mnuNew.Index = 0
        Me.mnuNew.Text = "&Ny"
        '
        'mnuOpen
        '
        Me.mnuOpen.Index = 1
        Me.mnuOpen.Text = "&Öppna..."
        '
        'mnSave
        '
        Me.mnSave.Index = 2
        Me.mnSave.Text = "&Spara"
        '
        'mnusaveas
        '
        Me.mnusaveas.Index = 3
        Me.mnusaveas.Text = "Spara &som..."
        '
        'mnuAvsluta
        '
        Me.mnuAvsluta.Index = 4
        Me.mnuAvsluta.Text = "A&vsluta"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOm})
        Me.MenuItem6.Text = "&Hjälp"
        '
        'mnuOm
        '
        Me.mnuOm.Index = 0
        Me.mnuOm.Text = "&Om Notepad.NET"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(4, 4)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "Öppna"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(84, 4)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Spara"
        '
        'rtbText
        '
        Me.rtbText.Location = New System.Drawing.Point(0, 32)
        Me.rtbText.Name = "rtbText"
        Me.rtbText.Size = New System.Drawing.Size(592, 386)
        Me.rtbText.TabIndex = 2
        Me.rtbText.Text = ""
        '
        'StatusBar1
        '
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.statusKlocka})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.TabIndex = 3
        '
        'statusKlocka
        '
        Me.statusKlocka.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'OFD
        '
        Me.OFD.Filter = "Textfiler (*.txt)|*.txt|RTF-filer (*.rtf)|*.rtf|Alla filer (*.*)|*.*"
        '
        'SFD
        '
        Me.SFD.Filter = "Textfiler (*.txt)|*.txt|RTF-filer (*.rtf)|*.rtf|Alla filer (*.*)|*.*"
        '
        'frmNotepad
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 441)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.StatusBar1, Me.rtbText, Me.btnSave, Me.btnOpen})
        Me.Menu = Me.MainMenu1
        Me.Name = "frmNotepad"
        Me.Text = "Notepad.NET"
        CType(Me.statusKlocka, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnusaveas As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAvsluta As System.Windows.Forms.MenuItem
    Friend WithEvents rtbText As System.Windows.Forms.RichTextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Bilder As System.Windows.Forms.ImageList
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents statusKlocka As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FD As System.Windows.Forms.FontDialog
    Friend WithEvents mnuOm As System.Windows.Forms.MenuItem
    Friend WithEvents CD As System.Windows.Forms.ColorDialog
    Friend WithEvents PD As System.Windows.Forms.PrintDialog
    Friend WithEvents PPD As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
End Class
End Namespace
