<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MenuDlg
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupRadio = New System.Windows.Forms.GroupBox()
        Me.IDC_MENUSERVER = New System.Windows.Forms.RadioButton()
        Me.IDC_MENUPOLL = New System.Windows.Forms.RadioButton()
        Me.IDC_MENUINT = New System.Windows.Forms.RadioButton()
        Me.IDC_MENUMEM = New System.Windows.Forms.RadioButton()
        Me.IDC_MENUCLIENT = New System.Windows.Forms.RadioButton()
        Me.IDC_ADD = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.IDC_ELEMENTS = New System.Windows.Forms.ListView()
        Me.IDC_DELELEMENT = New System.Windows.Forms.Button()
        Me.IDC_EDIT = New System.Windows.Forms.Button()
        Me.IDC_MYHELP = New System.Windows.Forms.Button()
        Me.IDCANCEL = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupRadio.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupRadio)
        Me.GroupBox1.Controls.Add(Me.IDC_ADD)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(231, 259)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Add an element to the real-time process"
        '
        'GroupRadio
        '
        Me.GroupRadio.BackColor = System.Drawing.SystemColors.Control
        Me.GroupRadio.Controls.Add(Me.IDC_MENUSERVER)
        Me.GroupRadio.Controls.Add(Me.IDC_MENUPOLL)
        Me.GroupRadio.Controls.Add(Me.IDC_MENUINT)
        Me.GroupRadio.Controls.Add(Me.IDC_MENUMEM)
        Me.GroupRadio.Controls.Add(Me.IDC_MENUCLIENT)
        Me.GroupRadio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupRadio.Location = New System.Drawing.Point(0, 29)
        Me.GroupRadio.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupRadio.Name = "GroupRadio"
        Me.GroupRadio.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupRadio.Size = New System.Drawing.Size(231, 177)
        Me.GroupRadio.TabIndex = 0
        Me.GroupRadio.TabStop = False
        Me.GroupRadio.Text = "Select an element (you can add an element more than once)"
        '
        'IDC_MENUSERVER
        '
        Me.IDC_MENUSERVER.AutoSize = True
        Me.IDC_MENUSERVER.Location = New System.Drawing.Point(9, 40)
        Me.IDC_MENUSERVER.Name = "IDC_MENUSERVER"
        Me.IDC_MENUSERVER.Size = New System.Drawing.Size(167, 17)
        Me.IDC_MENUSERVER.TabIndex = 0
        Me.IDC_MENUSERVER.TabStop = True
        Me.IDC_MENUSERVER.Text = "Mailbox or Semaphore &Thread"
        Me.IDC_MENUSERVER.UseVisualStyleBackColor = True
        '
        'IDC_MENUPOLL
        '
        Me.IDC_MENUPOLL.AutoSize = True
        Me.IDC_MENUPOLL.Location = New System.Drawing.Point(9, 68)
        Me.IDC_MENUPOLL.Name = "IDC_MENUPOLL"
        Me.IDC_MENUPOLL.Size = New System.Drawing.Size(217, 17)
        Me.IDC_MENUPOLL.TabIndex = 1
        Me.IDC_MENUPOLL.Text = "Thread that operates at a &regular interval"
        Me.IDC_MENUPOLL.UseVisualStyleBackColor = True
        '
        'IDC_MENUINT
        '
        Me.IDC_MENUINT.AutoSize = True
        Me.IDC_MENUINT.Location = New System.Drawing.Point(9, 96)
        Me.IDC_MENUINT.Name = "IDC_MENUINT"
        Me.IDC_MENUINT.Size = New System.Drawing.Size(109, 17)
        Me.IDC_MENUINT.TabIndex = 2
        Me.IDC_MENUINT.Text = "&Interrupt Handling"
        Me.IDC_MENUINT.UseVisualStyleBackColor = True
        '
        'IDC_MENUMEM
        '
        Me.IDC_MENUMEM.AutoSize = True
        Me.IDC_MENUMEM.Location = New System.Drawing.Point(9, 124)
        Me.IDC_MENUMEM.Name = "IDC_MENUMEM"
        Me.IDC_MENUMEM.Size = New System.Drawing.Size(148, 17)
        Me.IDC_MENUMEM.TabIndex = 3
        Me.IDC_MENUMEM.Text = "Shared &Memory Allocation"
        Me.IDC_MENUMEM.UseVisualStyleBackColor = True
        '
        'IDC_MENUCLIENT
        '
        Me.IDC_MENUCLIENT.AutoSize = True
        Me.IDC_MENUCLIENT.Location = New System.Drawing.Point(9, 152)
        Me.IDC_MENUCLIENT.Name = "IDC_MENUCLIENT"
        Me.IDC_MENUCLIENT.Size = New System.Drawing.Size(88, 17)
        Me.IDC_MENUCLIENT.TabIndex = 4
        Me.IDC_MENUCLIENT.Text = "C&lient Thread"
        Me.IDC_MENUCLIENT.UseVisualStyleBackColor = True
        '
        'IDC_ADD
        '
        Me.IDC_ADD.Location = New System.Drawing.Point(0, 230)
        Me.IDC_ADD.Name = "IDC_ADD"
        Me.IDC_ADD.Size = New System.Drawing.Size(229, 23)
        Me.IDC_ADD.TabIndex = 1
        Me.IDC_ADD.Text = "&Add element"
        Me.IDC_ADD.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.IDC_ELEMENTS)
        Me.GroupBox2.Controls.Add(Me.IDC_DELELEMENT)
        Me.GroupBox2.Controls.Add(Me.IDC_EDIT)
        Me.GroupBox2.Location = New System.Drawing.Point(249, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(213, 262)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Elements in real-time process"
        '
        'IDC_ELEMENTS
        '
        Me.IDC_ELEMENTS.Location = New System.Drawing.Point(0, 29)
        Me.IDC_ELEMENTS.MultiSelect = False
        Me.IDC_ELEMENTS.Name = "IDC_ELEMENTS"
        Me.IDC_ELEMENTS.Size = New System.Drawing.Size(213, 186)
        Me.IDC_ELEMENTS.TabIndex = 0
        Me.IDC_ELEMENTS.UseCompatibleStateImageBehavior = False
        '
        'IDC_DELELEMENT
        '
        Me.IDC_DELELEMENT.Location = New System.Drawing.Point(110, 230)
        Me.IDC_DELELEMENT.Name = "IDC_DELELEMENT"
        Me.IDC_DELELEMENT.Size = New System.Drawing.Size(101, 23)
        Me.IDC_DELELEMENT.TabIndex = 2
        Me.IDC_DELELEMENT.Text = "&Delete element"
        Me.IDC_DELELEMENT.UseVisualStyleBackColor = True
        '
        'IDC_EDIT
        '
        Me.IDC_EDIT.Location = New System.Drawing.Point(0, 230)
        Me.IDC_EDIT.Name = "IDC_EDIT"
        Me.IDC_EDIT.Size = New System.Drawing.Size(104, 23)
        Me.IDC_EDIT.TabIndex = 1
        Me.IDC_EDIT.Text = "&Edit element"
        Me.IDC_EDIT.UseVisualStyleBackColor = True
        '
        'IDC_MYHELP
        '
        Me.IDC_MYHELP.Location = New System.Drawing.Point(12, 280)
        Me.IDC_MYHELP.Name = "IDC_MYHELP"
        Me.IDC_MYHELP.Size = New System.Drawing.Size(225, 23)
        Me.IDC_MYHELP.TabIndex = 2
        Me.IDC_MYHELP.Text = "&Help"
        Me.IDC_MYHELP.UseVisualStyleBackColor = True
        '
        'IDCANCEL
        '
        Me.IDCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.IDCANCEL.Location = New System.Drawing.Point(243, 280)
        Me.IDCANCEL.Name = "IDCANCEL"
        Me.IDCANCEL.Size = New System.Drawing.Size(217, 23)
        Me.IDCANCEL.TabIndex = 3
        Me.IDCANCEL.Text = "&Close"
        Me.IDCANCEL.UseVisualStyleBackColor = True
        '
        'MenuDlg
        '
        Me.AcceptButton = Me.IDCANCEL
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.IDCANCEL
        Me.ClientSize = New System.Drawing.Size(472, 315)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.IDC_MYHELP)
        Me.Controls.Add(Me.IDCANCEL)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MenuDlg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupRadio.ResumeLayout(False)
        Me.GroupRadio.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents IDC_MENUCLIENT As System.Windows.Forms.RadioButton
    Friend WithEvents IDC_MENUMEM As System.Windows.Forms.RadioButton
    Friend WithEvents IDC_MENUINT As System.Windows.Forms.RadioButton
    Friend WithEvents IDC_MENUPOLL As System.Windows.Forms.RadioButton
    Friend WithEvents IDC_MENUSERVER As System.Windows.Forms.RadioButton
    Friend WithEvents IDC_ADD As System.Windows.Forms.Button
    Friend WithEvents IDC_MYHELP As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents IDC_DELELEMENT As System.Windows.Forms.Button
    Friend WithEvents IDC_EDIT As System.Windows.Forms.Button
    Friend WithEvents IDCANCEL As System.Windows.Forms.Button
    Friend WithEvents GroupRadio As System.Windows.Forms.GroupBox
    Friend WithEvents IDC_ELEMENTS As System.Windows.Forms.ListView
End Class
