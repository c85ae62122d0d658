' Runs one direct-form IIR filter of any order, one sample per call, in three variants over the
' same coefficients. Init must run first: the order is one less than the coefficient count, and
' each register holds that many plus one values, with index 0 newest. All three variants write
' RegX, so alternating variants on one instance mixes their histories.
Option Strict On
Option Explicit On
Imports System.Diagnostics.Debug
Public Class Filter_IIR_NthOrder
  Private CA() As Double
  Private CB() As Double

  Private RegX() As Double
  Private RegY() As Double
  Private NCoeffs As Integer

  Friend Sub Init(ByVal CoeffsA() As Double, _
                  ByVal CoeffsB() As Double)
    Assert(CoeffsA.Length = CoeffsB.Length, "Coeff size error")
    CA = CoeffsA
    CB = CoeffsB
    NCoeffs = CoeffsA.Length - 1
    ReDim RegX(NCoeffs), RegY(NCoeffs)
  End Sub

  ' ===============================================================================================================
  Friend Function NewSample_NthOrderF1A(ByVal value As Double) As Double ' Form 1 standard
    Dim output As Double

    ' Shifting from the top down copies each value before it is overwritten, and the oldest entry
    ' drops off.
    For k As Integer = NCoeffs To 1 Step -1
      RegX(k) = RegX(k - 1)
      RegY(k) = RegY(k - 1)
    Next
    output = 0.0
    RegX(0) = value
    For k As Integer = 0 To NCoeffs
      output = output + CB(k) * RegX(k)
    Next
    ' CA(0) scales the feedforward sum before the feedback terms are subtracted.
    RegY(0) = output * CA(0)

    For k As Integer = 1 To NCoeffs
      RegY(0) = RegY(0) - CA(k) * RegY(k)
    Next
    Return RegY(0)

  End Function
  Friend Function NewSample_NthOrderF1B(ByVal value As Double) As Double ' Form 1b shifting the A Coefficients to B
    Dim output As Double

    For k As Integer = NCoeffs To 1 Step -1
      RegX(k) = RegX(k - 1)
      RegY(k) = RegY(k - 1)
    Next
    RegX(0) = value
    ' Unlike F1A, the sum is never multiplied by CA(0), so the two variants agree only when
    ' CA(0)=1.
    output = CB(0) * RegX(0)

    For k As Integer = 1 To NCoeffs
      output = output + CB(k) * RegX(k) - CA(k) * RegY(k)
    Next
    RegY(0) = output

    Return RegY(0)
  End Function

  ' ===============================================================================================================
  Friend Function NewSample_NthOrderF2(ByVal value As Double) As Double ' Form 2
    Dim output As Double

    For k As Integer = NCoeffs To 1 Step -1
      RegX(k) = RegX(k - 1)
    Next
    RegX(0) = value
    For k As Integer = 1 To NCoeffs
      ' Here RegX holds the intermediate feedback value, not past inputs, and RegY is left
      ' untouched.
      RegX(0) = RegX(0) - CA(k) * RegX(k)
    Next
    output = 0.0
    For k As Integer = 0 To NCoeffs
      output = output + CB(k) * RegX(k)
    Next
    Return output

  End Function
End Class
