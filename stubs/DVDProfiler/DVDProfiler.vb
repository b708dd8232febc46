' Plain stand-in for DVD Profiler, the host program that Dodgy Names asks to select a title, and
' for Jolie, its HTTP interface: it only keeps and prints the ID of the profile selected.

''' <summary>
''' The automation object that CreateObject("DVDProfiler.Application") makes.
''' </summary>
<ProgId("DVDProfiler.Application")>
Public Class clsApplication

	''' <summary>
	''' The ID of the profile selected last.
	''' </summary>
	Public Shared Property SelectedProfile As String

	Public Sub SelectDVDByProfileID(ProfileID As String)
		SelectedProfile = ProfileID
		Console.WriteLine("Selected profile " & ProfileID)
	End Sub

End Class

''' <summary>
''' Jolie's HTTP interface: "version" answers the stand-in's version, "select?id=" selects that
''' profile, anything else is not found.
''' </summary>
Public Class clsJolieServer

	Public Shared Function Start(Prefix As String) As HttpListener
		Dim listener As New HttpListener()
		listener.Prefixes.Add(Prefix)
		listener.Start()
		Dim worker As New Threading.Thread(Sub() Serve(listener))
		worker.IsBackground = True
		worker.Start()
		Return listener
	End Function

	Private Shared Sub Serve(Listener As HttpListener)
		Try
			Do
				Dim context As HttpListenerContext = Listener.GetContext()
				Dim answer As String = String.Empty
				Select Case context.Request.Url.AbsolutePath
					Case "/version"
						answer = GetType(clsJolieServer).Assembly.GetName().Version.ToString()
					Case "/select"
						Call New clsApplication().SelectDVDByProfileID(context.Request.QueryString("id"))
					Case Else
						context.Response.StatusCode = 404
				End Select
				Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(answer)
				context.Response.OutputStream.Write(bytes, 0, bytes.Length)
				context.Response.Close()
			Loop
		Catch ex As Exception
			' The listener was stopped.
		End Try
	End Sub

	''' <summary>
	''' Listens on http://localhost:port/, the port from the first argument or 8181, until stopped.
	''' </summary>
	Public Shared Sub Main(args() As String)
		Dim port As String = If(args.Length > 0, args(0), "8181")
		Start("http://localhost:" & port & "/")
		Console.WriteLine("Jolie stand-in listening on http://localhost:" & port & "/")
		Threading.Thread.Sleep(Threading.Timeout.Infinite)
	End Sub

End Class
