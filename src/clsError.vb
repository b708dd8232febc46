''' <summary>
''' Reports an error to the user.
''' </summary>
Public Class clsError

	''' <summary>
	''' Shows the exception's message in a message box with the error icon.
	''' </summary>
	Public Shared Sub ShowError(ex As Exception)
		MessageBox.Show(ex.Message, "Dodgy Names", MessageBoxButton.OK, MessageBoxImage.Error)
	End Sub

End Class
