''' <summary>
''' Keeps the coefficient file's path and the six parameters that Form1 hands to
''' FilterManager.SetParams between runs, one a line in a plain text file beside the exe.
''' </summary>
Module Module_SaveLoad
    Friend LastFilePathAndName As String = ""
    Friend InSlot As Integer = 1
    Friend OutSlot As Integer = 2
    Friend SampTime As Integer = 10
    Friend Amplitude As Double = 1.0
    Friend Shift As Double = 0.0
    Friend Invert As Boolean

    Private Function SettingsFile() As String
        Return IO.Path.Combine(Application.StartupPath, "PelreMex_Settings.txt")
    End Function

    Friend Sub SaveSettings()
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        IO.File.WriteAllLines(SettingsFile(), {LastFilePathAndName, InSlot.ToString, OutSlot.ToString, SampTime.ToString,
                                               Amplitude.ToString(inv), Shift.ToString(inv), Invert.ToString})
    End Sub

    ' Without a settings file the defaults above stay.
    Friend Sub LoadSettings()
        If Not IO.File.Exists(SettingsFile()) Then Exit Sub
        Dim s As String() = IO.File.ReadAllLines(SettingsFile())
        LastFilePathAndName = s(0)
        InSlot = CInt(s(1))
        OutSlot = CInt(s(2))
        SampTime = CInt(s(3))
        Amplitude = Val(s(4))
        Shift = Val(s(5))
        Invert = CBool(s(6))
    End Sub
End Module
