<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerDlg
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
        Me.IDC_QSIZE = New System.Windows.Forms.TextBox
        Me.IDC_CQSIZE = New System.Windows.Forms.Label
        Me.IDC_MAXMSG = New System.Windows.Forms.TextBox
        Me.IDC_CMAXMSG = New System.Windows.Forms.Label
        Me.IDC_NAME = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.IDC_TYPE = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.IDC_STACKSIZE = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.IDC_PRIO = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.IDOK = New System.Windows.Forms.Button
        Me.IDC_MYHELP = New System.Windows.Forms.Button
        Me.IDCANCEL = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.IDC_QSIZE)
        Me.GroupBox1.Controls.Add(Me.IDC_CQSIZE)
        Me.GroupBox1.Controls.Add(Me.IDC_MAXMSG)
        Me.GroupBox1.Controls.Add(Me.IDC_CMAXMSG)
        Me.GroupBox1.Controls.Add(Me.IDC_NAME)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.IDC_TYPE)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(448, 146)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mailbox or Semaphore Thread"
        '
        'IDC_QSIZE
        '
        Me.IDC_QSIZE.Location = New System.Drawing.Point(240, 111)
        Me.IDC_QSIZE.Name = "IDC_QSIZE"
        Me.IDC_QSIZE.Size = New System.Drawing.Size(85, 20)
        Me.IDC_QSIZE.TabIndex = 7
        '
        'IDC_CQSIZE
        '
        Me.IDC_CQSIZE.AutoSize = True
        Me.IDC_CQSIZE.Location = New System.Drawing.Point(24, 114)
        Me.IDC_CQSIZE.Name = "IDC_CQSIZE"
        Me.IDC_CQSIZE.Size = New System.Drawing.Size(108, 13)
        Me.IDC_CQSIZE.TabIndex = 6
        Me.IDC_CQSIZE.Text = "Maximum q&ueue size:"
        '
        'IDC_MAXMSG
        '
        Me.IDC_MAXMSG.Location = New System.Drawing.Point(240, 81)
        Me.IDC_MAXMSG.Name = "IDC_MAXMSG"
        Me.IDC_MAXMSG.Size = New System.Drawing.Size(85, 20)
        Me.IDC_MAXMSG.TabIndex = 5
        '
        'IDC_CMAXMSG
        '
        Me.IDC_CMAXMSG.AutoSize = True
        Me.IDC_CMAXMSG.Location = New System.Drawing.Point(24, 84)
        Me.IDC_CMAXMSG.Name = "IDC_CMAXMSG"
        Me.IDC_CMAXMSG.Size = New System.Drawing.Size(120, 13)
        Me.IDC_CMAXMSG.TabIndex = 4
        Me.IDC_CMAXMSG.Text = "&Maximum message size:"
        '
        'IDC_NAME
        '
        Me.IDC_NAME.Location = New System.Drawing.Point(240, 51)
        Me.IDC_NAME.Name = "IDC_NAME"
        Me.IDC_NAME.Size = New System.Drawing.Size(168, 20)
        Me.IDC_NAME.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(166, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Catalog the object with this name:"
        '
        'IDC_TYPE
        '
        Me.IDC_TYPE.FormattingEnabled = True
        Me.IDC_TYPE.Items.AddRange(New Object() {"Data mailbox", "Object mailbox", "Low level mailbox", "Semaphore", "Low level semaphore"})
        Me.IDC_TYPE.Location = New System.Drawing.Point(240, 21)
        Me.IDC_TYPE.Name = "IDC_TYPE"
        Me.IDC_TYPE.Size = New System.Drawing.Size(168, 21)
        Me.IDC_TYPE.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(171, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Type of object that thread waits at:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.IDC_STACKSIZE)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.IDC_PRIO)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 174)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(448, 89)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Thread properties"
        '
        'IDC_STACKSIZE
        '
        Me.IDC_STACKSIZE.Location = New System.Drawing.Point(240, 51)
        Me.IDC_STACKSIZE.Name = "IDC_STACKSIZE"
        Me.IDC_STACKSIZE.Size = New System.Drawing.Size(100, 20)
        Me.IDC_STACKSIZE.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(24, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Stack si&ze in kilobytes:"
        '
        'IDC_PRIO
        '
        Me.IDC_PRIO.Location = New System.Drawing.Point(240, 21)
        Me.IDC_PRIO.Name = "IDC_PRIO"
        Me.IDC_PRIO.Size = New System.Drawing.Size(100, 20)
        Me.IDC_PRIO.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Thread pr&iority:"
        '
        'IDOK
        '
        Me.IDOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.IDOK.Location = New System.Drawing.Point(12, 280)
        Me.IDOK.Name = "IDOK"
        Me.IDOK.Size = New System.Drawing.Size(180, 23)
        Me.IDOK.TabIndex = 2
        Me.IDOK.Text = "OK"
        Me.IDOK.UseVisualStyleBackColor = True
        '
        'IDC_MYHELP
        '
        Me.IDC_MYHELP.Location = New System.Drawing.Point(198, 280)
        Me.IDC_MYHELP.Name = "IDC_MYHELP"
        Me.IDC_MYHELP.Size = New System.Drawing.Size(75, 23)
        Me.IDC_MYHELP.TabIndex = 3
        Me.IDC_MYHELP.Text = "&Help"
        Me.IDC_MYHELP.UseVisualStyleBackColor = True
        '
        'IDCANCEL
        '
        Me.IDCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.IDCANCEL.Location = New System.Drawing.Point(279, 280)
        Me.IDCANCEL.Name = "IDCANCEL"
        Me.IDCANCEL.Size = New System.Drawing.Size(181, 23)
        Me.IDCANCEL.TabIndex = 4
        Me.IDCANCEL.Text = "Cancel"
        Me.IDCANCEL.UseVisualStyleBackColor = True
        '
        'ServerDlg
        '
        Me.AcceptButton = Me.IDOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.IDCANCEL
        Me.ClientSize = New System.Drawing.Size(472, 315)
        Me.Controls.Add(Me.IDCANCEL)
        Me.Controls.Add(Me.IDC_MYHELP)
        Me.Controls.Add(Me.IDOK)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ServerDlg"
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
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents IDC_TYPE As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents IDC_QSIZE As System.Windows.Forms.TextBox
    Friend WithEvents IDC_CQSIZE As System.Windows.Forms.Label
    Friend WithEvents IDC_MAXMSG As System.Windows.Forms.TextBox
    Friend WithEvents IDC_CMAXMSG As System.Windows.Forms.Label
    Friend WithEvents IDC_NAME As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents IDC_PRIO As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents IDC_STACKSIZE As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents IDOK As System.Windows.Forms.Button
    Friend WithEvents IDC_MYHELP As System.Windows.Forms.Button
    Friend WithEvents IDCANCEL As System.Windows.Forms.Button
End Class
