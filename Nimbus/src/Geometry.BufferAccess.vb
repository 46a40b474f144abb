#Region " Imports "

Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Diagnostics
Imports System.Drawing
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports VB6 = Microsoft.VisualBasic

#End Region

Partial Public Class Geometry

#Region "Geometry : Vertices & Indices"

#Region "Geometry - Methods : GetVertices"

    ''' <summary>
    ''' Fills one entry per mesh vertex from elements at usage index 0: a Float3 position, a Float3
    ''' normal and a Float2 texture coordinate. Elements of any other usage, type or index are not
    ''' read, and their bytes are skipped at the end of each vertex.
    ''' </summary>
    Public Overloads Sub GetVertices(ByRef Vertices() As CustomVertex.PositionNormalTextured)
        'Retrieve an array with the vertices
        'VertexBuffer Formation
        '----------------------
        '[Position]
        '[Nomral]
        '[Texture Coordinates]
        '----------------------

        'Lock the Vertex Buffer for reading
        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        ' Reading starts at the first vertex, and each pass of the loop below consumes exactly
        ' NumberBytesPerVertex bytes.
        oBufferStream.Position = 0

        Vertices = Nothing
        ' The caller's array is replaced. With no vertices, the upper bound is -1, which gives an
        ' empty array, and the loop does not run.
        ReDim Vertices(objMesh.NumberVertices - 1)

        'Loop and read the declaration type
        Dim oDec() As VertexElement = objMesh.Declaration
        Dim typeSingle As Type = GetType(Single)

        'Loop throug each vertex.
        Dim lVertexSize As Integer = objMesh.NumberBytesPerVertex

        ' Matched values are read back to back in declaration order, so each one is taken to start
        ' where the previous matched element ended. For example, position, normal and texture
        ' coordinate make 12 + 12 + 8 = 32 bytes, so a 36-byte vertex has 4 bytes skipped.
        For X As Integer = 0 To Vertices.Length - 1
            'Zero readed bytes for this vertex.
            Dim iReadedBytes As Integer = 0

            'Loop through each element
            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then
                    ' An element of type Unused marks the end of the declaration.
                    Exit For
                End If

                'Check for our needed elements
                With oDec(d)
                    If .DeclarationUsage = DeclarationUsage.Position AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Declaration to add to vertex readed information
                        Vertices(X).Position = New Vector3( _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle))
                        'We readed 3 floats.
                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.Normal AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Declaration to add to vertex readed information
                        Vertices(X).Normal = New Vector3( _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle))
                        'We readed 3 floats.
                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.TextureCoordinate AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float2 Then
                        Vertices(X).Tu = oBufferStream.Read(typeSingle)
                        Vertices(X).Tv = oBufferStream.Read(typeSingle)

                        'We readed 2 floats
                        iReadedBytes += 8
                    End If
                End With
            Next

            'Check if we have readed all the bytes for the current vertex
            If iReadedBytes < lVertexSize Then
                'Skip unread bytes
                oBufferStream.Read(GetType(Byte), lVertexSize - iReadedBytes)
            ElseIf iReadedBytes > lVertexSize Then
                ' Reading past the stride would shift every later vertex, so the method stops here
                ' instead.
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        ' The buffer is unlocked before the stream returned by the lock is disposed.
        objMesh.UnlockVertexBuffer()
        oBufferStream.Close()
        oBufferStream.Dispose()
        oBufferStream = Nothing
    End Sub

    ''' <summary>
    ''' Fills position and color from elements at usage index 0. The unread bytes of each vertex are
    ''' skipped, so the stride stays aligned.
    ''' </summary>
    Public Overloads Sub GetVertices(ByRef Vertices() As FVFPositionColored)
        'Retrieve an array with the vertices
        'VertexBuffer Formation ( Position : Color )
        '----------------------
        '[Position]
        '[Color]
        '[Null]
        '----------------------


        'Lock the Vertex Buffer for reading
        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        oBufferStream.Position = 0

        Vertices = Nothing
        ReDim Vertices(objMesh.NumberVertices - 1)

        'Loop and read the declaration type
        Dim oDec() As VertexElement = objMesh.Declaration
        Dim type1 As Type = GetType(Single)
        Dim type2 As Type = GetType(Integer)

        'Loop throug each vertex.
        Dim lVertexSize As Integer = objMesh.NumberBytesPerVertex

        For X As Integer = 0 To Vertices.Length - 1
            'Zero readed bytes for this vertex.
            Dim iReadedBytes As Integer = 0

            'Loop through each element
            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then Exit For

                'Check for our needed elements
                With oDec(d)
                    If .DeclarationUsage = DeclarationUsage.Position AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Declaration to add to vertex readed information
                        Vertices(X).Position = New Vector3( _
                            oBufferStream.Read(type1), _
                            oBufferStream.Read(type1), _
                            oBufferStream.Read(type1))
                        'We readed 3 floats.
                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.Color AndAlso _
                        .UsageIndex = 0 Then

                        'Check for Color
                        If .DeclarationType = DeclarationType.Color Then

                            'Declaration to add to vertex readed information
                            Vertices(X).C = oBufferStream.Read(type2)
                            'We readed 1 long(32-bit [ARGB])
                            iReadedBytes += 4

                        ' A Ubyte4 color element is also four bytes, so it is read the same way as
                        ' a Color element, as one 32-bit Integer.
                        ElseIf .DeclarationType = DeclarationType.Ubyte4 Then

                            Vertices(X).C = oBufferStream.Read(type2)
                            iReadedBytes += 4

                        End If
                    End If
                End With
            Next

            'Check if we have readed all the bytes for the current vertex
            If iReadedBytes < lVertexSize Then
                'Skip unread bytes
                oBufferStream.Read(GetType(Byte), lVertexSize - iReadedBytes)
            ElseIf iReadedBytes > lVertexSize Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        objMesh.UnlockVertexBuffer()
        oBufferStream.Dispose()
        oBufferStream = Nothing
    End Sub

    ''' <summary>
    ''' Reads only the Float3 position and normal at usage index 0. For example, a 32-byte vertex
    ''' leaves 8 bytes skipped.
    ''' </summary>
    Public Overloads Sub GetVertices(ByRef Vertices() As FVFPositionNormal)
        'Retrieve an array with the vertices
        'VertexBuffer Formation ( Position : Normal )
        '----------------------
        '[Position]
        '[Nomral]
        '----------------------


        'Lock the Vertex Buffer for reading
        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        oBufferStream.Position = 0

        Vertices = Nothing
        ReDim Vertices(objMesh.NumberVertices - 1)

        'Loop and read the declaration type
        Dim oDec() As VertexElement = objMesh.Declaration
        Dim typeSingle As Type = GetType(Single)

        'Loop throug each vertex.
        Dim lVertexSize As Integer = objMesh.NumberBytesPerVertex

        For X As Integer = 0 To Vertices.Length - 1
            'Zero readed bytes for this vertex.
            Dim iReadedBytes As Integer = 0

            'Loop through each element
            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then Exit For

                'Check for our needed elements
                With oDec(d)
                    If .DeclarationUsage = DeclarationUsage.Position AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Declaration to add to vertex readed information
                        Vertices(X).Position = New Vector3( _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle))
                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.Normal AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Declaration to add to vertex readed information
                        Vertices(X).Normal = New Vector3( _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle), _
                            oBufferStream.Read(typeSingle))
                        iReadedBytes += 12
                    End If
                End With
            Next

            'Check if we have readed all the bytes for the current vertex
            If iReadedBytes < lVertexSize Then
                'Skip unread bytes
                oBufferStream.Read(GetType(Byte), lVertexSize - iReadedBytes)
            ElseIf iReadedBytes > lVertexSize Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        objMesh.UnlockVertexBuffer()
        oBufferStream.Dispose()
        oBufferStream = Nothing
    End Sub

    Public Overloads Sub GetVertices(ByRef Vertices() As FVFPosition)

        'VertexBuffer Formation ( Position )
        '----------------------------------
        ' [Position]
        '----------------------------------

        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        oBufferStream.Position = 0

        Vertices = Nothing
        ReDim Vertices(objMesh.NumberVertices - 1)

        Dim oDeclarations() As VertexElement = objMesh.Declaration
        Dim typeSingle As Type = GetType(Single)

        'Loop through all the vertices.
        Dim iVertexSize As Integer = objMesh.NumberBytesPerVertex
        ' For a 32-byte vertex, only the first 12 bytes are read and the other 20 are skipped.
        For i As Integer = 0 To Vertices.Length - 1
            Dim iReadedBytes As Integer = 0
            'Loop through each element of the declaration
            For d As Integer = 0 To oDeclarations.Length - 1
                'Check if we are in End Of Declaration
                If oDeclarations(d).DeclarationType = DeclarationType.Unused Then Exit For

                'Look for: Position _as Float3
                If oDeclarations(d).DeclarationUsage = DeclarationUsage.Position AndAlso _
                        oDeclarations(d).UsageIndex = 0 AndAlso _
                        oDeclarations(d).DeclarationType = DeclarationType.Float3 Then

                    Vertices(i).Position = New Vector3( _
                        oBufferStream.Read(typeSingle), _
                        oBufferStream.Read(typeSingle), _
                        oBufferStream.Read(typeSingle))

                    'We read 3 floats
                    iReadedBytes += 12
                End If
            Next

            'Check if we have read all the bytes for the current vertex
            If iReadedBytes < iVertexSize Then
                'Skip unread bytes
                oBufferStream.Read(GetType(Byte), iVertexSize - iReadedBytes)
            ElseIf iReadedBytes > iVertexSize Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        objMesh.UnlockVertexBuffer()
        oBufferStream.Dispose()
        oBufferStream = Nothing

    End Sub

#End Region

    Public Sub GetIndices(ByRef Indices() As Integer)

        ' A 16-bit index buffer is converted to 32-bit first, because the read below takes four
        ' bytes per index. The conversion puts a new Mesh object in objMesh, so any reference to
        ' the old object held elsewhere now points at a disposed mesh.
        If Not Use32BitIndices Then
            ' Reason : If you read the INDEX BUFFER as integer, and your indexbuffer is 16-bit, you risk reading an
            ' invalid range of values(AccessViolation, since you have the data in 0-65535 and you are trying to
            ' read 0-4294967295).

            'Clone the index buffer and inmediatly delete the not needed mesh.
            Dim meshTemp As Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            ' The 32-bit copy must exist before the original is disposed, since the Clone call
            ' above reads the original's declaration.
            objMesh.Dispose()
            objMesh = Nothing
            'Clone it again with its own options
            objMesh = meshTemp.Clone(meshTemp.Options.Value, meshTemp.Declaration, StrongInternals.CoreReference.DeviceVar)
            'Finally delete the unused object
            meshTemp.Dispose()
            ' The second clone takes meshTemp's options, which include SystemMemory and Use32Bit,
            ' so objMesh stays 32-bit and in system memory after this block.
            meshTemp = Nothing

        End If

        'Read the index as Integers.
        Indices = objMesh.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, objMesh.NumberFaces * 3)
        ' The count is three indices per face: 100 faces give 300 Integers, or 1200 bytes.
        objMesh.UnlockIndexBuffer()

    End Sub

    ''' <summary>
    ''' D3DX adjacency holds three entries per face, one for each edge.
    ''' </summary>
    Public Function GetAdjacency() As Integer()
        'Retrieve an array with the Adjacency information.
        Return objMesh.ConvertPointRepsToAdjacency(New Integer() {})
    End Function

