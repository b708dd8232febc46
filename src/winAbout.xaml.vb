''' <summary>
''' Shows the program's name, version and purpose.
''' </summary>
Public Class winAbout

	Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Try
			txtVersion.Text = "Version " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
		Me.Close()
	End Sub

End Class
