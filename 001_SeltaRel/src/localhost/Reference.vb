Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost

    ''' <summary>
    ''' Proxy for the bookmark service. Each public method packs its arguments into an object array
    ''' in declaration order and hands it to the inherited SOAP plumbing. That plumbing serializes
    ''' the arguments RPC-style, posts them to Url and returns the response parts as an object
    ''' array. The SoapInclude entry lets the serializer recognise Favorite objects nested inside
    ''' the Category tree returned by GetFavorites.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(Favorite)),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Account2SoapBinding", [Namespace]:="http://www.seltarel.com/ssf/2002/02/wsdl/")>  _
    Public Class Account2
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sent as a SOAP header on every operation whose attributes name this field. Every use
        ''' marks it Required:=false, so while it is Nothing the header is left out. Set it once and
        ''' it goes with each later call.
        ''' </summary>
        Public LicenseeKeyHeaderValue As LicenseeKeyHeader

        ''' <summary>
        ''' Identity header for the per-user operations. AddUser does not list it, so registering a
        ''' user sends only the licensee key. Like the key header, it is left out while Nothing.
        ''' </summary>
        Public PassportIDHeaderValue As PassportIDHeader

        Public Sub New()
            MyBase.New
            ' Default endpoint. Callers can assign Url afterwards to point the same proxy at
            ' another server before making calls.
            Me.Url = "http://favorites-server.example/SSF2/Account2.asp"
        End Sub

        ''' <summary>
        ''' Registers a user with the service. Only the licensee key header applies here, because
        ''' the identity travels in the message body as passportID.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.AddUser", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/"),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false)>  _
        Public Sub AddUser(ByVal passportID As String, ByVal emailAddress As String)
            ' The string passed to Invoke must match this method's own name, because the base
            ' class finds the attributes and parameter list by that name. Renaming the method
            ' without changing the string breaks the call.
            Me.Invoke("AddUser", New Object() {passportID, emailAddress})
        End Sub

        ''' <summary>
        ''' Asynchronous form. It returns at once, and the callback, if given, fires when the
        ''' response arrives. The returned IAsyncResult must be passed to EndAddUser to finish the
        ''' call.
        ''' </summary>
        Public Function BeginAddUser(ByVal passportID As String, ByVal emailAddress As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AddUser", New Object() {passportID, emailAddress}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Blocks until the call started by BeginAddUser completes. A SOAP fault or transport error
        ''' from that call surfaces here as an exception, not in the Begin method.
        ''' </summary>
        Public Sub EndAddUser(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Deletes a category by id. Both headers are optional, and the order of the attributes has
        ''' no effect on which headers go out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.DeleteCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Sub DeleteCategory(ByVal CatID As Integer)
            ' No return value is read, so success is signalled only by the absence of an
            ' exception.
            Me.Invoke("DeleteCategory", New Object() {CatID})
        End Sub

        Public Function BeginDeleteCategory(ByVal CatID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DeleteCategory", New Object() {CatID}, callback, asyncState)
        End Function

        Public Sub EndDeleteCategory(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Deletes a single favorite by id, with the same optional headers as the category
        ''' operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.DeleteFavorite", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Sub DeleteFavorite(ByVal FavID As Integer)
            Me.Invoke("DeleteFavorite", New Object() {FavID})
        End Sub

        Public Function BeginDeleteFavorite(ByVal FavID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DeleteFavorite", New Object() {FavID}, callback, asyncState)
        End Function

        Public Sub EndDeleteFavorite(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Gives an existing favorite a new display name. Any fault the service returns, for
        ''' example for an id it does not accept, reaches the caller as an exception from Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.RenameFavorite", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/"),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false)>  _
        Public Sub RenameFavorite(ByVal FavID As Integer, ByVal NewName As String)
            Me.Invoke("RenameFavorite", New Object() {FavID, NewName})
        End Sub

        Public Function BeginRenameFavorite(ByVal FavID As Integer, ByVal NewName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RenameFavorite", New Object() {FavID, NewName}, callback, asyncState)
        End Function

        Public Sub EndRenameFavorite(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Duplicates a favorite within its current category under FriendlyName. Returns the new
        ''' favorite's id, taken from the response element named Result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.CopyFavoriteInCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function CopyFavoriteInCategory(ByVal FavID As Integer, ByVal FriendlyName As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> Integer
            ' results holds the response's return value followed by any out parameters. There are
            ' no ByRef parameters here, so the returned id is in the first slot.
            Dim results() As Object = Me.Invoke("CopyFavoriteInCategory", New Object() {FavID, FriendlyName})
            ' CType unboxes the deserialized value. If the response carried something that is not
            ' an Integer, this throws InvalidCastException.
            Return CType(results(0),Integer)
        End Function

        Public Function BeginCopyFavoriteInCategory(ByVal FavID As Integer, ByVal FriendlyName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CopyFavoriteInCategory", New Object() {FavID, FriendlyName}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Pairs with BeginCopyFavoriteInCategory and reads the new id from the same first slot as
        ''' the synchronous version.
        ''' </summary>
        Public Function EndCopyFavoriteInCategory(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        ''' <summary>
        ''' Copies a favorite into the category NewCatID and returns the id of the copy, read from
        ''' results(0) just as for the in-category copy.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.CopyFavoriteToNewCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function CopyFavoriteToNewCategory(ByVal FavID As Integer, ByVal NewCatID As Integer) As <System.Xml.Serialization.SoapElementAttribute("Result")> Integer
            Dim results() As Object = Me.Invoke("CopyFavoriteToNewCategory", New Object() {FavID, NewCatID})
            Return CType(results(0),Integer)
        End Function

        Public Function BeginCopyFavoriteToNewCategory(ByVal FavID As Integer, ByVal NewCatID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CopyFavoriteToNewCategory", New Object() {FavID, NewCatID}, callback, asyncState)
        End Function

        Public Function EndCopyFavoriteToNewCategory(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        ''' <summary>
        ''' Renames a category. Like RenameFavorite, it returns nothing and reports failure only by
        ''' exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.RenameCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Sub RenameCategory(ByVal CatID As Integer, ByVal NewName As String)
            Me.Invoke("RenameCategory", New Object() {CatID, NewName})
        End Sub

        Public Function BeginRenameCategory(ByVal CatID As Integer, ByVal NewName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RenameCategory", New Object() {CatID, NewName}, callback, asyncState)
        End Function

        Public Sub EndRenameCategory(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Creates a favorite named FriendlyName that points at uri under category ParentID, and
        ''' returns its new id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.AddFavorite", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function AddFavorite(ByVal FriendlyName As String, ByVal uri As String, ByVal ParentID As Integer) As <System.Xml.Serialization.SoapElementAttribute("Result")> Integer
            ' The array order must match the parameter order of AddFavorite, because the base
            ' class pairs array entries with parameters by position.
            Dim results() As Object = Me.Invoke("AddFavorite", New Object() {FriendlyName, uri, ParentID})
            Return CType(results(0),Integer)
        End Function

        Public Function BeginAddFavorite(ByVal FriendlyName As String, ByVal uri As String, ByVal ParentID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AddFavorite", New Object() {FriendlyName, uri, ParentID}, callback, asyncState)
        End Function

        Public Function EndAddFavorite(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        ''' <summary>
        ''' Creates a subcategory under ParentID and returns its id. The argument order is ParentID
        ''' first, the reverse of AddFavorite's name-then-parent order, so take care when swapping
        ''' one call for the other.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.AddCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/"),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false)>  _
        Public Function AddCategory(ByVal ParentID As Integer, ByVal FriendlyName As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> Integer
            Dim results() As Object = Me.Invoke("AddCategory", New Object() {ParentID, FriendlyName})
            Return CType(results(0),Integer)
        End Function

        Public Function BeginAddCategory(ByVal ParentID As Integer, ByVal FriendlyName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AddCategory", New Object() {ParentID, FriendlyName}, callback, asyncState)
        End Function

        Public Function EndAddCategory(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        ''' <summary>
        ''' Fetches the user's whole bookmark tree as a single root Category. Its SubCategory and
        ''' Favorites arrays nest to any depth.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.GetFavorites", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function GetFavorites() As <System.Xml.Serialization.SoapElementAttribute("Result")> Category
            ' New Object(-1) {} is an empty array. The operation takes no body parameters, so the
            ' user is identified only through the headers.
            Dim results() As Object = Me.Invoke("GetFavorites", New Object(-1) {})
            ' The serializer has already built the full Category graph, including the Favorite
            ' entries, before this cast. The cast only retypes the reference.
            Return CType(results(0),Category)
        End Function

        Public Function BeginGetFavorites(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetFavorites", New Object(-1) {}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Asynchronous counterpart to GetFavorites. The whole tree is deserialized by the time
        ''' EndInvoke returns.
        ''' </summary>
        Public Function EndGetFavorites(ByVal asyncResult As System.IAsyncResult) As Category
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Category)
        End Function

        ''' <summary>
        ''' Moves a favorite into category NewCatID. Unlike CopyFavoriteToNewCategory, it returns no
        ''' value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.MoveFavorite", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/"),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false)>  _
        Public Sub MoveFavorite(ByVal FavID As Integer, ByVal NewCatID As Integer)
            Me.Invoke("MoveFavorite", New Object() {FavID, NewCatID})
        End Sub

        Public Function BeginMoveFavorite(ByVal FavID As Integer, ByVal NewCatID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MoveFavorite", New Object() {FavID, NewCatID}, callback, asyncState)
        End Function

        Public Sub EndMoveFavorite(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
    End Class


    ''' <summary>
    ''' Header carrying the licensee key. It is serialized under the SOAP type name given here, and
    ''' the field below becomes the element inside the header.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("LicenseeKeyHeader", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class LicenseeKeyHeader
        Inherits System.Web.Services.Protocols.SoapHeader

        Public licenseeKey As String
    End Class


    ''' <summary>
    ''' One saved link inside a Category. The serializer fills instances from the GetFavorites
    ''' response.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("Favorite", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class Favorite

        ''' <summary>
        ''' Held as Long, while DeleteFavorite, RenameFavorite and the other methods take Integer
        ''' ids. Passing it back needs a narrowing conversion, which overflows for values above
        ''' Integer.MaxValue.
        ''' </summary>
        Public FavID As Long

        Public FavName As String

        Public FavURI As String

        Public AddedByLicensee As Boolean
    End Class


    ''' <summary>
    ''' Folder node of the tree returned by GetFavorites. It holds its own subfolders and links, so
    ''' walking the whole tree means recursing through SubCategory.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("Category", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class Category

        Public CatName As String

        ''' <summary>
        ''' Also Long, so DeleteCategory, RenameCategory, AddCategory and the move and copy methods
        ''' need the same narrowing conversion as FavID.
        ''' </summary>
        Public CatID As Long

        ''' <summary>
        ''' Child folders. The field can be Nothing if the response omits the element, so check it
        ''' before iterating.
        ''' </summary>
        Public SubCategory() As Category

        ''' <summary>
        ''' Links directly in this folder. It can be Nothing in the same way as SubCategory.
        ''' </summary>
        Public Favorites() As Favorite
    End Class


    ''' <summary>
    ''' Header naming the acting user. It is sent on every operation except AddUser whenever
    ''' PassportIDHeaderValue is set.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("PassportIDHeader", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class PassportIDHeader
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' Serialized as the header's only element. The service reads the user from here for every
        ''' call that takes no user parameter.
        ''' </summary>
        Public passportID As String
    End Class
End Namespace