#End Region

#Region "Geometry : Commands - Buffers"

    ''' <summary>
    ''' Returns one attribute ID per face. If Drawing is still True after 20000 message-pump rounds,
    ''' the method returns early and the caller gets the zero-filled array sized here.
    ''' </summary>
    Public Sub GetAttributeBuffer(ByRef Attributes() As Integer)
        'Build a attribute buffer to contain the attributes.
        Attributes = Nothing
        ' Using NumberFaces as the upper bound gives NumberFaces + 1 zero entries. The lock result
        ' below replaces this array, so this size reaches the caller only on the early return.
        ReDim Attributes(objMesh.NumberFaces)

        'The problem of getting the attributes is the changes retaliated after drawing. so we have to replicate now their state.
        If Drawing Then
            Dim I As Integer = 0
            Do Until Drawing = False
                ' DoEvents runs pending messages, including any that end the draw and clear
                ' Drawing. Other event handlers can also run at this point.
                Application.DoEvents()
                I += 1
                ' The wait is capped by a count of rounds rather than by a time span, so how long
                ' it lasts depends on the message load.
                If I >= 20000 Then
                    'Poor mans method of resolving....
                    Exit Sub
                End If
            Loop
        End If

        ' An InvalidCallException here is treated as the buffer still being locked. It is unlocked
        ' once and locked again, and a second failure goes to the caller.
        Try
            Attributes = objMesh.LockAttributeBufferArray(LockFlags.ReadOnly)
        Catch Excpt As InvalidCallException
            'Lets try again.
            objMesh.UnlockAttributeBuffer()
            Attributes = objMesh.LockAttributeBufferArray(LockFlags.ReadOnly)
        End Try
        ' The buffer is unlocked with the same array the lock returned.
        objMesh.UnlockAttributeBuffer(Attributes)

    End Sub

    ''' <summary>
    ''' The caller's array is replaced in both branches.
    ''' </summary>
    Public Sub GetAttributeTable(ByRef Table() As Attribute)
        If objMesh.NumberAttributes > 0 Then
            Table = Nothing
            Dim _source() As AttributeRange = objMesh.GetAttributeTable()
            ReDim Table(_source.Length - 1)
            For i As Integer = 0 To _source.Length - 1
                ' Each AttributeRange goes through Attribute's conversion.
                Table(i) = CType(_source(i), Attribute)
            Next
        Else
            'We have to build the default attribute table.
            ReDim Table(0)
            ' A mesh with no attribute table gets one range with ID 0 that covers every face and
            ' vertex. For 12 faces and 8 vertices that is FaceStart 0, FaceCount 12, VertexStart
            ' 0, VertexCount 8.
            Table(0) = New Attribute()
            Table(0).ID = 0
            Table(0).FaceCount = objMesh.NumberFaces
            Table(0).FaceStart = 0
            Table(0).VertexCount = objMesh.NumberVertices
            Table(0).VertexStart = 0
        End If
    End Sub

#End Region

#Region "Geometry - Commands - Compiling (Setting)"

    ''' <summary>
    ''' Only the Float3 position at usage index 0 is written. The color and every other byte of each
    ''' vertex keep their current contents, since the lock does not discard.
    ''' </summary>
    Public Sub SetVertices(ByVal Vertices() As FVFPositionColored)
        'Vertices and indices access. only Format Points [FVFPositionColored]

        'Lock the Vertex Buffer for writing
        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.None)

        Dim oDec() As VertexElement = objMesh.Declaration

        'Loop throug each vertex.
        Dim lVertexSize As Integer = objMesh.NumberBytesPerVertex

        ' An array shorter than NumberVertices leaves the trailing vertices unchanged.
        For X As Integer = 0 To Vertices.Length - 1
            'Zero written bytes for this vertex.
            Dim iReadedBytes As Integer = 0

            'Loop through each element
            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then
                    Exit For
                End If

                'Check for our needed elements
                With oDec(d)
                    If .DeclarationUsage = DeclarationUsage.Position AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Write the position vector.
                        oBufferStream.Write(Vertices(X).X)
                        oBufferStream.Write(Vertices(X).Y)
                        oBufferStream.Write(Vertices(X).Z)
                        iReadedBytes += 12
                    End If
                End With
            Next

            'Check if we have written all the bytes for the current vertex
            If iReadedBytes < lVertexSize Then
                'Skip unwritten bytes
                oBufferStream.Position += (lVertexSize - iReadedBytes)
            ElseIf iReadedBytes > lVertexSize Then
                ' This is the same stride check as in the readers: writing past the stride would
                ' misplace every later vertex.
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        objMesh.UnlockVertexBuffer()

        'Close the stream.
        oBufferStream.Dispose()
        oBufferStream = Nothing

    End Sub

    ''' <summary>
    ''' Writes only the position and normal. Unmatched bytes are passed over by moving Position, so
    ''' they keep their current values.
    ''' </summary>
    Public Sub SetVertices(ByVal Vertices() As FVFPositionNormal)
        'VertexBuffer Formation ( Position : Normal )
        '----------------------
        '[Position]
        '[Nomral]
        '----------------------


        'Lock the Vertex Buffer for writing
        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.None)

        Dim oDec() As VertexElement = objMesh.Declaration

        'Loop throug each vertex.
        Dim lVertexSize As Integer = objMesh.NumberBytesPerVertex

        For X As Integer = 0 To Vertices.Length - 1
            'Zero written bytes for this vertex.
            Dim iReadedBytes As Integer = 0

            'Loop through each element
            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then
                    Exit For
                End If

                'Check for our needed elements
                With oDec(d)
                    If .DeclarationUsage = DeclarationUsage.Position AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Write the position vector.
                        oBufferStream.Write(Vertices(X).P.X)
                        oBufferStream.Write(Vertices(X).P.Y)
                        oBufferStream.Write(Vertices(X).P.Z)
                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.Normal AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Write the normal vector.
                        oBufferStream.Write(Vertices(X).N.X)
                        oBufferStream.Write(Vertices(X).N.Y)
                        oBufferStream.Write(Vertices(X).N.Z)
                        iReadedBytes += 12
                    End If
                End With
            Next

            'Check if we have written all the bytes for the current vertex
            If iReadedBytes < lVertexSize Then
                'Skip unwritten bytes
                oBufferStream.Position += (lVertexSize - iReadedBytes)
            ElseIf iReadedBytes > lVertexSize Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        objMesh.UnlockVertexBuffer()
        oBufferStream.Dispose()
        oBufferStream = Nothing

    End Sub

    ''' <summary>
    ''' Writes only the position. The rest of each vertex's stride is passed over unchanged.
    ''' </summary>
    Public Sub SetVertices(ByVal Vertices() As FVFPosition)
        'VertexBuffer Formation ( Position )
        '----------------------------------
        ' [Position]
        '----------------------------------

        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.None)
        Dim oDec() As VertexElement = objMesh.Declaration
        Dim iVertexSize As Integer = objMesh.NumberBytesPerVertex

        ' An array shorter than NumberVertices leaves the trailing vertices unchanged.
        For i As Integer = 0 To Vertices.Length - 1
            Dim iReadedBytes As Integer = 0

            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then Exit For

                'Look for: Position _as Float3
                If oDec(d).DeclarationUsage = DeclarationUsage.Position AndAlso _
                        oDec(d).UsageIndex = 0 AndAlso _
                        oDec(d).DeclarationType = DeclarationType.Float3 Then
                    'Write the position vector.
                    oBufferStream.Write(Vertices(i).P.X)
                    oBufferStream.Write(Vertices(i).P.Y)
                    oBufferStream.Write(Vertices(i).P.Z)

                    'We wrote 3 floats
                    iReadedBytes += 12
                End If
            Next

            'Check if we have written all the bytes for the current vertex
            If iReadedBytes < iVertexSize Then
                'Skip unwritten bytes
                oBufferStream.Position += (iVertexSize - iReadedBytes)
            ElseIf iReadedBytes > iVertexSize Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        objMesh.UnlockVertexBuffer()
        oBufferStream.Dispose()
        oBufferStream = Nothing
    End Sub

    ''' <summary>
    ''' Writes the position, the normal and the texture coordinate at usage index 0. Any other bytes
    ''' in the stride are passed over, not zeroed.
    ''' </summary>
    Public Sub SetVertices(ByVal Vertices() As FVFPositionNormalTextured)
        'VertexBuffer Formation
        '----------------------
        '[Position]
        '[Nomral]
        '[Texture Coordinates]
        '----------------------

        'Lock the Vertex Buffer for writing
        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.None)

        Dim oDec() As VertexElement = objMesh.Declaration

        'Loop throug each vertex.
        Dim lVertexSize As Integer = objMesh.NumberBytesPerVertex

        For X As Integer = 0 To Vertices.Length - 1
            'Zero written bytes for this vertex.
            Dim iReadedBytes As Integer = 0

            'Loop through each element
            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then
                    Exit For
                End If

                'Check for our needed elements
                With oDec(d)
                    If .DeclarationUsage = DeclarationUsage.Position AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Write the position.
                        oBufferStream.Write(Vertices(X).X)
                        oBufferStream.Write(Vertices(X).Y)
                        oBufferStream.Write(Vertices(X).Z)

                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.Normal AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Write the normal.
                        oBufferStream.Write(Vertices(X).nX)
                        oBufferStream.Write(Vertices(X).nY)
                        oBufferStream.Write(Vertices(X).nZ)
                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.TextureCoordinate AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float2 Then
                        oBufferStream.Write(Vertices(X).u)
                        oBufferStream.Write(Vertices(X).v)

                        'We wrote 2 floats
                        iReadedBytes += 8
                    End If
                End With
            Next

            'Check if we have written all the bytes for the current vertex
            If iReadedBytes < lVertexSize Then
                'Skip unwritten bytes
                oBufferStream.Position += (lVertexSize - iReadedBytes)
            ElseIf iReadedBytes > lVertexSize Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        objMesh.UnlockVertexBuffer()
        oBufferStream.Dispose()
        oBufferStream = Nothing

    End Sub

    ''' <summary>
    ''' This writes the same layout as the FVFPositionNormalTextured overload and reads from the
    ''' fields of CustomVertex.PositionNormalTextured.
    ''' </summary>
    Public Sub SetVertices(ByVal Vertices() As CustomVertex.PositionNormalTextured)
        'VertexBuffer Formation
        '----------------------
        '[Position]
        '[Nomral]
        '[Texture Coordinates]
        '----------------------

        'Sets an array with the vertices
        'Lock the Vertex Buffer for writing
        Dim oBufferStream As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.None)

        Dim oDec() As VertexElement = objMesh.Declaration

        'Loop throug each vertex.
        Dim lVertexSize As Integer = objMesh.NumberBytesPerVertex

        For X As Integer = 0 To Vertices.Length - 1
            'Zero written bytes for this vertex.
            Dim iReadedBytes As Integer = 0

            'Loop through each element
            For d As Integer = 0 To oDec.Length - 1
                'Check if we are in End Of Declaration
                If oDec(d).DeclarationType = DeclarationType.Unused Then
                    Exit For
                End If

                'Check for our needed elements
                With oDec(d)
                    If .DeclarationUsage = DeclarationUsage.Position AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Write the position.
                        oBufferStream.Write(Vertices(X).X)
                        oBufferStream.Write(Vertices(X).Y)
                        oBufferStream.Write(Vertices(X).Z)

                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.Normal AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float3 Then
                        'Write the normal.
                        oBufferStream.Write(Vertices(X).nX)
                        oBufferStream.Write(Vertices(X).nY)
                        oBufferStream.Write(Vertices(X).nZ)
                        iReadedBytes += 12

                    ElseIf .DeclarationUsage = DeclarationUsage.TextureCoordinate AndAlso _
                        .UsageIndex = 0 AndAlso _
                        .DeclarationType = DeclarationType.Float2 Then
                        oBufferStream.Write(Vertices(X).Tu)
                        oBufferStream.Write(Vertices(X).Tv)

                        'We wrote 2 floats
                        iReadedBytes += 8
                    End If
                End With
            Next

            'Check if we have written all the bytes for the current vertex
            If iReadedBytes < lVertexSize Then
                'Skip unwritten bytes
                oBufferStream.Position += (lVertexSize - iReadedBytes)
            ElseIf iReadedBytes > lVertexSize Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next

        ' The buffer is unlocked before the stream from the lock is closed and disposed.
        objMesh.UnlockVertexBuffer()
        oBufferStream.Close()
        oBufferStream.Dispose()
        oBufferStream = Nothing
    End Sub
