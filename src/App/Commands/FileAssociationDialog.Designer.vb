Namespace App.Commands
Partial Class FileAssociationDialog
	''' <summary>
	''' 必要なデザイナー変数です。
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

	''' <summary>
	''' 使用中のリソースをすべてクリーンアップします。
	''' </summary>
	''' <param name="disposing">マネージ リソースを破棄する場合は true を指定し、その他の場合は false を指定します。</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

#Region "Windows フォーム デザイナーで生成されたコード"

	''' <summary>
	''' デザイナー サポートに必要なメソッドです。コードエディタでは変更しないでください。
	''' </summary>
	Private Sub InitializeComponent()
Me.btnOk = New System.Windows.Forms.Button()
Me.btnCancel = New System.Windows.Forms.Button()
Me.chkAssociate = New System.Windows.Forms.CheckBox()
Me.lblAssociation = New System.Windows.Forms.Label()
Me.SuspendLayout()
' 
' button1
' 
Me.btnOk.Location = New System.Drawing.Point(89, 71)
Me.btnOk.Name = "button1"
Me.btnOk.Size = New System.Drawing.Size(50, 23)
Me.btnOk.TabIndex = 0
Me.btnOk.Text = "OK"
Me.btnOk.UseVisualStyleBackColor = True
' 
' button2
' 
Me.btnCancel.Location = New System.Drawing.Point(145, 71)
Me.btnCancel.Name = "button2"
Me.btnCancel.Size = New System.Drawing.Size(50, 23)
Me.btnCancel.TabIndex = 1
Me.btnCancel.Text = "Cancel"
Me.btnCancel.UseVisualStyleBackColor = True
' 
' checkBox1
' 
Me.chkAssociate.AutoSize = True
Me.chkAssociate.Location = New System.Drawing.Point(12, 36)
Me.chkAssociate.Name = "checkBox1"
Me.chkAssociate.Size = New System.Drawing.Size(183, 16)
Me.chkAssociate.TabIndex = 2
Me.chkAssociate.Text = ".nscファイルをNascaに関連付ける"
Me.chkAssociate.UseVisualStyleBackColor = True
' 
' label1
' 
Me.lblAssociation.AutoSize = True
Me.lblAssociation.Location = New System.Drawing.Point(12, 9)
Me.lblAssociation.Name = "label1"
Me.lblAssociation.Size = New System.Drawing.Size(95, 12)
Me.lblAssociation.TabIndex = 3
Me.lblAssociation.Text = "ファイルの関連付け"
' 
' EnvironmentSetting
' 
Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 12F)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.ClientSize = New System.Drawing.Size(203, 101)
Me.ControlBox = False
Me.Controls.Add(Me.lblAssociation)
Me.Controls.Add(Me.chkAssociate)
Me.Controls.Add(Me.btnCancel)
Me.Controls.Add(Me.btnOk)
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
Me.Name = "EnvironmentSetting"
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
Me.Text = "設定"
Me.ResumeLayout(False)
Me.PerformLayout()

	End Sub

#End Region

	Private WithEvents btnOk As System.Windows.Forms.Button
	Private WithEvents btnCancel As System.Windows.Forms.Button
	Private chkAssociate As System.Windows.Forms.CheckBox
	Private lblAssociation As System.Windows.Forms.Label
End Class
End Namespace
