Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary

Module BinarySerializer

#Region "Declarations"

    ''' <summary>
    ''' Lock taken by Deserialize so that only one deserialization at a time runs with
    ''' OnAssemblyResolve attached to the process-wide AssemblyResolve event.
    ''' </summary>
    Private ReadOnly _SyncRoot As Object = New Object()

#End Region

#Region "Methods"

    Private Function OnAssemblyResolve(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
        Dim requested As New AssemblyName(args.Name)

        If requested.Name = args.Name Then
            Return Nothing
        End If

        Return DirectCast(sender, AppDomain).Load(requested.Name)
    End Function

    Private Function Deserialize(formatter As BinaryFormatter, stream As Stream) As Object
        SyncLock _SyncRoot
            Try
                ' The handler is attached only for this call, and the Finally removes it even when
                ' Deserialize throws.
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf OnAssemblyResolve
                Return formatter.Deserialize(stream)
            Finally
                RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf OnAssemblyResolve
            End Try
        End SyncLock
    End Function

    Public Function SerializeToBase64(obj As Object) As String
        Try
            Using stream As New MemoryStream()
                Dim formatter As New BinaryFormatter()
                ' BinaryFormatter throws if obj or anything it references is not serializable; the
                ' bare Catch/Throw passes that on unchanged.
                formatter.Serialize(stream, obj)
                Return Convert.ToBase64String(stream.ToArray())
            End Using

        Catch
            Throw
        End Try
    End Function

    Public Function DeserializeFromBase64(serialized As String) As Object
        Try
            Using stream As New MemoryStream()
                Dim formatter As BinaryFormatter
                Dim bytes As Byte() = Convert.FromBase64String(serialized)
                stream.Write(bytes, 0, bytes.Length)
                formatter = New BinaryFormatter()
                ' Rewinds after writing the bytes; without this the formatter would start reading
                ' at the end of the stream.
                stream.Position = 0
                Return Deserialize(formatter, stream)
            End Using

        Catch
            Throw
        End Try
    End Function

#End Region

End Module
