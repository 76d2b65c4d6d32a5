Public Class NotepadTests
    Implements IDisposable

    ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ReadOnly Form As New frmNotepad

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Runs the action while a timer answers each dialog it opens, in turn: a form other than the
    ''' one under test with an AcceptButton, which is clicked for OK (a file dialog); else the button
    ''' that is labelled with the answer (a MsgBox, or Cancel on a file dialog).
    ''' </summary>
    Private Sub Answering(action As Action, ParamArray answers As DialogResult())
        Dim answered As New List(Of Form)
        Dim t As New Timer With {.Interval = 500}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f Is Form OrElse f.AcceptButton Is Nothing OrElse answered.Contains(f) Then Continue For
                                   answered.Add(f)
                                   If answered.Count = answers.Length Then t.Stop()
                                   Dim answer = answers(answered.Count - 1)
                                   If answer = DialogResult.OK Then
                                       f.AcceptButton.PerformClick()
                                   Else
                                       f.Controls.OfType(Of Button)().First(Function(b) b.Text = answer.ToString()).PerformClick()
                                   End If
                                   Return
                               Next
                           End Sub
        t.Start()
        action()
        t.Dispose()
    End Sub

    Private Function OpenFrom(file As String, contents As String, click As Action) As String
        file = Path.Combine(Folder, file)
        IO.File.WriteAllText(file, contents)
        Form.OFD.FileName = file
        Answering(click, DialogResult.OK)
        Return file
    End Function

    Private Function SaveAsTo(file As String, text As String) As String
        Form.rtbText.Text = text
        file = Path.Combine(Folder, file)
        Form.SFD.FileName = file
        Answering(AddressOf Form.mnusaveas.PerformClick, DialogResult.OK)
        Return file
    End Function

    <Fact>
    Public Sub OpenLoadsPlainAndRichTextAndSaveWritesBack()
        Dim txt = OpenFrom("a.txt", "{\b hej}", AddressOf Form.btnOpen.PerformClick)
        Assert.Equal("{\b hej}", Form.rtbText.Text)

        Dim rtf = OpenFrom("b.rtf", "{\rtf1\ansi {\b fet} text}", AddressOf Form.mnuOpen.PerformClick)
        Assert.Equal("fet text", Form.rtbText.Text)
        Form.rtbText.Select(0, 3)
        Assert.True(Form.rtbText.SelectionFont.Bold)

        Form.rtbText.AppendText(" mer")
        Form.mnSave.PerformClick()
        Assert.StartsWith("{\rtf", IO.File.ReadAllText(rtf))
        Assert.Contains("mer", IO.File.ReadAllText(rtf))
        Assert.Equal("{\b hej}", IO.File.ReadAllText(txt))

        ' Cancelling Open keeps the edits instead of reading the last file again.
        Form.rtbText.Text = "redigerad"
        Answering(AddressOf Form.btnOpen.PerformClick, DialogResult.Cancel)
        Assert.Equal("redigerad", Form.rtbText.Text)
    End Sub

    <Fact>
    Public Sub SaveAsChoosesFormatByExtensionAndSaveRemembersThePath()
        Dim rtf = SaveAsTo("c.rtf", "rik")
        Assert.StartsWith("{\rtf", IO.File.ReadAllText(rtf))

        Dim txt = SaveAsTo("d.txt", "enkel")
        Assert.Equal("enkel", IO.File.ReadAllText(txt).TrimEnd())

        ' Save must not ask again: a dialog, if shown, would save to the other path.
        Form.rtbText.Text = "andrad"
        Form.SFD.FileName = Path.Combine(Folder, "other.txt")
        Answering(AddressOf Form.btnSave.PerformClick, DialogResult.OK)
        Assert.Equal("andrad", IO.File.ReadAllText(txt).TrimEnd())
        Assert.False(IO.File.Exists(Form.SFD.FileName))

        ' Cancelling Save As writes nothing, even with the last name still in the dialog.
        Form.rtbText.Text = "avbruten"
        Form.SFD.FileName = txt
        Answering(AddressOf Form.mnusaveas.PerformClick, DialogResult.Cancel)
        Assert.Equal("andrad", IO.File.ReadAllText(txt).TrimEnd())
    End Sub

    <Fact>
    Public Sub NewAsksOnlyWhenTextIsUnsaved()
        Dim file = SaveAsTo("e.txt", "sparad")
        Form.rtbText.Text = "osparad"
        Answering(AddressOf Form.mnuNew.PerformClick, DialogResult.Cancel)
        Assert.Equal("osparad", Form.rtbText.Text)

        ' Yes saves to the remembered path before clearing; No only clears.
        Answering(AddressOf Form.mnuNew.PerformClick, DialogResult.Yes)
        Assert.Equal("", Form.rtbText.Text)
        Assert.Equal("osparad", IO.File.ReadAllText(file).TrimEnd())

        Form.rtbText.Text = "kastad"
        Answering(AddressOf Form.mnuNew.PerformClick, DialogResult.No)
        Assert.Equal("", Form.rtbText.Text)
        Assert.Equal("osparad", IO.File.ReadAllText(file).TrimEnd())

        ' The new text has no file: Save asks for one and leaves the earlier file alone.
        Form.rtbText.Text = "ny"
        Form.SFD.FileName = Path.Combine(Folder, "f.txt")
        Answering(AddressOf Form.btnSave.PerformClick, DialogResult.OK)
        Assert.Equal("ny", IO.File.ReadAllText(Form.SFD.FileName).TrimEnd())
        Assert.Equal("osparad", IO.File.ReadAllText(file).TrimEnd())

        ' Saved text is cleared without a prompt, which Cancel would have answered.
        Answering(AddressOf Form.mnuNew.PerformClick, DialogResult.Cancel)
        Assert.Equal("", Form.rtbText.Text)

        ' Yes on unnamed text opens Save As; cancelling it keeps the text.
        Form.rtbText.Text = "osparad igen"
        Answering(AddressOf Form.mnuNew.PerformClick, DialogResult.Yes, DialogResult.Cancel)
        Assert.Equal("osparad igen", Form.rtbText.Text)
    End Sub

    <Fact>
    Public Sub AboutMenuShowsFrmOmWithItsText()
        Form.mnuOm.PerformClick()
        Dim about = Application.OpenForms.OfType(Of frmOm)().Single()
        Assert.StartsWith("Detta program är .NET versionen av Notepad.", about.lblOm.Text)
        about.btnStang.PerformClick()
        Assert.False(about.Visible)
        about.Dispose()
    End Sub

    <Fact>
    Public Sub ClockTicksAndTextBoxFollowsTheWindowSize()
        Dim until = Date.Now.AddSeconds(1.5)
        Do While Date.Now < until
            Application.DoEvents()
        Loop
        Assert.True(IsDate(Form.statusKlocka.Text))

        Form.Size = New Drawing.Size(500, 400)
        Assert.Equal(Form.Width - 9, Form.rtbText.Width)
        Assert.Equal(Form.Height - 100, Form.rtbText.Height)
    End Sub

    <Fact>
    Public Sub SubMainStartsTheNotepad()
        Using p = Process.Start("mono", """" & GetType(frmNotepad).Assembly.Location & """")
            Assert.False(p.WaitForExit(3000))
            p.Kill()
        End Using
    End Sub
End Class
