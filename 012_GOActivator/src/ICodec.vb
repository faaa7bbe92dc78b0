Imports System.Xml
Imports ttActivator.Contracts

''' <summary>
''' Encoder and decoder of the product and installation buffers (XmlCipherCodec).
''' </summary>
Friend Interface ICodec
    Function Decode(ByVal xData As String, ByVal Format As IActivator.ETransferFormat, ByRef RetDataType As IActivator.EObjectType) As XmlElement
    Function Encode(ByVal xType As IActivator.EObjectType, ByVal xData As XmlElement, ByVal Format As IActivator.ETransferFormat) As String
    Function DecryptString(ByVal cipherText As String) As String
    Function EncryptString(ByVal plainText As String) As String
End Interface
