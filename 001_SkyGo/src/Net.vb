Namespace Global.AlbeRo.Net

    Public Class WebBrowser
        Inherits System.Windows.Forms.WebBrowser
    End Class

    Public Class WebClient
        Inherits System.Net.WebClient

        ' The method of each request this client makes.
        Public Property Method As String = "GET"

        Protected Overrides Function GetWebRequest(ByVal address As Uri) As System.Net.WebRequest
            Dim request = MyBase.GetWebRequest(address)
            request.Method = Method
            Return request
        End Function

    End Class

End Namespace
