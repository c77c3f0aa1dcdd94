Namespace Token
    ''' <summary>A token, delimiters included, and the value that replaces it.</summary>
    Public Class TokenReplacementInfo
        Public ReadOnly Property token As String
        Public ReadOnly Property value As String
        ''' <summary>Which occurrence (from 0) of those still in the part is replaced; Nothing replaces every one.</summary>
        Public ReadOnly Property occurrence As Integer?

        Public Sub New(token As String, value As String)
            Me.token = token
            Me.value = value
        End Sub

        Public Sub New(token As String, value As String, occurrence As Integer)
            Me.New(token, value)
            Me.occurrence = occurrence
        End Sub
    End Class
End Namespace
