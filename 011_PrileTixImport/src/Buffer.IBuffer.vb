Imports PrileTix.Import.Contracts

Partial Public Class Buffer
    Implements IBuffer


End Class
