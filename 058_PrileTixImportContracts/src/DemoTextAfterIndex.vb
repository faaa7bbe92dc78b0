Partial Public Class DemoTextAfterIndex
    Inherits DemoTextBase
    Implements IDemoText

End Class
