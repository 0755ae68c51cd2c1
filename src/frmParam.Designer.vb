<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParam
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmParam))
        Me.lstLayer = New System.Windows.Forms.ListBox()
        Me.lblLayer = New System.Windows.Forms.Label()
        Me.lblFields = New System.Windows.Forms.Label()
        Me.lstField = New System.Windows.Forms.ListBox()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnFolder = New System.Windows.Forms.Button()
        Me.lblOutput = New System.Windows.Forms.Label()
        Me.lblOutputLocation = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lstLayer
        '
        Me.lstLayer.FormattingEnabled = True
        Me.lstLayer.Location = New System.Drawing.Point(21, 43)
        Me.lstLayer.Name = "lstLayer"
        Me.lstLayer.Size = New System.Drawing.Size(136, 134)
        Me.lstLayer.TabIndex = 0
        '
        'lblLayer
        '
        Me.lblLayer.AutoSize = True
        Me.lblLayer.Location = New System.Drawing.Point(18, 18)
        Me.lblLayer.Name = "lblLayer"
        Me.lblLayer.Size = New System.Drawing.Size(120, 13)
        Me.lblLayer.TabIndex = 1
        Me.lblLayer.Text = "Choose a polygon layer:"
        '
        'lblFields
        '
        Me.lblFields.AutoSize = True
        Me.lblFields.Location = New System.Drawing.Point(179, 18)
        Me.lblFields.Name = "lblFields"
        Me.lblFields.Size = New System.Drawing.Size(97, 13)
        Me.lblFields.TabIndex = 2
        Me.lblFields.Text = "Choose an ID field:"
        '
        'lstField
        '
        Me.lstField.FormattingEnabled = True
        Me.lstField.Location = New System.Drawing.Point(182, 43)
        Me.lstField.Name = "lstField"
        Me.lstField.Size = New System.Drawing.Size(139, 134)
        Me.lstField.TabIndex = 3
        '
        'lblHeight
        '
        Me.lblHeight.AutoSize = True
        Me.lblHeight.Location = New System.Drawing.Point(18, 197)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(135, 13)
        Me.lblHeight.TabIndex = 4
        Me.lblHeight.Text = "Enter a height for 3D flows:"
        '
        'txtHeight
        '
        Me.txtHeight.Location = New System.Drawing.Point(182, 197)
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.Size = New System.Drawing.Size(139, 20)
        Me.txtHeight.TabIndex = 5
        Me.txtHeight.Text = "1"
        Me.txtHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(182, 281)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(139, 25)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(21, 281)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(136, 24)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFolder
        '
        Me.btnFolder.Image = CType(resources.GetObject("btnFolder.Image"), System.Drawing.Image)
        Me.btnFolder.Location = New System.Drawing.Point(295, 242)
        Me.btnFolder.Name = "btnFolder"
        Me.btnFolder.Size = New System.Drawing.Size(26, 26)
        Me.btnFolder.TabIndex = 8
        Me.btnFolder.UseVisualStyleBackColor = True
        '
        'lblOutput
        '
        Me.lblOutput.AutoSize = True
        Me.lblOutput.Location = New System.Drawing.Point(18, 226)
        Me.lblOutput.Name = "lblOutput"
        Me.lblOutput.Size = New System.Drawing.Size(84, 13)
        Me.lblOutput.TabIndex = 9
        Me.lblOutput.Text = "Output filename:"
        '
        'lblOutputLocation
        '
        Me.lblOutputLocation.AutoSize = True
        Me.lblOutputLocation.Location = New System.Drawing.Point(18, 249)
        Me.lblOutputLocation.Name = "lblOutputLocation"
        Me.lblOutputLocation.Size = New System.Drawing.Size(253, 13)
        Me.lblOutputLocation.TabIndex = 11
        Me.lblOutputLocation.Text = "Click the button on the left to set an output filename."
        '
        'frmParam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(341, 325)
        Me.Controls.Add(Me.lblOutputLocation)
        Me.Controls.Add(Me.lblOutput)
        Me.Controls.Add(Me.btnFolder)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtHeight)
        Me.Controls.Add(Me.lblHeight)
        Me.Controls.Add(Me.lstField)
        Me.Controls.Add(Me.lblFields)
        Me.Controls.Add(Me.lblLayer)
        Me.Controls.Add(Me.lstLayer)
        Me.Name = "frmParam"
        Me.Text = "Generating 3D flow lines"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstLayer As System.Windows.Forms.ListBox
    Friend WithEvents lblLayer As System.Windows.Forms.Label
    Friend WithEvents lblFields As System.Windows.Forms.Label
    Friend WithEvents lstField As System.Windows.Forms.ListBox
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnFolder As System.Windows.Forms.Button
    Friend WithEvents lblOutput As System.Windows.Forms.Label
    Friend WithEvents lblOutputLocation As System.Windows.Forms.Label
End Class
