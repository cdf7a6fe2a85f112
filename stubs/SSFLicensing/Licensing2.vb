' Stand-in for the SSFLicensing back office, a COM server that cannot be had: the interop types
' that SSFPublic's pages call. Licensees live in licensees.xml in the folder that the SCRATCH_DIR
' environment variable names (the start command puts a copy of the licensees.xml beside this file
' there); the Logon services of the Favorites service stand-in read the same file.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml

<ComImport(), Guid("b92c2697-a1c7-4f7d-8589-1821d6b47676"), CoClass(GetType(Licensing2Class))> _
Public Interface Licensing2
    Sub GetLicenseeInfo(ByVal Name As String, ByVal Password As String, ByVal Data As LicenseeData2)
    Sub RequestChange(ByVal Name As String, ByVal Password As String, ByVal URI As String, ByVal CompanyName As String, ByVal CompanyAddress1 As String, ByVal CompanyAddress2 As String, ByVal City As String, ByVal State As String, ByVal Zip As String, ByVal Country As String, ByVal AdminName As String, ByVal AdminPhone As String, ByVal AdminEmail As String, ByVal TechName As String, ByVal TechPhone As String, ByVal TechEmail As String)
    Sub RequestRenewal(ByVal Name As String, ByVal Password As String)
    Sub RequestReinstatement(ByVal Name As String, ByVal Password As String)
    Sub RequestLicense(ByVal Name As String, ByVal URI As String, ByVal CompanyName As String, ByVal CompanyAddress1 As String, ByVal CompanyAddress2 As String, ByVal City As String, ByVal State As String, ByVal Zip As String, ByVal Country As String, ByVal AdminName As String, ByVal AdminPhone As String, ByVal AdminEmail As String, ByVal TechName As String, ByVal TechPhone As String, ByVal TechEmail As String)
End Interface

Public Class LicenseeData2
    Public URI As String
    Public companyName As String
    Public companyAddress1 As String
    Public companyAddress2 As String
    Public city As String
    Public state As String
    Public zip As String
    Public country As String
    Public adminName As String
    Public adminEmail As String
    Public adminPhone As String
    Public techName As String
    Public techEmail As String
    Public techPhone As String
End Class

