Imports System.Runtime.CompilerServices

''' <summary>
''' Names the core reads its worker files and container keys by, and the list helper it calls.
''' </summary>
Friend Module CoreConstants
    ''' <summary>Container key of the logger (ClientServiceCore.xml).</summary>
    Friend Const REPOSITORY_SECTION_LOG As String = "Log"

    ''' <summary>Element and attributes of a worker's ClientService.*.xml.</summary>
    Friend Const XML_NODE_WORKERS As String = "Workers"
    Friend Const XML_NODE_WORKERID As String = "ID"
    Friend Const XML_NODE_DLLFILE As String = "DLL"
    Friend Const XML_NODE_NAMESPACE As String = "Namespace"
    Friend Const XML_NODE_CLASS As String = "Class"
    Friend Const XML_NODE_IMPLEMENTTYPE As String = "Implement"

    ''' <summary>Command word that heads a client file sent to the WCF-services worker.</summary>
    Friend Const CMD_LOADMSG As String = "LoadMsg"

    ''' <summary>The first item, or Nothing for an empty list.</summary>
    <Extension()>
    Friend Function GetFirstOrDefault(Of T)(items As IEnumerable(Of T)) As T
        Return items.FirstOrDefault()
    End Function
End Module
