''' <summary>
''' Jolie Settings and selecting a title; one class, since every test changes clsSettings.
''' </summary>
Public Class clsJolieTests

	<Fact>
	Public Sub Settings_SaveThenLoad_GivesSavedValues()
		clsSettings.UseHttpJolie = False
		clsSettings.JolieUrl = "http://localhost:8282/"
		clsSettings.Save()
		clsSettings.UseHttpJolie = True
		clsSettings.JolieUrl = "http://localhost:8181/"

		clsSettings.Load()

		Assert.False(clsSettings.UseHttpJolie)
		Assert.Equal("http://localhost:8282/", clsSettings.JolieUrl)
	End Sub


	<Fact>
	Public Sub Jolie_PingAndSelect_ReachTheStandIn()
		clsSettings.JolieUrl = String.Format("http://localhost:{0}/", FreePort())
		Dim listener As Net.HttpListener = DVDProfiler.clsJolieServer.Start(clsSettings.JolieUrl)
		Try
			Assert.Equal(GetType(DVDProfiler.clsJolieServer).Assembly.GetName().Version, clsJolie.Ping())
			clsJolie.SelectProfile("025192012124.4")
			Assert.Equal("025192012124.4", DVDProfiler.clsApplication.SelectedProfile)
		Finally
			listener.Stop()
		End Try
	End Sub


	<Fact>
	Public Sub Jolie_Ping_NoServer_GivesZeroVersion()
		clsSettings.JolieUrl = String.Format("http://localhost:{0}/", FreePort())
		Assert.Equal(New Version(0, 0), clsJolie.Ping())
	End Sub


	<Fact>
	Public Sub Profiler_SelectProfile_ReachesTheStandIn()
		clsProfiler.SelectProfile("786936215595")
		Assert.Equal("786936215595", DVDProfiler.clsApplication.SelectedProfile)
	End Sub


	Private Shared Function FreePort() As Integer
		Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
		probe.Start()
		FreePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
		probe.Stop()
	End Function

End Class
