' Lets the user open a collection export, loads its profiles through ProfilerData.ProData while a
' BackgroundWorker parses the same file into an XDocument, and lists the titles whose cast or crew
' names contain characters outside an allowed set. When ProData reports completion, CollectTitles
' groups the flagged names by profile ID into m_CastList and m_CrewList, and the Cast and Crew
' buttons copy one of these lists into m_DataTable for the grid. A context-menu entry replaces a
' few characters in the selected title's XML and copies the result to the clipboard. A
' double-click hands the profile ID to clsJolie or clsProfiler. DefineDataTable runs on Loaded and
' must come before any display.
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports ProfilerData.ProData

Public Class MainWindow

	''' <summary>
	''' Parses the chosen file into m_Doc on a worker thread, alongside m_objData's own load, so
	''' m_Doc can still be Nothing after the results are listed.
	''' </summary>
	Private WithEvents m_BgwXdoc As BackgroundWorker = New BackgroundWorker()
	''' <summary>
	''' Flagged cast entries keyed and sorted by profile ID; cleared on each file open.
	''' </summary>
	Private m_CastList As SortedList(Of String, Dodgy) = New SortedList(Of String, Dodgy)
	''' <summary>
	''' Set by the Cast and Crew buttons; tells cmnuFix_Click whether to fix Actors or Credits.
	''' </summary>
	Private m_CastSelected As Boolean
	Private m_CrewList As SortedList(Of String, Dodgy) = New SortedList(Of String, Dodgy)
	Private m_DataTable As System.Data.DataTable
	Private m_Dict As Generic.Dictionary(Of String, ProfilerData.clsProfile)
	Private m_Doc As XDocument
	Private m_List() As ProfilerData.ProData.TitleID
	Private m_objData As ProfilerData.ProData

	''' <summary>
	''' One-shot timer that clears the status text after SetInfoText.
	''' </summary>
	Private WithEvents m_Timer As New System.Windows.Threading.DispatcherTimer

	''' <summary>
	''' One profile with its flagged names; Fixable is true if at least one of those names contained
	''' a replaceable character.
	''' </summary>
	Private Structure Dodgy
		Dim Fixable As Boolean
		Dim ID As String
		Dim Names As List(Of String)
		Dim Title As String
	End Structure

	Private Structure FilterResponse
		Dim Fixable As Boolean
		Dim NameOK As Boolean
	End Structure


	Private Sub cmnuFix_Click(sender As Object, e As RoutedEventArgs) Handles cmnuFix.Click
		Dim XEl As XElement
		Dim XEltofix As XElement
		Dim text As String

		Try
			Dim rView As System.Data.DataRowView = CType(grdDodgy.SelectedItem, System.Data.DataRowView)
			If rView IsNot Nothing Then
				Dim id As String = CStr(rView.Row("ID"))
				' Takes the first DVD under Collection whose ID text matches;
				' ElementAtOrDefault(0) gives Nothing when there is none.
				XEl = (From el In m_Doc.Elements("Collection").Elements("DVD")
					   Where CStr(el.Element("ID")) = id).ElementAtOrDefault(0)
				text = String.Empty
				If m_CastSelected = True Then
					XEltofix = XEl.Element("Actors")
					' FixData changes the attributes inside m_Doc itself, so a second fix on the
					' same row starts from the already replaced text.
					Dim XEnew As XElement = FixData(XEltofix)
					text = String.Format("<CastInformation>{0} {1} </CastInformation>", XEl.Element("Title"), XEnew.ToString)
					SetInfoText("Cast copied to clipboard")
				Else
					XEltofix = XEl.Element("Credits")
					Dim XEnew As XElement = FixData(XEltofix)
					text = String.Format("<CrewInformation>{0} {1} </CrewInformation>", XEl.Element("Title"), XEnew.ToString)
					SetInfoText("Crew copied to clipboard")
				End If
				Clipboard.SetDataObject(text)
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	''' <summary>
	''' Only attributes on direct children of InElement are visited, for example each entry under
	''' Actors; attributes with other names are left as they are.
	''' </summary>
	Private Function FixData(InElement As XElement) As XElement
		For Each XAtt As XAttribute In InElement.Elements.Attributes
			Select Case XAtt.Name
				Case "FirstName", "MiddleName", "LastName", "CreditedAs"
					XAtt.Value = FixDodgyCharacters(XAtt.Value)
			End Select
		Next
		Return InElement
	End Function


	Private Function FixDodgyCharacters(Indata As String) As String
		Dim outdata As String = Indata
		Try
			' Each Replace runs over the whole string in turn, mapping five characters to plain
			' look-alikes.
			outdata = Indata.Replace("´", "'").Replace("Š", "S").Replace("Ž", "Z").Replace("š", "s").Replace("ž", "z")
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return outdata
	End Function


	Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
		Dim openFileDlg As OpenFileDialog

		Try
			openFileDlg = New OpenFileDialog()
			openFileDlg.Filter = "Profiler exports (*.xml)|*.xml"
			openFileDlg.FilterIndex = 0
			openFileDlg.Title = "Select exported collection"

			' ShowDialog returns a Nullable(Of Boolean); only True continues, so cancelling keeps
			' the previous results.
			If openFileDlg.ShowDialog() Then
				' Old results are dropped before the new load, and the buttons stay off until
				' CollectTitles enables them again.
				m_CastList.Clear()
				m_CrewList.Clear()
				m_Doc = Nothing
				If m_DataTable IsNot Nothing Then
					m_DataTable.Clear()
				End If
				btnCast.IsEnabled = False
				btnCrew.IsEnabled = False

				' A new ProData is made on each open, and the handlers are attached before Load so
				' its progress and completion events reach this window.
				m_objData = New ProfilerData.ProData()
				AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
				AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkedCompleted
				mnuShowProcessing.Header = "Loading the xml file"
				pbarLoad.Value = 0
				m_objData.Load(openFileDlg.FileName, "")
				' Parses the same file again into an XDocument for the fix command, independent of
				' the ProData load.
				m_BgwXdoc.RunWorkerAsync(openFileDlg.FileName)
			End If
			openFileDlg = Nothing
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub objData_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
		mnuShowProcessing.Header = String.Format("Processing {0}%", e.ProgressPercentage)
		pbarLoad.Value = e.ProgressPercentage
	End Sub


	''' <summary>
	''' Runs even when the load was cancelled, so Run scans whatever dictionary ProData exposes at
	''' that point.
	''' </summary>
	Private Sub objData_RunWorkedCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

		m_Dict = m_objData.ProfilerDictionary
		m_List = m_objData.TitleList
		If e.Cancelled Then
			mnuShowProcessing.Header = "Aborted!"
		Else
			mnuShowProcessing.Header = String.Format("{0} profiles loaded.", m_Dict.Count)
			pbarLoad.Value = 100
		End If
		Run()
	End Sub


	''' <summary>
	''' Merges by profile ID: the first flagged actor creates the entry, and later ones only add
	''' unseen names and can switch Fixable on, never off.
	''' </summary>
	Private Sub AddToCast(actor As ProfilerData.clsActor, Profile As ProfilerData.clsProfile, Fixable As Boolean)
		Dim dodgy As Dodgy
		If m_CastList.ContainsKey(Profile.ID) = False Then
			dodgy = New Dodgy
			dodgy.ID = Profile.ID
			dodgy.Title = Profile.Title
			dodgy.Fixable = Fixable
			dodgy.Names = New List(Of String)
			dodgy.Names.Add(actor.FullName)
			m_CastList.Add(Profile.ID, dodgy)
		Else
			dodgy = m_CastList(Profile.ID)
			If Fixable = True Then
				dodgy.Fixable = True
			End If
			If dodgy.Names.Contains(actor.FullName) = False Then
				dodgy.Names.Add(actor.FullName)
			End If
			' Dodgy is a structure, so the copy read from the list must be stored back for the
			' Fixable change to persist; Names is a shared list reference.
			m_CastList(Profile.ID) = dodgy
		End If
	End Sub


	''' <summary>
	''' Same merge as AddToCast, applied to the crew list.
	''' </summary>
	Private Sub AddToCrew(Crew As ProfilerData.clsCredit, Profile As ProfilerData.clsProfile, Fixable As Boolean)
		Dim dodgy As Dodgy
		If m_CrewList.ContainsKey(Profile.ID) = False Then
			dodgy = New Dodgy
			dodgy.ID = Profile.ID
			dodgy.Title = Profile.Title
			dodgy.Fixable = Fixable
			dodgy.Names = New List(Of String)
			dodgy.Names.Add(Crew.FullName)
			m_CrewList.Add(Profile.ID, dodgy)
		Else
			dodgy = m_CrewList(Profile.ID)
			If Fixable = True Then
				dodgy.Fixable = True
			End If
			If dodgy.Names.Contains(Crew.FullName) = False Then
				dodgy.Names.Add(Crew.FullName)
			End If
			m_CrewList(Profile.ID) = dodgy
		End If
	End Sub


	Private Sub AddToDataTable(dodgy As Dodgy)
		Dim trow As System.Data.DataRow = m_DataTable.NewRow()
		trow.Item("Title") = dodgy.Title
		trow.Item("ID") = dodgy.ID
		' Names are joined with CRLF so each one shows on its own line within a single cell.
		trow.Item("Names") = String.Join(vbCrLf, dodgy.Names.ToArray)
		trow.Item("Fixable") = dodgy.Fixable
		m_DataTable.Rows.Add(trow)
	End Sub


	Private Sub btnCast_Click(sender As Object, e As RoutedEventArgs) Handles btnCast.Click
		m_CastSelected = True
		DisplayData(True)
	End Sub


	Private Sub btnCrew_Click(sender As Object, e As RoutedEventArgs) Handles btnCrew.Click
		m_CastSelected = False
		DisplayData(False)
	End Sub


	''' <summary>
	''' Names are lower-cased before FilterName, so capital letters pass through the a to z range.
	''' </summary>
	Private Sub CollectTitles()

		For Each Profile In m_Dict.Values
			For Each actor In Profile.Actors
				Dim fResp As FilterResponse = FilterName(actor.FullName.ToLower())
				If fResp.NameOK = False Then
					AddToCast(actor, Profile, fResp.Fixable)
				End If
			Next
			For Each crew In Profile.Credits
				Dim fResp As FilterResponse = FilterName(crew.FullName.ToLower())
				If fResp.NameOK = False Then
					AddToCrew(crew, Profile, fResp.Fixable)
				End If
			Next
		Next
		btnCast.IsEnabled = True
		btnCrew.IsEnabled = True
	End Sub


	Private Sub DefineDataTable()
		m_DataTable = New System.Data.DataTable
		Dim dc1 As System.Data.DataColumn = New System.Data.DataColumn("Title", Type.GetType("System.String"))
		Dim dc2 As System.Data.DataColumn = New System.Data.DataColumn("ID", Type.GetType("System.String"))
		Dim dc3 As System.Data.DataColumn = New System.Data.DataColumn("Names", Type.GetType("System.String"))
		Dim dc4 As System.Data.DataColumn = New System.Data.DataColumn("Fixable", Type.GetType("System.Boolean"))
		m_DataTable.Columns.Add(dc1)
		m_DataTable.Columns.Add(dc2)
		m_DataTable.Columns.Add(dc3)
		m_DataTable.Columns.Add(dc4)
	End Sub


	''' <summary>
	''' Reuses the single DataTable built in DefineDataTable; Columns(2) expects the grid's third
	''' column to hold the names.
	''' </summary>
	Private Sub DisplayData(IsForCast As Boolean)
		Try
			m_DataTable.Clear()
			If IsForCast = True Then
				For Each d As Dodgy In m_CastList.Values
					AddToDataTable(d)
				Next
				grdDodgy.ItemsSource = m_DataTable.DefaultView
				grdDodgy.Columns(2).Header = "Cast"
			Else
				For Each d As Dodgy In m_CrewList.Values
					AddToDataTable(d)
				Next
				grdDodgy.ItemsSource = m_DataTable.DefaultView
				grdDodgy.Columns(2).Header = "Crew"
			End If

			' The view is sorted by title, while the source lists are ordered by profile ID.
			m_DataTable.DefaultView.Sort = "Title ASC"
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	''' <summary>
	''' NameOK stays True only when every character falls in an allowed case; an empty name
	''' therefore passes. For "o'brien", the codes are 111, 39, 98, 114, 105, 101 and 110, all
	''' allowed, so NameOK is True. A listed code sets both flags. Any other code clears NameOK but
	''' leaves Fixable as it was, so a name containing one listed code and an underscore (95) ends
	''' with NameOK False and Fixable True.
	''' </summary>
	Private Function FilterName(name As String) As FilterResponse
		Dim fResp As FilterResponse
		fResp = New FilterResponse
		fResp.NameOK = True
		fResp.Fixable = False
		Try
			For Each ch In name.ToCharArray()
				Select Case Asc(ch)
					Case 32 ' space
					Case 34 ' "
					Case 38 To 41 ' &, ', (, )
					Case 44 To 46 ' ,, -, .
					Case 48 To 57 ' 0 - 9
					Case 97 To 122 ' a - z
					Case 223 To 255 ' accented letters
					' Asc uses the current ANSI code page, so these codes count as fixable
					' characters.
					Case 138, 142, 154, 158, 180
						fResp.NameOK = False
						fResp.Fixable = True
					Case Else
						fResp.NameOK = False
				End Select
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return fResp
	End Function


	Private Sub grdDodgy_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles grdDodgy.ContextMenuOpening
		Try
			' Starts disabled so the Fix it entry stays off when no row is selected or the
			' document of the opened file is not loaded yet.
			cmnuFix.IsEnabled = False
			Dim rView As System.Data.DataRowView = CType(grdDodgy.SelectedItem, System.Data.DataRowView)
			If rView IsNot Nothing Then
				Dim Fixable As Boolean = CBool(rView.Row("Fixable"))
				cmnuFix.IsEnabled = Fixable AndAlso m_Doc IsNot Nothing
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	''' <summary>
	''' Uses the HTTP route when UseHttpJolie is set; otherwise it goes through clsProfiler.
	''' </summary>
	Private Sub grdDodgy_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles grdDodgy.MouseDoubleClick
		Try
			Dim rView As System.Data.DataRowView = CType(grdDodgy.SelectedItem, System.Data.DataRowView)
			If rView IsNot Nothing Then
				Dim ProfID As String = CStr(rView.Row("ID"))
				If clsSettings.UseHttpJolie = True Then
					Call clsJolie.SelectProfile(ProfID)
				Else
					Call clsProfiler.SelectProfile(ProfID)
				End If
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
		Try
			clsSettings.Save()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Try
			clsSettings.Load()
			' A Ping result of version 0.0 switches UseHttpJolie off, so double-clicks go to
			' clsProfiler.
			If clsJolie.Ping = New Version(0, 0) Then
				clsSettings.UseHttpJolie = False
			End If
			DefineDataTable()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
		Try
			Dim frmAbout As winAbout
			frmAbout = New winAbout
			frmAbout.ShowDialog()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
		Me.Close()
	End Sub


	Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
		Dim helpfile As String

		Try
			' The help file is looked for beside the executable; if it is absent, nothing happens.
			helpfile = IO.Path.Combine(My.Application.Info.DirectoryPath, "DodgyNames.chm")
			If IO.File.Exists(helpfile) Then
				Process.Start(helpfile)
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub mnuJolie_Click(sender As Object, e As RoutedEventArgs) Handles mnuJolie.Click
		Try
			Dim frmJolieSet As winJolieSettings
			frmJolieSet = New winJolieSettings
			frmJolieSet.ShowDialog()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	''' <summary>
	''' Runs on the worker thread; the argument is the file path passed by mnuOpen_Click.
	''' </summary>
	Private Sub m_BgwXdoc_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_BgwXdoc.DoWork
		Try
			m_Doc = XDocument.Load(e.Argument)
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
		Try
			m_Timer.Stop()
			txtInfo.Text = String.Empty
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	''' <summary>
	''' Wraps CollectTitles so that an error in the scan is shown instead of escaping the completion
	''' handler.
	''' </summary>
	Private Sub Run()
		Try
			CollectTitles()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub


	''' <summary>
	''' Each call sets the interval again and starts the timer, so the tick clears the text about
	''' five seconds later and then stops the timer.
	''' </summary>
	Private Sub SetInfoText(Text As String)
		Try
			txtInfo.Text = Text
			m_Timer.Interval = New TimeSpan(0, 0, 5)
			m_Timer.Start()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

End Class
