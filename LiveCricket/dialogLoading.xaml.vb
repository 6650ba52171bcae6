' Shows a loading dialog whose message comes from loadingText, which callers set before the window
' loads.
Imports System.Windows

Public Class dialogLoading

    Public loadingText As String = "Loading..."

#Region " Events "

    Private Sub dialogLoading_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Me.txtBlockLoading.Text = Me.loadingText

    End Sub

#End Region

End Class
