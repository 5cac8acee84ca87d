<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JK_Form_Status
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
        Me.RTB_Status = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'RTB_Status
        '
        Me.RTB_Status.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RTB_Status.Name = "RTB_Status"
        Me.RTB_Status.ReadOnly = True
        '
        'JK_Form_Status
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 300)
        Me.Controls.Add(Me.RTB_Status)
        Me.Name = "JK_Form_Status"
        Me.Text = "Status"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents RTB_Status As System.Windows.Forms.RichTextBox
End Class
