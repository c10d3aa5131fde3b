''' <summary>
''' Application class for the mobile site. Its only work beyond designer setup is storing the
''' database connection string in application state at startup.
''' </summary>
Public Class GlobalMobile
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Private components As System.ComponentModel.Container

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    ''' <summary>
    ''' Runs once when the application starts. Other code reads the value under the
    ''' "CONNECTION_STRING" key.
    ''' </summary>
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Application.Lock()
        ' Set your server's name and SQL Server password in Web.config's ASPNETKIT connection string
        Application("CONNECTION_STRING") = System.Configuration.ConfigurationManager.ConnectionStrings("ASPNETKIT").ConnectionString
        ' Lock and UnLock bracket the write so no other request touches application state while it
        ' is set.
        Application.UnLock()
    End Sub

End Class
