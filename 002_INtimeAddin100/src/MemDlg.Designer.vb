<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MemDlg
    Inherits INtimeAddin100.Dlg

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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.IDC_NAME = New System.Windows.Forms.TextBox
        Me.LabelName = New System.Windows.Forms.Label
        Me.IDC_SIZE = New System.Windows.Forms.TextBox
        Me.LabelSize = New System.Windows.Forms.Label
        Me.IDOK = New System.Windows.Forms.Button
        Me.IDC_MYHELP = New System.Windows.Forms.Button
        Me.IDCANCEL = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.IDC_NAME)
        Me.GroupBox1.Controls.Add(Me.LabelName)
        Me.GroupBox1.Controls.Add(Me.IDC_SIZE)
        Me.GroupBox1.Controls.Add(Me.LabelSize)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(448, 90)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Shared Memory Allocation"
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(24, 24)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "&Catalog the memory with this name:"
        '
        'IDC_NAME
        '
        Me.IDC_NAME.Location = New System.Drawing.Point(240, 21)
        Me.IDC_NAME.Name = "IDC_NAME"
        Me.IDC_NAME.Size = New System.Drawing.Size(168, 20)
        Me.IDC_NAME.TabIndex = 1
        '
        'LabelSize
        '
        Me.LabelSize.AutoSize = True
        Me.LabelSize.Location = New System.Drawing.Point(24, 54)
        Me.LabelSize.Name = "LabelSize"
        Me.LabelSize.TabIndex = 2
        Me.LabelSize.Text = "&Size in kilobytes:"
        '
        'IDC_SIZE
        '
        Me.IDC_SIZE.Location = New System.Drawing.Point(240, 51)
        Me.IDC_SIZE.Name = "IDC_SIZE"
        Me.IDC_SIZE.Size = New System.Drawing.Size(85, 20)
        Me.IDC_SIZE.TabIndex = 3
        '
        'IDOK
        '
        Me.IDOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.IDOK.Location = New System.Drawing.Point(12, 119)
        Me.IDOK.Name = "IDOK"
        Me.IDOK.Size = New System.Drawing.Size(180, 23)
        Me.IDOK.TabIndex = 2
        Me.IDOK.Text = "OK"
        Me.IDOK.UseVisualStyleBackColor = True
        '
        'IDC_MYHELP
        '
        Me.IDC_MYHELP.Location = New System.Drawing.Point(198, 119)
        Me.IDC_MYHELP.Name = "IDC_MYHELP"
        Me.IDC_MYHELP.Size = New System.Drawing.Size(75, 23)
        Me.IDC_MYHELP.TabIndex = 3
        Me.IDC_MYHELP.Text = "&Help"
        Me.IDC_MYHELP.UseVisualStyleBackColor = True
        '
        'IDCANCEL
        '
        Me.IDCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.IDCANCEL.Location = New System.Drawing.Point(279, 119)
        Me.IDCANCEL.Name = "IDCANCEL"
        Me.IDCANCEL.Size = New System.Drawing.Size(181, 23)
        Me.IDCANCEL.TabIndex = 4
        Me.IDCANCEL.Text = "Cancel"
        Me.IDCANCEL.UseVisualStyleBackColor = True
        '
        'MemDlg
        '
        Me.AcceptButton = Me.IDOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.IDCANCEL
        Me.ClientSize = New System.Drawing.Size(472, 154)
        Me.Controls.Add(Me.IDCANCEL)
        Me.Controls.Add(Me.IDC_MYHELP)
        Me.Controls.Add(Me.IDOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MemDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "INtime Change RT Process"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents IDC_NAME As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents IDC_SIZE As System.Windows.Forms.TextBox
    Friend WithEvents LabelSize As System.Windows.Forms.Label
    Friend WithEvents IDOK As System.Windows.Forms.Button
    Friend WithEvents IDC_MYHELP As System.Windows.Forms.Button
    Friend WithEvents IDCANCEL As System.Windows.Forms.Button
End Class
