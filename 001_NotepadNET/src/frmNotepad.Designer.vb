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
