namespace WindowsFormsApp1
{
    partial class Form1
    {
        /// <summary>
        /// 必要なデザイナー変数です。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 使用中のリソースをすべてクリーンアップします。
        /// </summary>
        /// <param name="disposing">マネージド リソースを破棄する場合は true を指定し、その他の場合は false を指定します。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows フォーム デザイナーで生成されたコード

        /// <summary>
        /// デザイナー サポートに必要なメソッドです。このメソッドの内容を
        /// コード エディターで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            this.button1 = new System.Windows.Forms.Button();
            this.label_userId = new System.Windows.Forms.Label();
            this.label_password = new System.Windows.Forms.Label();
            this.textBox_userId = new System.Windows.Forms.TextBox();
            this.textBox_password = new System.Windows.Forms.TextBox();
            this.clearButton = new System.Windows.Forms.Button();
            this.sousinButton = new System.Windows.Forms.Button();
            this.fileDropBox = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.fileDropBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(238, 12);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(89, 88);
            this.button1.TabIndex = 0;
            this.button1.Text = "ファイルを開く";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.Button1_Click_1);
            // 
            // label_userId
            // 
            this.label_userId.AutoSize = true;
            this.label_userId.Location = new System.Drawing.Point(44, 17);
            this.label_userId.Name = "label_userId";
            this.label_userId.Size = new System.Drawing.Size(57, 12);
            this.label_userId.TabIndex = 1;
            this.label_userId.Text = "ユーザー名";
            this.label_userId.Visible = false;
            // 
            // label_password
            // 
            this.label_password.AutoSize = true;
            this.label_password.Location = new System.Drawing.Point(44, 49);
            this.label_password.Name = "label_password";
            this.label_password.Size = new System.Drawing.Size(52, 12);
            this.label_password.TabIndex = 2;
            this.label_password.Text = "パスワード";
            this.label_password.Visible = false;
            // 
            // textBox_userId
            // 
            this.textBox_userId.Location = new System.Drawing.Point(107, 14);
            this.textBox_userId.Name = "textBox_userId";
            this.textBox_userId.Size = new System.Drawing.Size(155, 19);
            this.textBox_userId.TabIndex = 3;
            this.textBox_userId.Visible = false;
            // 
            // textBox_password
            // 
            this.textBox_password.Location = new System.Drawing.Point(107, 46);
            this.textBox_password.Name = "textBox_password";
            this.textBox_password.Size = new System.Drawing.Size(155, 19);
            this.textBox_password.TabIndex = 4;
            this.textBox_password.Visible = false;
            // 
            // clearButton
            // 
            this.clearButton.Location = new System.Drawing.Point(107, 76);
            this.clearButton.Name = "clearButton";
            this.clearButton.Size = new System.Drawing.Size(63, 23);
            this.clearButton.TabIndex = 5;
            this.clearButton.Text = "クリア";
            this.clearButton.UseVisualStyleBackColor = true;
            this.clearButton.Visible = false;
            this.clearButton.Click += new System.EventHandler(this.ClearButton_Click);
            // 
            // sousinButton
            // 
            this.sousinButton.Location = new System.Drawing.Point(199, 76);
            this.sousinButton.Name = "sousinButton";
            this.sousinButton.Size = new System.Drawing.Size(63, 23);
            this.sousinButton.TabIndex = 6;
            this.sousinButton.Text = "送信";
            this.sousinButton.UseVisualStyleBackColor = true;
            this.sousinButton.Visible = false;
            this.sousinButton.Click += new System.EventHandler(this.SousinButton_Click);
            // 
            // fileDropBox
            // 
            this.fileDropBox.Controls.Add(this.label1);
            this.fileDropBox.Location = new System.Drawing.Point(12, 5);
            this.fileDropBox.Name = "fileDropBox";
            this.fileDropBox.Size = new System.Drawing.Size(200, 95);
            this.fileDropBox.TabIndex = 7;
            this.fileDropBox.TabStop = false;
            this.fileDropBox.DragDrop += new System.Windows.Forms.DragEventHandler(this.FileDragDrop);
            this.fileDropBox.DragEnter += new System.Windows.Forms.DragEventHandler(this.FileDragEnter);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(42, 45);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(107, 12);
            this.label1.TabIndex = 0;
            this.label1.Text = "ここにファイルをドロップ";
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(339, 112);
            this.Controls.Add(this.sousinButton);
            this.Controls.Add(this.clearButton);
            this.Controls.Add(this.textBox_password);
            this.Controls.Add(this.textBox_userId);
            this.Controls.Add(this.label_password);
            this.Controls.Add(this.label_userId);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.fileDropBox);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form1";
            this.Text = "Player";
            this.fileDropBox.ResumeLayout(false);
            this.fileDropBox.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Label label_userId;
        private System.Windows.Forms.Label label_password;
        private System.Windows.Forms.TextBox textBox_userId;
        private System.Windows.Forms.TextBox textBox_password;
        private System.Windows.Forms.Button clearButton;
        private System.Windows.Forms.Button sousinButton;
        private System.Windows.Forms.GroupBox fileDropBox;
        private System.Windows.Forms.Label label1;
    }
}
