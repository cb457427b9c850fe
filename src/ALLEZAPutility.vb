Namespace ALLEZAPutility

''' <summary>
''' Hands out the numbers first to last, one per currentNumber() call, in time slices: timeIsUp()
''' is True once all numbers are handed out or once the slice's time has passed, and a new slice
''' then begins. A long job is so done in short calls that leave the user interface alive.
''' </summary>
Public Class ALLEZAPchunker
    Private mNextNumber As Integer
    Private mLastNumber As Integer
    Private mTimeSliceSecs As Double
    Private mSliceStartTick As Integer

    Public Sub Init(ByVal aFirstNumber As Integer, ByVal aLastNumber As Integer, ByVal aTimeSliceSecs As Double)
        mNextNumber = aFirstNumber
        mLastNumber = aLastNumber
        mTimeSliceSecs = aTimeSliceSecs
        mSliceStartTick = System.Environment.TickCount
    End Sub

    Public Function currentNumber() As Integer
        Trace.Assert(Not jobFinished(), "FENRENOR ASSERT. All numbers are handed out.")
        Dim toReturn As Integer = mNextNumber
        mNextNumber += 1
        Return toReturn
    End Function

    Public Function timeIsUp() As Boolean
        Dim elapsedSecs As Double = (System.Environment.TickCount - mSliceStartTick) / 1000.0
        Dim toReturn As Boolean = jobFinished() OrElse elapsedSecs >= mTimeSliceSecs
        If toReturn Then
            mSliceStartTick = System.Environment.TickCount
        End If
        Return toReturn
    End Function

    Public Function jobFinished() As Boolean
        Return mNextNumber > mLastNumber
    End Function
End Class

''' <summary>
''' Text output of the reports.
''' </summary>
Public Class FENRENORInputOutput
    Public Const LINEEND As String = vbCrLf

    ''' <summary>
    ''' Writes the text into the file, replacing what it held.
    ''' </summary>
    Public Shared Sub pushToFile(ByVal aFileName As String, ByVal aText As String)
        System.IO.File.WriteAllText(aFileName, aText)
    End Sub
End Class

End Namespace
