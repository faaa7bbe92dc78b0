' Strongly typed access to the resources in My\*.resx: the XPath of the sections, the attribute
' names, the type aliases and the error texts of the reader.
Namespace My.Resources

    Friend Module ResourceAccess
        Friend Function GetString(baseName As String, name As String) As String
            Return New Global.System.Resources.ResourceManager(baseName, GetType(ResourceAccess).Assembly).GetString(name)
        End Function
    End Module

    Friend Module XPath
        ''' <summary>The node, below the root element, whose children are the sections.</summary>
        Friend ReadOnly Property SectionNodes As String
            Get
                Return GetString("ConfigReader.XPath", "SectionNodes")
            End Get
        End Property
    End Module

    Friend Module XMLAttributes
        Friend ReadOnly Property ValueAttrName As String
            Get
                Return GetString("ConfigReader.XMLAttributes", "ValueAttrName")
            End Get
        End Property
        Friend ReadOnly Property ValueTypeAttrName As String
            Get
                Return GetString("ConfigReader.XMLAttributes", "ValueTypeAttrName")
            End Get
        End Property
    End Module

    Friend Module ExceptionMessages
        Friend ReadOnly Property SectionNotFound As String
            Get
                Return GetString("ConfigReader.ExceptionMessages", "SectionNotFound")
            End Get
        End Property
        Friend ReadOnly Property SectionInFile As String
            Get
                Return GetString("ConfigReader.ExceptionMessages", "SectionInFile")
            End Get
        End Property
        Friend ReadOnly Property SectionMPCRequired As String
            Get
                Return GetString("ConfigReader.ExceptionMessages", "SectionMPCRequired")
            End Get
        End Property
        Friend ReadOnly Property KeyNotFoundOnSection As String
            Get
                Return GetString("ConfigReader.ExceptionMessages", "KeyNotFoundOnSection")
            End Get
        End Property
        Friend ReadOnly Property ValueValidationError As String
            Get
                Return GetString("ConfigReader.ExceptionMessages", "ValueValidationError")
            End Get
        End Property
    End Module

    Namespace DataTypes
        Friend Module ConfigReader
            Friend ReadOnly Property DataType_Int As String
                Get
                    Return GetString("ConfigReader.DataTypes.ConfigReader", "DataType_Int")
                End Get
            End Property
            Friend ReadOnly Property DataType_Long As String
                Get
                    Return GetString("ConfigReader.DataTypes.ConfigReader", "DataType_Long")
                End Get
            End Property
        End Module
    End Namespace

End Namespace
