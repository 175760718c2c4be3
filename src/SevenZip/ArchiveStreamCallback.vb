' Directs 7-Zip extraction output into a single stream supplied by the caller. GetStream answers
' each extract request with an OutStreamWrapper built from that stream and the size given to the
' constructor. The progress, prepare and result callbacks are accepted but keep no state.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SevenZip
    Friend Class ArchiveStreamCallback
        Implements IArchiveExtractCallback

        Private ReadOnly stream As Stream
        Private ReadOnly mStreamSize As Integer

        Public Sub New(stream As Stream, StreamSize As Integer)
            mStreamSize = StreamSize
            Me.stream = stream
        End Sub

#Region "IProgress Members"

        ''' <summary>
        ''' Totals and completion counts reported by 7-Zip are received but not tracked.
        ''' </summary>
        Private Sub SetTotal(total As ULong) Implements IArchiveExtractCallback.SetTotal
        End Sub

        Private Sub SetCompleted(<[In]()> ByRef completeValue As ULong) Implements IArchiveExtractCallback.SetCompleted
        End Sub

#End Region

#Region "IArchiveExtractCallback Members"

        Private Function GetStream(index As UInteger, <MarshalAs(UnmanagedType.Interface)> ByRef outStream As ISequentialOutStream, askExtractMode As AskMode) As Integer Implements IArchiveExtractCallback.GetStream
            ' Every extract request gets a wrapper around the same stream, whatever the index. Items a
            ' solid archive only skips get none. Returning 0 signals success to 7-Zip.
            If askExtractMode <> AskMode.kExtract Then
                outStream = Nothing
                Return 0
            End If
            outStream = New OutStreamWrapper(stream, mStreamSize)
            Return 0
        End Function

        Private Sub PrepareOperation(askExtractMode As AskMode) Implements IArchiveExtractCallback.PrepareOperation
        End Sub

        ''' <summary>
        ''' The outcome of each item is not recorded by this class.
        ''' </summary>
        Private Sub SetOperationResult(resultEOperationResult As OperationResult) Implements IArchiveExtractCallback.SetOperationResult
        End Sub

#End Region
    End Class
End Namespace
