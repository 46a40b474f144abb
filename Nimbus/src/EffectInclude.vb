Imports Microsoft.DirectX.Direct3D
''' <summary>
''' Resolves the #include directive of an effect file to a file on disk
''' </summary>
''' <remarks></remarks>
Public Class EffectInclude
    Inherits Include

    Private st As IO.FileStream

    Private fileload As String

    Private baseDir As String

    Public Sub New(ByVal SharedFile As String, ByVal OriginalDir As String)
        'does the finding the file
        baseDir = OriginalDir

        Dim dataset As String() = IO.File.ReadAllLines(SharedFile)
        'if the file contains the include methods then

        'C++ style parsing!
        For i As Integer = 0 To dataset.Length - 1
            ' Only a line starting with #include at column zero counts, and the first such
            ' line ends the scan.
            If dataset(i).StartsWith("#include") Then
                'eat the #include string

                dataset(i) = dataset(i).Replace("#include", "")
                dataset(i) = LTrim(RTrim(dataset(i)))
                fileload = dataset(i).Replace("<", "")
                fileload = fileload.Replace(">", "").Replace("""", "")
                fileload = RTrim(LTrim(fileload))
                If fileload.Contains("//") Then
                    fileload = fileload.Replace("//", "\")
                    Exit For
                ElseIf fileload.Contains("\\") Then
                    fileload = fileload.Replace("\\", "\")
                    Exit For
                Else
                    ' end parsing
                    Exit For
                End If


            End If
        Next


        ' This is plain concatenation, so OriginalDir must end with a separator. Example:
        ' "fx\" and "#include <lib//common.fxh>" give "fx\lib\common.fxh". With no #include
        ' line, the path is "fx\" alone.
        fileload = OriginalDir & fileload

    End Sub


    'include file implemantion
    Public Overrides Function Open(ByVal includeType As Microsoft.DirectX.Direct3D.IncludeType, ByVal filename As String) As System.IO.Stream

        ' includeType is ignored. Each Open opens filename under the original directory, or the
        ' path built in the constructor when filename is empty, or returns Nothing when that fails.
        Try
            If String.IsNullOrEmpty(filename) Then
                st = System.IO.File.OpenRead(fileload)
            Else
                st = System.IO.File.OpenRead(baseDir & filename)
            End If

            Return st
        Catch ex As Exception
            Return Nothing
        End Try


    End Function
End Class
