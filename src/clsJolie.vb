''' <summary>
''' Talks to DVD Profiler through Jolie, its HTTP interface at clsSettings.JolieUrl.
''' </summary>
Public Class clsJolie

	''' <summary>
	''' Jolie's version, or 0.0 when no server answers with a version.
	''' </summary>
	Public Shared Function Ping() As Version
		Try
			Using client As New Net.WebClient()
				Return New Version(client.DownloadString(clsSettings.JolieUrl & "version").Trim())
			End Using
		Catch ex As Exception
			Return New Version(0, 0)
		End Try
	End Function

	''' <summary>
	''' Asks DVD Profiler to select the profile.
	''' </summary>
	Public Shared Sub SelectProfile(ProfileID As String)
		Using client As New Net.WebClient()
			client.DownloadString(clsSettings.JolieUrl & "select?id=" & Uri.EscapeDataString(ProfileID))
		End Using
	End Sub

End Class
