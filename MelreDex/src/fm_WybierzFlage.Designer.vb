<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_WybierzFlage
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.lb_Info = New System.Windows.Forms.Label()
        Me.bt_OK = New System.Windows.Forms.Button()
        Me.bt_Anuluj = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lb_Info
        '
        Me.lb_Info.AutoSize = True
        Me.lb_Info.Location = New System.Drawing.Point(12, 9)
        Me.lb_Info.Name = "lb_Info"
        Me.lb_Info.Size = New System.Drawing.Size(196, 13)
        Me.lb_Info.TabIndex = 3
        Me.lb_Info.Text = "Wybierz wolny numer flagi (obrazek flagi):"
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Location = New System.Drawing.Point(12, 28)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(236, 250)
        Me.dgv.TabIndex = 0
        '
        'bt_OK
        '
        Me.bt_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_OK.Location = New System.Drawing.Point(92, 288)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(75, 26)
        Me.bt_OK.TabIndex = 1
        Me.bt_OK.Text = "&OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_Anuluj
        '
        Me.bt_Anuluj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_Anuluj.Location = New System.Drawing.Point(173, 288)
        Me.bt_Anuluj.Name = "bt_Anuluj"
        Me.bt_Anuluj.Size = New System.Drawing.Size(75, 26)
        Me.bt_Anuluj.TabIndex = 2
        Me.bt_Anuluj.Text = "&Anuluj"
        Me.bt_Anuluj.UseVisualStyleBackColor = True
        '
        'fm_WybierzFlage
        '
        Me.AcceptButton = Me.bt_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_Anuluj
        Me.ClientSize = New System.Drawing.Size(260, 326)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.lb_Info)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.bt_Anuluj)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(220, 200)
        Me.Name = "fm_WybierzFlage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Wybór numeru flagi"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents lb_Info As System.Windows.Forms.Label
    Friend WithEvents bt_OK As System.Windows.Forms.Button
    Friend WithEvents bt_Anuluj As System.Windows.Forms.Button
End Class
