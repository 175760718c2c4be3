' Receives archive items during extraction and routes each one by its value in the list. A value
' of 0 skips the item. A value of 1, or a value above 1500000000, hands an empty MemoryStream to
' Seven7CallBack and then skips the item. Any other value is a byte limit for a fresh MemoryStream
' that receives the data. When that item finishes, success raises the event with the filled stream
' and failure raises it with Nothing.
Imports System.Runtime.InteropServices

Namespace SevenZip

''' <summary>
''' The callback object that receives extraction information.
''' </summary>
Class ArchiveStreamsCallback
    Implements IArchiveExtractCallback

    Dim streams As IList(Of Integer)
    Dim ActIndex As Integer
    Dim ActStream As System.IO.MemoryStream
    ''' <summary>
    ''' This is set when a handler answers a finished item with index -1, and the next GetStream
    ''' then returns -1 to stop extraction.
    ''' </summary>
    Dim Cancel As Boolean
    Public Sub New(ByVal streams As IList(Of Integer))
        Me.streams = streams
    End Sub

    Public Event Seven7CallBack As MyEventHandler

    Public Sub SetTotal(ByVal total As ULong) Implements IArchiveExtractCallback.SetTotal

    End Sub

    Public Sub SetCompleted(<[In]> ByRef completeValue As ULong) Implements IArchiveExtractCallback.SetCompleted

    End Sub

    Private Function GetStream(ByVal index As UInteger, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> ByRef outStream As ISequentialOutStream, ByVal askExtractMode As AskMode) As Integer Implements IArchiveExtractCallback.GetStream
        If Cancel = True Then
            outStream = Nothing
            Return -1
        End If
        ActIndex = CInt(index)

        Select Case streams(ActIndex)
            Case 0
                outStream = Nothing
                Return 0
            Case 1
                If Not IsNothing(ActStream) Then ActStream.Dispose()
                ActStream = New System.IO.MemoryStream
                RaiseEvent Seven7CallBack(ActIndex, ActStream)
                If ActIndex = -1 Then
                    outStream = Nothing
                    Return -1
                Else
                    streams(ActIndex) = 0
                    askExtractMode = AskMode.kSkip
                    outStream = Nothing
                    Return 0
                End If
        End Select
        ' The previous item's buffer is disposed here, so a handler must finish with a stream
        ' during the event that delivers it.
        If Not IsNothing(ActStream) Then ActStream.Dispose()
        ActStream = New System.IO.MemoryStream
        If streams(ActIndex) > 1500000000 Then
            RaiseEvent Seven7CallBack(ActIndex, ActStream)
            If ActIndex = -1 Then
                outStream = Nothing
                Return -1
            Else
                ' Marking the entry 0 makes SetOperationResult return early for this item, so it
                ' gets no completion event.
                streams(ActIndex) = 0
                askExtractMode = AskMode.kSkip
                outStream = Nothing
            End If
        Else
            outStream = New OutStreamWrapper(ActStream, streams(ActIndex))
        End If
        Return 0
    End Function

    Private Sub PrepareOperation(ByVal askExtractMode As AskMode) Implements IArchiveExtractCallback.PrepareOperation
    End Sub

    Private Sub SetOperationResult(ByVal resultEOperationResult As OperationResult) Implements IArchiveExtractCallback.SetOperationResult
        If streams(ActIndex) = 0 Then Return
        If streams(ActIndex) = 1 Then Return
        If resultEOperationResult = OperationResult.kOK Then
            RaiseEvent Seven7CallBack(ActIndex, ActStream)
            If ActIndex = -1 Then
                Cancel = True
            End If
            Return
        End If
        ' A failure code below 10 is passed as its negative in place of the index, so a result of
        ' 2 arrives as -2.
        If resultEOperationResult < 10 Then
            ActIndex = -CInt(resultEOperationResult)
        End If
        RaiseEvent Seven7CallBack(ActIndex, Nothing)
    End Sub
End Class
End Namespace
