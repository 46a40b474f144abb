' Stand-in for Managed DirectX 9: the bytes behind a VertexBuffer or IndexBuffer, and their locks.
' An Array handed out by Lock is written back into the bytes at Unlock, unless it was locked ReadOnly.
Namespace Microsoft.DirectX.Direct3D

    Friend Class BufferStore

        Friend Data As Byte()
        Private ReadOnly lockedArrays As New List(Of KeyValuePair(Of Integer, Array))

        Friend Sub New(ByVal sizeInBytes As Integer)
            ReDim Data(Math.Max(0, sizeInBytes) - 1)
        End Sub

        Friend Function LockStream(ByVal offsetToLock As Integer, ByVal sizeToLock As Integer, ByVal flags As LockFlags) As GraphicsStream
            If sizeToLock <= 0 Then sizeToLock = Data.Length - offsetToLock
            Return New GraphicsStream(Data, offsetToLock, sizeToLock, True, (flags And LockFlags.ReadOnly) = 0)
        End Function

        ''' <summary>An array of elementType over the bytes from offsetToLock; with no ranks, it runs to the end.</summary>
        Friend Function LockArray(ByVal offsetToLock As Integer, ByVal elementType As Type, ByVal flags As LockFlags, ByVal ranks As Integer()) As Array
            If ranks Is Nothing OrElse ranks.Length = 0 Then
                ranks = New Integer() {Math.Max(0, Data.Length - offsetToLock) \ StructBytes.SizeOfType(elementType)}
            End If
            Dim arr As Array = Array.CreateInstance(elementType, ranks)
            StructBytes.CopyToArray(Data, offsetToLock, arr)
            If (flags And LockFlags.ReadOnly) = 0 Then lockedArrays.Add(New KeyValuePair(Of Integer, Array)(offsetToLock, arr))
            Return arr
        End Function

        Friend Sub Unlock()
            For Each locked As KeyValuePair(Of Integer, Array) In lockedArrays
                StructBytes.CopyFromArray(locked.Value, Data, locked.Key)
            Next
            lockedArrays.Clear()
        End Sub

        ''' <summary>Writes an array, a GraphicsStream's bytes or one value at lockAtOffset.</summary>
        Friend Sub SetData(ByVal value As Object, ByVal lockAtOffset As Integer)
            If TypeOf value Is Array Then
                StructBytes.CopyFromArray(DirectCast(value, Array), Data, lockAtOffset)
            ElseIf TypeOf value Is IO.Stream Then
                Dim s As IO.Stream = DirectCast(value, IO.Stream)
                s.Read(Data, lockAtOffset, CInt(Math.Min(s.Length - s.Position, Data.Length - lockAtOffset)))
            ElseIf value IsNot Nothing Then
                Dim bytes As Byte() = StructBytes.ValueToBytes(value)
                Buffer.BlockCopy(bytes, 0, Data, lockAtOffset, Math.Min(bytes.Length, Data.Length - lockAtOffset))
            End If
        End Sub

    End Class

End Namespace
