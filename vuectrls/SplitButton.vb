Imports System.Windows.Controls

''' <summary>
''' A button whose Click runs its main action, with its other actions in its ContextMenu.
''' </summary>
Public Class SplitButton
    Inherits Button
End Class
