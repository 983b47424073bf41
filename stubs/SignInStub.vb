' Stand-in for the hospital's sign-in, which is not part of this page: it signs every new session in
' as the user and the doctor that the settings StubUserCode and StubDoCode of src/Web.config name.
Imports System.Configuration
Imports System.Web

Public Class SignInStub
    Implements IHttpModule

    Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.PostAcquireRequestState,
            Sub(sender, e)
                Dim session As SessionState.HttpSessionState = app.Context.Session
                If session IsNot Nothing AndAlso session("UserCode") Is Nothing Then
                    session("UserCode") = ConfigurationManager.AppSettings("StubUserCode")
                    session("doCode") = ConfigurationManager.AppSettings("StubDoCode")
                End If
            End Sub
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
