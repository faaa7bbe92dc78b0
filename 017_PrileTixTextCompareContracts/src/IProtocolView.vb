' Wraps a UI protocol view under a settable name and exposes it through View, with methods to show
' a protocol in a given visual style and to restyle it.
Imports PrileTix.Compare.Contracts
Imports UIControls.Contracts
Imports UIControls.Contracts.Extensions

Public Interface IProtocolView

#Region "Properties"
    Property Name As String
    ReadOnly Property View As UIControls.Contracts.IProtocolView

#End Region

#Region "Methoden"
    Sub ShowProtocol(protocol As UIControls.Contracts.IProtocol, style As UIStyle, StyleParams As Object(), showSource As Boolean, Optional columnInfo As String = "", Optional setFilter As Boolean = True)
    Sub ApplyVisualStyle(ByVal style As UIStyle, ParamArray params As Object())
#End Region

End Interface
