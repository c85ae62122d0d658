' Runs a cascade of second-order IIR sections, feeding each section's output into the next, in
' either of two computation forms that share one set of per-section coefficients. Init must run
' first, since it stores the coefficients and sizes the delay registers, which start at zero. Form
' 1 keeps input and output history in RegX/RegY, while form 2 keeps one intermediate history in
' Reg0 to Reg2, so the two forms have separate state.
Option Strict On
Option Explicit On
Imports System.Diagnostics.Debug
Public Class Filter_IIR_2ndOrder
  Private RegX1() As Double
  Private RegX2() As Double
  Private RegY1() As Double
  Private RegY2() As Double
  Private Reg0() As Double
  Private Reg1() As Double
  Private Reg2() As Double

  Friend a0() As Double
  Friend a1() As Double
  Friend a2() As Double
  Friend b0() As Double
  Friend b1() As Double
  Friend b2() As Double

  Private NumSections As Integer

  Friend Sub Init(ByVal CoeffsA0() As Double, _
                  ByVal CoeffsA1() As Double, _
                  ByVal CoeffsA2() As Double, _
                  ByVal CoeffsB0() As Double, _
                  ByVal CoeffsB1() As Double, _
                  ByVal CoeffsB2() As Double)
    ' Only the a0 and b0 lengths are compared, and only in debug builds; the other four arrays
    ' must hold at least NumSections entries.
    Assert(CoeffsA0.Length = CoeffsB0.Length, "Coeff size error")

    a0 = CoeffsA0
    a1 = CoeffsA1
    a2 = CoeffsA2
    b0 = CoeffsB0
    b1 = CoeffsB1
    b2 = CoeffsB2

    NumSections = CoeffsA0.Length
    ReDim RegX1(NumSections - 1), RegX2(NumSections - 1), RegY1(NumSections - 1), RegY2(NumSections - 1)
    ReDim Reg0(NumSections - 1), Reg1(NumSections - 1), Reg2(NumSections - 1)
  End Sub
  ' ===============================================================================================================
  Friend Function NewSample_2ndOrderF1(ByVal value As Double) As Double ' form 1
    Dim output As Double
    output = SectCalcForm1(0, value)
    For sect As Integer = 1 To NumSections - 1
      output = SectCalcForm1(sect, output)
    Next
    Return output
  End Function
  Private Function SectCalcForm1(ByVal k As Integer, ByVal x As Double) As Double
    Dim num As Double
    num = x * b0(k) + b1(k) * RegX1(k) + b2(k) * RegX2(k)

    Dim y As Double
    ' a0 scales the feedforward sum, not the output history; with b0=1, a0=1, a1=-0.5 and the rest
    ' 0, inputs 1 then 0 give outputs 1 then 0.5.
    y = num * a0(k) - a1(k) * RegY1(k) - a2(k) * RegY2(k)

    ' The older value is shifted first so X2 receives the previous X1 before X1 is overwritten.
    RegX2(k) = RegX1(k)
    RegX1(k) = x
    RegY2(k) = RegY1(k)
    RegY1(k) = y
    Return y
  End Function
  ' ===============================================================================================================
  Friend Function NewSample_2ndOrderF2(ByVal value As Double) As Double ' form 2
    Dim output As Double
    output = SectCalcForm2(0, value)
    For sect As Integer = 1 To NumSections - 1
      output = SectCalcForm2(sect, output)
    Next
    Return output
  End Function
  Private Function SectCalcForm2(ByVal k As Integer, ByVal x As Double) As Double
    ' Reg0 is the value after feedback; Reg1 and Reg2 hold its two previous values, so one history
    ' serves both sums.
    Reg0(k) = x - a1(k) * Reg1(k) - a2(k) * Reg2(k)
    Dim y As Double
    y = b0(k) * Reg0(k) + b1(k) * Reg1(k) + b2(k) * Reg2(k)

    Reg2(k) = Reg1(k)
    Reg1(k) = Reg0(k)
    Return y
  End Function

End Class
