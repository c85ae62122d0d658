' One collection: Module_SaveLoad.LastFilePathAndName is shared state. Each test has slots of its own,
' since a FilterManager's timer keeps writing its output slot after the test.
Public Class PelreMexTests

    ''' <summary>
    ''' Writes into the temp folder under a fixed name, overwriting the file left by an earlier run,
    ''' and returns the full path.
    ''' </summary>
    Private Shared Function CoeffFile(ByVal name As String, ByVal ParamArray lines As String()) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), name)
        File.WriteAllLines(path, lines)
        Return path
    End Function

    ''' <summary>
    ''' This follows the form's own order: the path goes into the settings module before the read,
    ''' which takes it from there.
    ''' </summary>
    Private Shared Function Load(ByVal path As String) As FilterManager
        Dim fm As New FilterManager
        Module_SaveLoad.LastFilePathAndName = path
        fm.ReadCoefficientFileAndInitFilters()
        Return fm
    End Function

    ' Filtering runs on the timer's own clock: poll the output slot until it settles on the value.
    Private Shared Sub WaitForSlot(ByVal slot As Integer, ByVal expected As Double)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        ' The wait is bounded by 5000 ms, so the assert below still reports the actual value when
        ' the slot never settles.
        Do Until Math.Abs(ReadSlot(slot) - expected) < 0.000001 OrElse clock.ElapsedMilliseconds > 5000
            Threading.Thread.Sleep(5)
        Loop
        Assert.Equal(expected, ReadSlot(slot), 0.000001)
    End Sub

    <Fact>
    Public Sub FirFile_WithCommentsAndDecimalComma_FiltersScaledAndShifted()
        ' The block comment spans two lines, and the //, ' and blank lines, the #define and the
        ' array declaration are all skipped, which leaves 3 taps; "0,5" reads as 0.5.
        Dim path As String = CoeffFile("pm_fir.txt", "/* low pass", "   made by hand */", "/* taps */", "#define TAPS 3",
                                       "const double c[] = {", "0,5,  // decimal comma", "", "' a comment", "1.5,", "2", "};")
        WriteSlot(900, 2.5)
        Dim fm As FilterManager = Load(path)
        fm.SetParams(900, 901, 1, 2, 1, False)
        Assert.Equal("FIR", fm.GetFilterType())
        Assert.Equal("3 taps", fm.GetLenInfo())
        ' With a constant input of 2.5, the taps sum to 0.5 + 1.5 + 2 = 4, giving 10. Amplitude 2
        ' makes that 20, and then shift 1 makes 21, so the shift is added after scaling.
        WaitForSlot(901, 2.5 * 4 * 2 + 1)
    End Sub

    <Fact>
    Public Sub IirSectFile_Inverted_OutputsInputMinusFiltered_AndStopsAtNthOrderBlock()
        ' Section headers match in any case, and values follow "=", a tab or spaces. Reading stops
        ' at "Nth Order", so the later b0 = 9 changes nothing and the count stays at 2.
        Dim path As String = CoeffFile("pm_iir.txt", "2'nd Order Sections",
                                       "Sect 0", "B0 = 0.25", "b1 = 0", "b2 = 0", "A0 = 1", "a1 = 0", "a2 = 0",
                                       "SECT 1", "b0 = 1", "b1 = 0.5", "b2" & vbTab & "0", "a0    1", "a1 = -0.5", "a2 = 0",
                                       "Nth Order", "Sect 1", "b0 = 9")
        WriteSlot(902, 4)
        Dim fm As FilterManager = Load(path)
        fm.SetParams(902, 903, 1, 1, 0, True)
        Assert.Equal("IIR", fm.GetFilterType())
        Assert.Equal("2 sections", fm.GetLenInfo())
        ' DC gain 0.25 * 1.5 / 0.5 = 0.75: filtered 3, inverted 4 - 3.
        WaitForSlot(903, 1)
    End Sub

    <Fact>
    Public Sub TransferFunctionLayout_LinesAfterKMarkerFillOddSections()
        Dim path As String = CoeffFile("pm_tf.txt", "// Digital Transfer Function Coefficients",
                                       "a(0,1) = 1", "a(1,1) = 0", "a(2,1) = 0", "b(0,1) = 2", "b(1,1) = 0", "b(2,1) = 0",
                                       "// Digital Transfer Function Coefficients, k = b0",
                                       "a(0,1) = 1", "a(1,1) = 0", "a(2,1) = 0", "b(0,1) = 3", "b(1,1) = 0", "b(2,1) = 0")
        WriteSlot(904, 1)
        Dim fm As FilterManager = Load(path)
        fm.SetParams(904, 905, 1, 1, 0, False)
        Assert.Equal("2 sections", fm.GetLenInfo())
        ' Section gains are b0/a0 = 2 and 3, and an input of 1 gives 6 only if both blocks are
        ' cascaded.
        WaitForSlot(905, 6)
    End Sub

    <Fact>
    Public Sub MissingOrBadFiles_AreMappedOrReportedAsErrors()
        ' A missing file under a Coeffs folder is remapped to the Coeffs folder beside the exe,
        ' keeping its name. The remapped path is stored even though no file is there.
        Dim fm As FilterManager = Load("D:\old\Coeffs\pm_absent.txt")
        Assert.Equal(Application.StartupPath & "\Coeffs\pm_absent.txt", Module_SaveLoad.LastFilePathAndName)
        Assert.Equal("None", fm.GetFilterType())
        Assert.Equal("*** ERROR ***", fm.GetLenInfo())

        Directory.CreateDirectory(IO.Path.Combine(Application.StartupPath, "Coeffs"))
        File.WriteAllText(IO.Path.Combine(Application.StartupPath, "Coeffs", "pm_local.txt"), "1")
        ' Once the file exists there, the same old path loads.
        fm = Load("D:\old\Coeffs\pm_local.txt")
        Assert.Equal("1 taps", fm.GetLenInfo())

        ' A missing path with no Coeffs folder clears the stored path.
        fm = Load("/elsewhere/pm_gone.txt")
        Assert.Equal("", Module_SaveLoad.LastFilePathAndName)
        Assert.Equal("*** ERROR ***", fm.GetLenInfo())

        ' With all coefficients zero, the type is still FIR, but the length is reported as an
        ' error.
        fm = Load(CoeffFile("pm_zero.txt", "0", "0,0"))
        Assert.Equal("FIR", fm.GetFilterType())
        Assert.Equal("*** ERROR ***", fm.GetLenInfo())
    End Sub

    <Fact>
    Public Sub Filters_OnAnImpulse_FollowTheirEquations()
        Dim fir As New Filter_FIR
        fir.Init({1, 2, 3})
        ' The impulse response of an FIR filter is its taps, then 0 once the impulse leaves the
        ' three-sample history.
        Assert.Equal({1.0, 2, 3, 0}, {fir.NewSample(1), fir.NewSample(0), fir.NewSample(0), fir.NewSample(0)})

        ' y = b0 x + b1 x1 + b2 x2 - a1 y1 - a2 y2 with b = 1, 0.5, 0.25 and a1 = -0.5
        Dim iir As New Filter_IIR
        iir.Init({1}, {-0.5}, {0}, {1}, {0.5}, {0.25})
        ' Trace: y1 = 0.5·1 + 0.5·1 = 1, y2 = 0.25·1 + 0.5·1 = 0.75, and y3 = 0.5·0.75 = 0.375.
        Assert.Equal({1.0, 1, 0.75, 0.375}, {iir.NewSample_2ndOrderForm1(1), iir.NewSample_2ndOrderForm1(0), iir.NewSample_2ndOrderForm1(0), iir.NewSample_2ndOrderForm1(0)})
    End Sub

    <Fact>
    Public Sub Settings_SurviveARestart()
        Module_SaveLoad.LastFilePathAndName = "/some/Coeffs/lp.txt"
        Module_SaveLoad.InSlot = 7 : Module_SaveLoad.OutSlot = 8 : Module_SaveLoad.SampTime = 25
        Module_SaveLoad.Amplitude = -1.25 : Module_SaveLoad.Shift = 0.5 : Module_SaveLoad.Invert = True
        Module_SaveLoad.SaveSettings()
        Module_SaveLoad.LastFilePathAndName = "" : Module_SaveLoad.InSlot = 0 : Module_SaveLoad.OutSlot = 0
        ' Every field is cleared before loading, so the asserts pass only on values read back from
        ' the file. The invariant culture lets -1.25 and 0.5 round-trip under any culture.
        Module_SaveLoad.SampTime = 0 : Module_SaveLoad.Amplitude = 0 : Module_SaveLoad.Shift = 0 : Module_SaveLoad.Invert = False
        Module_SaveLoad.LoadSettings()
        Assert.Equal("/some/Coeffs/lp.txt", Module_SaveLoad.LastFilePathAndName)
        Assert.Equal({7, 8, 25}, {Module_SaveLoad.InSlot, Module_SaveLoad.OutSlot, Module_SaveLoad.SampTime})
        Assert.Equal({-1.25, 0.5}, {Module_SaveLoad.Amplitude, Module_SaveLoad.Shift})
        Assert.True(Module_SaveLoad.Invert)
    End Sub

    <Fact>
    Public Sub Form1_OpensWithSavedSettings_AndShowsTheLoadedFile()
        Module_SaveLoad.LastFilePathAndName = CoeffFile("pm_form.txt", "1", "2")
        Module_SaveLoad.InSlot = 906 : Module_SaveLoad.OutSlot = 907 : Module_SaveLoad.SampTime = 5
        Module_SaveLoad.Amplitude = 1 : Module_SaveLoad.Shift = 0 : Module_SaveLoad.Invert = False
        Module_SaveLoad.SaveSettings()
        ' The path is cleared here, so the label can only show the file name if the form's Load
        ' read it from the saved settings.
        Module_SaveLoad.LastFilePathAndName = ""
        WriteSlot(906, 1)
        Using form As New Form1
            form.Show()
            Assert.Equal("pm_form.txt", form.lblFileName.Text)
            Assert.Equal("FIR", form.lblFilterType.Text)
            Assert.Equal("2 taps", form.lblLenInfo.Text)
            Assert.Equal(906D, form.numInSlot.Value)
            ' Taps 1 and 2 with an input of 1 give 3, which shows that both the parameters and the
            ' file reached the filter during Load.
            WaitForSlot(907, 3)
            ' Closing raises FormClosing, which saves the control values back to the settings
            ' file.
            form.Close()
        End Using
    End Sub
End Class
