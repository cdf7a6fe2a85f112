Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security


Public MustInherit Class SeltaRelBaseMenu
    Inherits System.Web.UI.UserControl
    Public Event LogonCompleted(ByVal Username As String)
    Public Event LogoffCompleted()

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub SignIn_LogonCompleted(ByVal Username As String)
        RaiseEvent LogonCompleted(Username)
    End Sub

    Private Sub SignIn_LogoffCompleted()
        RaiseEvent LogoffCompleted()
    End Sub

End Class
