Namespace App.Commands

    Partial Public Class SymbolImportForm
        Inherits System.Windows.Forms.Form

        Private components As System.ComponentModel.IContainer

        Private lbImportObjects As System.Windows.Forms.ListBox
        Private cmbSymbol As System.Windows.Forms.ComboBox
        Private btnRight As System.Windows.Forms.Button
        Private btnOK As System.Windows.Forms.Button
        Private btnCancel As System.Windows.Forms.Button
        Private lbAfterRelate As System.Windows.Forms.ListBox
        Private btnLeft As System.Windows.Forms.Button
        Private label1 As System.Windows.Forms.Label
        Private label2 As System.Windows.Forms.Label
        Private label3 As System.Windows.Forms.Label
        Private label4 As System.Windows.Forms.Label

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing AndAlso (components IsNot Nothing) Then

                components.Dispose()

            End If

            MyBase.Dispose(disposing)

        End Sub

        Private Sub InitializeComponent()
            Me.lbImportObjects = New System.Windows.Forms.ListBox()
            Me.cmbSymbol = New System.Windows.Forms.ComboBox()
            Me.btnRight = New System.Windows.Forms.Button()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.lbAfterRelate = New System.Windows.Forms.ListBox()
            Me.btnLeft = New System.Windows.Forms.Button()
            Me.label1 = New System.Windows.Forms.Label()
            Me.label2 = New System.Windows.Forms.Label()
            Me.label3 = New System.Windows.Forms.Label()
            Me.label4 = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'lbImportObjects
            '
            Me.lbImportObjects.FormattingEnabled = True
            Me.lbImportObjects.ItemHeight = 12
            Me.lbImportObjects.Location = New System.Drawing.Point(12, 105)
            Me.lbImportObjects.Name = "lbImportObjects"
            Me.lbImportObjects.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
            Me.lbImportObjects.Size = New System.Drawing.Size(250, 292)
            Me.lbImportObjects.TabIndex = 0
            AddHandler Me.lbImportObjects.DrawItem, AddressOf Me.lbImportObjects_DrawItem
            '
            'cmbSymbol
            '
            Me.cmbSymbol.FormattingEnabled = True
            Me.cmbSymbol.Location = New System.Drawing.Point(12, 56)
            Me.cmbSymbol.Name = "cmbSymbol"
            Me.cmbSymbol.Size = New System.Drawing.Size(174, 20)
            Me.cmbSymbol.TabIndex = 1
            AddHandler Me.cmbSymbol.DrawItem, AddressOf Me.cmbSymbol_DrawItem
            AddHandler Me.cmbSymbol.SelectedIndexChanged, AddressOf Me.cmbSymbol_SelectedIndexChanged
            '
            'btnRight
            '
            Me.btnRight.Location = New System.Drawing.Point(268, 201)
            Me.btnRight.Name = "btnRight"
            Me.btnRight.Size = New System.Drawing.Size(49, 28)
            Me.btnRight.TabIndex = 3
            Me.btnRight.Text = "→"
            Me.btnRight.UseVisualStyleBackColor = True
            AddHandler Me.btnRight.Click, AddressOf Me.btnRight_Click
            '
            'btnOK
            '
            Me.btnOK.Location = New System.Drawing.Point(448, 407)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 5
            Me.btnOK.Text = "OK"
            Me.btnOK.UseVisualStyleBackColor = True
            AddHandler Me.btnOK.Click, AddressOf Me.btnOK_Click
            '
            'btnCancel
            '
            Me.btnCancel.Location = New System.Drawing.Point(528, 407)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 6
            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.UseVisualStyleBackColor = True
            AddHandler Me.btnCancel.Click, AddressOf Me.btnCancel_Click
            '
            'lbAfterRelate
            '
            Me.lbAfterRelate.FormattingEnabled = True
            Me.lbAfterRelate.ItemHeight = 12
            Me.lbAfterRelate.Location = New System.Drawing.Point(323, 105)
            Me.lbAfterRelate.Name = "lbAfterRelate"
            Me.lbAfterRelate.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
            Me.lbAfterRelate.Size = New System.Drawing.Size(280, 292)
            Me.lbAfterRelate.TabIndex = 7
            AddHandler Me.lbAfterRelate.DrawItem, AddressOf Me.lbAfterRelate_DrawItem
            '
            'btnLeft
            '
            Me.btnLeft.Location = New System.Drawing.Point(268, 253)
            Me.btnLeft.Name = "btnLeft"
            Me.btnLeft.Size = New System.Drawing.Size(49, 28)
            Me.btnLeft.TabIndex = 8
            Me.btnLeft.Text = "←"
            Me.btnLeft.UseVisualStyleBackColor = True
            AddHandler Me.btnLeft.Click, AddressOf Me.btnLeft_Click
            '
            'label1
            '
            Me.label1.AutoSize = True
            Me.label1.Location = New System.Drawing.Point(321, 90)
            Me.label1.Name = "label1"
            Me.label1.Size = New System.Drawing.Size(140, 12)
            Me.label1.TabIndex = 9
            Me.label1.Text = "オブジェクトタイプ関連付け後"
            '
            'label2
            '
            Me.label2.AutoSize = True
            Me.label2.Location = New System.Drawing.Point(10, 41)
            Me.label2.Name = "label2"
            Me.label2.Size = New System.Drawing.Size(82, 12)
            Me.label2.TabIndex = 10
            Me.label2.Text = "オブジェクトタイプ"
            '
            'label3
            '
            Me.label3.AutoSize = True
            Me.label3.Location = New System.Drawing.Point(10, 90)
            Me.label3.Name = "label3"
            Me.label3.Size = New System.Drawing.Size(99, 12)
            Me.label3.TabIndex = 11
            Me.label3.Text = "取り込みオブジェクト"
            '
            'label4
            '
            Me.label4.Location = New System.Drawing.Point(12, 9)
            Me.label4.Name = "label4"
            Me.label4.Size = New System.Drawing.Size(371, 15)
            Me.label4.TabIndex = 12
            Me.label4.Text = "取り込むオブジェクト毎にオブジェクトタイプを指定してください。"
            '
            'SymbolImporter
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(617, 439)
            Me.Controls.Add(Me.label4)
            Me.Controls.Add(Me.label3)
            Me.Controls.Add(Me.label2)
            Me.Controls.Add(Me.label1)
            Me.Controls.Add(Me.btnLeft)
            Me.Controls.Add(Me.lbAfterRelate)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.btnRight)
            Me.Controls.Add(Me.cmbSymbol)
            Me.Controls.Add(Me.lbImportObjects)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.Name = "SymbolImporter"
            Me.Text = "オブジェクトのインポート"
            AddHandler Me.Load, AddressOf Me.SymbolImporter_Load
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class

End Namespace
