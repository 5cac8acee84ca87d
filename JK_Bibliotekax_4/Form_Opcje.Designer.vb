<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Opcje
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
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.DGV_Parametr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Wartosc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_Parametr, Me.DGV_Wartosc})
        Me.DGV.Location = New System.Drawing.Point(12, 12)
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersVisible = False
        Me.DGV.Size = New System.Drawing.Size(560, 300)
        '
        'DGV_Parametr
        '
        Me.DGV_Parametr.HeaderText = "Parametr"
        Me.DGV_Parametr.Name = "DGV_Parametr"
        Me.DGV_Parametr.ReadOnly = True
        Me.DGV_Parametr.Width = 330
        '
        'DGV_Wartosc
        '
        Me.DGV_Wartosc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Wartosc.HeaderText = "Wartość"
        Me.DGV_Wartosc.Name = "DGV_Wartosc"
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.Location = New System.Drawing.Point(472, 320)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(100, 30)
        Me.Button_Zapisz.Text = "Zapisz"
        '
        'Form_Opcje
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.DGV)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Name = "Form_Opcje"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Opcje"
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents DGV As System.Windows.Forms.DataGridView
    Public WithEvents DGV_Parametr As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents DGV_Wartosc As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
End Class
