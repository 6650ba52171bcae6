' Holds app-wide shared state: the configuration object and references to main-window grids and a
' text block, which LoadingScore uses to switch between the loading view and the score view.
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows

Module common

    Public AppCFG As AppConfig.Config

    Public pubMain_tlbLoading As TextBlock
    Public pubMain_grdMidContents As Grid
    Public pubMain_grdStatusBar As Grid
    Public pubMain_grdLoading As Grid
    Private IsLoading As Boolean = False

    Public Sub LoadingScore(ByVal loading As Boolean, Optional ByRef scoreTicker As mainScore = Nothing)

        ' Does nothing until the main window has assigned the content grid and the loading grid.
        If pubMain_grdMidContents Is Nothing Or pubMain_grdLoading Is Nothing Then
            Exit Sub
        End If

        If loading Then
            IsLoading = True
            pubMain_grdLoading.Visibility = Visibility.Visible
            pubMain_grdMidContents.Visibility = Visibility.Collapsed
            pubMain_grdStatusBar.Visibility = Visibility.Collapsed
        Else
            IsLoading = False
            pubMain_grdLoading.Visibility = Visibility.Collapsed
            pubMain_grdMidContents.Visibility = Visibility.Visible
            pubMain_grdStatusBar.Visibility = Visibility.Visible
            ' Clears the caller's variable through ByRef once loading ends.
            If scoreTicker IsNot Nothing Then scoreTicker = Nothing
        End If

    End Sub

End Module
