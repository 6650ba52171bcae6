''' <summary>
''' The program's message box: a title line over the message, in a box captioned caption.
''' </summary>
Public Module guiMessage

    Public Class guiMessageBox

        ''' <summary>
        ''' With an owner window the box is owned by that window; otherwise it behaves like the
        ''' overload below.
        ''' </summary>
        Public Shared Function Show(ByVal owner As Window, ByVal title As String, ByVal message As String, ByVal caption As String, ByVal buttons As MessageBoxButton, ByVal image As MessageBoxImage, Optional ByVal defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
            ' Two line breaks put the title on its own line above the message. An empty title
            ' still leaves both breaks, so the text then opens with a blank gap.
            Return MessageBox.Show(owner, title & vbCrLf & vbCrLf & message, caption, buttons, image, defaultResult)
        End Function

        Public Shared Function Show(ByVal title As String, ByVal message As String, ByVal caption As String, ByVal buttons As MessageBoxButton, ByVal image As MessageBoxImage, Optional ByVal defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
            Return MessageBox.Show(title & vbCrLf & vbCrLf & message, caption, buttons, image, defaultResult)
        End Function

    End Class

End Module
