' TEMPORARY BRIDGE, not program code: the members of ServerAPI that PublicFunction.11.vb and
' PublicFunction.7.2.vb use, so that WeldeBex builds while ServerAPI*.vb are still out of the
' project. It goes (file and its line in WeldeBex.vbproj) as soon as the ServerAPI files come in.
Imports System.Xml

Partial Public Class ServerAPI
    Public userPInfo As String = ""

    Public Shared Function GetServerAPI(ByVal PF As PublicFunction, ByVal b As Boolean, ByVal s As String) As ServerAPI
        Throw New NotImplementedException("ServerAPI is not in the build yet")
    End Function
    Public Function API_BrowseFolder(ByVal FolderID As String, ByRef Node1 As XmlNodeList, ByRef Node2 As XmlNodeList) As Boolean
        Throw New NotImplementedException("ServerAPI is not in the build yet")
    End Function
    Public Function IsConnected() As Boolean
        Throw New NotImplementedException("ServerAPI is not in the build yet")
    End Function
    Public Sub API_GetInfo()
        Throw New NotImplementedException("ServerAPI is not in the build yet")
    End Sub

    Public Structure AclReturn
        Public EntryNameOrAlias As String
        Public EntryID As String
        Public ExtNegative As List(Of String)
        Public ExtPositive As List(Of String)
        Public Surrogates As List(Of String)
        Public FileSizeLimit As Long
        Public isFolder As Boolean
        Public Privilege As String
        Public NonMemberPrivilege As String
        Public projectexpiredtimea As Date
        Public Quota As Long
        Public QuotaUsed As Long
        Public RawEntryName As String
        Public RootFolderID As String
        Public UserID As String
    End Structure
    Public Structure ListACLsReturn
        Public state As String
        Public AclLists_Count As Integer
        Public AclLists As List(Of AclReturn)
    End Structure
End Class
