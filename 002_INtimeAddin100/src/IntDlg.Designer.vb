<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IntDlg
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
        Me.IDC_IRQ = New System.Windows.Forms.TextBox
        Me.LabelIrq = New System.Windows.Forms.Label
        Me.IDC_MAXINT = New System.Windows.Forms.TextBox
        Me.LabelMaxint = New System.Windows.Forms.Label
        Me.IDC_VEN = New System.Windows.Forms.TextBox
        Me.LabelVen = New System.Windows.Forms.Label
        Me.IDC_DEV = New System.Windows.Forms.TextBox
        Me.LabelDev = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.IDC_STACKSIZE = New System.Windows.Forms.TextBox
        Me.LabelStack = New System.Windows.Forms.Label
        Me.IDC_PRIO = New System.Windows.Forms.TextBox
        Me.LabelPrio = New System.Windows.Forms.Label
        Me.IDOK = New System.Windows.Forms.Button
        Me.IDC_MYHELP = New System.Windows.Forms.Button
        Me.IDCANCEL = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.IDC_NAME)
        Me.GroupBox1.Controls.Add(Me.LabelName)
        Me.GroupBox1.Controls.Add(Me.IDC_IRQ)
        Me.GroupBox1.Controls.Add(Me.LabelIrq)
        Me.GroupBox1.Controls.Add(Me.IDC_MAXINT)
        Me.GroupBox1.Controls.Add(Me.LabelMaxint)
        Me.GroupBox1.Controls.Add(Me.IDC_VEN)
        Me.GroupBox1.Controls.Add(Me.LabelVen)
        Me.GroupBox1.Controls.Add(Me.IDC_DEV)
        Me.GroupBox1.Controls.Add(Me.LabelDev)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(448, 180)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Interrupt Handling"
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(24, 24)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "&Catalog the thread with this name:"
        '
        'IDC_NAME
        '
        Me.IDC_NAME.Location = New System.Drawing.Point(240, 21)
        Me.IDC_NAME.Name = "IDC_NAME"
        Me.IDC_NAME.Size = New System.Drawing.Size(168, 20)
        Me.IDC_NAME.TabIndex = 1
        '
        'LabelIrq
        '
        Me.LabelIrq.AutoSize = True
        Me.LabelIrq.Location = New System.Drawing.Point(24, 54)
        Me.LabelIrq.Name = "LabelIrq"
        Me.LabelIrq.TabIndex = 2
        Me.LabelIrq.Text = "Interrupt &level:"
        '
        'IDC_IRQ
        '
        Me.IDC_IRQ.Location = New System.Drawing.Point(240, 51)
        Me.IDC_IRQ.Name = "IDC_IRQ"
        Me.IDC_IRQ.Size = New System.Drawing.Size(85, 20)
        Me.IDC_IRQ.TabIndex = 3
        '
        'LabelMaxint
        '
        Me.LabelMaxint.AutoSize = True
        Me.LabelMaxint.Location = New System.Drawing.Point(24, 84)
        Me.LabelMaxint.Name = "LabelMaxint"
        Me.LabelMaxint.TabIndex = 4
        Me.LabelMaxint.Text = "&Maximum number of queued interrupts:"
        '
        'IDC_MAXINT
        '
        Me.IDC_MAXINT.Location = New System.Drawing.Point(240, 81)
        Me.IDC_MAXINT.Name = "IDC_MAXINT"
        Me.IDC_MAXINT.Size = New System.Drawing.Size(85, 20)
        Me.IDC_MAXINT.TabIndex = 5
        '
        'LabelVen
        '
        Me.LabelVen.AutoSize = True
        Me.LabelVen.Location = New System.Drawing.Point(24, 114)
        Me.LabelVen.Name = "LabelVen"
        Me.LabelVen.TabIndex = 6
        Me.LabelVen.Text = "PCI &vendor ID (0 for none):"
        '
        'IDC_VEN
        '
        Me.IDC_VEN.Location = New System.Drawing.Point(240, 111)
        Me.IDC_VEN.Name = "IDC_VEN"
        Me.IDC_VEN.Size = New System.Drawing.Size(85, 20)
        Me.IDC_VEN.TabIndex = 7
        '
        'LabelDev
        '
        Me.LabelDev.AutoSize = True
        Me.LabelDev.Location = New System.Drawing.Point(24, 144)
        Me.LabelDev.Name = "LabelDev"
        Me.LabelDev.TabIndex = 8
        Me.LabelDev.Text = "PCI &device ID (0 for none):"
        '
        'IDC_DEV
        '
        Me.IDC_DEV.Location = New System.Drawing.Point(240, 141)
        Me.IDC_DEV.Name = "IDC_DEV"
        Me.IDC_DEV.Size = New System.Drawing.Size(85, 20)
        Me.IDC_DEV.TabIndex = 9
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.IDC_STACKSIZE)
        Me.GroupBox2.Controls.Add(Me.LabelStack)
        Me.GroupBox2.Controls.Add(Me.IDC_PRIO)
        Me.GroupBox2.Controls.Add(Me.LabelPrio)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 208)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(448, 89)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Thread properties"
        '
        'LabelPrio
        '
        Me.LabelPrio.AutoSize = True
        Me.LabelPrio.Location = New System.Drawing.Point(24, 24)
        Me.LabelPrio.Name = "LabelPrio"
        Me.LabelPrio.TabIndex = 0
        Me.LabelPrio.Text = "Thread pr&iority:"
        '
        'IDC_PRIO
        '
        Me.IDC_PRIO.Location = New System.Drawing.Point(240, 21)
        Me.IDC_PRIO.Name = "IDC_PRIO"
        Me.IDC_PRIO.Size = New System.Drawing.Size(100, 20)
        Me.IDC_PRIO.TabIndex = 1
        '
        'LabelStack
        '
        Me.LabelStack.AutoSize = True
        Me.LabelStack.Location = New System.Drawing.Point(24, 54)
        Me.LabelStack.Name = "LabelStack"
        Me.LabelStack.TabIndex = 2
        Me.LabelStack.Text = "Stack si&ze in kilobytes:"
        '
        'IDC_STACKSIZE
        '
        Me.IDC_STACKSIZE.Location = New System.Drawing.Point(240, 51)
        Me.IDC_STACKSIZE.Name = "IDC_STACKSIZE"
        Me.IDC_STACKSIZE.Size = New System.Drawing.Size(100, 20)
        Me.IDC_STACKSIZE.TabIndex = 3
        '
        'IDOK
        '
        Me.IDOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.IDOK.Location = New System.Drawing.Point(12, 314)
        Me.IDOK.Name = "IDOK"
        Me.IDOK.Size = New System.Drawing.Size(180, 23)
        Me.IDOK.TabIndex = 2
        Me.IDOK.Text = "OK"
        Me.IDOK.UseVisualStyleBackColor = True
        '
        'IDC_MYHELP
        '
        Me.IDC_MYHELP.Location = New System.Drawing.Point(198, 314)
        Me.IDC_MYHELP.Name = "IDC_MYHELP"
        Me.IDC_MYHELP.Size = New System.Drawing.Size(75, 23)
        Me.IDC_MYHELP.TabIndex = 3
        Me.IDC_MYHELP.Text = "&Help"
        Me.IDC_MYHELP.UseVisualStyleBackColor = True
        '
        'IDCANCEL
        '
        Me.IDCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.IDCANCEL.Location = New System.Drawing.Point(279, 314)
        Me.IDCANCEL.Name = "IDCANCEL"
        Me.IDCANCEL.Size = New System.Drawing.Size(181, 23)
        Me.IDCANCEL.TabIndex = 4
        Me.IDCANCEL.Text = "Cancel"
        Me.IDCANCEL.UseVisualStyleBackColor = True
        '
        'IntDlg
        '
        Me.AcceptButton = Me.IDOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.IDCANCEL
        Me.ClientSize = New System.Drawing.Size(472, 349)
        Me.Controls.Add(Me.IDCANCEL)
        Me.Controls.Add(Me.IDC_MYHELP)
        Me.Controls.Add(Me.IDOK)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IntDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "INtime Change RT Process"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents IDC_NAME As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents IDC_IRQ As System.Windows.Forms.TextBox
    Friend WithEvents LabelIrq As System.Windows.Forms.Label
    Friend WithEvents IDC_MAXINT As System.Windows.Forms.TextBox
    Friend WithEvents LabelMaxint As System.Windows.Forms.Label
    Friend WithEvents IDC_VEN As System.Windows.Forms.TextBox
    Friend WithEvents LabelVen As System.Windows.Forms.Label
    Friend WithEvents IDC_DEV As System.Windows.Forms.TextBox
    Friend WithEvents LabelDev As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents IDC_PRIO As System.Windows.Forms.TextBox
    Friend WithEvents LabelPrio As System.Windows.Forms.Label
    Friend WithEvents IDC_STACKSIZE As System.Windows.Forms.TextBox
    Friend WithEvents LabelStack As System.Windows.Forms.Label
    Friend WithEvents IDOK As System.Windows.Forms.Button
    Friend WithEvents IDC_MYHELP As System.Windows.Forms.Button
    Friend WithEvents IDCANCEL As System.Windows.Forms.Button
End Class
