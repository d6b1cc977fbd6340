Option Strict On
Option Explicit On

Imports GaldeLio.MyriadCore5.Connections.Responses
Imports Xunit

Namespace Core

    Public Class ResultsTests

        <Fact>
        Public Sub ValueResultsPrintValueThenMessages()
            ' A BooleanResult prints its value and its message separated by one space.
            Assert.Equal("True No media", New BooleanResult(True, "No media").ToString())

            Assert.Equal("42", New ObjectResult(Of Integer)(42).ToString())
            ' ObjectResult trims the message and joins it to the value with " : ". A Nothing value
            ' prints as empty text before the separator.
            Assert.Equal("42 : Timeout", New ObjectResult(Of Integer)(42, "  Timeout  ").ToString())
            Assert.Equal(" : Timeout", New ObjectResult(Of String)(Nothing, "Timeout").ToString())
        End Sub

        <Theory>
        <InlineData("Timeout", "Refused", " Timeout Refused")>
        <InlineData("Timeout", Nothing, " Timeout")>
        <InlineData(Nothing, "Refused", " Refused")>
        <InlineData(Nothing, Nothing, "")>
        Public Sub EachMessageGetsALeadingSpace(failMessage As String, exceptionMessage As String, expected As String)
            ' An exception is built only when its message is given, so each of the two messages
            ' can be absent on its own.
            Dim ex As Exception = If(exceptionMessage Is Nothing, Nothing, New InvalidOperationException(exceptionMessage))
            Dim result As New ObjectResult(Of Integer)(failMessage, ex)

            ' Each message that is present gets one leading space, so two messages give " Timeout
            ' Refused" and none gives empty text. A VoidResult made from the result prints exactly
            ' the same text.
            Assert.Equal(expected, result.FailOrExceptionMessage())
            Assert.Equal(expected, New VoidResult(result).ToString())
        End Sub

        <Fact>
        Public Sub CopyingTakesExceptionAndMessagesFromSource()
            Dim ex As New IO.IOException("Disk gone")
            Dim source As New BooleanResult(True, ex) With {.FailMessage = "Copy failed"}

            Dim copy As New IntegerResult(source)
            ' The copy holds the same exception instance, its message, its short type name without
            ' the namespace, and the source's fail message.
            Assert.Same(ex, copy.Exception)
            Assert.Equal("Disk gone", copy.ExceptionMessage)
            Assert.Equal("IOException", copy.ExceptionTypeName)
            Assert.Equal("Copy failed", copy.FailMessage)

            ' The cast selects the copy constructor for a Nothing source, and all four fields then
            ' stay Nothing.
            Dim empty As New IntegerResult(DirectCast(Nothing, ResultBase))
            Assert.Null(empty.Exception)
            Assert.Null(empty.ExceptionMessage)
            Assert.Null(empty.ExceptionTypeName)
            Assert.Null(empty.FailMessage)
        End Sub

        <Fact>
        Public Sub SharedTrueAndFalseResultsAreResetOnEachCall()
            Dim sharedTrue As BooleanResult = BooleanResult.TrueResult()
            sharedTrue.Result = False
            sharedTrue.FailMessage = "Changed"
            sharedTrue.ExceptionMessage = "Changed"
            ' TrueResult hands out one shared instance but resets its value and messages on each
            ' call, so a change made by one caller is undone for the next caller.
            Assert.Same(sharedTrue, BooleanResult.TrueResult())
            Assert.Equal("True", BooleanResult.TrueResult().ToString())

            Dim sharedFalse As BooleanResult = BooleanResult.FalseResult()
            sharedFalse.Result = True
            sharedFalse.FailMessage = "Changed"
            sharedFalse.ExceptionMessage = "Changed"
            Assert.Same(sharedFalse, BooleanResult.FalseResult())
            Assert.Equal("False", BooleanResult.FalseResult().ToString())
            ' True and false results are separate shared instances.
            Assert.NotSame(BooleanResult.TrueResult(), BooleanResult.FalseResult())
        End Sub

    End Class

End Namespace
