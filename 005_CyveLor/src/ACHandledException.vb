''' <summary>
''' An error whose message is meant for the user as it stands.
''' </summary>
Public Class ACHandledException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
