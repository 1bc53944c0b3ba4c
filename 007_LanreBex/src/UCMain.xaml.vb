' Handles font changes in the main control. Picking a font, or leaving the size box, reruns
' TolTabelle.CorrectColWidthAndHeight on the bound table properties with the current command's
' header texts.
Imports System.Windows
Imports System.Windows.Controls
Imports LanreBex.TolTablePreferences
Partial Class UCMain

    Private Sub cboFonts_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' DataContext must hold a TolTableProperties, or this implicit conversion throws.
        Dim TablePropertiesModel As TolTableProperties = Me.DataContext
        TolTabelle.CorrectColWidthAndHeight(TablePropertiesModel, VALRETIATool.MyCommands.CurrentCommand.SETable.HeaderTexts)

    End Sub

    Private Sub tbFontSize_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim TablePropertiesModel As TolTableProperties = Me.DataContext
        TolTabelle.CorrectColWidthAndHeight(TablePropertiesModel, VALRETIATool.MyCommands.CurrentCommand.SETable.HeaderTexts)


    End Sub
End Class
