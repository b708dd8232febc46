' Working replacement for the outside ProfilerData library, which is not to be had: it reads the
' collection that DVD Profiler exports as XML, with only the members that Dodgy Names calls.

''' <summary>
''' Reads the DVDs of an exported collection on a worker, reporting the percentage read.
''' </summary>
Public Class ProData
	Inherits BackgroundWorker

	Private m_CollectionType As String
	Private m_Dict As Dictionary(Of String, clsProfile)
	Private m_List As List(Of TitleID)

	''' <summary>
	''' ID and title of one profile.
	''' </summary>
	Public Structure TitleID
		Dim ID As String
		Dim Title As String
	End Structure

	Public Sub New()
		WorkerReportsProgress = True
	End Sub

	''' <summary>
	''' The profiles read, keyed by ID.
	''' </summary>
	Public ReadOnly Property ProfilerDictionary As Dictionary(Of String, clsProfile)
		Get
			Return m_Dict
		End Get
	End Property

	''' <summary>
	''' One entry per profile read, in file order.
	''' </summary>
	Public ReadOnly Property TitleList As TitleID()
		Get
			Return m_List.ToArray()
		End Get
	End Property

	''' <summary>
	''' Starts reading FileName; an empty CollectionType keeps every DVD, any other keeps only the
	''' DVDs whose CollectionType element holds that text.
	''' </summary>
	Public Sub Load(FileName As String, CollectionType As String)
		m_CollectionType = CollectionType
		RunWorkerAsync(FileName)
	End Sub

	Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
		Dim dvds As List(Of XElement) = XDocument.Load(CStr(e.Argument)).Elements("Collection").Elements("DVD").ToList()
		m_Dict = New Dictionary(Of String, clsProfile)
		m_List = New List(Of TitleID)
		For i As Integer = 0 To dvds.Count - 1
			Dim dvd As XElement = dvds(i)
			If m_CollectionType = "" OrElse CStr(dvd.Element("CollectionType")) = m_CollectionType Then
				Dim profile As New clsProfile
				profile.ID = CStr(dvd.Element("ID"))
				profile.Title = CStr(dvd.Element("Title"))
				profile.Actors = (From el In dvd.Elements("Actors").Elements("Actor")
								  Select New clsActor With {.FullName = FullName(el)}).ToList()
				profile.Credits = (From el In dvd.Elements("Credits").Elements("Credit")
								   Select New clsCredit With {.FullName = FullName(el)}).ToList()
				m_Dict.Add(profile.ID, profile)
				m_List.Add(New TitleID With {.ID = profile.ID, .Title = profile.Title})
			End If
			ReportProgress((i + 1) * 100 \ dvds.Count)
		Next
	End Sub

	''' <summary>
	''' The non-empty FirstName, MiddleName and LastName attributes, joined by one space.
	''' </summary>
	Private Shared Function FullName(Person As XElement) As String
		Dim parts() As String = {CStr(Person.Attribute("FirstName")), CStr(Person.Attribute("MiddleName")), CStr(Person.Attribute("LastName"))}
		Return String.Join(" ", parts.Where(Function(part) part <> ""))
	End Function

End Class

''' <summary>
''' One DVD of the collection.
''' </summary>
Public Class clsProfile
	Public Property ID As String
	Public Property Title As String
	Public Property Actors As List(Of clsActor)
	Public Property Credits As List(Of clsCredit)
End Class

''' <summary>
''' One cast member of a profile.
''' </summary>
Public Class clsActor
	Public Property FullName As String
End Class

''' <summary>
''' One crew member of a profile.
''' </summary>
Public Class clsCredit
	Public Property FullName As String
End Class
