Namespace Passwordstate

    Public Class PasswordList
        ''' <summary>A password list for the new user, private when blnPrivate is True, else shared.</summary>
        Public Shared Sub AddPasswordListNewUser(ByVal blnPrivate As Boolean, ByVal FirstName As String, ByVal Surname As String, ByVal UserID As String)
            Execute("INSERT INTO [PasswordLists] (PasswordList, PrivatePasswordList, UserID) VALUES (?, ?, ?)", FirstName & " " & Surname, blnPrivate, UserID)
        End Sub
    End Class

End Namespace
