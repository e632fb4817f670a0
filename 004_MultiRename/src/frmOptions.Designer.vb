<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSuche = New System.Windows.Forms.Label()
        Me.txSuche = New System.Windows.Forms.TextBox()
        Me.lblErsetzen = New System.Windows.Forms.Label()
        Me.txErsetzen = New System.Windows.Forms.TextBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblSuche
        '
        Me.lblSuche.AutoSize = True
        Me.lblSuche.Location = New System.Drawing.Point(12, 15)
        Me.lblSuche.Name = "lblSuche"
        Me.lblSuche.Text = "Suchen"
        '
        'txSuche
        '
        Me.txSuche.Location = New System.Drawing.Point(90, 12)
        Me.txSuche.Name = "txSuche"
        Me.txSuche.Size = New System.Drawing.Size(280, 20)
        Me.txSuche.TabIndex = 0
        '
        'lblErsetzen
        '
        Me.lblErsetzen.AutoSize = True
        Me.lblErsetzen.Location = New System.Drawing.Point(12, 41)
        Me.lblErsetzen.Name = "lblErsetzen"
        Me.lblErsetzen.Text = "Ersetzen durch"
        '
        'txErsetzen
        '
        Me.txErsetzen.Location = New System.Drawing.Point(90, 38)
        Me.txErsetzen.Name = "txErsetzen"
        Me.txErsetzen.Size = New System.Drawing.Size(280, 20)
        Me.txErsetzen.TabIndex = 1
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(90, 68)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(135, 26)
        Me.btnAdd.TabIndex = 2
        Me.btnAdd.Text = "Regel hinzufügen"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(235, 68)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(135, 26)
        Me.btnClear.TabIndex = 3
        Me.btnClear.Text = "Regeln löschen"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnAdd
        Me.ClientSize = New System.Drawing.Size(384, 106)
        Me.Controls.Add(Me.lblSuche)
        Me.Controls.Add(Me.txSuche)
        Me.Controls.Add(Me.lblErsetzen)
        Me.Controls.Add(Me.txErsetzen)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnClear)
        Me.Name = "frmOptions"
        Me.Text = "Umbenennungs Optionen"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSuche As System.Windows.Forms.Label
    Friend WithEvents txSuche As System.Windows.Forms.TextBox
    Friend WithEvents lblErsetzen As System.Windows.Forms.Label
    Friend WithEvents txErsetzen As System.Windows.Forms.TextBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
End Class
