<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.lblInSlot = New System.Windows.Forms.Label()
        Me.numInSlot = New System.Windows.Forms.NumericUpDown()
        Me.lblOutSlot = New System.Windows.Forms.Label()
        Me.numOutSlot = New System.Windows.Forms.NumericUpDown()
        Me.lblSampTime = New System.Windows.Forms.Label()
        Me.numSampTime = New System.Windows.Forms.NumericUpDown()
        Me.lblAmplitude = New System.Windows.Forms.Label()
        Me.numAmplitude = New System.Windows.Forms.NumericUpDown()
        Me.lblShift = New System.Windows.Forms.Label()
        Me.numShift = New System.Windows.Forms.NumericUpDown()
        Me.chkInvert = New System.Windows.Forms.CheckBox()
        Me.btnCoeffFile = New System.Windows.Forms.Button()
        Me.lblFileName = New System.Windows.Forms.Label()
        Me.lblFilterType = New System.Windows.Forms.Label()
        Me.lblLenInfo = New System.Windows.Forms.Label()
        Me.dlgCoeffFile = New System.Windows.Forms.OpenFileDialog()
        CType(Me.numInSlot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numOutSlot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSampTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numAmplitude, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numShift, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblInSlot
        '
        Me.lblInSlot.AutoSize = True
        Me.lblInSlot.Location = New System.Drawing.Point(12, 16)
        Me.lblInSlot.Name = "lblInSlot"
        Me.lblInSlot.Text = "Input slot"
        '
        'numInSlot
        '
        Me.numInSlot.Location = New System.Drawing.Point(160, 14)
        Me.numInSlot.Minimum = 0D
        Me.numInSlot.Maximum = 999D
        Me.numInSlot.Name = "numInSlot"
        Me.numInSlot.Size = New System.Drawing.Size(120, 20)
        '
        'lblOutSlot
        '
        Me.lblOutSlot.AutoSize = True
        Me.lblOutSlot.Location = New System.Drawing.Point(12, 44)
        Me.lblOutSlot.Name = "lblOutSlot"
        Me.lblOutSlot.Text = "Output slot"
        '
        'numOutSlot
        '
        Me.numOutSlot.Location = New System.Drawing.Point(160, 42)
        Me.numOutSlot.Minimum = 0D
        Me.numOutSlot.Maximum = 999D
        Me.numOutSlot.Name = "numOutSlot"
        Me.numOutSlot.Size = New System.Drawing.Size(120, 20)
        '
        'lblSampTime
        '
        Me.lblSampTime.AutoSize = True
        Me.lblSampTime.Location = New System.Drawing.Point(12, 72)
        Me.lblSampTime.Name = "lblSampTime"
        Me.lblSampTime.Text = "Sampling period (ms)"
        '
        'numSampTime
        '
        Me.numSampTime.Location = New System.Drawing.Point(160, 70)
        Me.numSampTime.Minimum = 1D
        Me.numSampTime.Maximum = 100000D
        Me.numSampTime.Name = "numSampTime"
        Me.numSampTime.Size = New System.Drawing.Size(120, 20)
        '
        'lblAmplitude
        '
        Me.lblAmplitude.AutoSize = True
        Me.lblAmplitude.Location = New System.Drawing.Point(12, 100)
        Me.lblAmplitude.Name = "lblAmplitude"
        Me.lblAmplitude.Text = "Amplitude"
        '
        'numAmplitude
        '
        Me.numAmplitude.Location = New System.Drawing.Point(160, 98)
        Me.numAmplitude.Minimum = -1000000D
        Me.numAmplitude.Maximum = 1000000D
        Me.numAmplitude.DecimalPlaces = 4
        Me.numAmplitude.Increment = 0.1D
        Me.numAmplitude.Name = "numAmplitude"
        Me.numAmplitude.Size = New System.Drawing.Size(120, 20)
        '
        'lblShift
        '
        Me.lblShift.AutoSize = True
        Me.lblShift.Location = New System.Drawing.Point(12, 128)
        Me.lblShift.Name = "lblShift"
        Me.lblShift.Text = "Shift"
        '
        'numShift
        '
        Me.numShift.Location = New System.Drawing.Point(160, 126)
        Me.numShift.Minimum = -1000000D
        Me.numShift.Maximum = 1000000D
        Me.numShift.DecimalPlaces = 4
        Me.numShift.Increment = 0.1D
        Me.numShift.Name = "numShift"
        Me.numShift.Size = New System.Drawing.Size(120, 20)
        '
        'chkInvert
        '
        Me.chkInvert.AutoSize = True
        Me.chkInvert.Location = New System.Drawing.Point(160, 154)
        Me.chkInvert.Name = "chkInvert"
        Me.chkInvert.Text = "Invert"
        '
        'btnCoeffFile
        '
        Me.btnCoeffFile.Location = New System.Drawing.Point(12, 182)
        Me.btnCoeffFile.Name = "btnCoeffFile"
        Me.btnCoeffFile.Size = New System.Drawing.Size(140, 24)
        Me.btnCoeffFile.Text = "Coefficient file..."
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(160, 187)
        Me.lblFileName.Name = "lblFileName"
        '
        'lblFilterType
        '
        Me.lblFilterType.AutoSize = True
        Me.lblFilterType.Location = New System.Drawing.Point(12, 218)
        Me.lblFilterType.Name = "lblFilterType"
        '
        'lblLenInfo
        '
        Me.lblLenInfo.AutoSize = True
        Me.lblLenInfo.Location = New System.Drawing.Point(160, 218)
        Me.lblLenInfo.Name = "lblLenInfo"
        '
        'dlgCoeffFile
        '
        Me.dlgCoeffFile.Title = "Coefficient file"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 244)
        Me.Controls.Add(Me.lblInSlot)
        Me.Controls.Add(Me.numInSlot)
        Me.Controls.Add(Me.lblOutSlot)
        Me.Controls.Add(Me.numOutSlot)
        Me.Controls.Add(Me.lblSampTime)
        Me.Controls.Add(Me.numSampTime)
        Me.Controls.Add(Me.lblAmplitude)
        Me.Controls.Add(Me.numAmplitude)
        Me.Controls.Add(Me.lblShift)
        Me.Controls.Add(Me.numShift)
        Me.Controls.Add(Me.chkInvert)
        Me.Controls.Add(Me.btnCoeffFile)
        Me.Controls.Add(Me.lblFileName)
        Me.Controls.Add(Me.lblFilterType)
        Me.Controls.Add(Me.lblLenInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "PelreMex"
        CType(Me.numInSlot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numOutSlot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSampTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numAmplitude, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numShift, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblInSlot As System.Windows.Forms.Label
    Friend WithEvents numInSlot As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblOutSlot As System.Windows.Forms.Label
    Friend WithEvents numOutSlot As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblSampTime As System.Windows.Forms.Label
    Friend WithEvents numSampTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAmplitude As System.Windows.Forms.Label
    Friend WithEvents numAmplitude As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblShift As System.Windows.Forms.Label
    Friend WithEvents numShift As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkInvert As System.Windows.Forms.CheckBox
    Friend WithEvents btnCoeffFile As System.Windows.Forms.Button
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents lblFilterType As System.Windows.Forms.Label
    Friend WithEvents lblLenInfo As System.Windows.Forms.Label
    Friend WithEvents dlgCoeffFile As System.Windows.Forms.OpenFileDialog
End Class
