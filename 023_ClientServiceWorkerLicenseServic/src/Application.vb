''' <summary>
''' A licensed application the worker keeps per session token: its product, the client file it
''' was registered with, and the session token itself.
''' </summary>
Friend Class Application
    Friend _Product As ProductBuilder.Contracts.IProduct
    Friend _ClientPath As IO.FileInfo
    Friend _SessionToken As Guid
End Class