#End Region

#Region "Geometry - Commands - Compiling (Other)"

    ''' <summary>
    ''' While Drawing is True this does nothing and reports nothing, whereas GetAttributeBuffer
    ''' waits for the draw to end.
    ''' </summary>
    Public Sub SetAttributeBuffer(ByVal Attributes() As Integer, Optional ByVal PerformUpdate As Boolean = True)
        'Sets up the attributes. [ Array must be of same size as the indices. ]
        If Not Drawing Then
            ' Discard does not keep the old contents, so Attributes has to hold a value for every
            ' face.
            Dim aBuffer() As Integer = objMesh.LockAttributeBufferArray(LockFlags.Discard)
            aBuffer = Attributes
            ' aBuffer now refers to the caller's array, so that array is what the unlock receives.
            objMesh.UnlockAttributeBuffer(aBuffer)
            If PerformUpdate Then UpdateRenderingMesh()
        End If
    End Sub

    ''' <summary>
    ''' A Nothing or empty table is ignored, and UpdateRenderingMesh is not called in that case.
    ''' </summary>
    Public Sub SetAttributeTable(ByVal table() As Attribute)
        'Sets the attribute table.
        If Not (table Is Nothing) AndAlso table.Length > 0 Then
            'Pass to rawArray. Copy.
            Dim rawArray(table.Length - 1) As AttributeRange
            For i As Integer = 0 To table.Length - 1
                ' Each entry goes through Attribute's conversion to AttributeRange.
                rawArray(i) = CType(table(i), AttributeRange)
            Next i
            objMesh.SetAttributeTable(rawArray)
            UpdateRenderingMesh()
        End If
    End Sub

#End Region

End Class
