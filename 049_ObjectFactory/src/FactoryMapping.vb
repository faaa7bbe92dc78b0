Imports System.Reflection
Imports ObjectFactory.Contracts

''' <summary>
''' One mapping of the factory: the assembly file, the type it serves, the class it builds, its
''' key, and the shared instance when it is a singleton.
''' </summary>
Public Class FactoryMapping
    Implements IFactoryMapping

    Public Property Location As String Implements IFactoryMapping.Location
    Public Property ObjectType As String Implements IFactoryMapping.ObjectType
    Public Property MapTo As String Implements IFactoryMapping.MapTo
    Public Property Key As String Implements IFactoryMapping.Key
    Public Property Singleton As Boolean Implements IFactoryMapping.Singleton
    Public Property Assembly As Assembly Implements IFactoryMapping.Assembly
    Public Property Instance As Object Implements IFactoryMapping.Instance
    Public Property Version As Version Implements IFactoryMapping.Version
    Public Property PublicKeyToken As String Implements IFactoryMapping.PublicKeyToken
    Public Property Tag As Object Implements IFactoryMapping.Tag

End Class
