<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectDeviceDlg
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
    Me.OK_Button = New System.Windows.Forms.Button
    Me.Cancel_Button = New System.Windows.Forms.Button
    Me.GroupBox2 = New System.Windows.Forms.GroupBox
    Me.grpSerial = New System.Windows.Forms.GroupBox
    Me.cmbComPorts = New System.Windows.Forms.ComboBox
    Me.btnRefreshPorts = New System.Windows.Forms.Button
    Me.rbnSerial = New System.Windows.Forms.RadioButton
    Me.rbnEthernet = New System.Windows.Forms.RadioButton
    Me.grpEth = New System.Windows.Forms.GroupBox
    Me.grpName = New System.Windows.Forms.GroupBox
    Me.txtName = New System.Windows.Forms.TextBox
    Me.grpEthernet = New System.Windows.Forms.GroupBox
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me.portTxt = New System.Windows.Forms.TextBox
    Me.iptxtAddress = New ipTextbox.ipTextBox
    Me.btnFactoryDefaultAddress = New System.Windows.Forms.Button
    Me.rbnByName = New System.Windows.Forms.RadioButton
    Me.rbnByIP = New System.Windows.Forms.RadioButton
    Me.GroupBox3 = New System.Windows.Forms.GroupBox
    Me.RadioButton6 = New System.Windows.Forms.RadioButton
    Me.RadioButton5 = New System.Windows.Forms.RadioButton
    Me.RadioButton4 = New System.Windows.Forms.RadioButton
    Me.RadioButton3 = New System.Windows.Forms.RadioButton
    Me.RadioButton2 = New System.Windows.Forms.RadioButton
    Me.RadioButton1 = New System.Windows.Forms.RadioButton
    Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
    Me.TableLayoutPanel1.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.grpSerial.SuspendLayout()
    Me.grpEth.SuspendLayout()
    Me.grpName.SuspendLayout()
    Me.grpEthernet.SuspendLayout()
    Me.GroupBox3.SuspendLayout()
    Me.TableLayoutPanel2.SuspendLayout()
    Me.SuspendLayout()
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(99, 4)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 1
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
    Me.TableLayoutPanel1.TabIndex = 0
    '
    'OK_Button
    '
    Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.OK_Button.Location = New System.Drawing.Point(3, 3)
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(67, 23)
    Me.OK_Button.TabIndex = 0
    Me.OK_Button.Text = "OK"
    '
    'Cancel_Button
    '
    Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
    Me.Cancel_Button.TabIndex = 1
    Me.Cancel_Button.Text = "Cancel"
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.grpSerial)
    Me.GroupBox2.Controls.Add(Me.rbnSerial)
    Me.GroupBox2.Controls.Add(Me.rbnEthernet)
    Me.GroupBox2.Controls.Add(Me.grpEth)
    Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(288, 376)
    Me.GroupBox2.TabIndex = 0
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "Connection method"
    '
    'grpSerial
    '
    Me.grpSerial.Controls.Add(Me.cmbComPorts)
    Me.grpSerial.Controls.Add(Me.btnRefreshPorts)
    Me.grpSerial.Location = New System.Drawing.Point(16, 301)
    Me.grpSerial.Name = "grpSerial"
    Me.grpSerial.Size = New System.Drawing.Size(262, 51)
    Me.grpSerial.TabIndex = 3
    Me.grpSerial.TabStop = False
    Me.grpSerial.Text = "Select Port"
    '
    'cmbComPorts
    '
    Me.cmbComPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbComPorts.FormattingEnabled = True
    Me.cmbComPorts.Location = New System.Drawing.Point(115, 19)
    Me.cmbComPorts.Name = "cmbComPorts"
    Me.cmbComPorts.Size = New System.Drawing.Size(128, 21)
    Me.cmbComPorts.TabIndex = 4
    '
    'btnRefreshPorts
    '
    Me.btnRefreshPorts.Location = New System.Drawing.Point(19, 18)
    Me.btnRefreshPorts.Name = "btnRefreshPorts"
    Me.btnRefreshPorts.Size = New System.Drawing.Size(75, 23)
    Me.btnRefreshPorts.TabIndex = 5
    Me.btnRefreshPorts.Text = "Refresh"
    Me.btnRefreshPorts.UseVisualStyleBackColor = True
    '
    'rbnSerial
    '
    Me.rbnSerial.AutoSize = True
    Me.rbnSerial.Location = New System.Drawing.Point(6, 278)
    Me.rbnSerial.Name = "rbnSerial"
    Me.rbnSerial.Size = New System.Drawing.Size(51, 17)
    Me.rbnSerial.TabIndex = 1
    Me.rbnSerial.Text = "Serial"
    Me.rbnSerial.UseVisualStyleBackColor = True
    '
    'rbnEthernet
    '
    Me.rbnEthernet.AutoSize = True
    Me.rbnEthernet.Location = New System.Drawing.Point(6, 19)
    Me.rbnEthernet.Name = "rbnEthernet"
    Me.rbnEthernet.Size = New System.Drawing.Size(65, 17)
    Me.rbnEthernet.TabIndex = 6
    Me.rbnEthernet.TabStop = True
    Me.rbnEthernet.Text = "Ethernet"
    Me.rbnEthernet.UseVisualStyleBackColor = True
    '
    'grpEth
    '
    Me.grpEth.Controls.Add(Me.grpName)
    Me.grpEth.Controls.Add(Me.grpEthernet)
    Me.grpEth.Controls.Add(Me.rbnByName)
    Me.grpEth.Controls.Add(Me.rbnByIP)
    Me.grpEth.Location = New System.Drawing.Point(16, 42)
    Me.grpEth.Name = "grpEth"
    Me.grpEth.Size = New System.Drawing.Size(262, 221)
    Me.grpEth.TabIndex = 5
    Me.grpEth.TabStop = False
    Me.grpEth.Text = "UDP"
    '
    'grpName
    '
    Me.grpName.Controls.Add(Me.txtName)
    Me.grpName.Location = New System.Drawing.Point(74, 143)
    Me.grpName.Name = "grpName"
    Me.grpName.Size = New System.Drawing.Size(178, 69)
    Me.grpName.TabIndex = 5
    Me.grpName.TabStop = False
    Me.grpName.Text = "Machine Name"
    '
    'txtName
    '
    Me.txtName.Location = New System.Drawing.Point(41, 30)
    Me.txtName.Name = "txtName"
    Me.txtName.Size = New System.Drawing.Size(128, 20)
    Me.txtName.TabIndex = 0
    '
    'grpEthernet
    '
    Me.grpEthernet.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.grpEthernet.Controls.Add(Me.Label2)
    Me.grpEthernet.Controls.Add(Me.Label1)
    Me.grpEthernet.Controls.Add(Me.portTxt)
    Me.grpEthernet.Controls.Add(Me.iptxtAddress)
    Me.grpEthernet.Controls.Add(Me.btnFactoryDefaultAddress)
    Me.grpEthernet.Location = New System.Drawing.Point(74, 22)
    Me.grpEthernet.Name = "grpEthernet"
    Me.grpEthernet.Size = New System.Drawing.Size(178, 107)
    Me.grpEthernet.TabIndex = 2
    Me.grpEthernet.TabStop = False
    Me.grpEthernet.Text = "Enter IP address And Port"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(10, 25)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(20, 13)
    Me.Label2.TabIndex = 4
    Me.Label2.Text = "IP:"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(9, 52)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(29, 13)
    Me.Label1.TabIndex = 3
    Me.Label1.Text = "Port:"
    '
    'portTxt
    '
    Me.portTxt.Location = New System.Drawing.Point(41, 48)
    Me.portTxt.Name = "portTxt"
    Me.portTxt.Size = New System.Drawing.Size(128, 20)
    Me.portTxt.TabIndex = 2
    Me.portTxt.Text = "50000"
    Me.portTxt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'iptxtAddress
    '
    Me.iptxtAddress.BackColor = System.Drawing.SystemColors.Window
    Me.iptxtAddress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.iptxtAddress.ForeColor = System.Drawing.SystemColors.WindowText
    Me.iptxtAddress.IPaddress = "0.0.0.0"
    Me.iptxtAddress.Location = New System.Drawing.Point(41, 18)
    Me.iptxtAddress.Name = "iptxtAddress"
    Me.iptxtAddress.rangeAEnabled = True
    Me.iptxtAddress.rangeAMaximun = CType(255, Byte)
    Me.iptxtAddress.rangeAMininum = CType(0, Byte)
    Me.iptxtAddress.RangeAValue = CType(0, Byte)
    Me.iptxtAddress.rangeBEnabled = True
    Me.iptxtAddress.rangeBMaximun = CType(255, Byte)
    Me.iptxtAddress.rangeBMininum = CType(0, Byte)
    Me.iptxtAddress.RangeBValue = CType(0, Byte)
    Me.iptxtAddress.rangeCEnabled = True
    Me.iptxtAddress.rangeCMaximun = CType(255, Byte)
    Me.iptxtAddress.rangeCMininum = CType(0, Byte)
    Me.iptxtAddress.RangeCValue = CType(0, Byte)
    Me.iptxtAddress.rangeDEnabled = True
    Me.iptxtAddress.rangeDMaximun = CType(255, Byte)
    Me.iptxtAddress.rangeDMininum = CType(0, Byte)
    Me.iptxtAddress.RangeDValue = CType(0, Byte)
    Me.iptxtAddress.Size = New System.Drawing.Size(128, 24)
    Me.iptxtAddress.TabIndex = 0
    '
    'btnFactoryDefaultAddress
    '
    Me.btnFactoryDefaultAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
    Me.btnFactoryDefaultAddress.Location = New System.Drawing.Point(42, 74)
    Me.btnFactoryDefaultAddress.Name = "btnFactoryDefaultAddress"
    Me.btnFactoryDefaultAddress.Size = New System.Drawing.Size(127, 20)
    Me.btnFactoryDefaultAddress.TabIndex = 1
    Me.btnFactoryDefaultAddress.Text = "Factory Default Address"
    Me.btnFactoryDefaultAddress.UseVisualStyleBackColor = True
    '
    'rbnByName
    '
    Me.rbnByName.AutoSize = True
    Me.rbnByName.Location = New System.Drawing.Point(6, 143)
    Me.rbnByName.Name = "rbnByName"
    Me.rbnByName.Size = New System.Drawing.Size(68, 17)
    Me.rbnByName.TabIndex = 2
    Me.rbnByName.Text = "By Name"
    Me.rbnByName.UseVisualStyleBackColor = True
    '
    'rbnByIP
    '
    Me.rbnByIP.AutoSize = True
    Me.rbnByIP.Location = New System.Drawing.Point(6, 22)
    Me.rbnByIP.Name = "rbnByIP"
    Me.rbnByIP.Size = New System.Drawing.Size(50, 17)
    Me.rbnByIP.TabIndex = 0
    Me.rbnByIP.Text = "By IP"
    Me.rbnByIP.UseVisualStyleBackColor = True
    '
    'GroupBox3
    '
    Me.GroupBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.GroupBox3.AutoSize = True
    Me.GroupBox3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.GroupBox3.Controls.Add(Me.RadioButton6)
    Me.GroupBox3.Controls.Add(Me.RadioButton5)
    Me.GroupBox3.Controls.Add(Me.RadioButton4)
    Me.GroupBox3.Controls.Add(Me.RadioButton3)
    Me.GroupBox3.Controls.Add(Me.RadioButton2)
    Me.GroupBox3.Controls.Add(Me.RadioButton1)
    Me.GroupBox3.Location = New System.Drawing.Point(342, 271)
    Me.GroupBox3.Name = "GroupBox3"
    Me.GroupBox3.Size = New System.Drawing.Size(148, 101)
    Me.GroupBox3.TabIndex = 4
    Me.GroupBox3.TabStop = False
    Me.GroupBox3.Text = "Select COM port"
    Me.GroupBox3.Visible = False
    '
    'RadioButton6
    '
    Me.RadioButton6.AutoSize = True
    Me.RadioButton6.Location = New System.Drawing.Point(84, 65)
    Me.RadioButton6.Name = "RadioButton6"
    Me.RadioButton6.Size = New System.Drawing.Size(58, 17)
    Me.RadioButton6.TabIndex = 0
    Me.RadioButton6.TabStop = True
    Me.RadioButton6.Text = "COM 6"
    Me.RadioButton6.UseVisualStyleBackColor = True
    '
    'RadioButton5
    '
    Me.RadioButton5.AutoSize = True
    Me.RadioButton5.Location = New System.Drawing.Point(84, 42)
    Me.RadioButton5.Name = "RadioButton5"
    Me.RadioButton5.Size = New System.Drawing.Size(58, 17)
    Me.RadioButton5.TabIndex = 0
    Me.RadioButton5.TabStop = True
    Me.RadioButton5.Text = "COM 5"
    Me.RadioButton5.UseVisualStyleBackColor = True
    '
    'RadioButton4
    '
    Me.RadioButton4.AutoSize = True
    Me.RadioButton4.Location = New System.Drawing.Point(84, 19)
    Me.RadioButton4.Name = "RadioButton4"
    Me.RadioButton4.Size = New System.Drawing.Size(58, 17)
    Me.RadioButton4.TabIndex = 0
    Me.RadioButton4.TabStop = True
    Me.RadioButton4.Text = "COM 4"
    Me.RadioButton4.UseVisualStyleBackColor = True
    '
    'RadioButton3
    '
    Me.RadioButton3.AutoSize = True
    Me.RadioButton3.Location = New System.Drawing.Point(6, 65)
    Me.RadioButton3.Name = "RadioButton3"
    Me.RadioButton3.Size = New System.Drawing.Size(58, 17)
    Me.RadioButton3.TabIndex = 0
    Me.RadioButton3.TabStop = True
    Me.RadioButton3.Text = "COM 3"
    Me.RadioButton3.UseVisualStyleBackColor = True
    '
    'RadioButton2
    '
    Me.RadioButton2.AutoSize = True
    Me.RadioButton2.Location = New System.Drawing.Point(6, 42)
    Me.RadioButton2.Name = "RadioButton2"
    Me.RadioButton2.Size = New System.Drawing.Size(58, 17)
    Me.RadioButton2.TabIndex = 0
    Me.RadioButton2.TabStop = True
    Me.RadioButton2.Text = "COM 2"
    Me.RadioButton2.UseVisualStyleBackColor = True
    '
    'RadioButton1
    '
    Me.RadioButton1.AutoSize = True
    Me.RadioButton1.Location = New System.Drawing.Point(6, 19)
    Me.RadioButton1.Name = "RadioButton1"
    Me.RadioButton1.Size = New System.Drawing.Size(58, 17)
    Me.RadioButton1.TabIndex = 0
    Me.RadioButton1.TabStop = True
    Me.RadioButton1.Text = "COM 1"
    Me.RadioButton1.UseVisualStyleBackColor = True
    '
    'TableLayoutPanel2
    '
    Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TableLayoutPanel2.ColumnCount = 1
    Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 0, 0)
    Me.TableLayoutPanel2.Location = New System.Drawing.Point(52, 394)
    Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
    Me.TableLayoutPanel2.RowCount = 1
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel2.Size = New System.Drawing.Size(248, 36)
    Me.TableLayoutPanel2.TabIndex = 1
    '
    'ConnectDeviceDlg
    '
    Me.AcceptButton = Me.OK_Button
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(304, 433)
    Me.Controls.Add(Me.TableLayoutPanel2)
    Me.Controls.Add(Me.GroupBox3)
    Me.Controls.Add(Me.GroupBox2)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ConnectDeviceDlg"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Connect"
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox2.PerformLayout()
    Me.grpSerial.ResumeLayout(False)
    Me.grpEth.ResumeLayout(False)
    Me.grpEth.PerformLayout()
    Me.grpName.ResumeLayout(False)
    Me.grpName.PerformLayout()
    Me.grpEthernet.ResumeLayout(False)
    Me.grpEthernet.PerformLayout()
    Me.GroupBox3.ResumeLayout(False)
    Me.GroupBox3.PerformLayout()
    Me.TableLayoutPanel2.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents rbnByIP As System.Windows.Forms.RadioButton
  Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
  Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
  Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents grpEthernet As System.Windows.Forms.GroupBox
  Friend WithEvents iptxtAddress As ipTextbox.ipTextBox
  Friend WithEvents grpSerial As System.Windows.Forms.GroupBox
  Friend WithEvents cmbComPorts As System.Windows.Forms.ComboBox
  Friend WithEvents btnRefreshPorts As System.Windows.Forms.Button
  Friend WithEvents btnFactoryDefaultAddress As System.Windows.Forms.Button
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents portTxt As System.Windows.Forms.TextBox
  Friend WithEvents grpName As System.Windows.Forms.GroupBox
  Friend WithEvents rbnByName As System.Windows.Forms.RadioButton
  Friend WithEvents rbnSerial As System.Windows.Forms.RadioButton
  Friend WithEvents txtName As System.Windows.Forms.TextBox
  Friend WithEvents grpEth As System.Windows.Forms.GroupBox
  Friend WithEvents rbnEthernet As System.Windows.Forms.RadioButton

End Class
