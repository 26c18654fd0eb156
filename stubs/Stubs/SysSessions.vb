' Stand-in for the Sys.BusinessLayer library: the signed-in user's name and number from the session.
Namespace Sys.BusinessLayer.Info

    Public Class SysSessions

        Public Shared ReadOnly Property default_UserName As String
            Get
                Return SessionVal("Default_UserName")
            End Get
        End Property

        Public Shared ReadOnly Property default_UserNo As String
            Get
                Return SessionVal("Default_UserSysNo")
            End Get
        End Property

        Private Shared Function SessionVal(ByVal parKey As String) As String
            If HttpContext.Current Is Nothing OrElse HttpContext.Current.Session Is Nothing Then Return ""
            Return HttpContext.Current.Session(parKey) & ""
        End Function

    End Class

End Namespace
