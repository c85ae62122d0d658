''' <summary>
''' Bridges the saved settings and a FilterManager through the form's controls. On load, the saved
''' values fill the controls and are handed to the filter. Then the coefficient file whose path the
''' settings module holds is read, and its name, type and length are shown. A change to any of the
''' six parameter controls resends all of them, and closing writes the control values back and saves
''' them.
''' </summary>
Public Class Form1
    Private Filter As New FilterManager

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Module_SaveLoad.LoadSettings()
        numInSlot.Value = Module_SaveLoad.InSlot
        numOutSlot.Value = Module_SaveLoad.OutSlot
        numSampTime.Value = Module_SaveLoad.SampTime
        numAmplitude.Value = CDec(Module_SaveLoad.Amplitude)
        numShift.Value = CDec(Module_SaveLoad.Shift)
        chkInvert.Checked = Module_SaveLoad.Invert
        ' Setting a control to the value it already holds raises no ValueChanged, so this call
        ' makes sure the filter gets its parameters even when no value changed.
        Params_Changed(Me, EventArgs.Empty)

        LoadCoeffFile()
    End Sub

    Private Sub Params_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles numInSlot.ValueChanged, numOutSlot.ValueChanged, numSampTime.ValueChanged, numAmplitude.ValueChanged, numShift.ValueChanged, chkInvert.CheckedChanged
        Filter.SetParams(CInt(numInSlot.Value), CInt(numOutSlot.Value), CInt(numSampTime.Value), CDbl(numAmplitude.Value), CDbl(numShift.Value), chkInvert.Checked)
    End Sub

    Private Sub btnCoeffFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCoeffFile.Click
        If dlgCoeffFile.ShowDialog() = DialogResult.OK Then
            ' The path goes into the settings module first because the file is read from there,
            ' not passed as an argument.
            Module_SaveLoad.LastFilePathAndName = dlgCoeffFile.FileName
            LoadCoeffFile()
        End If
    End Sub

    Private Sub LoadCoeffFile()
        Filter.ReadCoefficientFileAndInitFilters()
        ' This runs after the read, since reading can rewrite the stored path, either to the
        ' Coeffs folder beside the exe or to an empty string.
        lblFileName.Text = IO.Path.GetFileName(Module_SaveLoad.LastFilePathAndName)
        lblFilterType.Text = Filter.GetFilterType()
        lblLenInfo.Text = Filter.GetLenInfo()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Module_SaveLoad.InSlot = CInt(numInSlot.Value)
        Module_SaveLoad.OutSlot = CInt(numOutSlot.Value)
        Module_SaveLoad.SampTime = CInt(numSampTime.Value)
        Module_SaveLoad.Amplitude = CDbl(numAmplitude.Value)
        Module_SaveLoad.Shift = CDbl(numShift.Value)
        Module_SaveLoad.Invert = chkInvert.Checked
        Module_SaveLoad.SaveSettings()
    End Sub
End Class
