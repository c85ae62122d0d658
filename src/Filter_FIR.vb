Public Class Filter_FIR ' implementation of a FIR filter
    ' private variables
    Private mCoeffs() As Double ' coefficients
    Private mNumCoeffs As Integer ' number of coefficients
    Private mHistory() As Double ' history for coeffecients
    Private mCurrentIndex As Integer ' current sample index

    ' Setup the filter size and set the coeffecient values
    Friend Sub Init(ByVal Coeffs() As Double)
        mCoeffs = Coeffs
        ' Coeffs needs at least one element, since NewSample writes mHistory(0) unchecked.
        mNumCoeffs = mCoeffs.Length
        mCurrentIndex = 0

        ' resize history and empty it
        ReDim mHistory(0 To mNumCoeffs - 1)
    End Sub

    ' take a new sample of data and return the new output value
    Friend Function NewSample(ByVal value As Double) As Double
        ' Local variables
        Dim index As Integer
        Dim RetVal As Double

        ' add new value to history buffer and increment index
        mHistory(mCurrentIndex) = value
        mCurrentIndex += 1
        ' With 3 coefficients, writing slot 2 wraps the index to 0, the oldest slot.
        If mCurrentIndex = mNumCoeffs Then mCurrentIndex = 0

        ' get ready for loop
        index = mCurrentIndex
        RetVal = 0

        ' loop over each coeff and multiply
        For myCoeff As Integer = 0 To mNumCoeffs - 1
            ' decrement index and wrap
            If index <> 0 Then
                ' The first step back hits the slot just written, so mCoeffs(0) weights the newest
                ' sample.
                index -= 1
            Else
                index = mNumCoeffs - 1
            End If

            ' multiply the history and coeff
            RetVal = RetVal + mHistory(index) * mCoeffs(myCoeff)
        Next

        ' now return the output
        Return RetVal
    End Function
End Class
