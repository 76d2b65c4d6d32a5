' An About window whose label text is filled in when the form loads and whose close button hides
' it instead of closing it.
Namespace Notepad.NET
Public Class frmOm
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


#End Region

    Private Sub frmOm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblOm.Text = "Detta program är .NET versionen av Notepad." & vbCrLf & "Programmet byggs i lärnings syfte." & vbCrLf & "Programmet har fler funktioner än vanliga Notepad" & vbCrLf & "Version: 0.3"
    End Sub

    Private Sub btnStang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStang.Click
        ' Hide keeps this instance alive but out of sight, and frmNotepad makes a fresh one on
        ' each About click.
        Me.Hide()
    End Sub

    Private Sub lblOm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblOm.Click

    End Sub
End Class
End Namespace
