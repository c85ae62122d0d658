' Loads filter coefficients from a text file and runs each sampled input value through the
' resulting filter on a timer, writing the result to an output slot. The coefficient file is read
' twice: a first pass over up to 100 lines picks the filter kind, and a second pass parses the
' data lines into the FIR tap array or the six per-section IIR arrays.
' ReadCoefficientFileAndInitFilters stops the timer while FilterType and these arrays are rebuilt,
' then restarts it. SetParams sets the slots, timer interval, scaling and inversion that each tick
' uses.
Imports Pribevel.Slots


Public Class FilterManager
    '--------------------------------------------------------------------------
    '   Input / Output
    '--------------------------------------------------------------------------
    Dim mInSlot As Integer
    Dim mOutSlot As Integer

    Dim mSampTime As Integer

    ''' <summary>
    ''' Amplitude 1 and shift 0 pass the filter output through unchanged until SetParams replaces
    ''' them.
    ''' </summary>
    Dim mAmplitude As Double = 1.0
    Dim mShift As Double = 0.0

    Dim mInvertFilter As Boolean
    ''' <summary>
    ''' Holds "N taps", "N sections" or an error marker after a read, and Nothing before the first
    ''' read.
    ''' </summary>
    Dim mFilterInfo As String
    Private WithEvents AccTimer As New AccurateTimer
    '--------------------------------------------------------------------------
    '   Coefficients
    '--------------------------------------------------------------------------
    Dim mFirCoeffs() As Double = {}

    Dim mCoeffsA() As Double = {}
    Dim mCoeffsB() As Double = {}

    Dim mCoeffsA0() As Double = {}
    Dim mCoeffsA1() As Double = {}
    Dim mCoeffsA2() As Double = {}
    Dim mCoeffsB0() As Double = {}
    Dim mCoeffsB1() As Double = {}
    Dim mCoeffsB2() As Double = {}


    '--------------------------------------------------------------------------
    '   Filter
    '--------------------------------------------------------------------------
    Dim FIR1 As Filter_FIR
    Dim IIR1 As Filter_IIR


    Private Enum FilterTypes
        None
        FIR
        IIR
    End Enum
    ''' <summary>
    ''' Chosen by ReadCoeffFile and read on every tick; with None the tick leaves vOut at 0.
    ''' </summary>
    Dim FilterType As FilterTypes

    '--------------------------------------------------------------------------
    '   Set parameters
    '--------------------------------------------------------------------------
    Friend Sub SetParams(ByVal inslot As Integer, ByVal outslot As Integer, ByVal samptime As Integer, ByVal amplitude As Double, ByVal shift As Double, ByVal invert As Boolean)
        mInSlot = inslot
        mOutSlot = outslot
        mSampTime = samptime
        AccTimer.Interval = mSampTime
        mAmplitude = amplitude
        mShift = shift
        mInvertFilter = invert
    End Sub

    Friend Function GetLenInfo() As String
        Return mFilterInfo
    End Function

    Friend Function GetFilterType() As String
        Return FilterType.ToString
    End Function

    '------------------------------------------------------------
    '   Read coefficient file and init filters
    '------------------------------------------------------------
    Friend Sub ReadCoefficientFileAndInitFilters()
        ' Stopping first keeps ticks from running while FilterType and the coefficient arrays are
        ' being replaced.
        AccTimer.Stop()

        mFirCoeffs = {}
        mCoeffsA0 = {}
        mCoeffsA1 = {}
        mCoeffsA2 = {}

        mCoeffsB0 = {}
        mCoeffsB1 = {}
        mCoeffsB2 = {}

        Try
            ReadCoeffFile()
        Catch
            ' An unreadable file is rejected like a missing one.
            FilterType = FilterTypes.None
            mFilterInfo = "*** ERROR ***"
        End Try

        ' With None no filter object is built, and the tick then never touches FIR1 or IIR1.
        Select Case FilterType

            Case FilterTypes.FIR
                FIR1 = New Filter_FIR
                FIR1.Init(mFirCoeffs)

            Case FilterTypes.IIR
                IIR1 = New Filter_IIR
                IIR1.Init(mCoeffsA0, mCoeffsA1, mCoeffsA2, mCoeffsB0, mCoeffsB1, mCoeffsB2)

        End Select


        ' The timer restarts even after an error, so the output then gets the shift alone, or
        ' input times amplitude plus shift when inverted.
        AccTimer.Start()
    End Sub
    '------------------------------------------------------------
    '   Read coeff file
    '------------------------------------------------------------
    Private Sub ReadCoeffFile()
        ' A path that is not found is rewritten into the program's own Coeffs folder, and the
        ' rewritten name is stored back.
        Dim fname As String = Module_SaveLoad.LastFilePathAndName

        FilterType = FilterTypes.None

        If Not My.Computer.FileSystem.FileExists(fname) Then
            fname = GetFileNameInLocalFolder(fname)
            Module_SaveLoad.LastFilePathAndName = fname
        End If

        If My.Computer.FileSystem.FileExists(fname) Then
            ' FIR is the default; only IIR markers found within the first 100 lines change it.
            FilterType = FilterTypes.FIR

            Dim l As String
            Dim ts As System.IO.StreamReader = System.IO.File.OpenText(fname)
            For c = 1 To 100
                If ts.EndOfStream Then Exit For
                ' Lowercasing makes the marker tests case-insensitive, unlike the "//" header test
                ' in the second pass.
                l = ts.ReadLine.ToLower
                If l.StartsWith("2'nd order") Or _
                   l.StartsWith("sect 0") Or _
                   l.Contains("digital transfer function coefficients") Then
                    FilterType = FilterTypes.IIR
                    Exit For
                ElseIf l.StartsWith("nth order") Or l.StartsWith("numerator") Then
                    ' Nth-order files are rejected outright with a message box, leaving FilterType
                    ' None.
                    ts.Close()
                    MessageBox.Show("""Nth Order"" IIR Filters are not implemented." & vbCrLf & vbCrLf & _
                                    "The 2'nd order version is equivalent but more robust." & vbCrLf & vbCrLf & _
                                    "Please use a coeff file starting with ""2'nd Order"" or ""Sect 0""", _
                                    "PelreMex - Bad coefficient file type", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    mFilterInfo = "***ERROR***"
                    FilterType = FilterTypes.None
                    Exit Sub
                End If
            Next
            ts.Close()

            ' Stays 0 unless the "//" header line appears, which shifts every later indexed
            ' coefficient one slot up.
            AnaDigFormat_SectionIndex = 0

            Dim CommentsFlag As Boolean = True
            ts = System.IO.File.OpenText(fname)
            Do Until ts.EndOfStream
                l = ts.ReadLine
                l = l.Replace("[", "")
                l = l.Replace("]", "")
                l = l.Trim
                ' Blank lines fall through the chain with nothing done.
                If l = "" Then

                ElseIf l.StartsWith("'") Then
                    Continue Do
                ElseIf l.StartsWith("//") Then
                    ' This test is case-sensitive because the line is not lowercased in this pass.
                    If l.Contains("Digital Transfer Function Coefficients, k = b0") Then
                        AnaDigFormat_SectionIndex = 1
                    End If

                ElseIf l.StartsWith("/*") Then
                    ' A comment that also closes on its line leaves the data lines after it read.
                    CommentsFlag = l.EndsWith("*/")

                ElseIf l.EndsWith("*/") Then
                    CommentsFlag = True

                ElseIf l.Contains("define") Then
                    Continue Do

                ElseIf l.Contains("{") Then
                    Continue Do

                ElseIf l.Contains("}") Then
                    Continue Do

                ElseIf CommentsFlag Then
                    Select Case FilterType
                        Case FilterTypes.FIR
                            DecodeCoeffLine_FIR(l)

                        Case FilterTypes.IIR
                            l = ReplaceMultipleSpacesAndTrim(l).ToLower

                            ' Reaching an nth-order section ends parsing, so only the second-order
                            ' sections before it are kept.
                            If l.StartsWith("nth order") Or l.StartsWith("numerator") Then
                                Exit Do
                            Else
                                DecodeCoeffLine_IIR(l)
                            End If

                    End Select

                End If
            Loop
            ts.Close()

            Select Case FilterType
                Case FilterTypes.None

                Case FilterTypes.FIR
                    TestIfCoeffsAreAllZero()

                    ' An all-zero file was emptied by TestIfCoeffsAreAllZero, so it lands here and
                    ' gets the single tap 1 plus the error marker.
                    If mFirCoeffs.Length > 0 Then
                        mFilterInfo = mFirCoeffs.Length.ToString & " taps"
                    Else
                        mFirCoeffs = {1}
                        mFilterInfo = "*** ERROR ***"
                    End If

                Case FilterTypes.IIR
                    ' Only A0 is checked; if it is empty, every array becomes {1} so IIR1.Init
                    ' still gets one section.
                    If mCoeffsA0 IsNot Nothing AndAlso mCoeffsA0.Length > 0 Then
                        mFilterInfo = mCoeffsA0.Length.ToString & " sections"

                    Else
                        mCoeffsA0 = {1}
                        mCoeffsA1 = {1}
                        mCoeffsA2 = {1}
                        mCoeffsB0 = {1}
                        mCoeffsB1 = {1}
                        mCoeffsB2 = {1}

                        mFilterInfo = "*** ERROR ***"
                    End If

            End Select

        Else
            mFilterInfo = "*** ERROR ***"

        End If
    End Sub
    ''' <summary>
    ''' Empties the tap array when no tap is non-zero, so the caller treats the file as having no
    ''' coefficients.
    ''' </summary>
    Private Sub TestIfCoeffsAreAllZero()
        For c = 0 To mFirCoeffs.Length - 1
            If mFirCoeffs(c) <> 0 Then
                Exit Sub
            End If
        Next
        mFirCoeffs = {}
    End Sub

#Region "Analogic Digital Coefficient Format"
    Dim AnaDigFormat_SectionIndex As Integer
    Dim CoeffIndex As Integer
    '------------------------------------------------------------
    '   FIR coefficient line
    '------------------------------------------------------------
    Private Sub DecodeCoeffLine_FIR(ByVal l As String)
        ' Grows the array by one per data line. Val reads only the leading number after a decimal
        ' comma becomes a point, so "0,125" gives 0.125 and a text line gives 0.
        ReDim Preserve mFirCoeffs(mFirCoeffs.Length)
        mFirCoeffs(mFirCoeffs.Length - 1) = Val(l.Replace(",", "."))
    End Sub

    '------------------------------------------------------------
    '   IIR coefficient line
    '------------------------------------------------------------
    Private Sub DecodeCoeffLine_IIR(ByVal l As String)
        ' "a1 = -1.5" becomes "a1 -1.5", which splits into exactly two tokens; lines that give any
        ' other token count are ignored.
        l = l.Replace("=", "")
        l = ReplaceMultipleSpacesAndTrim(l)

        Dim sa As String() = l.Split(" "c)
        If sa.Length = 2 Then
            Dim vDouble As Double = Val(sa(1).Replace(",", "."))
            Dim sb As String() = sa(0).Split(","c)

            ' The "sect N" form sets the section index used by the plain a0…b2 lines that follow
            ' it.
            If sb.Length = 1 Then
                Select Case sa(0)
                    Case "sect"
                        CoeffIndex = CInt(Val(sa(1)))
                    Case "a0"
                        UpdateCoefficient(mCoeffsA0, CoeffIndex, vDouble)
                    Case "a1"
                        UpdateCoefficient(mCoeffsA1, CoeffIndex, vDouble)
                    Case "a2"
                        UpdateCoefficient(mCoeffsA2, CoeffIndex, vDouble)
                    Case "b0"
                        UpdateCoefficient(mCoeffsB0, CoeffIndex, vDouble)
                    Case "b1"
                        UpdateCoefficient(mCoeffsB1, CoeffIndex, vDouble)
                    Case "b2"
                        UpdateCoefficient(mCoeffsB2, CoeffIndex, vDouble)
                End Select
            End If

            If sb.Length = 2 Then
                ' For "a(1,3)", Val("3)") is 3, so the index is (3-1)*2 + 0 = 4, or 5 after the
                ' header line set the section index to 1.
                CoeffIndex = (CInt(Val(sb(1))) - 1) * 2 + AnaDigFormat_SectionIndex

                Select Case sb(0)
                    Case "a(0"
                        UpdateCoefficient(mCoeffsA0, CoeffIndex, vDouble)
                    Case "a(1"
                        UpdateCoefficient(mCoeffsA1, CoeffIndex, vDouble)
                    Case "a(2"
                        UpdateCoefficient(mCoeffsA2, CoeffIndex, vDouble)
                    Case "b(0"
                        UpdateCoefficient(mCoeffsB0, CoeffIndex, vDouble)
                    Case "b(1"
                        UpdateCoefficient(mCoeffsB1, CoeffIndex, vDouble)
                    Case "b(2"
                        UpdateCoefficient(mCoeffsB2, CoeffIndex, vDouble)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Grows the array to index+1 when needed, so writing index 2 into an empty array gives length
    ''' 3 with zeros before it.
    ''' </summary>
    Private Sub UpdateCoefficient(ByRef array As Double(), ByVal index As Integer, ByVal value As Double)
        If index >= array.Length Then
            ReDim Preserve array(index)
        End If
        array(index) = value
    End Sub

    ''' <summary>
    ''' Tabs become spaces and runs collapse until no double space is left, so "a1" then two tabs
    ''' and a space then "2" ends as "a1 2".
    ''' </summary>
    Friend Function ReplaceMultipleSpacesAndTrim(ByVal s As String) As String
        s = s.Replace(Chr(9), " ")
        While s.Contains("  ")
            s = s.Replace("  ", " ")
        End While
        Return s.Trim
    End Function
#End Region

    Private Sub AccTimer_TimerTick(ByVal milliseconds As Double) Handles AccTimer.Tick
        ' Each tick reads one input sample, filters it, then applies inversion, amplitude and
        ' shift in that order.
        Dim vInput As Double = ReadSlot(mInSlot)
        Dim vOut As Double

        Select Case FilterType

            Case FilterTypes.FIR
                vOut = FIR1.NewSample(vInput)

            Case FilterTypes.IIR
                vOut = IIR1.NewSample_2ndOrderForm1(vInput)

        End Select

        If mInvertFilter Then
            ' Inversion outputs input minus filtered value, for example input 2 and filter output
            ' 0.5 give 1.5.
            vOut = vInput - vOut
        End If

        ' With amplitude 2 and shift 1, a value of 1.5 is written as 4.
        WriteSlot(mOutSlot, vOut * mAmplitude + mShift)
    End Sub

    ''' <summary>
    ''' "D:\x\Coeffs\lp.txt" becomes StartupPath &amp; "\Coeffs\lp.txt". The case-sensitive search
    ''' gives "" when "Coeffs" is absent or at position 0, and FileExists then fails.
    ''' </summary>
    Private Function GetFileNameInLocalFolder(ByVal fname As String) As String
        Dim p As Integer
        Dim SearchFor As String

        SearchFor = "Coeffs"

        p = fname.IndexOf(SearchFor)
        If p > 0 Then
            fname = fname.Substring(p + SearchFor.Length)
            fname = Application.StartupPath & "\" & SearchFor & fname
        Else
            fname = ""
        End If

        Return fname
    End Function
End Class
