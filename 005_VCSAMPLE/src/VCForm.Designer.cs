namespace VCSAMPLE {
	partial class VCForm {
		private System.Windows.Forms.TextBox tbHostName;
		private System.Windows.Forms.Button btnConnect;
		private System.Windows.Forms.TextBox tbSocketMessage;
		private System.Windows.Forms.TextBox tbPort;
		private System.Windows.Forms.Button btnProductCode;
		private System.Windows.Forms.Label labProductCode;
		private System.Windows.Forms.Button btnInfo;
		private System.Windows.Forms.Button btnWrite;
		private System.Windows.Forms.Label labInfo;
		private System.Windows.Forms.Button btnRead;
		private System.Windows.Forms.Label labRead;
		private System.Windows.Forms.TextBox tbWrite;
		private System.Windows.Forms.Label labWrite;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			components = new System.ComponentModel.Container();
			tbHostName = new System.Windows.Forms.TextBox();
			btnConnect = new System.Windows.Forms.Button();
			tbSocketMessage = new System.Windows.Forms.TextBox();
			tbPort = new System.Windows.Forms.TextBox();
			btnProductCode = new System.Windows.Forms.Button();
			labProductCode = new System.Windows.Forms.Label();
			btnInfo = new System.Windows.Forms.Button();
			btnWrite = new System.Windows.Forms.Button();
			labInfo = new System.Windows.Forms.Label();
			btnRead = new System.Windows.Forms.Button();
			labRead = new System.Windows.Forms.Label();
			tbWrite = new System.Windows.Forms.TextBox();
			labWrite = new System.Windows.Forms.Label();
			toolTip1 = new System.Windows.Forms.ToolTip(components);
			SuspendLayout();
			//
			// tbHostName
			//
			tbHostName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			tbHostName.Location = new System.Drawing.Point(142, 14);
			tbHostName.Name = "tbHostName";
			tbHostName.Size = new System.Drawing.Size(109, 19);
			tbHostName.TabIndex = 2;
			tbHostName.Text = "192.168.0.90";
			toolTip1.SetToolTip(tbHostName, "ホスト名を入力します．");
			//
			// btnConnect
			//
			btnConnect.BackColor = System.Drawing.SystemColors.ButtonFace;
			btnConnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			btnConnect.Location = new System.Drawing.Point(12, 12);
			btnConnect.Name = "btnConnect";
			btnConnect.Size = new System.Drawing.Size(124, 23);
			btnConnect.TabIndex = 3;
			btnConnect.Text = "Connect";
			btnConnect.UseVisualStyleBackColor = false;
			btnConnect.Click += btnConnect_Click;
			//
			// tbSocketMessage
			//
			tbSocketMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			tbSocketMessage.Location = new System.Drawing.Point(12, 277);
			tbSocketMessage.Multiline = true;
			tbSocketMessage.Name = "tbSocketMessage";
			tbSocketMessage.ReadOnly = true;
			tbSocketMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			tbSocketMessage.Size = new System.Drawing.Size(680, 152);
			tbSocketMessage.TabIndex = 4;
			//
			// tbPort
			//
			tbPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			tbPort.Location = new System.Drawing.Point(257, 14);
			tbPort.Name = "tbPort";
			tbPort.Size = new System.Drawing.Size(88, 19);
			tbPort.TabIndex = 5;
			tbPort.Text = "56346";
			toolTip1.SetToolTip(tbPort, "ポート番号を入力します．");
			//
			// btnProductCode
			//
			btnProductCode.BackColor = System.Drawing.SystemColors.ButtonFace;
			btnProductCode.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			btnProductCode.Location = new System.Drawing.Point(12, 61);
			btnProductCode.Name = "btnProductCode";
			btnProductCode.Size = new System.Drawing.Size(124, 23);
			btnProductCode.TabIndex = 6;
			btnProductCode.Text = "Product Code";
			btnProductCode.UseVisualStyleBackColor = false;
			btnProductCode.Click += btnProductCode_Click;
			//
			// labProductCode
			//
			labProductCode.AutoSize = true;
			labProductCode.Location = new System.Drawing.Point(142, 66);
			labProductCode.Name = "labProductCode";
			labProductCode.Size = new System.Drawing.Size(11, 12);
			labProductCode.TabIndex = 7;
			labProductCode.Text = "...";
			//
			// btnInfo
			//
			btnInfo.BackColor = System.Drawing.SystemColors.ButtonFace;
			btnInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			btnInfo.Location = new System.Drawing.Point(356, 61);
			btnInfo.Name = "btnInfo";
			btnInfo.Size = new System.Drawing.Size(124, 23);
			btnInfo.TabIndex = 8;
			btnInfo.Text = "Info";
			btnInfo.UseVisualStyleBackColor = false;
			btnInfo.Click += btnInfo_Click;
			//
			// btnWrite
			//
			btnWrite.BackColor = System.Drawing.SystemColors.ButtonFace;
			btnWrite.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			btnWrite.Location = new System.Drawing.Point(12, 140);
			btnWrite.Name = "btnWrite";
			btnWrite.Size = new System.Drawing.Size(124, 23);
			btnWrite.TabIndex = 9;
			btnWrite.Text = "Write";
			btnWrite.UseVisualStyleBackColor = false;
			btnWrite.Click += btnWrite_Click;
			//
			// labInfo
			//
			labInfo.AutoSize = true;
			labInfo.Font = new System.Drawing.Font("ＭＳ ゴシック", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			labInfo.Location = new System.Drawing.Point(365, 87);
			labInfo.Name = "labInfo";
			labInfo.Size = new System.Drawing.Size(23, 12);
			labInfo.TabIndex = 10;
			labInfo.Text = "...";
			//
			// btnRead
			//
			btnRead.BackColor = System.Drawing.SystemColors.ButtonFace;
			btnRead.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			btnRead.Location = new System.Drawing.Point(12, 111);
			btnRead.Name = "btnRead";
			btnRead.Size = new System.Drawing.Size(124, 23);
			btnRead.TabIndex = 11;
			btnRead.Text = "Read";
			btnRead.UseVisualStyleBackColor = false;
			btnRead.Click += btnRead_Click;
			//
			// labRead
			//
			labRead.AutoSize = true;
			labRead.Location = new System.Drawing.Point(142, 116);
			labRead.Name = "labRead";
			labRead.Size = new System.Drawing.Size(11, 12);
			labRead.TabIndex = 12;
			labRead.Text = "...";
			//
			// tbWrite
			//
			tbWrite.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			tbWrite.Location = new System.Drawing.Point(142, 142);
			tbWrite.Name = "tbWrite";
			tbWrite.Size = new System.Drawing.Size(55, 19);
			tbWrite.TabIndex = 13;
			tbWrite.Text = "0xAA";
			toolTip1.SetToolTip(tbWrite, "writeコマンドの引数を入力します．");
			//
			// labWrite
			//
			labWrite.AutoSize = true;
			labWrite.Location = new System.Drawing.Point(203, 145);
			labWrite.Name = "labWrite";
			labWrite.Size = new System.Drawing.Size(11, 12);
			labWrite.TabIndex = 14;
			labWrite.Text = "...";
			//
			// VCForm
			//
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			BackColor = System.Drawing.Color.LightSkyBlue;
			ClientSize = new System.Drawing.Size(704, 441);
			Controls.Add(labWrite);
			Controls.Add(labInfo);
			Controls.Add(btnInfo);
			Controls.Add(tbWrite);
			Controls.Add(labRead);
			Controls.Add(btnRead);
			Controls.Add(btnWrite);
			Controls.Add(labProductCode);
			Controls.Add(btnProductCode);
			Controls.Add(tbPort);
			Controls.Add(tbSocketMessage);
			Controls.Add(btnConnect);
			Controls.Add(tbHostName);
			Name = "VCForm";
			Text = "VCForm";
			FormClosing += new System.Windows.Forms.FormClosingEventHandler(VCForm_FormClosing);
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
