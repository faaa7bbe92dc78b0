Imports PrileTix.Compare.Contracts
Imports ObjectFactory.Contracts
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports log4net
Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Turns objects into Base64 text with BinaryFormatter and back; the Base64 string from Serialize
''' can be passed straight to Deserialize.
''' </summary>
Friend Module Serializer

    Public Function Deserialize(ByVal Str As String) As Object
        ' The resolver is attached only while this call runs, so referenced assemblies can be
        ' found next to this one while the payload is read; the Finally block detaches it even
        ' when decoding fails.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf AssemblyResolver
        Try
            Using MS As New MemoryStream
                Dim ArrByte() As Byte
                ' Malformed Base64 raises FormatException, which is rethrown after the handler is
                ' removed.
                ArrByte = Convert.FromBase64String(Str)
                MS.Write(ArrByte, 0, ArrByte.Length)
                Dim BiFormatter As New BinaryFormatter
                ' Writing left the position at the end, so it must be rewound or Deserialize would
                ' start reading past the data.
                MS.Position = 0
                Return BiFormatter.Deserialize(MS)
            End Using
        Catch ex As Exception
            Throw
        Finally
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf AssemblyResolver
        End Try
    End Function

    Private Function AssemblyResolver(sender As Object, args As ResolveEventArgs) As Assembly
        Try
            ' args.Name is a display name such as "Foo.Bar, Version=..., Culture=neutral"; only
            ' the part before the first comma is kept, giving Foo.Bar.dll.
            Dim ToAssemblyName = Split(args.Name, ",")(0)
            ' The file is looked up beside the assembly holding this module, not in the working
            ' directory.
            Dim Directory = [IO].Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim Assembly = _
                Reflection.Assembly.LoadFrom(Directory & "\" & ToAssemblyName & ".dll")
            Return Assembly

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Obj must be serializable by BinaryFormatter, otherwise the SerializationException
    ''' propagates.
    ''' </summary>
    Function Serialize(ByVal Obj As Object) As String
        Try
            Using MS As New MemoryStream
                Dim binaryFormatter As New BinaryFormatter
                binaryFormatter.Serialize(MS, Obj)
                Dim Ret As String
                Ret = Convert.ToBase64String(MS.ToArray)
                Return Ret
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function ToListViewPosition(Node As UIControls.Contracts.IListNode) As ILVPos
        Try

            ' A node that does not implement ILVPos raises InvalidCastException; Nothing comes
            ' back as Nothing.
            Return DirectCast(Node, ILVPos)
        Catch
            Throw
        End Try
    End Function

End Module
