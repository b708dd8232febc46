''' <summary>
''' Talks to DVD Profiler through its automation object.
''' </summary>
Public Class clsProfiler

	''' <summary>
	''' Asks DVD Profiler to select the profile.
	''' </summary>
	Public Shared Sub SelectProfile(ProfileID As String)
		Dim profiler As Object = CreateObject("DVDProfiler.Application")
		profiler.SelectDVDByProfileID(ProfileID)
	End Sub

End Class
