''' <summary>
''' Opening a collection: ProData reads an exported collection on its worker.
''' </summary>
Public Class clsProDataTests

	<Fact>
	Public Sub Load_ReadsProfilesInFileOrder()
		Dim file As String = IO.Path.GetTempFileName()
		IO.File.WriteAllText(file,
			"<Collection><DVD><ID>2</ID><Title>Beta</Title><CollectionType>Owned</CollectionType><Actors>" &
			"<Actor FirstName=""Šimon"" MiddleName="""" LastName=""Bar"" CreditedAs="""" /><Divider Caption=""Guests"" />" &
			"<Actor FirstName=""Ann"" MiddleName="""" LastName=""Lee"" CreditedAs="""" /></Actors><Credits>" &
			"<Credit FirstName=""Jo"" MiddleName=""K"" LastName=""Do"" CreditedAs="""" /></Credits></DVD>" &
			"<DVD><ID>1</ID><Title>Alpha</Title><CollectionType>Owned</CollectionType><Actors /></DVD></Collection>")
		Dim data As New ProfilerData.ProData()
		Dim reached100 As New Threading.ManualResetEvent(False)
		Dim completed As New Threading.ManualResetEvent(False)
		AddHandler data.ProgressChanged, Sub(s, e) If e.ProgressPercentage = 100 Then reached100.Set()
		AddHandler data.RunWorkerCompleted, Sub(s, e) completed.Set()

		data.Load(file, "")

		Assert.True(completed.WaitOne(10000) And reached100.WaitOne(10000))
		Assert.Equal({"2", "1"}, data.TitleList.Select(Function(t) t.ID))
		Assert.Equal("Alpha", data.ProfilerDictionary("1").Title)
		Assert.Equal({"Šimon Bar", "Ann Lee"}, data.ProfilerDictionary("2").Actors.Select(Function(a) a.FullName))
		Assert.Equal("Jo K Do", data.ProfilerDictionary("2").Credits.Single().FullName)
		Assert.Empty(data.ProfilerDictionary("1").Credits)
	End Sub

End Class
