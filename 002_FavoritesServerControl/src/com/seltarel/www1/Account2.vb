Option Strict On
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.seltarel.www1
    
    ''' <summary>
    ''' Each public operation comes in three forms: a blocking call, and a Begin/End pair for the
    ''' asynchronous pattern, where the IAsyncResult returned by Begin must be passed back to the
    ''' matching End to collect the result or the raised error. The binding name and namespace must
    ''' match those the service describes. SoapInclude registers Favorite with the SOAP serializer
    ''' so it can be mapped when it appears inside a returned Category. DebuggerStepThrough makes
    ''' the debugger step over these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Account2SoapBinding", [Namespace]:="http://www.seltarel.com/ssf/2002/02/wsdl/"),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(Favorite))>  _
    Public Class Account2
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sent as a SOAP header on each call whose SoapHeader attribute names this field. The
        ''' attribute finds the field by this exact name, so renaming the field breaks that binding.
        ''' Fill it with a LicenseeKeyHeader whose licenseeKey holds the string returned by
        ''' Logon.Logon. Because every header here is declared Required:=false, leaving the field
        ''' Nothing makes the proxy omit the header rather than fail locally.
        ''' </summary>
        Public LicenseeKeyHeaderValue As LicenseeKeyHeader
        
        ''' <summary>
        ''' Read by every operation except AddUser, which takes the user identity as a parameter
        ''' instead. All calls on this instance share the field, so changing it while another call
        ''' on the same instance is in flight changes which user that call may be sent for.
        ''' </summary>
        Public PassportIDHeaderValue As PassportIDHeader
        
        Public Sub New()
            MyBase.New
            ' Default endpoint; assign Url after construction to send calls elsewhere.
            Me.Url = "http://localhost/SSF/Account2.ASP"
        End Sub
        
        ''' <summary>
        ''' RPC-style operation: the action string is sent as the SOAPAction, and the two namespaces
        ''' qualify the request and response wrapper elements. Only the licensee header is attached
        ''' here, because the user being registered is named by passportID in the body.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.AddUser", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Sub AddUser(ByVal passportID As String, ByVal emailAddress As String)
            ' Invoke finds this method's metadata by the name string and maps the array by
            ' position onto the declared parameters. The string must therefore match the method
            ' name, and the array order must match the signature. A server fault surfaces here as
            ' a SoapException.
            Me.Invoke("AddUser", New Object() {passportID, emailAddress})
        End Sub
        
        ''' <summary>
        ''' Starts the same request without blocking; callback runs when the response arrives, and
        ''' asyncState is handed back through the IAsyncResult.
        ''' </summary>
        Public Function BeginAddUser(ByVal passportID As String, ByVal emailAddress As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AddUser", New Object() {passportID, emailAddress}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for the call begun by BeginAddUser and rethrows any error it hit; without this
        ''' call a failure goes unseen.
        ''' </summary>
        Public Sub EndAddUser(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        ''' <summary>
        ''' Both the licensee and user headers are attached, so the server receives the category id
        ''' along with both identities.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.DeleteCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Sub DeleteCategory(ByVal CatID As Integer)
            Me.Invoke("DeleteCategory", New Object() {CatID})
        End Sub
        
        Public Function BeginDeleteCategory(ByVal CatID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DeleteCategory", New Object() {CatID}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must receive the IAsyncResult from BeginDeleteCategory, not one from another Begin call.
        ''' </summary>
        Public Sub EndDeleteCategory(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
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
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.RenameFavorite", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Sub RenameFavorite(ByVal FavID As Integer, ByVal NewName As String)
            ' FavID comes first and NewName second, as in the signature.
            Me.Invoke("RenameFavorite", New Object() {FavID, NewName})
        End Sub
        
        Public Function BeginRenameFavorite(ByVal FavID As Integer, ByVal NewName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RenameFavorite", New Object() {FavID, NewName}, callback, asyncState)
        End Function
        
        Public Sub EndRenameFavorite(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.CopyFavoriteInCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function CopyFavoriteInCategory(ByVal FavID As Integer, ByVal FriendlyName As String) As <System.Xml.Serialization.SoapElementAttribute("Result")> Integer
            ' Invoke returns the response values as an object array, with the return value first
            ' and any ByRef values after it; this method has none, so only index 0 is read.
            Dim results() As Object = Me.Invoke("CopyFavoriteInCategory", New Object() {FavID, FriendlyName})
            ' Option Strict demands an explicit conversion; CType unboxes the Integer read from
            ' the Result element. The value is an Integer, while Favorite.FavID is a Long.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Asynchronous form; finish it with EndCopyFavoriteInCategory to get the Integer.
        ''' </summary>
        Public Function BeginCopyFavoriteInCategory(ByVal FavID As Integer, ByVal FriendlyName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CopyFavoriteInCategory", New Object() {FavID, FriendlyName}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the same Integer the synchronous form would, once the call begun by
        ''' BeginCopyFavoriteInCategory completes.
        ''' </summary>
        Public Function EndCopyFavoriteInCategory(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Unlike CopyFavoriteInCategory, which takes a name, this call takes a target category id;
        ''' both return an Integer from the Result element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.CopyFavoriteToNewCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function CopyFavoriteToNewCategory(ByVal FavID As Integer, ByVal NewCatID As Integer) As <System.Xml.Serialization.SoapElementAttribute("Result")> Integer
            ' Order is FavID then NewCatID. Both are Integer, so swapping them would still
            ' serialize but would address the wrong objects.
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
        ''' Both headers are attached, as for DeleteCategory.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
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
        ''' Note the parameter order is name, uri, then parent id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.AddFavorite", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function AddFavorite(ByVal FriendlyName As String, ByVal uri As String, ByVal ParentID As Integer) As <System.Xml.Serialization.SoapElementAttribute("Result")> Integer
            ' ParentID is an Integer while Category.CatID is a Long, so a CatID taken from
            ' GetFavorites needs CInt, which throws OverflowException above 2147483647.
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
        ''' Parameter order is ParentID then FriendlyName, the reverse of AddFavorite's name-first
        ''' order, so take care when switching between the two.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.AddCategory", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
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
        ''' Takes no arguments; the scope of the listing comes only from the two header fields set
        ''' on this instance.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.GetFavorites", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Function GetFavorites() As <System.Xml.Serialization.SoapElementAttribute("Result")> Category
            ' New Object(-1) {} is an empty array, the way to pass zero parameters. The Result
            ' element is deserialized into a Category tree.
            Dim results() As Object = Me.Invoke("GetFavorites", New Object(-1) {})
            Return CType(results(0),Category)
        End Function
        
        Public Function BeginGetFavorites(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetFavorites", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the root Category once the call begun by BeginGetFavorites completes.
        ''' </summary>
        Public Function EndGetFavorites(ByVal asyncResult As System.IAsyncResult) As Category
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Category)
        End Function
        
        ''' <summary>
        ''' Returns nothing, unlike CopyFavoriteToNewCategory, which has the same parameters but
        ''' returns an Integer.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("PassportIDHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapHeaderAttribute("LicenseeKeyHeaderValue", Required:=false),  _
         System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.seltarel.com/ssf/2002/02/action/Account2.MoveFavorite", RequestNamespace:="http://www.seltarel.com/ssf/2002/02/message/", ResponseNamespace:="http://www.seltarel.com/ssf/2002/02/message/")>  _
        Public Sub MoveFavorite(ByVal FavID As Integer, ByVal NewCatID As Integer)
            Me.Invoke("MoveFavorite", New Object() {FavID, NewCatID})
        End Sub
        
        Public Function BeginMoveFavorite(ByVal FavID As Integer, ByVal NewCatID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MoveFavorite", New Object() {FavID, NewCatID}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Rethrows any fault from the move begun by BeginMoveFavorite.
        ''' </summary>
        Public Sub EndMoveFavorite(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
    End Class
    
    ''' <summary>
    ''' The SoapType name and namespace set how this header's type is named in the encoded message.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("LicenseeKeyHeader", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class LicenseeKeyHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Holds the string returned by Logon.Logon.
        ''' </summary>
        Public licenseeKey As String
    End Class
    
    ''' <summary>
    ''' Serializable lets instances be copied by the runtime formatters; the SoapType attribute
    ''' fixes the encoded type name the service uses.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute("Favorite", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class Favorite
        
        ''' <summary>
        ''' A Long here, while the proxy methods take FavID as an Integer. Under Option Strict,
        ''' passing it needs CInt, which throws OverflowException for values beyond 2147483647.
        ''' </summary>
        Public FavID As Long
        
        Public FavName As String
        
        Public FavURI As String
        
        Public AddedByLicensee As Boolean
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute("Category", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class Category
        
        Public CatName As String
        
        ''' <summary>
        ''' Also a Long, so passing it as CatID, NewCatID or ParentID needs the same CInt
        ''' conversion.
        ''' </summary>
        Public CatID As Long
        
        ''' <summary>
        ''' Each child has its own SubCategory and Favorites, so the tree returned by GetFavorites
        ''' is walked recursively. The serializer leaves an array Nothing when its element is
        ''' absent, so check for Nothing before iterating.
        ''' </summary>
        Public SubCategory() As Category
        
        ''' <summary>
        ''' Holds only the favorites directly in this category; favorites in child categories are
        ''' reached through SubCategory.
        ''' </summary>
        Public Favorites() As Favorite
    End Class
    
    <System.Xml.Serialization.SoapTypeAttribute("PassportIDHeader", "http://www.seltarel.com/ssf/2002/02/type")>  _
    Public Class PassportIDHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Value sent with every operation that attaches PassportIDHeaderValue.
        ''' </summary>
        Public passportID As String
    End Class
End Namespace
