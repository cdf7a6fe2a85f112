' Stand-in for the Favorites web service's Account2 service (see Store.vb): each person's tree of
' folders (Category, the root with id 0) and favorites, and the record of every call for Report2.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization
Imports Fav = FavoritesServerControl.com.seltarel.www1

<WebService(Namespace:="http://www.seltarel.com/ssf/2002/02/wsdl/"), SoapInclude(GetType(Fav.Favorite))> _
Public Class Account2
    Inherits WebService

    Private Const Action As String = "http://www.seltarel.com/ssf/2002/02/action/Account2."
    Private Const Message As String = "http://www.seltarel.com/ssf/2002/02/message/"
    Private Const MaxNameLength As Integer = 255

    Public LicenseeKeyHeaderValue As Fav.LicenseeKeyHeader
    Public PassportIDHeaderValue As Fav.PassportIDHeader

    'Runs one call on the data of the person named, records its outcome and saves the data
    Private Function Run(ByVal Method As String, ByVal PassportID As String, ByVal Work As Func(Of XmlElement, Object)) As Object
        Dim Licensee As String = LicenseeOf(If(LicenseeKeyHeaderValue Is Nothing, Nothing, LicenseeKeyHeaderValue.licenseeKey))
        Dim Outcome As Integer = 0
        SyncLock Store.Lock
            Dim Doc As XmlDocument = Load()
            Try
                Dim Person As XmlElement = Nothing
                Dim Candidate As XmlElement
                For Each Candidate In Doc.DocumentElement.SelectNodes("Person")
                    If Candidate.GetAttribute("id") = PassportID Then
                        Person = Candidate
                    End If
                Next
                If Person Is Nothing Then
                    If Method <> "AddUser" Then
                        Throw Fault(PersonUnknown, "The user is not known to the Favorites service.")
                    End If
                    Person = Doc.CreateElement("Person")
                    Person.SetAttribute("id", PassportID)
                    Person.SetAttribute("licensee", Licensee)
                    Person.SetAttribute("added", Day(Now))
                End If
                Return Work(Person)
            Catch e As SoapException
                Outcome = CInt(e.Detail.InnerText) \ 1000
                Throw
            Catch e As Exception
                Outcome = 2
                Throw Fault(ServerFailure, e.Message)
            Finally
                Dim Record As XmlElement = Doc.CreateElement("Call")
                Record.SetAttribute("licensee", Licensee)
                Record.SetAttribute("person", PassportID)
                Record.SetAttribute("method", Method)
                Record.SetAttribute("day", Day(Now))
                Record.SetAttribute("outcome", CStr(Outcome))
                Doc.DocumentElement.AppendChild(Record)
                Save(Doc)
            End Try
        End SyncLock
    End Function

    Private ReadOnly Property PassportID() As String
        Get
            Return If(PassportIDHeaderValue Is Nothing, Nothing, PassportIDHeaderValue.passportID)
        End Get
    End Property

    Private Shared Function NewId(ByVal Doc As XmlDocument) As Integer
        NewId = CInt(Doc.DocumentElement.GetAttribute("nextId"))
        Doc.DocumentElement.SetAttribute("nextId", CStr(NewId + 1))
    End Function

    Private Shared Function Find(ByVal Person As XmlElement, ByVal Kind As String, ByVal ID As Integer) As XmlElement
        Find = CType(Person.SelectSingleNode(".//" & Kind & "[@id='" & ID & "']"), XmlElement)
        If Find Is Nothing And Kind = "Category" Then
            Throw Fault(FolderMissing, "The category does not exist.")
        ElseIf Find Is Nothing Then
            Throw Fault(FavoriteMissing, "The favorite does not exist.")
        End If
    End Function

    'Faults a name that is empty, too long, or held by another Kind element in Parent
    Private Shared Sub CheckName(ByVal Parent As XmlNode, ByVal Kind As String, ByVal Name As String, ByVal Self As XmlNode, ByVal EmptyCode As Integer, ByVal TooLongCode As Integer, ByVal TakenCode As Integer)
        If Name Is Nothing OrElse Name.Trim() = "" Then
            Throw Fault(EmptyCode, "The name cannot be empty.")
        ElseIf Name.Length > MaxNameLength Then
            Throw Fault(TooLongCode, "The name is too long.")
        End If
        Dim Sibling As XmlElement
        For Each Sibling In Parent.SelectNodes(Kind)
            If Not Sibling Is Self And String.Compare(Sibling.GetAttribute("name"), Name, True) = 0 Then
                Throw Fault(TakenCode, "The name is already in use.")
            End If
        Next
    End Sub

    Private Shared Function NewFavorite(ByVal Parent As XmlElement, ByVal Name As String, ByVal URI As String) As Integer
        CheckName(Parent, "Favorite", Name, Nothing, FavoriteNameEmpty, FavoriteNameTooLong, FavoriteNameTaken)
        Dim Favorite As XmlElement = Parent.OwnerDocument.CreateElement("Favorite")
        NewFavorite = NewId(Parent.OwnerDocument)
        Favorite.SetAttribute("id", CStr(NewFavorite))
        Favorite.SetAttribute("name", Name)
        Favorite.SetAttribute("uri", URI)
        Favorite.SetAttribute("added", Day(Now))
        Parent.AppendChild(Favorite)
    End Function

    Private Shared Function ToCategory(ByVal Element As XmlElement) As Fav.Category
        ToCategory = New Fav.Category
        ToCategory.CatID = CLng(Element.GetAttribute("id"))
        ToCategory.CatName = Element.GetAttribute("name")
        Dim SubCategories As New List(Of Fav.Category)
        Dim Favorites As New List(Of Fav.Favorite)
        Dim Child As XmlElement
        For Each Child In Element.SelectNodes("Category")
            SubCategories.Add(ToCategory(Child))
        Next
        For Each Child In Element.SelectNodes("Favorite")
            Dim Favorite As New Fav.Favorite
            Favorite.FavID = CLng(Child.GetAttribute("id"))
            Favorite.FavName = Child.GetAttribute("name")
            Favorite.FavURI = Child.GetAttribute("uri")
            Favorite.AddedByLicensee = True
            Favorites.Add(Favorite)
        Next
        ToCategory.SubCategory = SubCategories.ToArray()
        ToCategory.Favorites = Favorites.ToArray()
    End Function

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapRpcMethod(Action & "AddUser", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Sub AddUser(ByVal passportID As String, ByVal emailAddress As String)
        Run("AddUser", passportID, Function(Person)
                                       If Person.ParentNode Is Nothing Then
                                           If emailAddress Is Nothing OrElse Not Regex.IsMatch(emailAddress, "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then
                                               Throw Fault(EmailNotValid, "The e-mail address is not valid.")
                                           End If
                                           Dim Root As XmlElement = Person.OwnerDocument.CreateElement("Category")
                                           Root.SetAttribute("id", "0")
                                           Root.SetAttribute("name", "Favorites")
                                           Person.AppendChild(Root)
                                           Person.OwnerDocument.DocumentElement.AppendChild(Person)
                                       End If
                                       Return Nothing
                                   End Function)
    End Sub

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "GetFavorites", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Function GetFavorites() As <SoapElement("Result")> Fav.Category
        Return CType(Run("GetFavorites", PassportID, Function(Person) ToCategory(Find(Person, "Category", 0))), Fav.Category)
    End Function

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "AddFavorite", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Function AddFavorite(ByVal FriendlyName As String, ByVal uri As String, ByVal ParentID As Integer) As <SoapElement("Result")> Integer
        Return CInt(Run("AddFavorite", PassportID, Function(Person)
                                                      Dim Parent As XmlElement = Find(Person, "Category", ParentID)
                                                      If Not System.Uri.TryCreate(uri, UriKind.Absolute, Nothing) Then
                                                          Throw Fault(URLNotValid, "The URL is not valid.")
                                                      End If
                                                      Return NewFavorite(Parent, FriendlyName, uri)
                                                  End Function))
    End Function

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "AddCategory", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Function AddCategory(ByVal ParentID As Integer, ByVal FriendlyName As String) As <SoapElement("Result")> Integer
        Return CInt(Run("AddCategory", PassportID, Function(Person)
                                                      Dim Parent As XmlElement = Find(Person, "Category", ParentID)
                                                      CheckName(Parent, "Category", FriendlyName, Nothing, FolderNameEmpty, FolderNameTooLong, FolderNameTaken)
                                                      Dim Category As XmlElement = Person.OwnerDocument.CreateElement("Category")
                                                      Dim ID As Integer = NewId(Person.OwnerDocument)
                                                      Category.SetAttribute("id", CStr(ID))
                                                      Category.SetAttribute("name", FriendlyName)
                                                      Parent.AppendChild(Category)
                                                      Return ID
                                                  End Function))
    End Function

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "RenameCategory", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Sub RenameCategory(ByVal CatID As Integer, ByVal NewName As String)
        Run("RenameCategory", PassportID, Function(Person)
                                              Dim Category As XmlElement = Find(Person, "Category", CatID)
                                              CheckName(Category.ParentNode, "Category", NewName, Category, FolderNameEmpty, FolderNameTooLong, FolderNameTaken)
                                              Category.SetAttribute("name", NewName)
                                              Return Nothing
                                          End Function)
    End Sub

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "RenameFavorite", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Sub RenameFavorite(ByVal FavID As Integer, ByVal NewName As String)
        Run("RenameFavorite", PassportID, Function(Person)
                                              Dim Favorite As XmlElement = Find(Person, "Favorite", FavID)
                                              CheckName(Favorite.ParentNode, "Favorite", NewName, Favorite, FavoriteNameEmpty, FavoriteNameTooLong, FavoriteNameTaken)
                                              Favorite.SetAttribute("name", NewName)
                                              Return Nothing
                                          End Function)
    End Sub

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "DeleteCategory", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Sub DeleteCategory(ByVal CatID As Integer)
        Run("DeleteCategory", PassportID, Function(Person)
                                              If CatID = 0 Then
                                                  Throw Fault(CategoryNotDeleted, "The root category cannot be deleted.")
                                              End If
                                              Dim Category As XmlElement = Find(Person, "Category", CatID)
                                              Category.ParentNode.RemoveChild(Category)
                                              Return Nothing
                                          End Function)
    End Sub

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "DeleteFavorite", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Sub DeleteFavorite(ByVal FavID As Integer)
        Run("DeleteFavorite", PassportID, Function(Person)
                                              Dim Favorite As XmlElement = Find(Person, "Favorite", FavID)
                                              Favorite.ParentNode.RemoveChild(Favorite)
                                              Return Nothing
                                          End Function)
    End Sub

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "MoveFavorite", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Sub MoveFavorite(ByVal FavID As Integer, ByVal NewCatID As Integer)
        Run("MoveFavorite", PassportID, Function(Person)
                                            Dim Favorite As XmlElement = Find(Person, "Favorite", FavID)
                                            Dim Category As XmlElement = Find(Person, "Category", NewCatID)
                                            If Not Favorite.ParentNode Is Category Then
                                                CheckName(Category, "Favorite", Favorite.GetAttribute("name"), Favorite, FavoriteNameEmpty, FavoriteNameTooLong, FavoriteNameTaken)
                                                Category.AppendChild(Favorite)
                                            End If
                                            Return Nothing
                                        End Function)
    End Sub

    <WebMethod(), SoapHeader("LicenseeKeyHeaderValue"), SoapHeader("PassportIDHeaderValue"), SoapRpcMethod(Action & "CopyFavoriteToNewCategory", RequestNamespace:=Message, ResponseNamespace:=Message)> _
    Public Function CopyFavoriteToNewCategory(ByVal FavID As Integer, ByVal NewCatID As Integer) As <SoapElement("Result")> Integer
        Return CInt(Run("CopyFavoriteToNewCategory", PassportID, Function(Person)
                                                                    Dim Favorite As XmlElement = Find(Person, "Favorite", FavID)
                                                                    Return NewFavorite(Find(Person, "Category", NewCatID), Favorite.GetAttribute("name"), Favorite.GetAttribute("uri"))
                                                                End Function))
    End Function
End Class
