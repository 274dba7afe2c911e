Public Class Form1
    ''' <summary>
    ''' Creates a Customer whose properties all start as Nothing; it is dropped when Load returns.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim c As New ProAspNet20.Components.Customer()
    End Sub
End Class