Public Class Licensing2Class
    Implements Licensing2

    Public Const LogonRejected As Integer = 1018
    'the contact data in the order that RequestChange and RequestLicense take it
    Private Shared ReadOnly ContactFields() As String = {"URI", "companyName", "companyAddress1", "companyAddress2", "city", "state", "zip", "country", "adminName", "adminPhone", "adminEmail", "techName", "techPhone", "techEmail"}
    Private Shared ReadOnly FileLock As New Object

    Private Shared ReadOnly Property DataFile() As String
        Get
            Return Path.Combine(Environment.GetEnvironmentVariable("SCRATCH_DIR"), "licensees.xml")
        End Get
    End Property

    Private Shared Function Load() As XmlDocument
        Load = New XmlDocument
        Load.Load(DataFile)
    End Function

    'The licensee record of this name and password, or Nothing
    Private Shared Function FindLicensee(ByVal Doc As XmlDocument, ByVal Name As String, ByVal Password As String) As XmlElement
        Dim Licensee As XmlElement
        For Each Licensee In Doc.DocumentElement.SelectNodes("Licensee")
            If Licensee.GetAttribute("name") = Name And Licensee.GetAttribute("password") = Password And Password <> "" Then
                Return Licensee
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function IsLicensee(ByVal Name As String, ByVal Password As String) As Boolean
        SyncLock FileLock
            Return Not FindLicensee(Load(), Name, Password) Is Nothing
        End SyncLock
    End Function

    Private Shared Function Logon(ByVal Doc As XmlDocument, ByVal Name As String, ByVal Password As String) As XmlElement
        Logon = FindLicensee(Doc, Name, Password)
        If Logon Is Nothing Then
            Err.Raise(LogonRejected, "SSFLicensing", "The licensee name or password is not valid.")
        End If
    End Function

    Private Shared Sub SetContact(ByVal Licensee As XmlElement, ByVal Values() As String)
        Dim i As Integer
        For i = 0 To ContactFields.Length - 1
            Licensee.SetAttribute(ContactFields(i), Values(i))
        Next
    End Sub

    Private Shared Sub AddRequest(ByVal Name As String, ByVal Password As String, ByVal Kind As String)
        SyncLock FileLock
            Dim Doc As XmlDocument = Load()
            Dim Request As XmlElement = Doc.CreateElement("Request")
            Request.SetAttribute("kind", Kind)
            Request.SetAttribute("date", DateTime.Now.ToString("s"))
            Logon(Doc, Name, Password).AppendChild(Request)
            Doc.Save(DataFile)
        End SyncLock
    End Sub

    Public Sub GetLicenseeInfo(ByVal Name As String, ByVal Password As String, ByVal Data As LicenseeData2) Implements Licensing2.GetLicenseeInfo
        Dim Licensee As XmlElement
        SyncLock FileLock
            Licensee = Logon(Load(), Name, Password)
        End SyncLock
        Dim Field As Reflection.FieldInfo
        For Each Field In GetType(LicenseeData2).GetFields()
            Field.SetValue(Data, Licensee.GetAttribute(Field.Name))
        Next
    End Sub

    Public Sub RequestChange(ByVal Name As String, ByVal Password As String, ByVal URI As String, ByVal CompanyName As String, ByVal CompanyAddress1 As String, ByVal CompanyAddress2 As String, ByVal City As String, ByVal State As String, ByVal Zip As String, ByVal Country As String, ByVal AdminName As String, ByVal AdminPhone As String, ByVal AdminEmail As String, ByVal TechName As String, ByVal TechPhone As String, ByVal TechEmail As String) Implements Licensing2.RequestChange
        SyncLock FileLock
            Dim Doc As XmlDocument = Load()
            SetContact(Logon(Doc, Name, Password), New String() {URI, CompanyName, CompanyAddress1, CompanyAddress2, City, State, Zip, Country, AdminName, AdminPhone, AdminEmail, TechName, TechPhone, TechEmail})
            Doc.Save(DataFile)
        End SyncLock
    End Sub

    Public Sub RequestRenewal(ByVal Name As String, ByVal Password As String) Implements Licensing2.RequestRenewal
        AddRequest(Name, Password, "Renewal")
    End Sub

    Public Sub RequestReinstatement(ByVal Name As String, ByVal Password As String) Implements Licensing2.RequestReinstatement
        AddRequest(Name, Password, "Reinstatement")
    End Sub

    Public Sub RequestLicense(ByVal Name As String, ByVal URI As String, ByVal CompanyName As String, ByVal CompanyAddress1 As String, ByVal CompanyAddress2 As String, ByVal City As String, ByVal State As String, ByVal Zip As String, ByVal Country As String, ByVal AdminName As String, ByVal AdminPhone As String, ByVal AdminEmail As String, ByVal TechName As String, ByVal TechPhone As String, ByVal TechEmail As String) Implements Licensing2.RequestLicense
        SyncLock FileLock
            Dim Doc As XmlDocument = Load()
            Dim Licensee As XmlElement
            For Each Licensee In Doc.DocumentElement.SelectNodes("Licensee")
                If String.Compare(Licensee.GetAttribute("name"), Name, True) = 0 Then
                    Err.Raise(vbObjectError + 513, "SSFLicensing", "The licensee name " & Name & " is already in use.  Please choose another name.")
                End If
            Next
            Licensee = Doc.CreateElement("Licensee")
            Licensee.SetAttribute("name", Name)
            Licensee.SetAttribute("status", "Pending")
            Licensee.SetAttribute("requested", DateTime.Now.ToString("s"))
            SetContact(Licensee, New String() {URI, CompanyName, CompanyAddress1, CompanyAddress2, City, State, Zip, Country, AdminName, AdminPhone, AdminEmail, TechName, TechPhone, TechEmail})
            Doc.DocumentElement.AppendChild(Licensee)
            Doc.Save(DataFile)
        End SyncLock
    End Sub
End Class
