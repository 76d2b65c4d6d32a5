Namespace Notepad.NET
Partial Class frmOm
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblOm = New System.Windows.Forms.Label
        Me.btnStang = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(174, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Gjord av: Erik Exempelsson"
        '
        'lblOm
        '
        Me.lblOm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOm.Name = "lblOm"
        Me.lblOm.Size = New System.Drawing.Size(360, 72)
        Me.lblOm.TabIndex = 1
        Me.lblOm.Text = "Label2"
        '
        'btnStang
        '
        Me.btnStang.Location = New System.Drawing.Point(280, 96)
        Me.btnStang.Name = "btnStang"
        Me.btnStang.TabIndex = 2
        Me.btnStang.Text = "Stäng"
        '
        'frmOm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(360, 126)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnStang, Me.lblOm, Me.Label1})
        Me.Name = "frmOm"
        Me.Text = "Om Notepad.NET"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents btnStang As System.Windows.Forms.Button
    Friend WithEvents lblOm As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
End Namespace
