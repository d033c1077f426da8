' Gzip-compresses and decompresses data held in byte arrays or streams. Each byte-array overload
' wraps its input in a MemoryStream and passes it through the MemoryStream overload to the Stream
' overload, then copies the returned MemoryStream back into an array. The Stream overloads do the
' GZipStream work, close the stream they were given, and return a new MemoryStream rewound to
' position zero. Exceptions are caught and discarded at both levels, so a failure yields an empty
' or partial result instead of an error.
Imports System.IO
Imports System.IO.Compression

Namespace Data

	Public Class DataCompression

        ''' <summary>
        ''' Compress a byte stream
        ''' </summary>
        ''' <param name="uncompressed"></param>
        ''' <returns></returns>
        Public Shared Function Compress(ByVal uncompressed() As Byte) As Byte()
            Dim rawStream As MemoryStream
            ' Zero-length array, returned unchanged for null or empty input or when compression
            ' throws.
            Dim abRet(-1) As Byte

            Try
                If uncompressed IsNot Nothing AndAlso uncompressed.Length > 0 Then

                    'Call the Compress method for streams.
                    rawStream = Compress(New System.IO.MemoryStream(uncompressed))

                    If rawStream IsNot Nothing Then
                        abRet = rawStream.ToArray()
                    End If
                End If
            Catch ex As Exception

            Finally
                ' The intermediate MemoryStream is needed only until its bytes are copied out, so
                ' it is closed here.
                If rawStream IsNot Nothing Then
                    rawStream.Close()
                    rawStream.Dispose()
                    rawStream = Nothing
                End If
            End Try

            Return abRet
        End Function

        ''' <summary>
        ''' Narrows the Stream result back to MemoryStream; the Stream overload always builds a
        ''' MemoryStream, so the conversion holds.
        ''' </summary>
        Public Shared Function Compress(ByVal uncompressed As MemoryStream) As MemoryStream
            Return Compress(CType(uncompressed, Stream))
        End Function

        Public Shared Function Compress(ByVal uncompressed As Stream) As Stream
            Dim rawStream As MemoryStream = New MemoryStream
            Dim compressStream As GZipStream

            Try
                ' Null or zero-length input skips compression and yields an empty MemoryStream
                ' rather than Nothing.
                If uncompressed IsNot Nothing AndAlso uncompressed.Length > 0 Then
                    Dim binReader As New BinaryReader(uncompressed)
                    ' Rewinds first so the whole stream is read even if the caller left its
                    ' position at the end.
                    uncompressed.Seek(0, SeekOrigin.Begin)
                    ' leaveOpen is True so that closing the GZipStream flushes the gzip trailer
                    ' into rawStream without closing rawStream itself.
                    compressStream = New GZipStream(rawStream, CompressionMode.Compress, True)
                    compressStream.Write(binReader.ReadBytes(uncompressed.Length), 0, CInt(uncompressed.Length))
                End If
            Catch ex As Exception

            Finally

                ' The GZipStream must be closed before rawStream is rewound and returned, because
                ' the compressed data is incomplete until then.
                If compressStream IsNot Nothing Then
                    compressStream.Close()
                    compressStream.Dispose()
                    compressStream = Nothing
                End If

                ' The caller's stream is closed and disposed here, so it cannot be reused after
                ' the call.
                If uncompressed IsNot Nothing Then
                    uncompressed.Close()
                    uncompressed.Dispose()
                    uncompressed = Nothing
                End If

            End Try

            ' Rewound so the caller reads the result from the start.
            If rawStream IsNot Nothing Then
                rawStream.Seek(0, SeekOrigin.Begin)
            End If

            Return rawStream

        End Function


        ''' <summary>
        ''' Decompress a byte stream
        ''' </summary>
        ''' <param name="compressed"></param>
        ''' <returns></returns>
        Public Shared Function Decompress(ByVal compressed() As Byte) As Byte()
            Dim rawStream As MemoryStream
            ' Zero-length result for null or empty input or a failed decompression.
            Dim abRet(-1) As Byte

            Try
                If compressed IsNot Nothing AndAlso compressed.Length > 0 Then

                    'Call the Decompress method for streams.
                    rawStream = Decompress(New System.IO.MemoryStream(compressed))

                    If rawStream IsNot Nothing Then
                        abRet = rawStream.ToArray()
                    End If
                End If
            Catch ex As Exception

            Finally
                If rawStream IsNot Nothing Then
                    rawStream.Close()
                    rawStream.Dispose()
                End If
            End Try

            Return abRet
        End Function

        Public Shared Function Decompress(ByVal compressed As MemoryStream) As MemoryStream
            Return Decompress(CType(compressed, Stream))
        End Function

        Public Shared Function Decompress(ByVal compressed As Stream) As Stream
            Dim rawStream As MemoryStream = New MemoryStream
            Dim decompressStream As GZipStream

            Try
                ' Same rule as in Compress: null or empty input returns an empty MemoryStream.
                If compressed IsNot Nothing AndAlso compressed.Length > 0 Then
                    compressed.Seek(0, SeekOrigin.Begin)
                    ' leaveOpen is True here too; the input stream is closed separately in the
                    ' Finally block.
                    decompressStream = New GZipStream(compressed, CompressionMode.Decompress, True)
                    Dim data(99) As Byte

                    ' Copies in 100-byte chunks until Read returns 0. For example, 250
                    ' decompressed bytes arrive as reads of 100, 100 and 50, and the next read of
                    ' 0 ends the loop.
                    Do Until False
                        Dim bytesRead As Int32 = decompressStream.Read(data, 0, 100)
                        If bytesRead = 0 Then Exit Do
                        rawStream.Write(data, 0, bytesRead)
                    Loop

                End If

            Catch ex As Exception

            Finally

                If decompressStream IsNot Nothing Then
                    decompressStream.Close()
                    decompressStream.Dispose()
                End If

                ' As in Compress, the input stream is closed, so a MemoryStream passed in cannot
                ' be used afterwards.
                If compressed IsNot Nothing Then
                    compressed.Close()
                    compressed.Dispose()
                End If

            End Try


            If rawStream IsNot Nothing Then
                rawStream.Seek(0, SeekOrigin.Begin)
            End If

            Return rawStream

        End Function

	End Class

End Namespace
