' Stand-in for the Favorites web service, which cannot be had: what its services share. People,
' their favorites trees and the record of Account2's calls live in favorites.xml in the folder that
' the SCRATCH_DIR environment variable names, so a restart keeps them; the licence keys issued
' live in memory only, so a restart makes an old key fault 1002.
Imports System.IO
Imports System.Web.Services.Protocols
Imports System.Xml

Public Module Store
    Public ReadOnly Lock As New Object
    Private ReadOnly Keys As New Collections.Generic.Dictionary(Of String, String)

    Public Const KeyNotAccepted As Integer = 1002
    Public Const PersonUnknown As Integer = 1005
    Public Const EmailNotValid As Integer = 1006
    Public Const FavoriteMissing As Integer = 1009
    Public Const FavoriteNameEmpty As Integer = 1010
    Public Const URLNotValid As Integer = 1011
    Public Const FolderMissing As Integer = 1012
    Public Const FavoriteNameTaken As Integer = 1013
    Public Const FolderNameTaken As Integer = 1014
    Public Const FavoriteNameTooLong As Integer = 1015
    Public Const FolderNameEmpty As Integer = 1016
    Public Const FolderNameTooLong As Integer = 1017
    Public Const ServerFailure As Integer = 2000
    Public Const CategoryNotDeleted As Integer = 2009

    Private ReadOnly Property DataFile() As String
        Get
            Return Path.Combine(Environment.GetEnvironmentVariable("SCRATCH_DIR"), "favorites.xml")
        End Get
    End Property

    Public Function Load() As XmlDocument
        Load = New XmlDocument
        If File.Exists(DataFile) Then
            Load.Load(DataFile)
        Else
            Load.LoadXml("<Favorites nextId=""1"" />")
        End If
    End Function

    Public Sub Save(ByVal Doc As XmlDocument)
        Doc.Save(DataFile)
    End Sub

    Public Function Fault(ByVal Code As Integer, ByVal Message As String) As SoapException
        Dim Detail As XmlNode = New XmlDocument().CreateElement(SoapException.DetailElementName.Name, SoapException.DetailElementName.Namespace)
        Detail.InnerText = CStr(Code)
        Dim FaultCode As XmlQualifiedName = SoapException.ClientFaultCode
        If Code >= 2000 Then
            FaultCode = SoapException.ServerFaultCode
        End If
        Return New SoapException(Message, FaultCode, "", Detail)
    End Function

    'Checks the licensee's name and password against the SSFLicensing data and issues a new key
    Public Function IssueKey(ByVal LicenseeName As String, ByVal Password As String) As String
        If Not SSFLicensing.Licensing2Class.IsLicensee(LicenseeName, Password) Then
            Throw Fault(SSFLicensing.Licensing2Class.LogonRejected, "The licensee name or password is not valid.")
        End If
        IssueKey = Guid.NewGuid().ToString("N")
        SyncLock Keys
            Keys(IssueKey) = LicenseeName
        End SyncLock
    End Function

    'The licensee a key was issued to; fault 1002 for a key this service did not issue
    Public Function LicenseeOf(ByVal Key As String) As String
        SyncLock Keys
            If Key Is Nothing OrElse Not Keys.ContainsKey(Key) Then
                Throw Fault(KeyNotAccepted, "The licensee key is not accepted.")
            End If
            Return Keys(Key)
        End SyncLock
    End Function

    Public Function Day(ByVal Value As Date) As String
        Return Value.ToString("yyyy-MM-dd")
    End Function
End Module
