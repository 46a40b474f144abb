' Stand-in for Managed DirectX 9: copies structures, and arrays of them, to and from the bytes a resource keeps.
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX

    Friend Module StructBytes

        ''' <summary>The byte size of one element of the type: a primitive's managed size, else its marshalled size.</summary>
        Friend Function SizeOfType(ByVal t As Type) As Integer
            If t.IsEnum Then t = [Enum].GetUnderlyingType(t)
            If t.IsPrimitive Then Return Buffer.ByteLength(Array.CreateInstance(t, 1))
            Return Marshal.SizeOf(t)
        End Function

        ''' <summary>Copies the bytes of an array (any rank) into dest at destOffset; returns the count copied.</summary>
        Friend Function CopyFromArray(ByVal source As Array, ByVal dest As Byte(), ByVal destOffset As Integer) As Integer
            If source Is Nothing OrElse source.Length = 0 Then Return 0
            Dim count As Integer = Math.Min(source.Length * SizeOfType(source.GetType().GetElementType()), dest.Length - destOffset)
            If count <= 0 Then Return 0
            If source.GetType().GetElementType().IsPrimitive Then
                Buffer.BlockCopy(source, 0, dest, destOffset, count)
                Return count
            End If
            Dim handle As GCHandle = GCHandle.Alloc(source, GCHandleType.Pinned)
            Try
                Marshal.Copy(handle.AddrOfPinnedObject(), dest, destOffset, count)
            Finally
                handle.Free()
            End Try
            Return count
        End Function

        ''' <summary>Fills an array (any rank) from the bytes of source starting at sourceOffset; returns the count copied.</summary>
        Friend Function CopyToArray(ByVal source As Byte(), ByVal sourceOffset As Integer, ByVal dest As Array) As Integer
            If dest Is Nothing OrElse dest.Length = 0 Then Return 0
            Dim count As Integer = Math.Min(dest.Length * SizeOfType(dest.GetType().GetElementType()), source.Length - sourceOffset)
            If count <= 0 Then Return 0
            If dest.GetType().GetElementType().IsPrimitive Then
                Buffer.BlockCopy(source, sourceOffset, dest, 0, count)
                Return count
            End If
            Dim handle As GCHandle = GCHandle.Alloc(dest, GCHandleType.Pinned)
            Try
                Marshal.Copy(source, sourceOffset, handle.AddrOfPinnedObject(), count)
            Finally
                handle.Free()
            End Try
            Return count
        End Function

        ''' <summary>The bytes of one value: a structure, a primitive or a string (Unicode).</summary>
        Friend Function ValueToBytes(ByVal value As Object) As Byte()
            If TypeOf value Is String Then Return System.Text.Encoding.Unicode.GetBytes(CStr(value))
            Dim arr As Array = Array.CreateInstance(value.GetType(), 1)
            arr.SetValue(value, 0)
            Dim bytes(SizeOfType(value.GetType()) - 1) As Byte
            CopyFromArray(arr, bytes, 0)
            Return bytes
        End Function

        ''' <summary>Reads one value of the type from source at sourceOffset.</summary>
        Friend Function BytesToValue(ByVal source As Byte(), ByVal sourceOffset As Integer, ByVal t As Type) As Object
            Dim arr As Array = Array.CreateInstance(t, 1)
            CopyToArray(source, sourceOffset, arr)
            Return arr.GetValue(0)
        End Function

    End Module

End Namespace
