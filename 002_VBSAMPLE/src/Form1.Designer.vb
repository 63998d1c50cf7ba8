Partial Class Form1
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents IPPC As System.Windows.Forms.TextBox
	Friend WithEvents PORTPC As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents WVAL As System.Windows.Forms.TextBox
	Friend WithEvents BTNPC As System.Windows.Forms.Button
	Friend WithEvents Label As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.IPPC = New System.Windows.Forms.TextBox
		Me.PORTPC = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.BTNPC = New System.Windows.Forms.Button
		Me.Label = New System.Windows.Forms.Label
		Me.WVAL = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'IPPC
		'
		Me.IPPC.Location = New System.Drawing.Point(72, 16)
		Me.IPPC.Name = "IPPC"
		Me.IPPC.Size = New System.Drawing.Size(152, 19)
		Me.IPPC.TabIndex = 0
		Me.IPPC.Text = "192.168.0.90"
		Me.IPPC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		'
		'PORTPC
		'
		Me.PORTPC.Location = New System.Drawing.Point(72, 48)
		Me.PORTPC.Name = "PORTPC"
		Me.PORTPC.Size = New System.Drawing.Size(56, 19)
		Me.PORTPC.TabIndex = 4
		Me.PORTPC.Text = "56346"
		Me.PORTPC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(16, 48)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(48, 16)
		Me.Label2.TabIndex = 13
		Me.Label2.Text = "PORT #"
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(16, 16)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(40, 16)
		Me.Label1.TabIndex = 12
		Me.Label1.Text = "IP add."
		'
		'BTNPC
		'
		Me.BTNPC.Location = New System.Drawing.Point(144, 48)
		Me.BTNPC.Name = "BTNPC"
		Me.BTNPC.TabIndex = 14
		Me.BTNPC.Text = "Test"
		'
		'Label
		'
		Me.Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Label.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Label.Location = New System.Drawing.Point(16, 112)
		Me.Label.Name = "Label"
		Me.Label.Size = New System.Drawing.Size(224, 120)
		Me.Label.TabIndex = 15
		'
		'WVAL
		'
		Me.WVAL.Location = New System.Drawing.Point(88, 80)
		Me.WVAL.Name = "WVAL"
		Me.WVAL.Size = New System.Drawing.Size(136, 19)
		Me.WVAL.TabIndex = 16
		Me.WVAL.Text = "0xAA"
		Me.WVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(16, 80)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(72, 16)
		Me.Label3.TabIndex = 17
		Me.Label3.Text = "Parameter"
		'
		'Form1
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
		Me.ClientSize = New System.Drawing.Size(256, 245)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label3, Me.WVAL, Me.Label, Me.IPPC, Me.BTNPC, Me.Label2, Me.Label1, Me.PORTPC})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.Name = "Form1"
		Me.Text = "VBSAMPLE"
		Me.ResumeLayout(False)

	End Sub

End Class
