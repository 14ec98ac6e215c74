' Defines the ASP.NET application class. Its constructor creates a component container, and its
' application, session and request event handlers contain only comments.
Imports System.Web
Imports System.Web.SessionState

Public Class [Global]
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' Set by InitializeComponent during construction; nothing else in this class reads it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        ' The base constructor runs first, so the container is created on an already initialized
        ' HttpApplication.
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序启动时引发
    End Sub

    Public Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话开始时引发
    End Sub

    Public Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 在每个请求开始时引发
    End Sub

    Public Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 试图使用时引发
    End Sub

    Public Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' 在出现错误时引发
    End Sub

    Public Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话结束时引发
    End Sub

    Public Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序结束时引发
    End Sub

End Class
