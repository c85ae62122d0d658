Public Class Filter_IIR ' An implementation of a IIR filter

    ' private variables
    Private RegX1() As Double ' where you store the last input data
    Private RegX2() As Double ' note you need two samples for second order sections
    Private RegY1() As Double ' and the previous output values
    Private RegY2() As Double

    ' following variables public for debugging reasons only (do not change them)
    Friend a0() As Double ' coefficients for the numerator
    Friend a1() As Double
    Friend a2() As Double
    Friend b0() As Double ' coefficients for the denominator
    Friend b1() As Double
    Friend b2() As Double
    Private NumSections As Integer

    ' set up the filter with the coefficient arrays
    Friend Sub Init(ByVal CoeffsA0() As Double, ByVal CoeffsA1() As Double, ByVal CoeffsA2() As Double, ByVal CoeffsB0() As Double, ByVal CoeffsB1() As Double, ByVal CoeffsB2() As Double)
        Debug.Assert(CoeffsA0.Length = CoeffsA1.Length, "Coeff size error")
        Debug.Assert(CoeffsA0.Length = CoeffsA2.Length, "Coeff size error")
        Debug.Assert(CoeffsA0.Length = CoeffsB0.Length, "Coeff size error")
        Debug.Assert(CoeffsA0.Length = CoeffsB1.Length, "Coeff size error")
        Debug.Assert(CoeffsA0.Length = CoeffsB2.Length, "Coeff size error")


        a0 = CoeffsA0
        a1 = CoeffsA1
        a2 = CoeffsA2
        b0 = CoeffsB0
        b1 = CoeffsB1
        b2 = CoeffsB2

        ' Only CoeffsA0 sets the section count; the length checks above vanish in release builds,
        ' where a shorter array throws in SectCalcForm1.
        NumSections = CoeffsA0.Length

        ' ReDim zeroes every register, so calling Init again also clears the filter's past.
        ReDim RegX1(0 To NumSections - 1)
        ReDim RegX2(0 To NumSections - 1)
        ReDim RegY1(0 To NumSections - 1)
        ReDim RegY2(0 To NumSections - 1)
    End Sub

    ' find the output given the input, the filter used is the often better
    ' known "Direct Form 1" for second order systems
    Friend Function NewSample_2ndOrderForm1(ByVal value As Double) As Double
        ' Local variables
        Dim RetVal As Double

        ' RetVal is the needed output value which is assigned the input at start
        ' after the first section the output is re-feed into the input. Due to this
        ' the RetVal of the first cycle automatically becomes the input of the next cycle
        RetVal = SectCalcForm1(0, value)
        ' An empty set of arrays throws at section 0.
        For i As Integer = 1 To NumSections - 1
            RetVal = SectCalcForm1(i, RetVal)
        Next

        ' return output equal to the output of the last section
        Return RetVal
    End Function

    Private Function SectCalcForm1(ByVal k As Integer, ByVal x As Double) As Double
        ' find the output value y1 using the diff equation
        Dim y1 As Double = (x * b0(k)) + (b1(k) * RegX1(k)) + (b2(k) * RegX2(k))
        ' b weights the inputs and a the past outputs; a0 scales only the input sum, so with a0 =
        ' 1 this is y = b0x + b1x1 + b2x2 - a1y1 - a2y2.
        y1 = (y1 * a0(k)) - (a1(k) * RegY1(k)) - (a2(k) * RegY2(k))

        ' change registers
        RegX2(k) = RegX1(k) ' x(k-2) = x(k-1)
        ' Each older register takes its value before the newer one is overwritten.
        RegX1(k) = x        ' x(k-1) = x(k)
        RegY2(k) = RegY1(k) ' y(k-2) = y(k-1)
        RegY1(k) = y1       ' y(k-1) = y1

        ' give back y1 as computed value
        Return y1
    End Function

End Class
