''' <summary>
''' Drives the real Form1, one test a job, each in a fresh working directory, and answers its
''' dialogs as a user would.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' A random directory under the temp path, made fresh for each test instance, so the files one
    ''' test writes never meet another test's files.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The record folder the tests expect Form1 to use, with "C:" kept as a plain path segment
    ''' under folder; tests create it, list it and read records from it.
    ''' </summary>
    Private ReadOnly data As String = Path.Combine(folder, "C:", "Music Listening Tracker")
    ''' <summary>
    ''' Text of every dialog in the order it appeared; tests check its count and index it to tell
    ''' which dialogs Form1 showed.
    ''' </summary>
    Private ReadOnly seen As New List(Of String)
    ''' <summary>
    ''' Answers taken in order, one per new dialog; they must be queued before the click that opens
    ''' the dialogs, because that click does not return until they close.
    ''' </summary>
    Private ReadOnly answers As New Queue(Of Action(Of Form))
    ''' <summary>
    ''' Dialogs already recorded, so a dialog that stays visible over several ticks is recorded and
    ''' answered only once.
    ''' </summary>
    Private ReadOnly answered As New HashSet(Of Form)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread's message loop, including the loop a modal
    ''' dialog runs, so it can answer dialogs while a test's click is blocked.
    ''' </summary>
    Private WithEvents dialogTimer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Set by Start; Dispose disposes it, so each test calls Start.
    ''' </summary>
    Private form As MLT_Express.Form1

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' Makes the relative files Form1 writes, such as print.txt and exportall.html, land in
        ' folder, where the tests read them.
        Environment.CurrentDirectory = folder
        ' Started before any form exists, so dialogs shown while Form1 is being created and shown
        ' are answered too.
        dialogTimer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialogTimer.Dispose()
        form.Dispose()
        ' Moves the current directory out of folder before the recursive delete, so the folder
        ' being deleted is not in use as the current directory.
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(folder, True)
    End Sub

    ' Ticks inside each modal loop: a new dialog's text goes into seen, and it gets the next answer,
    ' or Cancel when none is left.
    Private Sub dialogTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles dialogTimer.Tick
        ' Copied to an array first, because answering a dialog can close it and change OpenForms
        ' while the loop runs.
        For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If dialog IsNot form AndAlso dialog.Visible AndAlso answered.Add(dialog) Then
                ' When the dialog's type has a private instance field named msgbox_text, its value
                ' is recorded; otherwise the texts of all its nested controls, joined with spaces.
                Dim message As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                seen.Add(If(message Is Nothing, String.Join(" ", AllControls(dialog).Select(Function(c) c.Text)), message.GetValue(dialog)))
                ' Setting DialogResult on a modal form closes it, so an unplanned dialog never
                ' blocks a test.
                Dim answer As Action(Of Form) = Sub(d) d.DialogResult = DialogResult.Cancel
                If answers.Count > 0 Then answer = answers.Dequeue()
                ' Answered after the tick, so a dialog that the answer opens gets its tick too.
                dialog.BeginInvoke(answer, dialog)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unless firstRun is set, the record folder already exists before Form1 starts; only the
    ''' first-start test leaves it out and then gets the key prompt and the Express note.
    ''' </summary>
    Private Sub Start(Optional ByVal firstRun As Boolean = False)
        If Not firstRun Then Directory.CreateDirectory(data)
        form = New MLT_Express.Form1()
        form.Show()
    End Sub

    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        ' Flattens the tree depth first: each child comes just before its own descendants.
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Private Function Field(Of T)(ByVal name As String) As T
        ' Reads a private instance field of Form1 through reflection; the result is converted to T
        ' on return, and an unknown name leaves GetField with Nothing.
        Return GetType(MLT_Express.Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    Private Function Box(ByVal n As Integer) As TextBox
        ' TextBox4 to TextBox15 hold the twelve record fields, in the order of the saved XML
        ' elements.
        Return Field(Of TextBox)("TextBox" & n)
    End Function

    Private Shared Sub Click(ByVal parent As Control, ByVal text As String)
        ' First throws InvalidOperationException when no button has exactly this text.
        AllControls(parent).OfType(Of Button).First(Function(b) b.Text = text).PerformClick()
    End Sub

    Private Shared Function Press(ByVal button As String) As Action(Of Form)
        Return Sub(dialog) Click(dialog, button)
    End Function

    ' Answers an InputBox: types the text and clicks OK.
    Private Shared Function Typing(ByVal text As String) As Action(Of Form)
        Return Sub(dialog)
                   AllControls(dialog).OfType(Of TextBox).First().Text = text
                   Click(dialog, "OK")
               End Sub
    End Function

    ' Answers an OpenFileDialog: types the path as the file name and clicks Open.
    Private Shared Function Choosing(ByVal file As String) As Action(Of Form)
        Return Sub(dialog)
                   ' Finds the "File name:" label first, because the entry box is told apart only
                   ' by sitting at the same Top as that label.
                   Dim fileName As Control = AllControls(dialog).First(Function(c) c.Text = "File name:")
                   AllControls(dialog).OfType(Of ComboBox).First(Function(c) c.Top = fileName.Top).Text = file
                   Click(dialog, "Open")
               End Sub
    End Function

    Private Function ListButtons() As Button()
        ' One button per file in the record folder, in the panel's order, each with the file name
        ' as its text.
        Return Field(Of FlowLayoutPanel)("panel1").Controls.Cast(Of Button).ToArray()
    End Function

    Private Function Listed() As String()
        Return ListButtons().Select(Function(b) b.Text).ToArray()
    End Function

    ' Fills the boxes from My Name on, in order, then clicks Save.
    Private Sub Save(ByVal ParamArray values As String())
        For i As Integer = 0 To values.Length - 1
            ' values(0) goes to TextBox4, so Save("Ann", "Hey Jude", "Help") fills My Name, Song
            ' Name and Album; boxes past the values keep their text.
            Box(4 + i).Text = values(i)
        Next
        Click(form, "Save")
    End Sub

    Private Shared Function Values() As String()
        ' Gives "value 4" to "value 15", each naming its box, so a value landing in the wrong box
        ' shows up in the assertions.
        Return Enumerable.Range(4, 12).Select(Function(n) "value " & n).ToArray()
    End Function

    Private Shared Function Root(ByVal file As String) As XmlElement
        Dim doc As New XmlDocument
        ' Loaded afresh on each call, so each read shows the file as it is on disk after the last
        ' save.
        doc.Load(file)
        Return doc.DocumentElement
    End Function

    <Fact>
    Public Sub FirstStartAsksForKeyThenShowsExpressNote()
        ' The key prompt comes first and is cancelled; the Express note comes second and is
        ' confirmed.
        answers.Enqueue(Press("Cancel"))
        answers.Enqueue(Press("OK"))
        Start(firstRun:=True)
        Assert.Equal(2, seen.Count)
        Assert.Contains("key code for the FULL Edition", seen(0))
        Assert.Contains("This Express Edition can be used as long as you wish", seen(1))
        Assert.True(Directory.Exists(data))
        Assert.False(File.Exists(Path.Combine(data, "key", "key.txt")))
        Assert.Single(form.Controls.OfType(Of WebBrowser))
    End Sub

    <Fact>
    Public Sub SaveNeedsRequiredBoxesWritesRecordAndAsksBeforeOverwrite()
        Start()
        ' Song Name is left empty, so the record is refused and no file is written.
        Save("Ann", "", "Past Masters (2009)")
        Assert.Equal("Please fill the required fields marked with a red *", Field(Of Label)("LabelErr").Text)
        Assert.Empty(Directory.GetFiles(data))

        Save("Ann", "Hey Jude", "Past Masters (2009)", "The Beatles")
        ' The record is named from the first three boxes joined by spaces, with each bracket
        ' becoming a space: "Past Masters (2009)" gives "Past Masters  2009 ", hence the double
        ' space and the space before .xml.
        Dim record As String = Path.Combine(data, "Ann Hey Jude Past Masters  2009 .xml")
        Assert.Equal("Music_Listening_Tracker", Root(record).Name)
        Assert.Equal({"My_Name", "Song_Name", "Album", "Artist_name", "Type_of_Music", "Date_first_heard", "Recommended_By", "My_rating", "Select_to_play_in_event_or_party", "Event_name", "Memorable_lyrics", "Comments"},
                     Root(record).ChildNodes.Cast(Of XmlNode).Select(Function(n) n.Name))
        Assert.Equal("Past Masters (2009)", Root(record)("Album").InnerText)
        Assert.Equal("", Field(Of Label)("LabelErr").Text)
        Assert.Equal({"Ann Hey Jude Past Masters  2009 .xml"}, Listed())

        Box(7).Text = "Beatles"
        ' Cancelling the overwrite question leaves the old Artist_name on disk; confirming it on
        ' the next Save writes the new one.
        answers.Enqueue(Press("Cancel"))
        Click(form, "Save")
        Assert.Equal("The Beatles", Root(record)("Artist_name").InnerText)
        answers.Enqueue(Press("OK"))
        Click(form, "Save")
        Assert.Equal("Beatles", Root(record)("Artist_name").InnerText)
        ' Both overwrite questions are recorded and nothing else was shown, so an existing record
        ' folder brings no start dialogs.
        Assert.Equal(2, seen.Count)
        Assert.Equal("Data Record already exists, Overwrite?", seen(1))
    End Sub

    <Fact>
    Public Sub ExpressEditionSavesTenRecordsThenRefusesInvalidKeys()
        Directory.CreateDirectory(data)
        For i As Integer = 1 To 9
            ' Nine records plus an attachment beside the first; the tenth record saves without any
            ' dialog.
            File.WriteAllText(Path.Combine(data, "r" & i & ".xml"), "")
        Next
        File.WriteAllText(Path.Combine(data, "r1 lyrics.txt"), "")
        Start()
        Save("Ann", "Hey Jude", "Help")
        Assert.Empty(seen)
        Assert.Equal(10, Directory.GetFiles(data, "*.xml").Length)

        ' Each of the two Save clicks shows the limit prompt and then the invalid-key message: the
        ' first prompt is cancelled, the second gets an 11-digit key typed in.
        answers.Enqueue(Press("Cancel"))
        answers.Enqueue(Press("OK"))
        answers.Enqueue(Typing("12345678901"))
        answers.Enqueue(Press("OK"))
        Save("Bob", "Yesterday", "Help")
        Click(form, "Save")
        Assert.Equal(4, seen.Count)
        Assert.Contains("Max limit reached for Express Edition", seen(0))
        Assert.Equal("Invalid key. Record not saved", seen(1))
        Assert.Equal("Invalid key. Record not saved", seen(3))
        Assert.Equal(10, Directory.GetFiles(data, "*.xml").Length)
        Assert.False(Directory.Exists(Path.Combine(data, "key")))
    End Sub

    <Fact>
    Public Sub ListShowsEveryFileInNameOrderWithAttachmentsCyan()
        Directory.CreateDirectory(data)
        ' The attachment differs from its record at index 7, a space against a dot, and the
        ' expected order puts it first.
        For Each name As String In {"Bob A B.xml", "Ann A B.xml", "Ann A B lyrics.txt"}
            File.WriteAllText(Path.Combine(data, name), "")
        Next
        Start()
        Assert.Equal({"Ann A B lyrics.txt", "Ann A B.xml", "Bob A B.xml"}, Listed())
        Assert.Equal({True, False, False}, ListButtons().Select(Function(b) b.BackColor = Drawing.Color.Cyan))
    End Sub

    <Fact>
    Public Sub ClickingRecordLoadsItAndWritesPrintFile()
        Start()
        ' The first File menu item prints the current record; with nothing loaded no print.txt
        ' appears.
        Dim printMenu As MenuItem = form.Menu.MenuItems(0).MenuItems(0)
        printMenu.PerformClick()
        Assert.False(File.Exists("print.txt"))
        Save(Values())
        Click(form, "Reset")
        ' Clicking the record's button writes print.txt as well as filling the boxes; it is read
        ' before the print menu is clicked.
        Click(Field(Of FlowLayoutPanel)("panel1"), "value 4 value 5 value 6.xml")
        Assert.Equal(Values(), Enumerable.Range(4, 12).Select(Function(n) Box(n).Text))
        Dim print As String() = File.ReadAllLines("print.txt")
        Assert.Equal("Music Listening Tracker", print(0))
        Assert.Equal(Enumerable.Range(4, 12).Select(Function(n) Field(Of Label)("Label" & n).Text & ": value " & n), print.Skip(2))
        ' With a record loaded, printing now reaches the hand-off to the viewer, which throws.
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() printMenu.PerformClick())
    End Sub

    <Fact>
    Public Sub ResetEmptiesBoxesAndError()
        Start()
        Dim filled As String() = Values()
        ' My Name is required, so this Save fails and Reset must clear both the boxes and the
        ' error.
        filled(0) = ""
        Save(filled)
        Click(form, "Reset")
        Assert.All(Enumerable.Range(4, 12), Sub(n) Assert.Equal("", Box(n).Text))
        Assert.Equal("", Field(Of Label)("LabelErr").Text)
        Assert.Empty(Directory.GetFiles(data))
    End Sub

    <Fact>
    Public Sub DeleteRemovesRecordOnlyWhenConfirmed()
        Start()
        Save("Ann", "Hey Jude", "Help")
        answers.Enqueue(Press("Cancel"))
        Click(form, "Delete Current Record")
        Assert.Equal({"Ann Hey Jude Help.xml"}, Listed())
        answers.Enqueue(Press("OK"))
        Click(form, "Delete Current Record")
        Assert.Empty(Listed())
        Assert.Empty(Directory.GetFiles(data))
        Assert.Equal({"Please Confirm Delete", "Please Confirm Delete"}, seen)
    End Sub

    <Fact>
    Public Sub PrintAllAndExportWriteEveryRecord()
        Start()
        Save("Ann", "Hey Jude", "Help")
        Save("Bob", "Yesterday", "Help")
        ' Items 0 to 3 of the File menu are print, print all, export and exit, as the tests use
        ' them.
        Dim fileMenu As MenuItem = form.Menu.MenuItems(0)
        ' The hand-off of the written file to its viewer throws under Mono 6.8 (see README).
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() fileMenu.MenuItems(1).PerformClick())
        Dim printed As String = File.ReadAllText("printall.txt")
        Assert.StartsWith("Music Listening Tracker", printed)
        Assert.Contains("My Name: Ann" & Environment.NewLine & "Song Name: Hey Jude", printed)
        Assert.Contains("My Name: Bob" & Environment.NewLine & "Song Name: Yesterday", printed)

        For Each export As Action In {Sub() fileMenu.MenuItems(2).PerformClick(), Sub() Click(form, "Show all Records")}
            ' Deleted first, so each route's page is the one that route wrote.
            File.Delete("exportall.html")
            Assert.Throws(Of ComponentModel.Win32Exception)(export)
            Dim page As String = File.ReadAllText("exportall.html")
            ' Splitting on "<tr>" gives four parts, one header row and one row per saved record.
            Assert.Equal(4, page.Split({"<tr>"}, StringSplitOptions.None).Length)
            Assert.Contains("<tr><th>My Name</th><th>Song Name</th>", page)
            Assert.Contains("<td>Ann&nbsp;</td>", page)
            Assert.Contains("<td>Yesterday&nbsp;</td>", page)
            Assert.EndsWith("</table></body></html>", page)
        Next
    End Sub

    <Fact>
    Public Sub ExitClosesWindow()
        Start()
        form.Menu.MenuItems(0).MenuItems(3).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub AttachCopiesFileBesideRecordAndItsButtonOffersDelete()
        Start()
        ' With no record loaded the required boxes are empty, so attaching is refused with the
        ' required-field error.
        Click(form, "Attach a file to Current Record")
        Assert.Equal("Please fill the required fields marked with a red *", Field(Of Label)("LabelErr").Text)

        Save("Ann", "Hey Jude", "Help")
        Click(form, "Reset")
        Click(Field(Of FlowLayoutPanel)("panel1"), "Ann Hey Jude Help.xml")
        Dim attached As String = Path.Combine(folder, "lyrics.txt")
        Dim copy As String = Path.Combine(data, "Ann Hey Jude Help lyrics.txt")
        ' The second attach replaces the copy's bytes, so attaching again under the same name
        ' overwrites the earlier copy.
        For Each bytes As Byte() In {New Byte() {1, 2, 3}, New Byte() {4, 5}}
            File.WriteAllBytes(attached, bytes)
            answers.Enqueue(Choosing(attached))
            Click(form, "Attach a file to Current Record")
            Assert.Equal(bytes, File.ReadAllBytes(copy))
        Next
        File.WriteAllText(Path.Combine(folder, "lyrics.xml"), "<lyrics/>")
        answers.Enqueue(Choosing(Path.Combine(folder, "lyrics.xml")))
        Click(form, "Attach a file to Current Record")
        ' A source that is not .txt keeps its full name with ".txt" added: lyrics.xml becomes "Ann
        ' Hey Jude Help lyrics.xml.txt".
        Assert.Equal("<lyrics/>", File.ReadAllText(Path.Combine(data, "Ann Hey Jude Help lyrics.xml.txt")))
        Assert.Equal({"Ann Hey Jude Help lyrics.txt", "Ann Hey Jude Help lyrics.xml.txt", "Ann Hey Jude Help.xml"}, Listed())
        Assert.Equal({True, True, False}, ListButtons().Select(Function(b) b.BackColor = Drawing.Color.Cyan))

        ' Clicking an attachment button shows a dialog, which is cancelled; answering Yes to the
        ' next one, "Delete attached file", removes the copy and its button.
        answers.Enqueue(Press("Cancel"))
        answers.Enqueue(Press("Yes"))
        ListButtons()(0).PerformClick()
        Assert.Equal({"Ann Hey Jude Help lyrics.xml.txt", "Ann Hey Jude Help.xml"}, Listed())
        Assert.False(File.Exists(copy))
        Assert.Equal("Delete attached file", seen.Last())
    End Sub

End Class
