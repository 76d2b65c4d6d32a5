' A Windows Forms text editor that opens and saves files through its rich text box. It uses rich
' text format when the path's last dot-separated part is "rtf" and plain text otherwise. Menu
' items and toolbar buttons all route to Ny, Open, Save and SaveAs. These routines share the
' stored path, a flag saying whether that path is set, and a change flag that every TextChanged
' event raises and every successful write clears.
Option Explicit On 

'Detta är .Net versionen av notepad

Namespace Notepad.NET
Public Class frmNotepad
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' True once Open or SaveAs has stored a path in OpenFilesPath, until New clears the text. Save
    ''' then writes there without asking.
    ''' </summary>
    Dim OpenFileHasAPath As Boolean
    ''' <summary>
    ''' Holds the last path opened or saved; Ny leaves it in place, but Save ignores it until
    ''' OpenFileHasAPath is set again.
    ''' </summary>
    Dim OpenFilesPath As String
    ''' <summary>
    ''' Ny reads this to decide whether to ask before clearing the text.
    ''' </summary>
    Dim TextIsChanged As Boolean

    ''' <summary>
    ''' The file dialogs need a single-threaded apartment; Application.Run keeps the message loop
    ''' going until this form closes.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New frmNotepad)
    End Sub

    ''' <summary>
    ''' With no stored path the user goes through SaveAs, which stores a path only if the dialog is
    ''' confirmed.
    ''' </summary>
    Public Function Save()
        If OpenFileHasAPath = False Then
            SaveAs()
        Else
            Dim Parts As Object, Extension As String
            ' The extension is whatever follows the last dot: "a.b.rtf" splits into
            ' {"a","b","rtf"} and gives "rtf", while a name with no dot yields the whole name as
            ' its only part.
            Parts = Split(OpenFilesPath, ".")
            Extension = Parts(UBound(Parts))
            ' Only this case uses the one-argument SaveFile, which writes rich text format; every
            ' other extension is written as plain text.
            If Extension = "rtf" Then
                'Vet att känslig bokstäverna är versaler eller gemener i form av datatypen string
                rtbText.SaveFile(OpenFilesPath)
                TextIsChanged = False
            Else
                rtbText.SaveFile(OpenFilesPath, RichTextBoxStreamType.PlainText)
                TextIsChanged = False
            End If
        End If

    End Function

    ''' <summary>
    ''' On Yes it writes the text with the same steps as Save, then clears only if TextIsChanged
    ''' shows the write happened; No discards the text.
    ''' </summary>
    Public Function Ny()
        Dim Answer As MsgBoxResult

        If TextIsChanged Then
            Answer = MsgBox("Din fil är inte sparad, vill du spara den nu?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
            ' Cancel leaves the text untouched.
            If Answer = MsgBoxResult.Yes Then
                If OpenFileHasAPath = False Then
                    SaveAs()
                Else
                    Dim Parts As Object, Extension As String
                    Parts = Split(OpenFilesPath, ".")
                    Extension = Parts(UBound(Parts))
                    If Extension = "rtf" Then
                        'Vet att känslig bokstäverna är versaler eller gemener i form av datatypen string
                        rtbText.SaveFile(OpenFilesPath)
                        TextIsChanged = False
                    Else
                        rtbText.SaveFile(OpenFilesPath, RichTextBoxStreamType.PlainText)
                        TextIsChanged = False
                    End If
                End If

                ' A cancelled Save As leaves the text unsaved, and then it is kept.
                If TextIsChanged = False Then
                    rtbText.Text = ""
                    OpenFileHasAPath = False
                End If
            ElseIf Answer = MsgBoxResult.No Then
                ' OpenFileHasAPath is reset so that the next Save asks for a new name.
                rtbText.Text = ""
                OpenFileHasAPath = False
            ElseIf Answer = MsgBoxResult.Cancel Then
            End If
        Else
            rtbText.Text = ""
            OpenFileHasAPath = False
        End If
    End Function

    Public Function SaveAs()
        Dim Extension As String
        ' A cancelled dialog or empty name leaves every field as it was, which is how Ny knows to
        ' keep unsaved text.
        If SFD.ShowDialog() <> DialogResult.OK OrElse SFD.FileName = "" Then
        Else
            Dim Parts As Object
            Parts = Split(SFD.FileName, ".")
            Extension = Parts(UBound(Parts))
            If Extension = "rtf" Then
                rtbText.SaveFile(SFD.FileName, RichTextBoxStreamType.RichText)
                ' Storing the path here lets later Save calls write to it without a dialog.
                OpenFilesPath = SFD.FileName
                OpenFileHasAPath = True
                TextIsChanged = False
            Else
                rtbText.SaveFile(SFD.FileName, RichTextBoxStreamType.PlainText)
                OpenFilesPath = SFD.FileName
                OpenFileHasAPath = True
                TextIsChanged = False
            End If
        End If
    End Function

    Public Function Open()
        Dim Extension As String
        If OFD.ShowDialog() <> DialogResult.OK OrElse OFD.FileName = "" Then
        Else
            Dim Parts As Object
            Parts = Split(OFD.FileName, ".")
            Extension = Parts(UBound(Parts))
            ' The path fields are set after LoadFile, so if LoadFile throws, for example on an
            ' "rtf" file that is not valid rich text, they keep their old values.
            If Extension = "rtf" Then
                rtbText.LoadFile(OFD.FileName, RichTextBoxStreamType.RichText)
                OpenFilesPath = OFD.FileName
                OpenFileHasAPath = True
            Else
                rtbText.LoadFile(OFD.FileName, RichTextBoxStreamType.PlainText)
                OpenFilesPath = OFD.FileName
                OpenFileHasAPath = True
            End If
        End If
    End Function

    ''' <summary>
    ''' End stops the process at once, without reading TextIsChanged.
    ''' </summary>
    Private Sub mnuAvsluta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAvsluta.Click
        'Stäng programmet
        End
    End Sub

    Private Sub rtbText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbText.TextChanged
        'Anger att texten som sitter innanför rtbTExt har ändrats.
        TextIsChanged = True
    End Sub

    ''' <summary>
    ''' A 600×400 form gives a 591×300 text box.
    ''' </summary>
    Private Sub frmNotepad_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'Storleksanpassar textboxens storlek relaterat till fomulärets storlek
        rtbText.Width = Me.Width - 9
        rtbText.Height = Me.Height - 100
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'Sätter texten i statusklockan till ett värde.

        statusKlocka.Text = CStr(Date.Now)
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        Open()
    End Sub

    Private Sub frmNotepad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The editor starts with no path and unchanged text, so the first Save asks for a name.
        OpenFileHasAPath = False
        TextIsChanged = False
    End Sub

    Private Sub mnuOm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOm.Click
        ' A new frmOm is created on every click; its close button only hides it.
        Dim AboutForm As New frmOm
        AboutForm.Show()
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Open()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Save()
    End Sub
    Private Sub mnusaveas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusaveas.Click
        SaveAs()
    End Sub
    Private Sub mnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnSave.Click
        Save()
    End Sub

    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        Ny()
    End Sub
End Class
End Namespace
