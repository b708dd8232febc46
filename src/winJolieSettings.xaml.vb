''' <summary>
''' Edits whether double-click selects over HTTP and the Jolie address; Cancel changes nothing.
''' </summary>
Public Class winJolieSettings

	Private Sub winJolieSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Try
			chkUseHttpJolie.IsChecked = clsSettings.UseHttpJolie
			txtJolieUrl.Text = clsSettings.JolieUrl
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
		Try
			clsSettings.UseHttpJolie = chkUseHttpJolie.IsChecked
			clsSettings.JolieUrl = txtJolieUrl.Text
			Me.DialogResult = True
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

End Class
